Option Compare Text
Imports System.Drawing

''' <summary>
''' Base of everything a graphic model holds and a viewer draws: views and entities. Coordinates
''' are projected (drawing) units with Y up; the viewer turns them into device pixels.
''' </summary>
Public Class cGraphicObject
    Inherits cBaseObject

    Protected mySelected As Boolean
    Protected mySelectable As Boolean = True
    Protected myMoveable As Boolean = True
    Protected myGhost As Boolean
    Protected myShowNodes As Boolean
    Protected myZOrder As Integer
    Protected myDispTag As String = ""
    Protected myDrawProps As New sDrawProperties(Color.Black, 1.0)
    Protected myTextProps As New sTextProperties(Color.Black, "Arial", 8)

    Public Sub New()
        MyBase.New()
        Alive = True
    End Sub

    ''' <summary>
    ''' The type name without its leading "c", e.g. "GrEntDimLine" for cGrEntDimLine.
    ''' </summary>
    Public Shadows Function ClassName() As String
        Dim N As String = Me.GetType.Name
        If N.StartsWith("c") Then N = N.Substring(1)
        Return N
    End Function

    Public Overridable Property Selected As Boolean
        Get
            Return mySelected
        End Get
        Set(value As Boolean)
            mySelected = value
        End Set
    End Property
    Public Overridable Property Selectable As Boolean
        Get
            Return mySelectable
        End Get
        Set(value As Boolean)
            mySelectable = value
        End Set
    End Property
    Public Overridable Property Moveable As Boolean
        Get
            Return myMoveable
        End Get
        Set(value As Boolean)
            myMoveable = value
        End Set
    End Property
    Public Overridable Property Ghost As Boolean
        Get
            Return myGhost
        End Get
        Set(value As Boolean)
            myGhost = value
        End Set
    End Property
    Public Overridable Property ShowNodes As Boolean
        Get
            Return myShowNodes
        End Get
        Set(value As Boolean)
            myShowNodes = value
        End Set
    End Property
    Public Overridable Property ZOrder As Integer
        Get
            Return myZOrder
        End Get
        Set(value As Integer)
            myZOrder = value
        End Set
    End Property
    Public Overridable Property DisplayTag As String
        Get
            Return myDispTag
        End Get
        Set(value As String)
            myDispTag = value
        End Set
    End Property
    Public Overridable Property DrawProperties As sDrawProperties
        Get
            Return myDrawProps
        End Get
        Set(value As sDrawProperties)
            myDrawProps = value
        End Set
    End Property
    Public Overridable Property TextProperties As sTextProperties
        Get
            Return myTextProps
        End Get
        Set(value As sTextProperties)
            myTextProps = value
        End Set
    End Property

    Public Overridable Function Draw2D(ByVal inPaper As Graphics, ByVal inViewer As cGraphicViewerGDI) As Boolean
        Return True
    End Function
    Public Overridable Function GetBounds() As sBounds2D
        Return New sBounds2D(0)
    End Function
    Public Overridable Sub Move(ByVal inDx As Double, ByVal inDy As Double)
    End Sub
    Public Sub Move(ByVal inDx As Double, ByVal inDy As Double, ByVal inDz As Double)
        Move(inDx, inDy)
    End Sub
    Public Overridable Sub Rotate(ByVal inAngle As Double)
    End Sub
    ''' <summary>
    ''' Turns the object by inAngle degrees about the centre of its bounds, clockwise as seen on
    ''' screen (a text at 30 degrees turned by 30 reads horizontal).
    ''' </summary>
    Public Sub RotateZLocal(ByVal inAngle As Double)
        Dim B As sBounds2D = GetBounds()
        If Not B.IsValid Then Exit Sub
        Dim Cx As Double = B.MidX, Cy As Double = B.MidY
        Move(-Cx, -Cy)
        Rotate(-inAngle)
        Move(Cx, Cy)
    End Sub
    ''' <summary>
    ''' A point picks the object when it falls in its bounds grown by inTol on every side.
    ''' </summary>
    Public Overridable Function SelectAtPoint(ByVal inX As Double, ByVal inY As Double, ByVal inTol As Double) As Boolean
        Dim B As sBounds2D = GetBounds()
        If Not B.IsValid Then Return False
        Return inX >= B.MinX - inTol And inX <= B.MaxX + inTol And inY >= B.MinY - inTol And inY <= B.MaxY + inTol
    End Function
    ''' <summary>
    ''' The object is picked only when its bounds lie wholly inside the rectangle.
    ''' </summary>
    Public Overridable Function SelectInRectangle(ByVal inRect As sRectangle2D) As Boolean
        Dim B As sBounds2D = GetBounds()
        If Not B.IsValid Then Return False
        Return B.MinX >= inRect.X1 And B.MaxX <= inRect.GetX2 And B.MinY >= inRect.Y1 And B.MaxY <= inRect.GetY2
    End Function
    Public Overridable Function GetSnapLines() As sLines2D
        Return Nothing
    End Function
    Public Overridable Function GetSnapPoints() As sPoints2D
        Return New sPoints2D(0)
    End Function
    Public Overrides Function Clone() As cBaseObject
        Return CType(Me.MemberwiseClone, cGraphicObject)
    End Function
End Class
