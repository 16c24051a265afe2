/*
 * Holds two shared, writable DPI scale factors for X and Y, each starting at 1.0.
 */
using Microsoft.VisualBasic;
using System.Windows.Forms;

namespace CalvoNex
{
    public class cAppGR
    {
        public static double CurrDpiScaleX = 1.0;
        public static double CurrDpiScaleY = 1.0;

        #region   GENERIC FUNCTIONS

        #endregion
    }
}
