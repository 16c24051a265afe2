/*
 * Drives a ZENLELIXGridEditor on a shown form and covers its editable-column locks, per-column
 * combo lists and numeric column limits. It also covers the cDataValidator popup that opens on a
 * bad entry, last-column stretching and the row-then-column indexer. Host builds the form, and
 * Enter types into a cell and then moves the current cell away so that the grid validates the
 * entry. WithPopups hooks Application.Idle so that each modal popup opened during an action is
 * recorded and answered. Answers are given by key or click, sent through protected handlers that
 * are called by reflection.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using CalvoNex;
using Xunit;

// WinForms under Mono is not safe to drive from two test threads at once.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace CalvoNex.Tests
{
    /// <summary>
    /// Drives ZENLELIXGridEditor hosted on a shown form, the way 001 (cDetBaseView.PropertyGrid,
    /// sTextTable.UpdateGridDisplay) hosts it.
    /// </summary>
    public class GridEditorTests : IDisposable
    {
        /// <summary>
        /// Host sets this field; Dispose frees the form together with its grid after each test.
        /// </summary>
        Form form;

        public void Dispose() => form?.Dispose();

        /// <summary>
        /// The form is shown and pumped before returning, so that the handle and layout exist
        /// before tests size columns or read cell rectangles.
        /// </summary>
        ZENLELIXGridEditor Host()
        {
            form = new Form { Width = 400, Height = 300 };
            var grid = new ZENLELIXGridEditor { Dock = DockStyle.Fill };
            form.Controls.Add(grid);
            form.Show();
            Application.DoEvents();
            return grid;
        }

        /// <summary>
        /// The method is found by name and by the exact runtime type of the argument, so
        /// OnKeyUp(KeyEventArgs) is picked over other overloads.
        /// </summary>
        static void CallProtected(Control target, string name, EventArgs args)
        {
            target.GetType().GetMethod(name, BindingFlags.NonPublic | BindingFlags.Instance, null, new[] { args.GetType() }, null)
                .Invoke(target, new object[] { args });
        }

        /// <summary>Runs <paramref name="act"/>; returns the text of each validator popup that
        /// opened, answered by <paramref name="answer"/> (default: Esc, its own key).</summary>
        List<string> WithPopups(Action act, Action<Form> answer = null)
        {
            var popups = new List<string>();
            // A popup's ShowDialog keeps its own message loop, which raises Idle, so this handler
            // runs while act is blocked inside that popup.
            EventHandler idle = (s, e) =>
            {
                foreach (var popup in Application.OpenForms.Cast<Form>().Where(f => f != form && f.Visible && f.Modal).ToList())
                {
                    // The visible control texts are joined with '|', giving strings such as "Out
                    // of range|F - Use First value (20)|...".
                    popups.Add(string.Join("|", popup.Controls.Cast<Control>().Where(c => c.Visible).Select(c => c.Text)));
                    (answer ?? Choose(Keys.Escape, null))(popup);
                    // If the answer left the popup open, closing it lets ShowDialog return so that
                    // act can finish.
                    if (popup.Visible) popup.Close();
                }
            };
            Application.Idle += idle;
            try
            {
                act();
                // One more pump handles popups shown only by messages still queued when act
                // returns.
                Application.DoEvents();
            }
            finally { Application.Idle -= idle; }
            return popups;
        }

        /// <summary>Answers a popup with a key or, when <paramref name="line"/> is given, a click
        /// on the line starting with it.</summary>
        static Action<Form> Choose(Keys key, string line) => popup =>
        {
            // With no line, the key is sent as a key-up to the popup. Otherwise Single clicks the
            // one visible control whose text starts with line, and it throws when none or several
            // match.
            if (line == null)
                CallProtected(popup, "OnKeyUp", new KeyEventArgs(key));
            else
                CallProtected(popup.Controls.Cast<Control>().Single(c => c.Visible && c.Text.StartsWith(line)), "OnClick", EventArgs.Empty);
        };

        /// <summary>Types text into a cell and leaves it, as a user does.</summary>
        List<string> Enter(ZENLELIXGridEditor grid, int row, int col, string text, Action<Form> answer = null) => WithPopups(() =>
        {
            // BeginEdit(true) must succeed here. The cell then takes the text and loses focus to
            // another row in the same column (row 1 when editing row 0), which commits and
            // validates the entry, so grids need at least two rows.
            grid.CurrentCell = grid.Rows[row].Cells[col];
            Assert.True(grid.BeginEdit(true));
            grid.EditingControl.Text = text;
            grid.CurrentCell = grid.Rows[row == 0 ? 1 : 0].Cells[col];
        }, answer);

        /// <summary>
        /// Returns whether an edit could start, and ends it again so that the next probe starts
        /// from a plain state.
        /// </summary>
        static bool CanEdit(ZENLELIXGridEditor grid, int row, int col)
        {
            grid.CurrentCell = grid.Rows[row].Cells[col];
            bool editing = grid.BeginEdit(true);
            grid.EndEdit();
            return editing;
        }

        [Fact]
        public void SetEditableColumns_LocksTheColumnsGivenFromIndexOne()
        {
            var grid = Host();
            grid.InitializeStyle(ZENLELIXGridEditorStyles.PropertyGridSimple);
            grid.ColumnCount = 3;
            grid.RowCount = 2;
            // In a three-column grid, the asserts below show that columns 0 and 1 stay editable
            // and column 2 is locked.
            grid.SetEditableColumns(new[] { 1, 2 });

            Assert.True(CanEdit(grid, 0, 0));
            Assert.True(CanEdit(grid, 0, 1));
            Assert.False(CanEdit(grid, 1, 2));
        }

        [Fact]
        public void SetColComboList_ClickShowsListOverCellAndChoiceFillsCell()
        {
            var grid = Host();
            grid.InitializeStyle(ZENLELIXGridEditorStyles.PropertyGridSimple);
            grid.RowCount = 2;
            // The second call replaces the first list, as the item check below shows.
            grid.SetColComboList(1, new[] { "Old", "Spare" });
            grid.SetColComboList(1, new[] { "Fixed", "Pinned", "Free" });
            // Lowercase "pinned" still preselects index 1 ("Pinned"), so matching the cell text to
            // the list ignores case.
            grid[0, 1] = "pinned";

            // GetCellDisplayRectangle takes column then row; the press lands 5 pixels inside cell
            // (row 0, column 1).
            var rect = grid.GetCellDisplayRectangle(1, 0, false);
            CallProtected(grid, "OnMouseDown", new MouseEventArgs(MouseButtons.Left, 1, rect.X + 5, rect.Y + 5, 0));
            var combo = grid.Controls.OfType<ComboBox>().Single();
            Assert.True(combo.Visible);
            Assert.Equal(new object[] { "Fixed", "Pinned", "Free" }, combo.Items.Cast<object>());
            Assert.Equal(1, combo.SelectedIndex);
            // The combo sits on the cell's top-left corner and takes the cell's width with its own
            // height.
            Assert.Equal(new Rectangle(rect.Location, new Size(rect.Width, combo.Height)), combo.Bounds);

            combo.SelectedIndex = 2;
            // Closing the drop-down writes the picked item into the cell and hides the combo.
            CallProtected(combo, "OnDropDownClosed", EventArgs.Empty);
            Assert.Equal("Free", grid[0, 1]);
            Assert.False(combo.Visible);
        }

        [Theory]
        [InlineData(Keys.Escape, null, "500")]
        [InlineData(Keys.P, null, "50")]
        [InlineData(Keys.None, "P - ", "50")]
        public void SetColDataLimits_OutOfRangeEntryOpensValidatorWhoseChoiceFillsTheCell(Keys key, string line, string expected)
        {
            var grid = Host();
            grid.InitializeStyle(ZENLELIXGridEditorStyles.PropertyGridSimple);
            grid.RowCount = 2;
            grid.SetColDataLimits(1, 0, 10);
            // This call replaces the 0–10 limit, as the expected message shows '1' and '100'.
            grid.SetColDataLimits(1, 1, 100);
            grid[0, 1] = "50";

            // Entering 500 over 50 is out of range. Esc keeps 500, while the P key or a click on
            // the "P - " line restores 50; Keys.None goes with a click.
            var popups = Enter(grid, 0, 1, "500", Choose(key, line));

            Assert.Equal(new[] { "Value should be between '1' and '100'|P - Use Previous value (50)|Esc - Close (Keep current value)" }, popups);
            Assert.Equal(expected, grid[0, 1]);
        }

        /// <summary>The grid offers only the value before the edit (its edit start keeps that
        /// in the cell's Tag), so the First-value line is shown here for a grid cell directly,
        /// with the arguments the grid passes.</summary>
        [Theory]
        [InlineData(null)]
        [InlineData("F - ")]
        public void ValidatorUseFirst_KeyOrClickPutsTheFirstValueInTheCell(string line)
        {
            var grid = Host();
            grid.ColumnCount = 2;
            grid.RowCount = 2;
            grid[0, 1] = "250";

            // Argument 3 is the previous value (30) and argument 4 is the first value (20); the
            // popup lists the First line above the Previous line.
            var popups = WithPopups(() => new cDataValidator().InitializeDisplay(grid.Rows[0].Cells[1], "Out of range", "30", "20", null), Choose(Keys.F, line));

            Assert.Equal(new[] { "Out of range|F - Use First value (20)|P - Use Previous value (30)|Esc - Close (Keep current value)" }, popups);
            Assert.Equal("20", grid[0, 1]);
        }

        [Fact]
        public void ValidatorList_ClosingTheListPutsItsChoiceInTheCell()
        {
            var grid = Host();
            grid.ColumnCount = 2;
            grid.RowCount = 2;
            grid[0, 1] = "250";

            // With a list and no values, the popup holds a ComboBox, and closing it on index 1
            // puts "20" in the cell.
            WithPopups(() => new cDataValidator().InitializeDisplay(grid.Rows[0].Cells[1], "Out of range", null, null, new object[] { "10", "20" }), popup =>
            {
                var list = popup.Controls.OfType<ComboBox>().Single();
                list.SelectedIndex = 1;
                CallProtected(list, "OnDropDownClosed", EventArgs.Empty);
            });

            Assert.Equal("20", grid[0, 1]);
        }

        [Theory]
        [InlineData(1, "", "Some value must be sepecified.")]
        [InlineData(1, "100", null)]
        [InlineData(1, "abc", "A numerical value is required.")]
        [InlineData(2, "500", null)]
        public void LimitRule_OpensValidatorOnlyForEntriesOutsideTheColumnLimits(int col, string text, string message)
        {
            var grid = Host();
            grid.ColumnCount = 3;
            grid.RowCount = 2;
            // Only column 1 is limited, to 1–100, so the 500 entered in column 2 opens no popup;
            // 100 is in range.
            grid.SetColDataLimits(1, 1, 100);

            var popups = Enter(grid, 0, col, text);

            // SingleOrDefault yields null when no popup opened and throws if several did. Only the
            // message line before the first '|' is compared.
            Assert.Equal(message, popups.Select(p => p.Split('|')[0]).SingleOrDefault());
        }

        [Fact]
        public void ExtendLastColumn_LastColumnFillsTheGridAsTheFormResizes()
        {
            var grid = Host();
            grid.ColumnCount = 3;
            grid.Columns[0].Width = 60;
            grid.Columns[1].Width = 80;
            grid.ExtendLastColumn = true;

            form.Width = 500;
            Application.DoEvents();
            // Columns 0 and 1 take 140 pixels; e.g. a client width of 480 with 41-pixel row
            // headers leaves 480 − 2 − 41 − 140 = 297 for column 2.
            Assert.Equal(grid.ClientSize.Width - 2 - grid.RowHeadersWidth - 140, grid.Columns[2].Width);

            grid.Columns[1].Width = 1000;
            // When the other columns overflow the grid, the last column drops to a floor of 10
            // pixels.
            Assert.Equal(10, grid.Columns[2].Width);
        }

        [Fact]
        public void ItemVal_ReadsAndWritesByRowThenColumn()
        {
            var grid = Host();
            // Set up as sTextTable.UpdateGridDisplay does.
            grid.SelectAll();
            grid.ClearSelection();
            grid.RowCount = 3;
            grid.ColumnCount = 4;
            grid.Columns[0].Width = 50;

            // The indexer takes row then column, so [1, 2] is Rows[1].Cells[2].
            grid[1, 2] = "C2";
            Assert.Equal("C2", grid.Rows[1].Cells[2].Value);
            Assert.Equal("C2", grid[1, 2]);
            // Column 9 lies past the four columns: the write is dropped without an exception and
            // the read returns "".
            grid[0, 9] = "lost";
            Assert.Equal("", grid[0, 9]);
        }
    }
}
