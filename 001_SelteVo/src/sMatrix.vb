' A reference-type wrapper over a Managed DirectX Matrix that exposes single elements as Double
' properties and hands transform building and arithmetic to the DirectX routines. Shared factories
' such as Translation, RotationZ and Multiply return new sMatrix objects. Scale, the Rotate
' methods and Translate call DirectX instance methods on the wrapped field, and Transpose replaces
' the field of the object passed in. Because sMatrix is a class, every holder of the same instance
' sees those changes. DirectX uses row vectors, so Multiply(A, B) applies A before B when points
' are transformed.
Option Strict OFF
Option Explicit On
Public Class sMatrix

    ''' <summary>
    ''' The wrapped matrix; DirectX stores its elements as Single, so the Double properties below
    ''' round values when set.
    ''' </summary>
    Public MatDx As Microsoft.DirectX.Matrix

    Sub New()
        MatDx = Microsoft.DirectX.Matrix.Identity()
    End Sub

    Sub New(ByVal inMatDx As Microsoft.DirectX.Matrix)
        MatDx = inMatDx
    End Sub

    ''' <summary>
    ''' Only the first three columns of each row are exposed (M11 to M43); the fourth column,
    ''' including M44, is reachable only through MatDx.
    ''' </summary>
    Public Property M11() As Double
        Get
            M11 = MatDx.M11
        End Get
        Set(ByVal Value As Double)
            MatDx.M11 = Value
        End Set
    End Property

    Public Property M12() As Double
        Get
            M12 = MatDx.M12
        End Get
        Set(ByVal Value As Double)
            MatDx.M12 = Value

        End Set
    End Property

    Public Property M13() As Double
        Get
            M13 = MatDx.M13
        End Get
        Set(ByVal Value As Double)
            MatDx.M13 = Value
        End Set
    End Property

    Public Property M21() As Double
        Get
            M21 = MatDx.M21
        End Get
        Set(ByVal Value As Double)
            MatDx.M21 = Value
        End Set
    End Property

    Public Property M22() As Double
        Get
            M22 = MatDx.M22
        End Get
        Set(ByVal Value As Double)
            MatDx.M22 = Value
        End Set
    End Property

    Public Property M23() As Double
        Get
            M23 = MatDx.M23
        End Get
        Set(ByVal Value As Double)
            MatDx.M23 = Value
        End Set
    End Property

    Public Property M31() As Double
        Get
            M31 = MatDx.M31
        End Get
        Set(ByVal Value As Double)
            MatDx.M31 = Value
        End Set
    End Property

    Public Property M32() As Double
        Get
            M32 = MatDx.M32
        End Get
        Set(ByVal Value As Double)
            MatDx.M32 = Value
        End Set
    End Property

    Public Property M33() As Double
        Get
            M33 = MatDx.M33
        End Get
        Set(ByVal Value As Double)
            MatDx.M33 = Value
        End Set
    End Property

    Public Property M41() As Double
        Get
            M41 = MatDx.M41
        End Get
        Set(ByVal Value As Double)
            MatDx.M41 = Value
        End Set
    End Property

    Public Property M42() As Double
        Get
            M42 = MatDx.M42
        End Get
        Set(ByVal Value As Double)
            MatDx.M42 = Value
        End Set
    End Property

    Public Property M43() As Double
        Get
            M43 = MatDx.M43
        End Get
        Set(ByVal Value As Double)
            MatDx.M43 = Value
        End Set
    End Property

    ''' <summary>
    ''' These call the DirectX instance methods directly on the MatDx field, so their effect stays
    ''' on this object rather than on a copy.
    ''' </summary>
    Public Sub Scale(ByVal inX As Double, ByVal inY As Double, ByVal inZ As Double)
        MatDx.Scale(inX, inY, inZ)
    End Sub

    Public Sub RotateX(ByVal inAng As Double)
        MatDx.RotateX(inAng)
    End Sub

    Public Sub RotateZ(ByVal inAng As Double)
        MatDx.RotateZ(inAng)
    End Sub

    Public Sub RotateY(ByVal inAng As Double)
        MatDx.RotateY(inAng)
    End Sub

    Public Sub Translate(ByVal inX As Double, ByVal inY As Double, ByVal inZ As Double)
        MatDx.Translate(inX, inY, inZ)
    End Sub


    ''' <summary>
    ''' Works only on its two arguments and leaves Me unchanged, so any instance can serve as the
    ''' caller.
    ''' </summary>
    Public Function Add(ByVal inMat1 As sMatrix, ByVal inMat2 As sMatrix) As sMatrix
        Add = New sMatrix(Microsoft.DirectX.Matrix.Add(inMat1.MatDx, inMat2.MatDx))

    End Function

    Public Function Subtract(ByVal inMat1 As sMatrix, ByVal inMat2 As sMatrix) As sMatrix
        Subtract = New sMatrix(Microsoft.DirectX.Matrix.Subtract(inMat1.MatDx, inMat2.MatDx))
    End Function

    Public Shared Function Identity() As sMatrix
        Identity = New sMatrix(Microsoft.DirectX.Matrix.Identity())
    End Function

    Public Shared Function Translation( _
            ByVal inX As Double, _
            ByVal inY As Double, _
            ByVal inZ As Double) As sMatrix
        Translation = New sMatrix(Microsoft.DirectX.Matrix.Translation(inX, inY, inZ))
    End Function

    Public Shared Function Scaling( _
            ByVal inX As Double, _
            ByVal inY As Double, _
            ByVal inZ As Double) As sMatrix
        Scaling = New sMatrix(Microsoft.DirectX.Matrix.Scaling(inX, inY, inZ))
    End Function

    ''' <summary>
    ''' Row-vector order: Multiply(RotationZ(a), Translation(5, 0, 0)) rotates first and then moves
    ''' 5 along X.
    ''' </summary>
    Public Shared Function Multiply(ByVal inMat1 As sMatrix, ByVal inMat2 As sMatrix) As sMatrix
        Multiply = New sMatrix(Microsoft.DirectX.Matrix.Multiply(inMat1.MatDx, inMat2.MatDx))
    End Function

    ''' <summary>
    ''' Angles are in radians, as the DirectX rotation routines expect; a quarter turn is Math.PI /
    ''' 2.
    ''' </summary>
    Public Shared Function RotationX(ByVal inAng As Double) As sMatrix
        RotationX = New sMatrix(Microsoft.DirectX.Matrix.RotationX(inAng))
    End Function

    Public Shared Function RotationY(ByVal inAng As Double) As sMatrix
        RotationY = New sMatrix(Microsoft.DirectX.Matrix.RotationY(inAng))
    End Function

    Public Shared Function RotationZ(ByVal inAng As Double) As sMatrix
        RotationZ = New sMatrix(Microsoft.DirectX.Matrix.RotationZ(inAng))
    End Function

    ''' <summary>
    ''' Swaps the rows and columns of the passed object's matrix in place, so every holder of that
    ''' instance sees the transposed values.
    ''' </summary>
    Public Shared Sub Transpose(ByRef inMat As sMatrix)
        inMat.MatDx = Microsoft.DirectX.Matrix.TransposeMatrix(inMat.MatDx)
    End Sub


End Class
