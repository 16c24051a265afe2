#Region "Imports directives"
Imports System
#End Region

Namespace PDFFonts.TTF

#Region "PostScript table"
    ''' <summary>
    ''' PostScript table reference in TrueTypeFont OffsetTable
    ''' </summary>
    Friend Structure PostScriptTable
        ''' <summary>
        ''' <pre>
        ''' Type 1 fixed
        ''' The italic angle in counter-clockwise degrees from the vertical. Zero for upright text, negative for text that leans to the right (forward).
        ''' </pre>
        ''' </summary>
        Public ItalicAngle As Double
        ''' <summary>
        ''' <pre>
        ''' Type FWord
        ''' This is the suggested distance of the top of the underline from the baseline (negative values indicate below baseline). The PostScript definition of this field must be the negative of the value in the underline position DICT entry. It's usually negative.
        ''' </pre>
        ''' </summary>
        Public UnderlinePosition As Integer
        ''' <summary>
        ''' <pre>
        ''' Type FWord
        ''' Suggested values for the underline thickness. Font designer must select settings that work regardless of character angle and display size.
        ''' </pre>
        ''' </summary>
        Public UnderlineThickness As Integer
        ''' <summary>
        ''' Set to 0 if the font is proportionally spaced, non-zero if the font is not proportionally spaced (i.e. monospaced).
        ''' </summary>
        Public IsFixedPitch As Boolean
    End Structure
#End Region

End Namespace
