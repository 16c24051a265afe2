' A value-type wrapper over a Managed DirectX Vector3 with Single components. It adds X, Y and Z
' properties, plus shared helpers that hand the work to the DirectX vector routines and wrap each
' result in a new sVector3. Normalize changes the instance in place.
Option Strict OFF
Option Explicit On

Public Structure sVector3
    Public DxV3 As Microsoft.DirectX.Vector3
    'alternative is to have a dx vector, then any math gets massive - would have to implement most dx matric calc funcs
    '   with this approach, only a few items get added to the struct and extra coding is minimum


    Public Sub New(ByVal inX As Single, ByVal inY As Single, ByVal inZ As Single)
        DxV3 = New Microsoft.DirectX.Vector3(inX, inY, inZ)

    End Sub

    Public Sub New(ByVal inV3 As Microsoft.DirectX.Vector3)
        DxV3 = inV3
    End Sub

    Public Property X() As Single
        Get
            X = DxV3.X
        End Get
        Set(ByVal Value As Single)
            DxV3.X = Value
        End Set
    End Property

    Public Property Y() As Single
        Get
            Y = DxV3.Y
        End Get
        Set(ByVal Value As Single)
            DxV3.Y = Value
        End Set
    End Property

    Public Property Z() As Single
        Get
            Z = DxV3.Z
        End Get
        Set(ByVal Value As Single)
            DxV3.Z = Value
        End Set
    End Property

    Public Shared Function Subtract(ByVal inV1 As sVector3, ByVal inV2 As sVector3) As sVector3
        Subtract = New sVector3(Microsoft.DirectX.Vector3.Subtract(inV1.DxV3, inV2.DxV3))
    End Function

    Public Shared Function Add(ByVal inV1 As sVector3, ByVal inV2 As sVector3) As sVector3
        Add = New sVector3(Microsoft.DirectX.Vector3.Add(inV1.DxV3, inV2.DxV3))
    End Function

    ''' <summary>
    ''' Order sets the direction: Cross((1,0,0), (0,1,0)) gives (0,0,1), and swapping the arguments
    ''' gives (0,0,-1).
    ''' </summary>
    Public Shared Function Cross(ByVal inV1 As sVector3, ByVal inV2 As sVector3) As sVector3
        Cross = New sVector3(Microsoft.DirectX.Vector3.Cross(inV1.DxV3, inV2.DxV3))
    End Function

    ''' <summary>
    ''' Scales each component by inFact, so (1,2,3) with 2 gives (2,4,6).
    ''' </summary>
    Public Shared Function Multiply(ByVal inV1 As sVector3, ByVal inFact As Single) As sVector3
        Multiply = New sVector3(Microsoft.DirectX.Vector3.Multiply(inV1.DxV3, inFact))
    End Function

    ''' <summary>
    ''' The DirectX dot product is a Single and is widened to Double here, so it carries no more
    ''' precision than the components.
    ''' </summary>
    Public Shared Function Dot(ByVal inV1 As sVector3, ByVal inV2 As sVector3) As Double
        Dot = Microsoft.DirectX.Vector3.Dot(inV1.DxV3, inV2.DxV3)
    End Function

    Public Sub Normalize()
        DxV3.Normalize()
    End Sub

    Public Function Length() As Double
        Length = DxV3.Length()

    End Function

End Structure
