/*
 * Checks that a ZENLELIXComboBox given an ImageList switches to variable owner drawing, paints
 * each item with the image at the item's index followed by its text, and fills the background with
 * the highlight colour when the item is selected. The protected OnMeasureItem and OnDrawItem
 * handlers are reached through reflection and paint onto an offscreen bitmap. The test then reads
 * single pixels of that bitmap to find out what was drawn.
 */
using System;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;
using CalvoNex;
using Xunit;

namespace CalvoNex.Tests
{
    public class ComboBoxTests : IDisposable
    {
        /// <summary>
        /// xUnit builds a new instance for each test, so each test gets its own form, and Dispose
        /// frees it along with the combo added to it.
        /// </summary>
        readonly Form form = new Form();

        public void Dispose() => form.Dispose();

        [Fact]
        public void ZENLELIXComboBox_DrawsEachItemWithItsImage()
        {
            var images = new ImageList { ImageSize = new Size(16, 16) };
            // Two solid images, red then lime, let a pixel probe tell which one was drawn; the
            // third item has no image at its index.
            foreach (var colour in new[] { Color.Red, Color.Lime })
            {
                var bmp = new Bitmap(16, 16);
                using (var g = Graphics.FromImage(bmp)) g.Clear(colour);
                images.Images.Add(bmp);
            }
            var combo = new ZENLELIXComboBox { DropDownStyle = ComboBoxStyle.DropDownList };
            form.Controls.Add(combo);
            combo.Items.AddRange(new object[] { "Beam", "Column", "Wall" });
            combo.ImageList = images;
            // Showing the form and pumping messages creates the handle, so the settings are in
            // force before the handlers are called.
            form.Show();
            Application.DoEvents();

            Assert.Equal(DrawMode.OwnerDrawVariable, combo.DrawMode);
            Assert.Equal(18, combo.ItemHeight);
            // Index 0 is measured with a starting height of 5, and the handler replaces that with
            // 17, one less than the ItemHeight asserted above.
            var measure = new MeasureItemEventArgs(form.CreateGraphics(), 0, 5);
            Invoke(combo, "OnMeasureItem", measure);
            Assert.Equal(17, measure.ItemHeight);

            // Three rows of 18 pixels fill the 54-pixel height: row 0 is y 0–17, row 1 is 18–35,
            // row 2 is 36–53.
            var canvas = new Bitmap(120, 54);
            using (var g = Graphics.FromImage(canvas))
            {
                g.Clear(Color.White);
                for (int i = 0; i < 3; i++)
                    Invoke(combo, "OnDrawItem", new DrawItemEventArgs(g, combo.Font, new Rectangle(0, i * 18, 120, 18), i, DrawItemState.None, Color.Black, Color.White));
            }
            // The probe at (8, 8) lies inside the 16x16 image of row 0; (8, 26) is the same spot
            // in row 1. In row 2, (8, 44) stays white because there is no third image.
            Assert.Equal(Color.Red.ToArgb(), canvas.GetPixel(8, 8).ToArgb());
            Assert.Equal(Color.Lime.ToArgb(), canvas.GetPixel(8, 26).ToArgb());
            Assert.Equal(Color.White.ToArgb(), canvas.GetPixel(8, 44).ToArgb());
            // The text check starts at x 19, right of the 16-pixel image, so only text counts as
            // ink.
            for (int row = 0; row < 3; row++)
                Assert.True(HasInk(canvas, 19, row * 18), "text of item " + row);

            // The picked entry shows on the highlight colour.
            using (var g = Graphics.FromImage(canvas))
                Invoke(combo, "OnDrawItem", new DrawItemEventArgs(g, combo.Font, new Rectangle(0, 36, 120, 18), 2, DrawItemState.Selected));
            // The probe at x 100 lies past the short text, so it shows the background fill of the
            // selected row.
            Assert.Equal(SystemColors.Highlight.ToArgb(), canvas.GetPixel(100, 44).ToArgb());
            Assert.True(HasInk(canvas, 19, 36), "text of the picked item");
        }

        /// <summary>
        /// The lookup is on ComboBox, but invoking the virtual method runs the derived control's
        /// override.
        /// </summary>
        static void Invoke(Control target, string name, object args)
        {
            typeof(ComboBox).GetMethod(name, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(target, new[] { args });
        }

        /// <summary>
        /// Looks for any pixel darker than half brightness in an 18-pixel band, from left to the
        /// right edge of the canvas.
        /// </summary>
        static bool HasInk(Bitmap canvas, int left, int top)
        {
            for (int x = left; x < canvas.Width; x++)
                for (int y = top; y < top + 18; y++)
                    if (canvas.GetPixel(x, y).GetBrightness() < 0.5f) return true;
            return false;
        }
    }
}
