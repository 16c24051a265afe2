/*
 * Draws each list entry itself once an ImageList is assigned: the entry's text after a gap as wide
 * as the images, and beside it the image whose index matches the entry. Assigning a list switches
 * the control to variable owner draw, so the MeasureItem handler sizes entries from the image size
 * and the DrawItem handler paints them. Without a list, entries are drawn as text near the left
 * edge.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using System.ComponentModel;
using System.Drawing;

namespace CalvoNex
{
    public class ZENLELIXComboBox : ComboBox
    {
        private IContainer components;
        private ImageList myIML;
        private bool myShowImages;
        
        /// <summary>
        /// Adding the control to the container lets the container dispose it along with its other
        /// components.
        /// </summary>
        public ZENLELIXComboBox(IContainer Container)
            : this()
        {
            //Required for Windows.Forms Class Composition Designer support
            Container.Add(this);
        }

        public ZENLELIXComboBox()
            : base()
        {
            // The handlers are wired here because the container constructor chains to this one, so
            // both constructors get them.
            MeasureItem += ZENLELIXComboBox_MeasureItem;
            DrawItem += ZENLELIXComboBox_DrawItem;
            myShowImages = true;
            //This call is required by the Component Designer.
            InitializeComponent();
        }

        //Component overrides dispose to clean up the component list.
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        //NOTE: The following procedure is required by the Component Designer
        //It can be modified using the Component Designer.  
        //Do not modify it using the code editor.
        private void InitializeComponent()
        {
            components = new Container();
        }

        #region  Public Interface

        public ImageList ImageList
        {
            get
            {
                return myIML;
            }
            set
            {
                // A null value is ignored, which keeps the previous list, draw mode and item
                // height.
                if (value != null)
                {
                    myIML = value;
                    DrawMode = DrawMode.OwnerDrawVariable;
                    // For example, 16 by 16 images give an ItemHeight of 18.
                    ItemHeight = myIML.ImageSize.Height + 2;
                }
            }
        }

        #endregion

        #region Event Handlers

        private void ZENLELIXComboBox_DrawItem(object sender, DrawItemEventArgs e)
        {
            e.DrawBackground();
            // An index of -1 means there is no entry to paint, so only the background is drawn.
            if (e.Index != -1 & myIML != null)
            {
                Font currfont = e.Font;
                string txt = this.Items[e.Index].ToString();
                int textTop = e.Bounds.Top;
                // Text starts at the image width plus 3, for example x = 19 with 16-pixel images;
                // the image goes at the left of the bounds.
                int textLeft = myIML.ImageSize.Width + 3;
                e.Graphics.DrawString(txt, currfont, Brushes.Black, textLeft, textTop);
                // Entries past the end of the image list get text only: with 5 entries and 3
                // images, entries 3 and 4 have no image.
                if (e.Index <= (myIML.Images.Count - 1))
                {
                    e.Graphics.DrawImage(myIML.Images[e.Index], e.Bounds.Left, e.Bounds.Top);
                }
            }
            else if (e.Index != -1)
            {
                Font currfont = e.Font;
                string txt = this.Items[e.Index].ToString();
                int textTop = e.Bounds.Top;
                int textLeft = 1;
                e.Graphics.DrawString(txt, currfont, Brushes.Black, textLeft, textTop);
            }
        }

        private void ZENLELIXComboBox_MeasureItem(object sender, MeasureItemEventArgs e)
        {
            if (myIML != null)
            {
                // Under variable owner draw each entry's height comes from here: the image height
                // plus one, 17 for 16-pixel images.
                e.ItemHeight = myIML.ImageSize.Height + 1;
                e.ItemWidth = myIML.ImageSize.Width;
            }
        }

        #endregion
    }
}
