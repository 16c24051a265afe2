' Supplies the colors that the WinForms professional renderer uses for tool strips, menus, status
' strips and drop-downs. It does this by overriding ProfessionalColorTable properties, each of
' which returns one private Color field. The parameterless constructor keeps the field
' initializers. The constructor that takes a base color resets the fields to a fixed palette and
' re-tints every field with that color's saturation and brightness. Several properties share one
' field; for example, _menuToolBack backs the menu strip, rafting container and tool strip panel
' gradients and the content panel gradient end.
Imports System
Imports System.Drawing
Imports System.Windows.Forms


Public Class Office2007ColorTable
    Inherits ProfessionalColorTable

    ''' <summary>
    ''' Used only by the field initializers below to read the renderer's default colors; field
    ''' initializers run in declaration order, so it exists before those fields read it.
    ''' </summary>
    Private _tsrP As New ToolStripProfessionalRenderer

    'Member variables.
    Private _contextMenuBack As Color = Color.FromArgb(250, 250, 250)
    ''' <summary>
    ''' These eight button and menu item fields start from the renderer's default colors, whereas
    ''' SetIntialColors gives them fixed orange and yellow values, so the two constructors differ
    ''' here even before any blending.
    ''' </summary>
    Private _buttonPressedBegin As Color = _tsrP.ColorTable.ButtonPressedGradientBegin
    Private _buttonPressedEnd As Color = _tsrP.ColorTable.ButtonPressedGradientEnd
    Private _buttonPressedMiddle As Color = _tsrP.ColorTable.ButtonPressedGradientMiddle
    Private _buttonSelectedBegin As Color = _tsrP.ColorTable.ButtonSelectedGradientBegin
    Private _buttonSelectedEnd As Color = _tsrP.ColorTable.ButtonSelectedGradientEnd
    Private _buttonSelectedMiddle As Color = _tsrP.ColorTable.ButtonSelectedGradientMiddle
    Private _menuItemSelectedBegin As Color = _tsrP.ColorTable.MenuItemSelectedGradientBegin
    Private _menuItemSelectedEnd As Color = _tsrP.ColorTable.MenuItemSelectedGradientEnd
    Private _checkBack As Color = Color.FromArgb(255, 227, 149)
    Private _gripDark As Color = Color.FromArgb(111, 157, 217)
    Private _gripLight As Color = Color.FromArgb(255, 255, 255)
    Private _imageMargin As Color = Color.FromArgb(233, 238, 238)
    Private _menuBorder As Color = Color.FromArgb(134, 134, 134)
    Private _overflowBegin As Color = Color.FromArgb(167, 204, 251)
    Private _overflowEnd As Color = Color.FromArgb(101, 147, 207)
    Private _overflowMiddle As Color = Color.FromArgb(167, 204, 251)
    Private _menuToolBack As Color = Color.FromArgb(191, 219, 255)
    Private _separatorDark As Color = Color.FromArgb(154, 198, 255)
    Private _separatorLight As Color = Color.FromArgb(255, 255, 255)
    Private _statusStripLight As Color = Color.FromArgb(215, 229, 247)
    Private _statusStripDark As Color = Color.FromArgb(172, 201, 238)
    Private _toolStripBorder As Color = Color.FromArgb(111, 157, 217)
    Private _toolStripContentEnd As Color = Color.FromArgb(164, 195, 235)
    Private _toolStripBegin As Color = Color.FromArgb(227, 239, 255)
    Private _toolStripEnd As Color = Color.FromArgb(152, 186, 230)
    Private _toolStripMiddle As Color = Color.FromArgb(222, 236, 255)
    Private _buttonBorder As Color = Color.FromArgb(121, 153, 194)

    Public Sub New()
        MyBase.New()

    End Sub
    ''' <summary>
    ''' Tints the whole palette with the saturation and brightness of BaseColor; see
    ''' BlendWithBaseColor.
    ''' </summary>
    Public Sub New(ByVal BaseColor As Color)
        MyBase.New()
        BlendWithBaseColor(BaseColor)
    End Sub

    ''' <summary>
    ''' Only saturation and brightness of the base color reach ConvertColor; each palette entry
    ''' keeps its own hue. Example: pure red (255, 0, 0) gives GetSaturation 1 and GetBrightness
    ''' 0.5, so sat = 255 and lum = 127.5, and every field is rebuilt with saturation 1 and
    ''' lightness 0.5. Always returns True.
    ''' </summary>
    Public Function BlendWithBaseColor(ByVal basecolor As Color) As Boolean
        ' Scaled from degrees to 0..255 but not passed on; the hue used for each color comes from
        ' that color itself.
        Dim hue As Double = (basecolor.GetHue * 255 / 360)
        Dim sat As Double = basecolor.GetSaturation * 255
        Dim lum As Double = basecolor.GetBrightness * 255
        ' Resetting first makes the result depend only on the base color passed, not on earlier
        ' calls or on the renderer's default colors.
        SetIntialColors()
        _contextMenuBack = ConvertColor(sat, lum, _contextMenuBack)
        _buttonPressedBegin = ConvertColor(sat, lum, _buttonPressedBegin)
        _buttonPressedEnd = ConvertColor(sat, lum, _buttonPressedEnd)
        _buttonPressedMiddle = ConvertColor(sat, lum, _buttonPressedMiddle)
        _buttonSelectedBegin = ConvertColor(sat, lum, _buttonSelectedBegin)
        _buttonSelectedEnd = ConvertColor(sat, lum, _buttonSelectedEnd)
        _buttonSelectedMiddle = ConvertColor(sat, lum, _buttonSelectedMiddle)
        _menuItemSelectedBegin = ConvertColor(sat, lum, _menuItemSelectedBegin)
        _menuItemSelectedEnd = ConvertColor(sat, lum, _menuItemSelectedEnd)
        _checkBack = ConvertColor(sat, lum, _checkBack)
        _gripDark = ConvertColor(sat, lum, _gripDark)
        _gripLight = ConvertColor(sat, lum, _gripLight)
        _imageMargin = ConvertColor(sat, lum, _imageMargin)
        _menuBorder = ConvertColor(sat, lum, _menuBorder)
        _overflowBegin = ConvertColor(sat, lum, _overflowBegin)
        _overflowEnd = ConvertColor(sat, lum, _overflowEnd)
        _overflowMiddle = ConvertColor(sat, lum, _overflowMiddle)
        _menuToolBack = ConvertColor(sat, lum, _menuToolBack)
        _separatorDark = ConvertColor(sat, lum, _separatorDark)
        _separatorLight = ConvertColor(sat, lum, _separatorLight)
        _statusStripLight = ConvertColor(sat, lum, _statusStripLight)
        _statusStripDark = ConvertColor(sat, lum, _statusStripDark)
        _toolStripBorder = ConvertColor(sat, lum, _toolStripBorder)
        _toolStripContentEnd = ConvertColor(sat, lum, _toolStripContentEnd)
        _toolStripBegin = ConvertColor(sat, lum, _toolStripBegin)
        _toolStripEnd = ConvertColor(sat, lum, _toolStripEnd)
        _toolStripMiddle = ConvertColor(sat, lum, _toolStripMiddle)
        _buttonBorder = ConvertColor(sat, lum, _buttonBorder)
        Return True
    End Function

    ''' <summary>
    ''' Matches the field initializers except for the eight button and menu item entries, which get
    ''' fixed values here instead of the renderer's defaults. Always returns True.
    ''' </summary>
    Private Function SetIntialColors() As Boolean
        _contextMenuBack = Color.FromArgb(250, 250, 250)
        _buttonPressedBegin = Color.FromArgb(248, 181, 106)
        _buttonPressedEnd = Color.FromArgb(255, 208, 134)
        _buttonPressedMiddle = Color.FromArgb(251, 140, 60)
        _buttonSelectedBegin = Color.FromArgb(255, 255, 222)
        _buttonSelectedEnd = Color.FromArgb(255, 203, 136)
        _buttonSelectedMiddle = Color.FromArgb(255, 225, 172)
        _menuItemSelectedBegin = Color.FromArgb(255, 213, 103)
        _menuItemSelectedEnd = Color.FromArgb(255, 228, 145)
        _checkBack = Color.FromArgb(255, 227, 149)
        _gripDark = Color.FromArgb(111, 157, 217)
        _gripLight = Color.FromArgb(255, 255, 255)
        _imageMargin = Color.FromArgb(233, 238, 238)
        _menuBorder = Color.FromArgb(134, 134, 134)
        _overflowBegin = Color.FromArgb(167, 204, 251)
        _overflowEnd = Color.FromArgb(101, 147, 207)
        _overflowMiddle = Color.FromArgb(167, 204, 251)
        _menuToolBack = Color.FromArgb(191, 219, 255)
        _separatorDark = Color.FromArgb(154, 198, 255)
        _separatorLight = Color.FromArgb(255, 255, 255)
        _statusStripLight = Color.FromArgb(215, 229, 247)
        _statusStripDark = Color.FromArgb(172, 201, 238)
        _toolStripBorder = Color.FromArgb(111, 157, 217)
        _toolStripContentEnd = Color.FromArgb(164, 195, 235)
        _toolStripBegin = Color.FromArgb(227, 239, 255)
        _toolStripEnd = Color.FromArgb(152, 186, 230)
        _toolStripMiddle = Color.FromArgb(222, 236, 255)
        _buttonBorder = Color.FromArgb(121, 153, 194)
        Return True
    End Function

    ''' <summary>
    ''' Keeps only the hue of inColor and takes saturation and lightness from the arguments. These
    ''' arrive on a 0..255 scale and are divided back to 0..1 for xColor.HSL2RGB; the s and l that
    ''' RGB2HSL gives for inColor are not used.
    ''' </summary>
    Private Function ConvertColor(ByVal InS As Double, ByVal inl As Double, ByVal inColor As Color) As Color
        Dim myBaseColor As New xColor.ColorRGB(inColor)
        Dim myNewColor As xColor.ColorRGB
        Dim h As Double
        Dim s As Double
        Dim l As Double

        xColor.RGB2HSL(myBaseColor, h, s, l)

        myNewColor = xColor.HSL2RGB(h, InS / 255, inl / 255)
        Return CType(myNewColor, Color)
    End Function
    Public Overrides ReadOnly Property ButtonPressedGradientBegin() As Color
        Get
            Return _buttonPressedBegin
        End Get
    End Property

    Public Overrides ReadOnly Property ButtonPressedGradientEnd() As Color
        Get
            Return _buttonPressedEnd
        End Get
    End Property

    Public Overrides ReadOnly Property ButtonPressedGradientMiddle() As Color
        Get
            Return _buttonPressedMiddle
        End Get
    End Property

    Public Overrides ReadOnly Property ButtonSelectedGradientBegin() As Color
        Get
            Return _buttonSelectedBegin
        End Get
    End Property

    Public Overrides ReadOnly Property ButtonSelectedGradientEnd() As Color
        Get
            Return _buttonSelectedEnd
        End Get
    End Property

    Public Overrides ReadOnly Property ButtonSelectedGradientMiddle() As Color
        Get
            Return _buttonSelectedMiddle
        End Get
    End Property

    ''' <summary>
    ''' The highlight border of selected buttons comes from _buttonBorder, the one field here whose
    ''' property name does not match it.
    ''' </summary>
    Public Overrides ReadOnly Property ButtonSelectedHighlightBorder() As Color
        Get
            Return _buttonBorder
        End Get
    End Property

    Public Overrides ReadOnly Property CheckBackground() As Color
        Get
            Return _checkBack
        End Get
    End Property

    Public Overrides ReadOnly Property GripDark() As Color
        Get
            Return _gripDark
        End Get
    End Property

    Public Overrides ReadOnly Property GripLight() As Color
        Get
            Return _gripLight
        End Get
    End Property

    ''' <summary>
    ''' Only the gradient begin is overridden; the middle and end of the image margin gradient still
    ''' come from the base class.
    ''' </summary>
    Public Overrides ReadOnly Property ImageMarginGradientBegin() As Color
        Get
            Return _imageMargin
        End Get
    End Property

    Public Overrides ReadOnly Property MenuBorder() As Color
        Get
            Return _menuBorder
        End Get
    End Property

    ''' <summary>
    ''' Pressed menu items reuse the tool strip gradient fields, so a pressed top-level menu item is
    ''' drawn with the same gradient as the tool strip background.
    ''' </summary>
    Public Overrides ReadOnly Property MenuItemPressedGradientBegin() As Color
        Get
            Return _toolStripBegin
        End Get
    End Property

    Public Overrides ReadOnly Property MenuItemPressedGradientEnd() As Color
        Get
            Return _toolStripEnd
        End Get
    End Property

    Public Overrides ReadOnly Property MenuItemPressedGradientMiddle() As Color
        Get
            Return _toolStripMiddle
        End Get
    End Property

    Public Overrides ReadOnly Property MenuItemSelectedGradientBegin() As Color
        Get
            Return _menuItemSelectedBegin
        End Get
    End Property

    Public Overrides ReadOnly Property MenuItemSelectedGradientEnd() As Color
        Get
            Return _menuItemSelectedEnd
        End Get
    End Property

    ''' <summary>
    ''' Begin and end both return _menuToolBack, so the menu strip is drawn in one flat color rather
    ''' than as a gradient.
    ''' </summary>
    Public Overrides ReadOnly Property MenuStripGradientBegin() As Color
        Get
            Return _menuToolBack
        End Get
    End Property

    Public Overrides ReadOnly Property MenuStripGradientEnd() As Color
        Get
            Return _menuToolBack
        End Get
    End Property

    Public Overrides ReadOnly Property OverflowButtonGradientBegin() As Color
        Get
            Return _overflowBegin
        End Get
    End Property

    Public Overrides ReadOnly Property OverflowButtonGradientEnd() As Color
        Get
            Return _overflowEnd
        End Get
    End Property

    Public Overrides ReadOnly Property OverflowButtonGradientMiddle() As Color
        Get
            Return _overflowMiddle
        End Get
    End Property

    ''' <summary>
    ''' Also backed by _menuToolBack, so the rafting container matches the menu strip.
    ''' </summary>
    Public Overrides ReadOnly Property RaftingContainerGradientBegin() As Color
        Get
            Return _menuToolBack
        End Get
    End Property

    Public Overrides ReadOnly Property RaftingContainerGradientEnd() As Color
        Get
            Return _menuToolBack
        End Get
    End Property

    Public Overrides ReadOnly Property SeparatorDark() As Color
        Get
            Return _separatorDark
        End Get
    End Property

    Public Overrides ReadOnly Property SeparatorLight() As Color
        Get
            Return _separatorLight
        End Get
    End Property

    Public Overrides ReadOnly Property StatusStripGradientBegin() As Color
        Get
            Return _statusStripLight
        End Get
    End Property

    Public Overrides ReadOnly Property StatusStripGradientEnd() As Color
        Get
            Return _statusStripDark
        End Get
    End Property

    Public Overrides ReadOnly Property ToolStripBorder() As Color
        Get
            Return _toolStripBorder
        End Get
    End Property

    ''' <summary>
    ''' Begins with _toolStripContentEnd and ends, in the next property, with _menuToolBack; those
    ''' two fields set the content panel gradient.
    ''' </summary>
    Public Overrides ReadOnly Property ToolStripContentPanelGradientBegin() As Color
        Get
            Return _toolStripContentEnd
        End Get
    End Property

    Public Overrides ReadOnly Property ToolStripContentPanelGradientEnd() As Color
        Get
            Return _menuToolBack
        End Get
    End Property

    ''' <summary>
    ''' Drop-down menus and context menus are filled with _contextMenuBack, the near-white entry of
    ''' the palette.
    ''' </summary>
    Public Overrides ReadOnly Property ToolStripDropDownBackground() As Color
        Get
            Return _contextMenuBack
        End Get
    End Property

    Public Overrides ReadOnly Property ToolStripGradientBegin() As Color
        Get
            Return _toolStripBegin
        End Get
    End Property

    Public Overrides ReadOnly Property ToolStripGradientEnd() As Color
        Get
            Return _toolStripEnd
        End Get
    End Property

    Public Overrides ReadOnly Property ToolStripGradientMiddle() As Color
        Get
            Return _toolStripMiddle
        End Get
    End Property

    ''' <summary>
    ''' Begin and end both return _menuToolBack, so tool strip panels are flat and match the menu
    ''' strip.
    ''' </summary>
    Public Overrides ReadOnly Property ToolStripPanelGradientBegin() As Color
        Get
            Return _menuToolBack
        End Get
    End Property

    Public Overrides ReadOnly Property ToolStripPanelGradientEnd() As Color
        Get
            Return _menuToolBack
        End Get
    End Property
End Class
