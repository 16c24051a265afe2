/*
 * Declares two enumerations with explicit integer values: the display modes a grid editor can
 * take, and the kinds of value a field holds, grouped by blank lines into general, yes/no,
 * engineering quantity, BOQ, and drawing members.
 */
using System.Windows.Forms;

namespace CalvoNex
{
    public enum ZENLELIXGridEditorStyles
    {
        Normal = 0,
        PropertyGridSimple = 1,
        PropertyGridHiararichal = 2,
        TableDisplay = 3,
        TableEditable = 4,
        TableEditableFixedRows = 5
    }



    /// <summary>
    /// Values run from 0 to 27 with no gaps, and the blank lines only group members.
    /// </summary>
    public enum DataTypes
    {
        GenNumber = 0,
        GenString = 1,
        IntNumber = 2,
        Percentage = 3,

        YesNo = 4,
        TrueFalse = 5,

        XSSize = 6,

        Length = 7,
        Area = 8,
        Force = 9,
        Stress = 10,
        Moment = 11,
        RebarDia = 12,
        RebarArea = 13,
        RebarAreaPerL = 14,
        RebarSpacing = 15,
        Angle = 16,
        Density = 17,

        BOQLength = 18,
        BOQWeight = 19,
        BOQWPerL = 20,
        BOQArea = 21,
        BOQVol = 22,
        BOQWPerV = 23,

        Rotation = 24,
        Temperature = 25,

        DrawingScale = 26,
        MouseCord = 27
    }
}
