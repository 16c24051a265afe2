''' <summary>
''' Attribute describing how a property is drawn: a name, a display type, a geometry, one or more
''' integer assign modes, and symbol and axes settings. The two constructors differ only in that the
''' first wraps a single assign mode into a one-element array, so AssignMode is an array after
''' either one. Both copy Name into TextData, which can then be changed on its own. The symbol and
''' axes properties, including the AxesTg two-dimensional array, are plain stored values. They stay
''' False, zero or Nothing unless set after construction or by named arguments where the attribute
''' is applied.
''' </summary>
Public Class cDisplayAttribute
    Inherits Attribute

#Region " Standard Constructors "
    ''' <summary>
    ''' Required attribute parameters.
    ''' </summary>
    ''' <param name="inName">The name.</param>
    ''' <param name="inDisplayType">The type of property.</param>
    ''' <param name="inDisplayGeometry">The geometry to display.</param>
    ''' <param name="SymbolLocation">Where a symbol should be placed.</param>
    Public Sub New(ByVal inName As String, _
                   ByVal inDisplayType As eDisplay, _
                   ByVal inDisplayGeometry As eDisplayGeometry, _
                   ByVal inAssignMode As Integer, _
                   Optional ByVal SymbolLocation As eDisplaySymbolLocation = eDisplaySymbolLocation.Points)
        Name = inName
        DisplayType = inDisplayType
        AssignMode = {inAssignMode}
        DisplayGeometry = inDisplayGeometry
        TextData = Name
    End Sub

    ''' <summary>
    ''' Required attribute parameters.
    ''' </summary>
    ''' <param name="inName">The name.</param>
    ''' <param name="inDisplayType">The type of property.</param>
    ''' <param name="inDisplayGeometry">The geometry to display.</param>
    ''' <param name="SymbolLocation">Where a symbol should be placed.</param>
    Public Sub New(ByVal inName As String, _
                   ByVal inDisplayType As eDisplay, _
                   ByVal inDisplayGeometry As eDisplayGeometry, _
                   ByVal inAssignMode() As Integer, _
                   Optional ByVal SymbolLocation As eDisplaySymbolLocation = eDisplaySymbolLocation.Points)
        Name = inName
        DisplayType = inDisplayType
        AssignMode = inAssignMode
        DisplayGeometry = inDisplayGeometry
        TextData = Name
    End Sub
#End Region

#Region " Properties "
    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal Value As String)
            _Name = Value
        End Set
    End Property
    Private _Name As String

    Public Property DisplayType() As eDisplay
        Get
            Return _DisplayType
        End Get
        Set(ByVal Value As eDisplay)
            _DisplayType = Value
        End Set
    End Property
    Private _DisplayType As eDisplay

    Public Property AssignMode() As Integer()
        Get
            Return _AssignMode
        End Get
        Set(ByVal Value As Integer())
            _AssignMode = Value
        End Set
    End Property
    Private _AssignMode() As Integer

    Public Property TextData() As String
        Get
            Return _TextData
        End Get
        Set(ByVal Value As String)
            _TextData = Value
        End Set
    End Property
    Private _TextData As String

    Public Property DisplayGeometry() As eDisplayGeometry
        Get
            Return _DisplayGeometry
        End Get
        Set(ByVal Value As eDisplayGeometry)
            _DisplayGeometry = Value
        End Set
    End Property
    Private _DisplayGeometry As eDisplayGeometry

    Public Property SymbolAtEdgeI() As Boolean
        Get
            Return _SymbolAtEdgeI
        End Get
        Set(ByVal Value As Boolean)
            _SymbolAtEdgeI = Value
        End Set
    End Property
    Private _SymbolAtEdgeI As Boolean

    Public Property SymbolAtEdgeJ() As Boolean
        Get
            Return _SymbolAtEdgeJ
        End Get
        Set(ByVal Value As Boolean)
            _SymbolAtEdgeJ = Value
        End Set
    End Property
    Private _SymbolAtEdgeJ As Boolean

    Public Property SymbolNumber() As Integer
        Get
            Return _SymbolNumber
        End Get
        Set(ByVal Value As Integer)
            _SymbolNumber = Value
        End Set
    End Property
    Private _SymbolNumber As Integer

    Public Property SymbolAtEdge() As Boolean()
        Get
            Return _SymbolAtEdge
        End Get
        Set(ByVal Value As Boolean())
            _SymbolAtEdge = Value
        End Set
    End Property
    Private _SymbolAtEdge() As Boolean

    Public Property UseAxesCoordinates() As Boolean
        Get
            Return _UseAxesCoordinates
        End Get
        Set(ByVal Value As Boolean)
            _UseAxesCoordinates = Value
        End Set
    End Property
    Private _UseAxesCoordinates As Boolean

    Public Property UseAxesForForceAndMoments() As Boolean
        Get
            Return _UseAxesForForceAndMoments
        End Get
        Set(ByVal Value As Boolean)
            _UseAxesForForceAndMoments = Value
        End Set
    End Property
    Private _UseAxesForForceAndMoments As Boolean

    Public Property AxesX() As Double
        Get
            Return _AxesX
        End Get
        Set(ByVal Value As Double)
            _AxesX = Value
        End Set
    End Property
    Private _AxesX As Double

    Public Property AxesY() As Double
        Get
            Return _AxesY
        End Get
        Set(ByVal Value As Double)
            _AxesY = Value
        End Set
    End Property
    Private _AxesY As Double

    Public Property AxesZ() As Double
        Get
            Return _AxesZ
        End Get
        Set(ByVal Value As Double)
            _AxesZ = Value
        End Set
    End Property
    Private _AxesZ As Double

    Public Property AxesXL() As Double
        Get
            Return _AxesXL
        End Get
        Set(ByVal Value As Double)
            _AxesXL = Value
        End Set
    End Property
    Private _AxesXL As Double

    Public Property AxesTg() As Double(,)
        Get
            Return _AxesTg
        End Get
        Set(ByVal Value As Double(,))
            _AxesTg = Value
        End Set
    End Property
    Private _AxesTg(,) As Double
#End Region

End Class
