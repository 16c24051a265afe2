Option Strict Off
Option Explicit On

''' <summary>
''' The geometry tolerances in model units (cApp.Tol). PointMerge and MeshLength fall back to their
''' defaults while unset; SetPointMerge / SetLineIntersectionMerge change a value for a job and the
''' matching ReSet puts the earlier one back.
''' </summary>
Public Structure sTolerances
    ''' <summary>
    ''' Digits compared by cApp.IsEqual (10^-DoubleDigits).
    ''' </summary>
    Public DoubleDigits As Integer
    ''' <summary>
    ''' Extra reach given to line crossings (0: none beyond PointMerge).
    ''' </summary>
    Public LineIntersect As Double

    ''' <summary>
    ''' Sizes at or below this are too small to show (a length in model units).
    ''' </summary>
    Public MinLength As Double

    Public Const DefaultPointMerge As Double = 0.001
    Public Const DefaultMeshLength As Double = 12.0

    Private myPointMerge As Double
    Private myPointMergePrev As Double
    Private myMeshLength As Double
    Private myLineIntersectPrev As Double

    ''' <summary>
    ''' Points closer than this are one point.
    ''' </summary>
    Public Property PointMerge() As Double
        Get
            Return If(myPointMerge > 0, myPointMerge, DefaultPointMerge)
        End Get
        Set(ByVal value As Double)
            myPointMerge = value
        End Set
    End Property

    ''' <summary>
    ''' Length of the pieces curves and surfaces are cut into.
    ''' </summary>
    Public Property MeshLength() As Double
        Get
            Return If(myMeshLength > 0, myMeshLength, DefaultMeshLength)
        End Get
        Set(ByVal value As Double)
            myMeshLength = value
        End Set
    End Property

    Public Sub SetPointMerge(ByVal inVal As Double)
        myPointMergePrev = myPointMerge
        myPointMerge = inVal
    End Sub

    Public Sub ReSetPointMerge()
        myPointMerge = myPointMergePrev
    End Sub

    Public Sub SetLineIntersectionMerge(ByVal inVal As Double)
        myLineIntersectPrev = LineIntersect
        LineIntersect = inVal
    End Sub

    Public Sub ReSetLineIntersectionMerge()
        LineIntersect = myLineIntersectPrev
    End Sub
End Structure
