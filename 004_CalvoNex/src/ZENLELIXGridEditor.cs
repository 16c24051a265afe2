/*
 * Extends a DataGridView with per-column numeric limits, per-column dropdown choices, blocked
 * columns and rows, and a last column stretched to fill the grid's width. The Set methods store
 * entries in arrays whose slot 0 stays empty, and every lookup scans from index 1. A mouse press
 * in a column with a choice list lays one shared ComboBox over the cell, and closing its dropdown
 * writes the pick back. Starting an edit puts the old value in the cell's Tag and cancels edits in
 * blocked columns or rows. Validating a limited column checks the text, keeps "first|latest" in
 * the Tag, and opens a cDataValidator when the text fails.
 */
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Drawing2D;

 namespace CalvoNex
{
    [DesignerGenerated]
    public class ZENLELIXGridEditor : DataGridView
    {
        #region   TYPE - DATA EXCHANGE FORMATS

        /// <summary>
        /// A block of cells given by its corner rows and columns; the constructor takes row before
        /// column for each corner.
        /// </summary>
        private struct sCellRange
        {
            public int Col1;
            public int Col2;
            public int Row1;
            public int Row2;

            public sCellRange(int inRow1, int inCol1, int inRow2, int inCol2)
            {
                Col1 = inCol1;
                Col2 = inCol2;
                Row1 = inRow1;
                Row2 = inRow2;
            }
        }

        /// <summary>
        /// Holds a list of cell blocks in one array.
        /// </summary>
        private struct sCellRanges
        {
            public sCellRange[] Items;
        }

        /// <summary>
        /// Links a column index to the choices its dropdown offers.
        /// </summary>
        private struct sComboList
        {
            public int ColID;
            public string[] List;
        }

        /// <summary>
        /// Links a column index to the lowest and highest number that column accepts.
        /// </summary>
        private struct sLimitList
        {
            public int ColID;
            public double MaxVal;
            public double MinVal;
        }

        #endregion

        #region  MEMBER VARIABLES

        private IContainer components;
        private bool myExtendLastCol;
        private bool myInternal;
        /// <summary>
        /// Indices of columns whose edits are cancelled; slot 0 is never read, and a null array
        /// blocks no column.
        /// </summary>
        private int[] myNonEditableCols;
        /// <summary>
        /// Indices of rows whose edits are cancelled, with the same slot 0 rule; while null, no row
        /// is blocked.
        /// </summary>
        private int[] myNonEditableRows;
        /// <summary>
        /// Starts with one unused slot; real entries live at indices 1 to the upper bound.
        /// </summary>
        private sComboList[] myColCombo;
        private sLimitList[] myColLimits;
        /// <summary>
        /// Result of the latest mouse hit test, taken on each mouse press.
        /// </summary>
        private DataGridView.HitTestInfo myHitTest = null;
        private sCellRanges myMergedCellRanges;
        private ZENLELIXGridEditorStyles myStyle;
        /// <summary>
        /// One ComboBox shared by all dropdown cells; it is created on first need and then refilled
        /// for each cell.
        /// </summary>
        private ComboBox _myCombo;
        /// <summary>
        /// The cell the shared ComboBox is open over; closing the dropdown writes into this cell.
        /// </summary>
        private DataGridViewCell myOldCell;
        private cDataValidator myDataValidator;
        private object myOldCellVal;
        #endregion

        #region PROPERTIES

        /// <summary>
        /// Swapping the combo detaches both handlers from the old instance before attaching them to
        /// the new one, so only the current combo can hide itself or write to a cell. The setter
        /// holds a lock on the grid while it runs.
        /// </summary>
        private ComboBox myCombo
        {
            get
            {
                return _myCombo;
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                EventHandler LostFocusEventHandler = myCombo_LostFocus;
                EventHandler DropDownClosedEventHandler = myCombo_DropDownClosed;
                if (_myCombo != null)
                {
                    _myCombo.LostFocus -= LostFocusEventHandler;
                    _myCombo.DropDownClosed -= DropDownClosedEventHandler;
                }
                _myCombo = value;
                if (_myCombo != null)
                {
                    _myCombo.LostFocus += LostFocusEventHandler;
                    _myCombo.DropDownClosed += DropDownClosedEventHandler;
                }
            }
        }

        #endregion

        #region  CONSTRUCTION - DESTRUCTION

        /// <summary>
        /// Both lookup arrays begin with length 1 so that their first real entry lands at index 1.
        /// </summary>
        public ZENLELIXGridEditor()
        {
            CellValidating += ZENLELIXGridEditor_CellValidating;
            MouseDown += ZENLELIXGridEditor_MouseDown;
            myExtendLastCol = false;
            myInternal = false;
            myStyle = ZENLELIXGridEditorStyles.Normal;
            InitializeComponent();
            myColCombo = new sComboList[1];
            myColLimits = new sLimitList[1];
        }

        //Control overrides dispose to clean up the component list.
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.SuspendLayout();
            this.Name = "ZENLELIXGridEditor";
            this.ResumeLayout(false);
        }

        #endregion

        #region  GENERIC FUNCTIONS - PUBLIC INTERFACE

        /// <summary>
        /// Only the two property-grid styles change the grid: two headerless columns, no adding,
        /// deleting or reordering, and column 0 read-only. The other styles leave the grid as it
        /// is.
        /// </summary>
        public void InitializeStyle(ZENLELIXGridEditorStyles inStyle)
        {
            switch (inStyle)
            {
                case ZENLELIXGridEditorStyles.PropertyGridSimple:
                case ZENLELIXGridEditorStyles.PropertyGridHiararichal:
                    {
                        ColumnCount = 2;
                        RowHeadersWidth = 20;
                        ColumnHeadersVisible = false;
                        Columns[0].Name = "Col1";
                        Columns[1].Name = "Col2";
                        // Each column gets half of the width left after 24 pixels, rounded: a
                        // Width of 224 gives two columns of 100.
                        Columns[0].Width = (int)Math.Round((Width - 24) / 2.0);
                        Columns[1].Width = (int)Math.Round((Width - 24) / 2.0);
                        // Setting this flag does not resize anything by itself; the last column
                        // stretches on the next resize or column change.
                        ExtendLastColumn = true;
                        AllowUserToAddRows = false;
                        AllowUserToDeleteRows = false;
                        AllowUserToOrderColumns = false;
                        // Slot 1 holds 0, so editing the first column is cancelled.
                        myNonEditableCols = new int[2];
                        myNonEditableCols[1] = 0;
                        break;
                    }

                case ZENLELIXGridEditorStyles.TableDisplay:
                    {
                        break;
                    }

                case ZENLELIXGridEditorStyles.TableEditable:
                    {
                        break;
                    }

                case ZENLELIXGridEditorStyles.TableEditableFixedRows:
                    {
                        break;
                    }
            }
        }

        /// <summary>
        /// Replaces the whole blocked-column list with the given ids from index 1 up, skipping the
        /// caller's slot 0; OnCellBeginEdit then cancels edits in these columns. An empty array
        /// gives an empty list and blocks nothing.
        /// </summary>
        public void SetEditableColumns(int[] inColIds)
        {
            int i;
            int loopTo;
            int uCol = inColIds.GetUpperBound(0);
            myNonEditableCols = new int[uCol + 1];
            loopTo = uCol;
            for (i = 1; i <= loopTo; i++)
                myNonEditableCols[i] = inColIds[i];
        }

        /// <summary>
        /// Clears all dropdown columns by going back to the single unused slot.
        /// </summary>
        public void RestColComboList()
        {
            myColCombo = new sComboList[1];
        }

        /// <summary>
        /// Clears all column limits by going back to the single unused slot.
        /// </summary>
        public void RestColDataLimits()
        {
            myColLimits = new sLimitList[1];
        }

        /// <summary>
        /// Updates the list of every matching entry at index 1 or above; if no entry matches, the
        /// array grows by one, keeping its entries, and the new column goes at the end. For
        /// example, a fresh array of upper bound 0 gets its first column at index 1.
        /// </summary>
        public void SetColComboList(int inColID, string[] inList)
        {
            int i;
            int uCol = myColCombo.GetUpperBound(0);
            bool bItemSet = false;
            int loopTo;
            loopTo = uCol;
            for (i = 1; i <= loopTo; i++)
            {
                if (myColCombo[i].ColID == inColID)
                {
                    myColCombo[i].List = inList;
                    bItemSet = true;
                }
            }
            if (!bItemSet)
            {
                uCol = uCol + 1;
                myColCombo = (sComboList[])Utils.CopyArray(myColCombo, new sComboList[uCol + 1]);
                myColCombo[uCol].ColID = inColID;
                myColCombo[uCol].List = inList;
            }
        }

        /// <summary>
        /// Works like SetColComboList, but for a column's numeric range; the minimum and maximum
        /// are stored as given, in either order.
        /// </summary>
        public void SetColDataLimits(int inColID, double inMinVal, double inMaxVal)
        {
            int i;
            int uCol = myColLimits.GetUpperBound(0);
            bool bItemSet = false;
            int loopTo;
            loopTo = uCol;
            for (i = 1; i <= loopTo; i++)
            {
                if (myColLimits[i].ColID == inColID)
                {
                    myColLimits[i].MinVal = inMinVal;
                    myColLimits[i].MaxVal = inMaxVal;
                    bItemSet = true;
                }
            }
            if (!bItemSet)
            {
                uCol = uCol + 1;
                myColLimits = (sLimitList[])Utils.CopyArray(myColLimits, new sLimitList[uCol + 1]);
                myColLimits[uCol].ColID = inColID;
                myColLimits[uCol].MinVal = inMinVal;
                myColLimits[uCol].MaxVal = inMaxVal;
            }
        }

        public bool ExtendLastColumn
        {
            set
            {
                myExtendLastCol = value;
            }
            get
            {
                return myExtendLastCol;
            }
        }

        public void ClearMergeRanges()
        {
        }

        public void AddToMergeRanges(int inRow1, int inCol1, int inRow2, int inCol2)
        {
        }

        public string ComboList
        {
            get
            {
                return "";
            }
            set
            {
            }
        }

        /// <summary>
        /// Reached as ItemVal, this takes row first and column second, the reverse of the base
        /// indexer. Reading a cell outside the grid gives an empty string, and writing one is
        /// dropped.
        /// </summary>
        [IndexerName("ItemVal")]
        public object this[int inRow, int inCol]
        {
            get
            {
                object ItemValRet;
                try
                {
                    // The base column-and-row indexer is hidden by this one, so it is reached
                    // through base.
                    ItemValRet = base[inCol, inRow].Value;
                }
                catch (Exception ex)
                {
                    // The error goes into the Visual Basic error state and is cleared at once, so
                    // the caller sees no exception.
                    ProjectData.SetProjectError(ex);
                    ItemValRet = "";
                    ProjectData.ClearProjectError();
                }
                return ItemValRet;
            }

            set
            {
                try
                {
                    base[inCol, inRow].Value = RuntimeHelpers.GetObjectValue(value);
                }
                catch (Exception ex)
                {
                    ProjectData.SetProjectError(ex);
                    ProjectData.ClearProjectError();
                }
            }
        }

        public int Row
        {
            get
            {
                int RowRet;
                try
                {
                    // With no current row this throws, and the result is 0, the same as for the
                    // first row.
                    RowRet = CurrentRow.Index;
                }
                catch (Exception ex)
                {
                    ProjectData.SetProjectError(ex);
                    RowRet = 0;
                    ProjectData.ClearProjectError();
                }
                return RowRet;
            }

            set
            {
            }
        }

        public int Col
        {
            get
            {
                return 0;
            }

            set
            {
            }
        }

        public bool DeleteSelection()
        {
            return false;
        }

        public bool SaveGrid(string inFile, string inSep)
        {
            return false;
        }

        #endregion

        #region   EVENT HANDLERS

        /// <summary>
        /// A resize changes the room left for the last column, so the stretch runs again.
        /// </summary>
        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);
            HandleExtendLastColumn();
        }

        /// <summary>
        /// A new column shifts which column is last and how much width is taken.
        /// </summary>
        protected override void OnColumnAdded(DataGridViewColumnEventArgs e)
        {
            base.OnColumnAdded(e);
            HandleExtendLastColumn();
        }

        /// <summary>
        /// A width change, including the one the stretch itself makes, runs the stretch again; its
        /// guard stops the loop.
        /// </summary>
        protected override void OnColumnWidthChanged(DataGridViewColumnEventArgs e)
        {
            base.OnColumnWidthChanged(e);
            HandleExtendLastColumn();
        }

        /// <summary>
        /// The old value is stored before the blocked checks, so the Tag is overwritten even for an
        /// edit that is cancelled. A cancelled edit returns before the base call, so the
        /// CellBeginEdit event is not raised for it.
        /// </summary>
        protected override void OnCellBeginEdit(DataGridViewCellCancelEventArgs e)
        {
            // The value before the edit goes into the cell's Tag; the validator offers it as the
            // previous value.
            myOldCellVal = base[e.ColumnIndex, e.RowIndex].Value;
            base[e.ColumnIndex, e.RowIndex].Tag = RuntimeHelpers.GetObjectValue(myOldCellVal);
            int i;
            // Columns are checked before rows; the first match cancels the edit.
            if (myNonEditableCols is object)
            {
                var loopTo1 = myNonEditableCols.GetUpperBound(0);
                for (i = 1; i <= loopTo1; i++)
                {
                    if (myNonEditableCols[i] == e.ColumnIndex)
                    {
                        e.Cancel = true;
                        return;
                    }
                }
            }
            if (myNonEditableRows is object)
            {
                var loopTo2 = myNonEditableRows.GetUpperBound(0);
                for (i = 1; i <= loopTo2; i++)
                {
                    if (myNonEditableRows[i] == e.RowIndex)
                    {
                        e.Cancel = true;
                        return;
                    }
                }
            }
            base.OnCellBeginEdit(e);
        }

        /// <summary>
        /// Gives the last column whatever width the client area has left after a margin of 2, the
        /// row headers (when shown) and every other column, with a minimum of 10. For example, a
        /// client width of 300, headers of 20 and one other column of 100 leave 300 - 122 = 178.
        /// </summary>
        private void HandleExtendLastColumn()
        {
            if (myExtendLastCol & !myInternal & ColumnCount > 0)
            {
                // Setting the last width below raises OnColumnWidthChanged, which calls back here;
                // the flag makes that inner call do nothing.
                myInternal = true;
                Size gridSize;
                int Offset = 2;
                if (RowHeadersVisible)
                {
                    Offset = Offset + RowHeadersWidth;
                }
                int i;
                int loopTo = ColumnCount - 2;
                for (i = 0; i <= loopTo; i++)
                    Offset = Offset + Columns[i].Width;
                gridSize = ClientSize;
                int newLastColWidth = gridSize.Width - Offset;
                if (newLastColWidth > 10)
                {
                    Columns[ColumnCount - 1].Width = newLastColWidth;
                }
                else
                {
                    Columns[ColumnCount - 1].Width = 10;
                }
                myInternal = false;
            }
        }

        protected override void OnCellPainting(DataGridViewCellPaintingEventArgs e)
        {
        }

        /// <summary>
        /// Each limit entry for the column checks the typed text as a general number against its
        /// range. Any exception is dropped, and the edit goes ahead.
        /// </summary>
        private void ZENLELIXGridEditor_CellValidating(object sender, DataGridViewCellValidatingEventArgs e)
        {
            int col = e.ColumnIndex;
            int row = e.RowIndex;
            try
            {
                int uCol = myColLimits.GetUpperBound(0);
                int lCol;
                int loopTo;
                loopTo = uCol;
                for (lCol = 1; lCol <= loopTo; lCol++)
                {
                    if (myColLimits[lCol].ColID == col)
                    {
                        var inCell = base[col, row];
                        string errMsg = "";
                        if (!ValidateCell(ref inCell, e.FormattedValue.ToString(), DataTypes.GenNumber, myColLimits[lCol].MinVal, myColLimits[lCol].MaxVal, ref errMsg))
                        {
                            e.Cancel = true;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                ProjectData.ClearProjectError();
            }
        }

        /// <summary>
        /// A press in a column with a choice list fills the shared combo with that list, selects
        /// the entry matching the cell's text, lays the combo over the cell and shows it. A press
        /// outside any cell fails the cell lookup, and that error is dropped.
        /// </summary>
        private void ZENLELIXGridEditor_MouseDown(object sender, MouseEventArgs e)
        {
            try
            {
                myHitTest = HitTest(e.X, e.Y);
                if (myHitTest is object)
                {
                    int row = myHitTest.RowIndex;
                    int col = myHitTest.ColumnIndex;
                    int uCol = myColCombo.GetUpperBound(0);
                    int lCol;
                    int loopTo;
                    loopTo = uCol;
                    for (lCol = 1; lCol <= loopTo; lCol++)
                    {
                        if (myColCombo[lCol].ColID == col)
                        {
                            if (myCombo is null)
                            {
                                myCombo = new ComboBox();
                                myCombo.DropDownStyle = ComboBoxStyle.DropDownList;
                                Controls.Add(myCombo);
                            }
                            else
                            {
                                // Clearing the items also clears the selection, so a cell whose
                                // text matches nothing opens with no entry chosen.
                                myCombo.Items.Clear();
                            }
                            var cell = base[col, row];
                            myCombo.Items.AddRange(myColCombo[lCol].List);
                            // A null cell value is written back as an empty string before it is
                            // compared.
                            if (cell.Value is null)
                                cell.Value = "";
                            string curVal = cell.Value.ToString();
                            int j;
                            var loopTo2 = checked(myCombo.Items.Count - 1);
                            for (j = 0; j <= loopTo2; j++)
                            {
                                // The comparison ignores case, so "yes" selects the item "Yes".
                                if (Operators.CompareString(myCombo.Items[j].ToString(), curVal, true) == 0)
                                {
                                    myCombo.SelectedIndex = j;
                                    break;
                                }
                            }
                            // The rectangle is in the grid's own coordinates, which suits a
                            // control added to the grid's Controls.
                            var cellRect = GetCellDisplayRectangle(col, row, false);
                            myCombo.Location = new Point(cellRect.X, cellRect.Y);
                            myCombo.Size = new Size(cellRect.Width, cellRect.Height);
                            myCombo.BringToFront();
                            myOldCell = cell;
                            myCombo.Show();
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                ProjectData.ClearProjectError();
            }
        }

        /// <summary>
        /// Hiding comes first, so the combo hides even when no entry is selected; in that case
        /// reading index -1 throws, the error is dropped and the cell keeps its value.
        /// </summary>
        private void myCombo_DropDownClosed(object sender, EventArgs e)
        {
            try
            {
                myCombo.Hide();
                string Item = myCombo.Items[myCombo.SelectedIndex].ToString();
                myOldCell.Value = Item;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                ProjectData.ClearProjectError();
            }
        }

        /// <summary>
        /// Leaving the combo hides it without writing anything to the cell.
        /// </summary>
        private void myCombo_LostFocus(object sender, EventArgs e)
        {
            myCombo.Hide();
        }

        #endregion

        #region  DATA VALIDATION

        /// <summary>
        /// Builds the message and passes it to the dialog step; the result is true for every input.
        /// </summary>
        private bool ValidateCell(ref DataGridViewCell inCell, string inVal, DataTypes inDataType, double inMinVal, double inMaxVal, ref string outErrMsg)
        {
            string msg = GetValidationMessage(inVal, inDataType, inMinVal, inMaxVal);
            ActivateValidattionDialog(inCell, inVal, msg);
            return true;
        }

        /// <summary>
        /// An empty result means the text passes. Empty text fails first for every type. Text
        /// parsing uses the current culture, and the true/false and yes/no checks ignore case.
        /// </summary>
        private static string GetValidationMessage(string inVal, DataTypes inDataType, double inMinVal, double inMaxVal)
        {
            string Msg = "";
            if (inVal.Length == 0)
            {
                Msg = "Some value must be sepecified.";
                return Msg;
            }

            switch (inDataType)
            {
                case DataTypes.GenString:
                    {

                        // No validation
                        break;
                    }

                case DataTypes.IntNumber:
                    {
                        try
                        {
                            // Decimal text such as "3.5", or a number beyond the int range, fails
                            // the parse and gets the integer message. With limits 1 and 10, "12"
                            // gets the range message.
                            double Val2 = int.Parse(inVal);
                            if (Val2 < inMinVal | Val2 > inMaxVal)
                            {
                                Msg = "Value should be between '" + inMinVal.ToString() + "' and '" + inMaxVal.ToString() + "'";
                            }
                        }
                        catch (Exception ex)
                        {
                            ProjectData.SetProjectError(ex);
                            Msg = "An integer value is required.";
                            ProjectData.ClearProjectError();
                        }

                        break;
                    }

                case DataTypes.TrueFalse:
                    {
                        if (Operators.CompareString(inVal, "True", true) != 0 & Operators.CompareString(inVal, "False", true) != 0)
                        {
                            Msg = "Value should be either 'True' or 'False'";
                        }

                        break;
                    }

                case DataTypes.YesNo:
                    {
                        if (Operators.CompareString(inVal, "Yes", true) != 0 & Operators.CompareString(inVal, "No", true) != 0)
                        {
                            Msg = "Value should be either 'Yes' or 'No'";
                        }

                        break;
                    }

                // The grid itself passes GenNumber, which lands in this branch, as do any other
                // types not listed above.
                default:
                    {
                        // Double
                        try
                        {
                            // double.Parse rejects non-numeric text, such as "abc" or "12abc",
                            // which falls to the numerical error message.
                            double Val2 = double.Parse(inVal);
                            if (Val2 < inMinVal | Val2 > inMaxVal)
                            {
                                Msg = "Value should be between '" + inMinVal.ToString() + "' and '" + inMaxVal.ToString() + "'";
                            }
                        }
                        catch (Exception ex)
                        {
                            ProjectData.SetProjectError(ex);
                            Msg = "A numerical value is required.";
                            ProjectData.ClearProjectError();
                        }

                        break;
                    }
            }
            return Msg;
        }

        /// <summary>
        /// The cell's Tag keeps "first|latest". Valid text with a two-part Tag keeps the first part
        /// and swaps in the new text: "5|7" with 9 becomes "5|9". Any other non-empty Tag, or a
        /// null one, becomes "text|text"; an empty Tag is left alone. Failing text sends the cell,
        /// the message and both parts to one lazily made cDataValidator. The result is false for
        /// every input.
        /// </summary>
        private bool ActivateValidattionDialog(DataGridViewCell inCell, string inVal, string inMsg)
        {
            if (Operators.CompareString(inMsg, "", true) == 0)
            {
                if (inCell.Tag is null)
                {
                    inCell.Tag = inVal + "|" + inVal;
                }
                else
                {
                    string tagText = inCell.Tag.ToString();
                    if (Operators.CompareString(tagText, "", true) != 0)
                    {
                        // A Tag with no pipe, such as the value stored at edit start, is
                        // reset to "current|current".
                        string[] tagParts = tagText.Split("|".ToCharArray());
                        if (tagParts.GetUpperBound(0) == 1)
                        {
                            inCell.Tag = tagParts[0] + "|" + inVal;
                        }
                        else
                        {
                            inCell.Tag = inVal + "|" + inVal;
                        }
                    }
                }
            }
            else
            {
                if (inCell.Tag is null)
                {
                    inCell.Tag = inVal + "|" + inVal;
                }
                if (myDataValidator is null)
                {
                    myDataValidator = new cDataValidator();
                }
                try
                {
                    // Both start as null, so a Tag with an empty text or more than one pipe passes
                    // two nulls.
                    object firstVal, latestVal;
                    latestVal = null;
                    firstVal = null;
                    string tagText = inCell.Tag.ToString();
                    if (Operators.CompareString(tagText, "", true) != 0)
                    {
                        string[] tagParts = tagText.Split("|".ToCharArray());
                        if (tagParts.GetUpperBound(0) == 1)
                        {
                            // Both parts present: the first value and the latest value.
                            firstVal = tagParts[0];
                            latestVal = tagParts[1];
                        }
                        else if (tagParts.GetUpperBound(0) == 0)
                        {
                            latestVal = tagParts[0];
                        }
                    }
                    // The latest value is offered as the previous value, the first value as the default.
                    myDataValidator.InitializeDisplay(inCell, inMsg, RuntimeHelpers.GetObjectValue(latestVal), RuntimeHelpers.GetObjectValue(firstVal), null);
                }
                catch (Exception ex)
                {
                    ProjectData.SetProjectError(ex);
                    ProjectData.ClearProjectError();
                }
            }
            return false;
        }
        #endregion
    }
}
