/*
 * Shows a small modal popup beside a DataGridView cell with a red message and keyboard or click
 * shortcuts: put a previous value, a first value or a list item into the cell, or close and keep
 * what is there. The constructor builds one fixed tool window and its hidden labels and combo box
 * once. InitializeDisplay stores the cell and both values in fields, then fills, lays out and
 * shows only the lines whose inputs were supplied. Key, click and drop-down handlers close the
 * form and pass the chosen value to UseValue. UseValue writes it to the stored cell at once or,
 * during an edit, when that edit ends.
 */
using System.Windows.Forms;
using System.Drawing;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Runtime.CompilerServices;

namespace CalvoNex
{
    [OptionText]
    public class cDataValidator
    {
        private Form _myForm;
        /// <summary>
        /// Setting the form moves the Paint and KeyUp handlers from the old form to the new one;
        /// removing with a freshly built delegate still works because delegates to the same method
        /// on the same instance compare equal.
        /// </summary>
        private Form myForm
        {
            get { return _myForm; }
            // Synchronized locks on this instance, so two threads cannot interleave the detach and
            // attach steps of this setter.
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                System.Windows.Forms.PaintEventHandler __myForm_Paint = new System.Windows.Forms.PaintEventHandler(myForm_Paint);
                System.Windows.Forms.KeyEventHandler __myForm_KeyUp = new System.Windows.Forms.KeyEventHandler(myForm_KeyUp);
                if (this._myForm != null)
                {
                    _myForm.Paint -= __myForm_Paint;
                    _myForm.KeyUp -= __myForm_KeyUp;
                }

                this._myForm = value;
                if (this._myForm != null)
                {
                    _myForm.Paint += __myForm_Paint;
                    _myForm.KeyUp += __myForm_KeyUp;
                }
            }
        }
        private Label _myLblMessage;
        private Label myLblMessage
        {
            get { return _myLblMessage; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                this._myLblMessage = value;
            }
        }
        private Label _myLblDefault;
        /// <summary>
        /// Clicking this label applies the first value, wired with the same detach-then-attach
        /// pattern as myForm.
        /// </summary>
        private Label myLblDefault
        {
            get { return _myLblDefault; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                System.EventHandler __myLblDefault_Click = new System.EventHandler(myUseDefault_Click);
                if (this._myLblDefault != null)
                {
                    _myLblDefault.Click -= __myLblDefault_Click;
                }

                this._myLblDefault = value;
                if (this._myLblDefault != null)
                {
                    _myLblDefault.Click += __myLblDefault_Click;
                }
            }
        }
        private Label _myLblPrevious;
        /// <summary>
        /// Clicking this label applies the previous value.
        /// </summary>
        private Label myLblPrevious
        {
            get { return _myLblPrevious; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                System.EventHandler __myLblPrevious_Click = new System.EventHandler(myUsePrevious_Click);
                if (this._myLblPrevious != null)
                {
                    _myLblPrevious.Click -= __myLblPrevious_Click;
                }

                this._myLblPrevious = value;
                if (this._myLblPrevious != null)
                {
                    _myLblPrevious.Click += __myLblPrevious_Click;
                }
            }
        }
        private Label _myLblCancel;
        /// <summary>
        /// Clicking this label only closes the popup.
        /// </summary>
        private Label myLblCancel
        {
            get { return _myLblCancel; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                System.EventHandler __myLblCancel_Click = new System.EventHandler(myCancel_Click);
                if (this._myLblCancel != null)
                {
                    _myLblCancel.Click -= __myLblCancel_Click;
                }

                this._myLblCancel = value;
                if (this._myLblCancel != null)
                {
                    _myLblCancel.Click += __myLblCancel_Click;
                }
            }
        }
        private Label _myLblList;
        private Label myLblList
        {
            get { return _myLblList; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                this._myLblList = value;
            }
        }
        private ComboBox _myCmbList;
        /// <summary>
        /// Unlike the labels, the combo box gets its DropDownClosed handler once in the constructor
        /// rather than in this setter.
        /// </summary>
        private ComboBox myCmbList
        {
            get { return _myCmbList; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                this._myCmbList = value;
            }
        }
        /// <summary>
        /// State for the current popup, set by InitializeDisplay and read back through UseValue by
        /// every handler.
        /// </summary>
        private object myPrevVal;
        private object myDefVal;
        private DataGridViewCell myGridCell;
        /// <summary>
        /// Builds every control once, all hidden and with fixed colours; InitializeDisplay only
        /// sets text, position and visibility on these same instances, so one validator can be
        /// shown again and again.
        /// </summary>
        public cDataValidator()
        {
            int FormW = 200;

            myLblMessage = new Label();
            {
                var withBlock = myLblMessage;
                withBlock.BackColor = Color.LightYellow;
                withBlock.ForeColor = Color.Black;
                withBlock.AutoSize = false;
                withBlock.Visible = false;
            }

            myLblDefault = new Label();
            {
                var withBlock = myLblDefault;
                withBlock.BackColor = Color.LightYellow;
                withBlock.ForeColor = Color.Blue;
                withBlock.AutoSize = false;
                withBlock.Visible = false;
            }

            myLblPrevious = new Label();
            {
                var withBlock = myLblPrevious;
                withBlock.BackColor = Color.LightYellow;
                withBlock.ForeColor = Color.Blue;
                withBlock.AutoSize = false;
                withBlock.Visible = false;
            }

            myLblList = new Label();
            {
                var withBlock = myLblList;
                withBlock.BackColor = Color.LightYellow;
                withBlock.ForeColor = Color.Blue;
                withBlock.AutoSize = false;
                withBlock.Visible = false;
            }

            myCmbList = new ComboBox();
            {
                var withBlock = myCmbList;
                withBlock.Visible = false;
                withBlock.DropDownClosed += myCmbList_DropDownClosed;
            }

            myLblCancel = new Label();
            {
                var withBlock = myLblCancel;
                withBlock.BackColor = Color.LightYellow;
                withBlock.ForeColor = Color.Blue;
                withBlock.AutoSize = false;
                withBlock.Visible = false;
            }

            myForm = new Form();
            {
                var withBlock = myForm;
                withBlock.BackColor = Color.LightYellow;
                withBlock.Width = FormW;
                withBlock.Height = 100;
                withBlock.FormBorderStyle = FormBorderStyle.FixedToolWindow;
                withBlock.SizeGripStyle = SizeGripStyle.Hide;
                withBlock.ControlBox = false;
                // KeyPreview lets myForm_KeyUp see keys even while the combo box has focus, so the
                // shortcuts work anywhere in the popup.
                withBlock.KeyPreview = true;
                // Manual start position is what lets the Top and Left set in InitializeDisplay
                // take effect.
                withBlock.StartPosition = FormStartPosition.Manual;
                // Layout is suspended while the six controls are added and resumed once
                // afterwards.
                withBlock.SuspendLayout();
                withBlock.Controls.Add(myLblMessage);
                withBlock.Controls.Add(myLblDefault);
                withBlock.Controls.Add(myLblPrevious);
                withBlock.Controls.Add(myCmbList);
                withBlock.Controls.Add(myLblList);
                withBlock.Controls.Add(myLblCancel);
                withBlock.ResumeLayout();
            }
        }

        /// <summary>
        /// Lays out the visible lines top to bottom with lnItemTop as a running cursor, sizes the
        /// form to fit, places it beside the cell and then blocks in ShowDialog until a handler
        /// closes it.
        /// </summary>
        public void InitializeDisplay(DataGridViewCell inCell, string inMsg, object inPrevVal, object inDefVal, object[] inList)
        {
            // Sizes are multiplied by scale factors read from cAppGR; at scale 1 they give a 4 px
            // margin, 3 px gap, 6 px indent, 200 px width and 18 px line height.
            int lnTopMargin = (int)Math.Round(4 * cAppGR.CurrDpiScaleY);
            int lnGap = (int)Math.Round(3 * cAppGR.CurrDpiScaleY);
            var lnPLeft = (int)Math.Round(6 * cAppGR.CurrDpiScaleX);
            var lnFormW = (int)Math.Round(200 * cAppGR.CurrDpiScaleX);

            int lnItemTop = lnTopMargin;
            int lnLabelH = (int)Math.Round(18 * cAppGR.CurrDpiScaleY);
            Font lmyFont = new Font("Arial", 8f);

            myGridCell = inCell;
            myPrevVal = inPrevVal;
            myDefVal = inDefVal;

            Label lblMsg = myLblMessage;
            lblMsg.Text = inMsg;
            lblMsg.ForeColor = System.Drawing.Color.Red;
            lblMsg.Left = lnPLeft;
            lblMsg.Top = lnItemTop;
            lblMsg.Width = lnFormW - lnPLeft;
            lblMsg.Height = (int)Math.Round(32 * cAppGR.CurrDpiScaleX);
            // The message takes two gaps below it, so at scale 1 the cursor goes from 4 to 4 + 32
            // + 6 = 42.
            lnItemTop += lblMsg.Height + lnGap * 2;
            lblMsg.Visible = true;
            lblMsg = null;

            // The previous-value line appears whenever a previous value is given; at scale 1 it
            // sits at 42 and moves the cursor to 63.
            if (inPrevVal != null)
            {
                Label lblPrevious = myLblPrevious;
                lblPrevious.Font = lmyFont;
                lblPrevious.Text = "P - Use Previous value (" + inPrevVal + ")";
                lblPrevious.Left = lnPLeft;
                lblPrevious.Top = lnItemTop;
                lblPrevious.Width = lnFormW - lnPLeft;
                lblPrevious.Height = lnLabelH;
                lnItemTop += lblPrevious.Height + lnGap;
                lblPrevious.Visible = true;
                lblPrevious = null;
            }

            // The first-value line needs both values and appears only when their text differs
            // ignoring case: first "10" with previous "10" hides it, and with no previous value it
            // is never shown.
            if ((inDefVal != null) && (inPrevVal != null) && (string.Compare(inDefVal.ToString(), inPrevVal.ToString(), true) != 0))
            {
                Label lblDefault = myLblDefault;
                lblDefault.Font = lmyFont;
                lblDefault.Text = "F - Use First value (" + inDefVal + ")";
                lblDefault.Left = lnPLeft;
                lblDefault.Top = lnItemTop;
                lblDefault.Width = lnFormW - lnPLeft;
                lblDefault.Height = lnLabelH;
                lnItemTop += lblDefault.Height + lnGap;
                lblDefault.Visible = true;
                lblDefault = null;
            }


            // GetUpperBound(0) > 0 means at least two items, so a one-item list adds no list line.
            if ((inList != null) && (inList.GetUpperBound(0) > 0))
            {
                Label lblList = myLblList;
                lblList.Font = lmyFont;
                lblList.Text = "L - List";
                lblList.Left = lnPLeft;
                lblList.Top = lnItemTop + 1;
                lblList.Width = 100;
                lblList.Height = lnLabelH;
                lblList.Visible = true;
                lblList = null;

                ComboBox lstList = myCmbList;
                lstList.Items.Clear();
                lstList.Items.AddRange(inList);
                lstList.SelectedIndex = 0;
                lstList.Left = lnPLeft + 100;
                lstList.Top = lnItemTop;
                lstList.Width = lnFormW - lstList.Left - 5;
                lstList.Height = 22;
                lstList.Visible = true;
                // The cursor advances by the height the combo box reports after Height is set,
                // plus one gap.
                lnItemTop += lstList.Height + lnGap;
                lstList = null;
            }

            Label lblCancel = myLblCancel;
            lblCancel.Font = lmyFont;
            lblCancel.Text = "Esc - Close (Keep current value)";
            lblCancel.Left = lnPLeft;
            lblCancel.Top = lnItemTop;
            lblCancel.Width = lnFormW - lnPLeft;
            lblCancel.Height = lnLabelH;
            // After this line lnItemTop is the content height; with previous and differing first
            // values and no list at scale 1 it is 84 + 18 + 3 = 105.
            lnItemTop += lblCancel.Height + lnGap;
            lblCancel.Visible = true;
            lblCancel = null;


            // The cell's unclipped rectangle in grid coordinates is turned into screen coordinates
            // so the manually placed popup can sit 6 px right of the cell.
            Rectangle lnmyRect = inCell.DataGridView.GetCellDisplayRectangle(inCell.ColumnIndex, inCell.RowIndex, false);
            Point lnmyPos = lnmyRect.Location;
            lnmyPos = inCell.DataGridView.PointToScreen(lnmyPos);
            lnmyPos.X = lnmyPos.X + lnmyRect.Width + 6;
            // Moving up by half the content height centres the popup on the cell's top edge; for
            // 105, Math.Round(52.5) rounds to even and gives 52.
            lnmyPos.Y = lnmyPos.Y - (int)Math.Round(lnItemTop / 2.0);

            Form lmyForm = myForm;
            // The extra 6 px leaves room below the last line.
            lmyForm.Height = lnItemTop + 6;
            lmyForm.Width = lnFormW;
            lmyForm.Top = lnmyPos.Y;
            lmyForm.Left = lnmyPos.X;
            // ShowDialog blocks until a handler calls Close; a modal form closed this way is
            // hidden rather than disposed, which lets the next call show it again.
            lmyForm.ShowDialog();
            lmyForm = null;
        }

        /// <summary>
        /// Escape, P and F all close the form; P and F then put the previous or first value in the
        /// cell, Escape keeps the cell's current entry.
        /// </summary>
        private void myForm_KeyUp(object sender, System.Windows.Forms.KeyEventArgs e)
        {
            switch (e.KeyCode)
            {
                case Keys.Escape:
                    {
                        myForm.Close();
                        break;
                    }
                case Keys.P:
                    {
                        myForm.Close();
                        try
                        {
                            UseValue(myPrevVal);
                        }
                        catch (Exception)
                        {
                        }

                        break;
                    }
                case Keys.F:
                // D is handled the same as F and also applies the first value.
                case Keys.D:
                    {
                        myForm.Close();
                        try
                        {
                            UseValue(myDefVal);
                        }
                        catch (Exception)
                        {
                        }

                        break;
                    }
            }
        }

        /// <summary>
        /// Draws a dark gray rule 2 px under the message label, from x 3 to the form width less 6,
        /// separating the message from the shortcut lines.
        /// </summary>
        private void myForm_Paint(object sender, System.Windows.Forms.PaintEventArgs e)
        {
            var lnLeft = 3;
            var lnWidth = myForm.Width - 6;
            var lnLblbot = myLblMessage.Top + myLblMessage.Height + 2;

            e.Graphics.DrawLine(Pens.DarkGray, lnLeft, lnLblbot, lnWidth, lnLblbot);
        }

        private void myUseDefault_Click(object sender, System.EventArgs e)
        {
            myForm.Close();
            try
            {
                UseValue(myDefVal);
            }
            catch (Exception)
            {
            }
        }

        private void myUsePrevious_Click(object sender, System.EventArgs e)
        {
            myForm.Close();
            try
            {
                UseValue(myPrevVal);
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// The popup is shown while the grid validates the typed entry, which the grid then commits
        /// to the cell, so in edit mode the chosen value is written when that edit ends. A value
        /// that was not given (its line not offered) leaves the cell as it is.
        /// </summary>
        private void UseValue(object inVal)
        {
            // P and F are handled whether or not their line is visible, so pressing P with no
            // previous value ends here.
            if (inVal == null)
                return;
            DataGridViewCell lCell = myGridCell;
            // Outside edit mode the value is written straight away.
            if (!lCell.IsInEditMode)
            {
                lCell.Value = inVal;
                return;
            }
            // The handler is declared before it is assigned so the lambda can remove itself, which
            // makes it run for the next CellEndEdit only.
            DataGridViewCellEventHandler lEndEdit = null;
            lEndEdit = (s, e) =>
            {
                lCell.DataGridView.CellEndEdit -= lEndEdit;
                lCell.Value = inVal;
            };
            lCell.DataGridView.CellEndEdit += lEndEdit;
        }

        /// <summary>
        /// Closing the list puts the item it shows in the cell, as the grid's own list does.
        /// </summary>
        private void myCmbList_DropDownClosed(object sender, System.EventArgs e)
        {
            // Because InitializeDisplay selects the first item, opening and closing the list
            // without a pick still writes that first item.
            myForm.Close();
            UseValue(myCmbList.SelectedItem);
        }

        /// <summary>
        /// Clicking the Esc line closes without touching the cell, matching the Escape key.
        /// </summary>
        private void myCancel_Click(object sender, System.EventArgs e)
        {
            myForm.Close();
        }
    }
}
