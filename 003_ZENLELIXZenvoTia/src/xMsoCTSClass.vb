' Supplies the colours a renderer reads for tool strips and menus. Three abstract tables fix which
' colours can be asked for, and one concrete common table returns constant values. Two concrete
' tables return stored colours that start from fixed hex values. When their constructor is told
' to, these two recompute their main colours from one base colour: they convert it to hue,
' saturation and brightness on a 0–255 scale and hand variants of those to xColor.FromHSB.
Option Explicit On

Imports System.ComponentModel
Imports System.Drawing.Drawing2D

Public MustInherit Class Vs2010CommonColorTable
    Public MustOverride ReadOnly Property TextColor() As Color
    Public MustOverride ReadOnly Property SelectedBorder() As Color
    Public MustOverride ReadOnly Property SelectedGradientTop() As Color
    Public MustOverride ReadOnly Property SelectedGradientMiddle() As Color
    Public MustOverride ReadOnly Property SelectedGradientBottom() As Color
    Public MustOverride ReadOnly Property PressedBackground() As Color
    Public MustOverride ReadOnly Property CheckedBackground() As Color
    Public MustOverride ReadOnly Property CheckedSelectedBackground() As Color
    Public MustOverride ReadOnly Property DropdownBorder() As Color
    Public MustOverride ReadOnly Property Arrow() As Color
End Class

''' <summary>
''' Tool strip colours; the item-state colours (selected, pressed, checked, text, arrow) come from
''' CommonColorTable rather than from this table.
''' </summary>
Public MustInherit Class Vs2010ToolStripColorTable
    Public MustOverride ReadOnly Property CommonColorTable() As Vs2010CommonColorTable
    Public MustOverride ReadOnly Property Background() As Color
    Public MustOverride ReadOnly Property Border() As Color
    Public MustOverride ReadOnly Property ParentBackground() As Color
    Public MustOverride ReadOnly Property Grip() As Color
    Public MustOverride ReadOnly Property Separator() As Color
    Public MustOverride ReadOnly Property OverflowBackground() As Color
End Class

''' <summary>
''' Menu colours. Implementations supply their own common colour set.
''' </summary>
Public MustInherit Class Vs2010MenuStripColorTable
    Public MustOverride ReadOnly Property CommonColorTable() As Vs2010CommonColorTable
    Public MustOverride ReadOnly Property BottomBorder() As Color
    Public MustOverride ReadOnly Property BackgroundGradientBottom() As Color
    Public MustOverride ReadOnly Property BackgroundGradientTop() As Color
    Public MustOverride ReadOnly Property DropdownGradientBottom() As Color
    Public MustOverride ReadOnly Property DropdownGradientTop() As Color
    Public MustOverride ReadOnly Property DroppedDownItemBackground() As Color
    Public MustOverride ReadOnly Property ImageMargin() As Color
    Public MustOverride ReadOnly Property Separator() As Color
End Class

''' <summary>
''' Every property builds a new opaque Color on each read from constant channel values, so nothing
''' about this table can change after construction.
''' </summary>
Public Class Vs2010DefaultCommonColorTable
    Inherits Vs2010CommonColorTable
    Public Overrides ReadOnly Property CheckedBackground() As Color
        Get
            Return Color.FromArgb(255, 239, 187)
        End Get
    End Property
    Public Overrides ReadOnly Property CheckedSelectedBackground() As Color
        Get
            Return Color.FromArgb(255, 252, 244)
        End Get
    End Property
    Public Overrides ReadOnly Property PressedBackground() As Color
        Get
            Return Color.FromArgb(255, 232, 166)
        End Get
    End Property
    Public Overrides ReadOnly Property SelectedBorder() As Color
        Get
            Return Color.FromArgb(229, 195, 101)
        End Get
    End Property
    Public Overrides ReadOnly Property SelectedGradientBottom() As Color
        Get
            Return Color.FromArgb(255, 236, 181)
        End Get
    End Property
    Public Overrides ReadOnly Property SelectedGradientMiddle() As Color
        Get
            Return Color.FromArgb(255, 244, 208)
        End Get
    End Property
    Public Overrides ReadOnly Property SelectedGradientTop() As Color
        Get
            Return Color.FromArgb(255, 252, 242)
        End Get
    End Property
    Public Overrides ReadOnly Property TextColor() As Color
        Get
            Return Color.FromArgb(59, 41, 62)
        End Get
    End Property
    Public Overrides ReadOnly Property DropdownBorder() As Color
        Get
            Return Color.FromArgb(155, 167, 183)
        End Get
    End Property
    Public Overrides ReadOnly Property Arrow() As Color
        Get
            Return Color.Black
        End Get
    End Property
End Class

Public Class MSWordDefaultMenuStripColorTable
    Inherits Vs2010MenuStripColorTable
    ''' <summary>
    ''' Each instance creates its own default common table, so no common table is shared between
    ''' menu tables.
    ''' </summary>
    Private _CommonColorTable As Vs2010CommonColorTable = New Vs2010DefaultCommonColorTable
    ''' <summary>
    ''' Hex defaults apply unless the constructor recolours. Field initialisers run before the
    ''' constructor body, so SetColorsFromBaseColor overwrites them.
    ''' </summary>
    Private m_BottomBorder As Color = FromHex("#C1D5F1")
    Private m_BackgroundGradientBottom As Color = FromHex("#CBDEF6")
    Private m_BackgroundGradientTop As Color = FromHex("#DEEBFE")
    ''' <summary>
    ''' Alpha 255 with equal red, green and blue of 250: an opaque light grey.
    ''' </summary>
    Private m_DropdownGradientBottom As Color = Color.FromArgb(CType(255, Byte), CType(250, Byte), CType(250, Byte), CType(250, Byte))
    Private m_DropdownGradientTop As Color = Color.FromArgb(CType(255, Byte), CType(250, Byte), CType(250, Byte), CType(250, Byte))
    Private m_DroppedDownItemBackground As Color = Color.FromArgb(CType(255, Byte), CType(250, Byte), CType(250, Byte), CType(250, Byte))
    Private m_ImageMargin As Color = FromHex("#E9EEEE")
    Private m_Separator As Color = FromHex("#C5C5C5")

    ''' <summary>
    ''' Order matters: the optional recolouring runs first, and then the three drop-down colours are
    ''' always reset to the 250 grey. A newly constructed table therefore never shows the drop-down
    ''' hex values that SetColorsFromBaseColor sets; only a later direct call leaves them in place.
    ''' With UseIt = False, incolor is ignored.
    ''' </summary>
    Public Sub New(ByVal incolor As Color, ByVal UseIt As Boolean)
        If UseIt Then
            SetColorsFromBaseColor(incolor)
        End If
        m_DropdownGradientBottom = Color.FromArgb(CType(255, Byte), CType(250, Byte), CType(250, Byte), CType(250, Byte))
        m_DropdownGradientTop = Color.FromArgb(CType(255, Byte), CType(250, Byte), CType(250, Byte), CType(250, Byte))
        m_DroppedDownItemBackground = Color.FromArgb(CType(255, Byte), CType(250, Byte), CType(250, Byte), CType(250, Byte))
    End Sub

    Public Overrides ReadOnly Property CommonColorTable() As Vs2010CommonColorTable
        Get
            Return Me._CommonColorTable
        End Get
    End Property
    Public Overrides ReadOnly Property BottomBorder() As Color
        Get
            Return Me.m_BottomBorder
        End Get
    End Property
    Public Overrides ReadOnly Property BackgroundGradientBottom() As Color
        Get
            Return Me.m_BackgroundGradientBottom
        End Get
    End Property
    Public Overrides ReadOnly Property BackgroundGradientTop() As Color
        Get
            Return Me.m_BackgroundGradientTop
        End Get
    End Property
    Public Overrides ReadOnly Property DropdownGradientBottom() As Color
        Get
            Return Me.m_DropdownGradientBottom
        End Get
    End Property
    Public Overrides ReadOnly Property DropdownGradientTop() As Color
        Get
            Return Me.m_DropdownGradientTop
        End Get
    End Property
    Public Overrides ReadOnly Property DroppedDownItemBackground() As Color
        Get
            Return Me.m_DroppedDownItemBackground
        End Get
    End Property
    Public Overrides ReadOnly Property ImageMargin() As Color
        Get
            Return Me.m_ImageMargin
        End Get
    End Property

    Public Overrides ReadOnly Property Separator() As Color
        Get
            Return Me.m_Separator
        End Get
    End Property

    'Custom
    Friend Shared Function FromHex(ByVal hex As String) As Color
        ' Accepts six hex digits with an optional single leading '#' and returns an opaque colour
        ' from the three digit pairs. Example: "#FF0080" gives red 255, green 0 and blue 128. A
        ' wrong length throws the generic Exception below, non-hex digits make Integer.Parse
        ' throw, and a null string fails at StartsWith.
        If hex.StartsWith("#") Then
            hex = hex.Substring(1)
        End If

        If hex.Length <> 6 Then
            Throw New Exception("Color not valid")
        End If

        Return Color.FromArgb(Integer.Parse(hex.Substring(0, 2), Globalization.NumberStyles.HexNumber), Integer.Parse(hex.Substring(2, 2), Globalization.NumberStyles.HexNumber), Integer.Parse(hex.Substring(4, 2), Globalization.NumberStyles.HexNumber))
    End Function

    ''' <summary>
    ''' GetHue gives degrees and GetSaturation and GetBrightness give 0 to 1; all three are rescaled
    ''' to 0–255 before xColor.FromHSB. Example: pure red (255, 0, 0) gives hue 0, saturation 255
    ''' and brightness 127.5. Always returns True.
    ''' </summary>
    Public Function SetColorsFromBaseColor(ByVal InColor As Color) As Boolean
        Dim red As Integer = InColor.R
        Dim green As Integer = InColor.G
        Dim blue As Integer = InColor.B
        Dim hue As Single = InColor.GetHue / 360 * 255
        Dim saturation As Single = InColor.GetSaturation * 255
        Dim lum As Single = InColor.GetBrightness * 255

        Me.m_BottomBorder = xColor.FromHSB(hue, saturation, lum)
        Me.m_BackgroundGradientBottom = xColor.FromHSB(hue, saturation, lum)
        ' The top gradient scales saturation by 1.41 and brightness by 1.051. These products are
        ' not clamped here, so full saturation reaches about 359.6 before FromHSB receives it.
        Me.m_BackgroundGradientTop = xColor.FromHSB(hue, saturation * 1.41, lum * 1.051)
        ' These five colours are fixed and do not depend on InColor.
        Me.m_DropdownGradientBottom = FromHex("#DFE9EF")
        Me.m_DropdownGradientTop = FromHex("#FFFFFF")
        Me.m_DroppedDownItemBackground = FromHex("#E9EEEE")
        Me.m_ImageMargin = FromHex("#E9EEEE")
        Me.m_Separator = FromHex("#C5C5C5")

        Return True
    End Function
End Class

Public Class MSWordDefaultToolStripColorTable
    Inherits Vs2010ToolStripColorTable
    Private _CommonColorTable As Vs2010CommonColorTable = New Vs2010DefaultCommonColorTable
    ''' <summary>
    ''' Defaults used unless the constructor recolours. They are set before the constructor body
    ''' runs, so SetColorsFromBaseColor replaces every one of them.
    ''' </summary>
    Private m_Background As Color = FromHex("#CFE0F7")
    Private m_Border As Color = FromHex("#DEEBFE")
    Private m_Grip As Color = FromHex("#5574A7")
    Private m_ParentBackground As Color = FromHex("#C2D9F0")
    Private m_Separator As Color = Color.FromArgb(133, 145, 162)
    Private m_OverflowBackground As Color = FromHex("#C2D9F0")

    ''' <summary>
    ''' Nothing is reset after recolouring here, so UseIt = True replaces all six stored colours;
    ''' CommonColorTable keeps its defaults either way.
    ''' </summary>
    Public Sub New(ByVal incolor As Color, ByVal UseIt As Boolean)
        If UseIt Then
            SetColorsFromBaseColor(incolor)
        End If
    End Sub

    Public Overrides ReadOnly Property CommonColorTable() As Vs2010CommonColorTable
        Get
            Return Me._CommonColorTable
        End Get
    End Property
    Public Overrides ReadOnly Property Background() As Color
        Get
            Return Me.m_Background
        End Get
    End Property
    Public Overrides ReadOnly Property Border() As Color
        Get
            Return Me.m_Border
        End Get
    End Property
    Public Overrides ReadOnly Property Grip() As Color
        Get
            Return Me.m_Grip
        End Get
    End Property
    Public Overrides ReadOnly Property ParentBackground() As Color
        Get
            Return Me.m_ParentBackground
        End Get
    End Property
    Public Overrides ReadOnly Property Separator() As Color
        Get
            Return Me.m_Separator
        End Get
    End Property
    Public Overrides ReadOnly Property OverflowBackground() As Color
        Get
            Return Me.m_OverflowBackground
        End Get
    End Property

    'Custom
    Friend Shared Function FromHex(ByVal hex As String) As Color
        ' Same parsing and failures as the menu table's FromHex. Both field initialisers of this
        ' class resolve to this copy.
        If hex.StartsWith("#") Then
            hex = hex.Substring(1)
        End If

        If hex.Length <> 6 Then
            Throw New Exception("Color not valid")
        End If

        Return Color.FromArgb(Integer.Parse(hex.Substring(0, 2), Globalization.NumberStyles.HexNumber), Integer.Parse(hex.Substring(2, 2), Globalization.NumberStyles.HexNumber), Integer.Parse(hex.Substring(4, 2), Globalization.NumberStyles.HexNumber))
    End Function

    ''' <summary>
    ''' Derives three shades from one base colour. Border and Background use it unchanged, and
    ''' ParentBackground and OverflowBackground use a more saturated, brighter variant (×1.41
    ''' saturation, ×1.051 brightness). Separator and Grip keep the saturation with brightness ×
    ''' 0.9. Example: pure red's brightness of 127.5 becomes about 114.8 for the separator and grip.
    ''' Always returns True.
    ''' </summary>
    Public Function SetColorsFromBaseColor(ByVal InColor As Color) As Boolean
        Dim red As Integer = InColor.R
        Dim green As Integer = InColor.G
        Dim blue As Integer = InColor.B
        Dim hue As Single = InColor.GetHue / 360 * 255
        Dim lum As Single = InColor.GetBrightness * 255
        Dim saturation As Single = InColor.GetSaturation * 255

        Me.m_Border = xColor.FromHSB(hue, saturation, lum)
        Me.m_Background = xColor.FromHSB(hue, saturation, lum)
        Me.m_ParentBackground = xColor.FromHSB(hue, saturation * 1.41, lum * 1.051)
        Me.m_OverflowBackground = xColor.FromHSB(hue, saturation * 1.41, lum * 1.051)
        Me.m_Separator = xColor.FromHSB(hue, saturation, lum * 0.9)
        Me.m_Grip = xColor.FromHSB(hue, saturation, lum * 0.9)

        Return True
    End Function
End Class
