Option Strict Off
Option Explicit On

Imports System.Drawing

''' <summary>
''' 3D segment Pt1 to Pt2 (model and projected positions, as sGMPoint).
''' </summary>
Public Structure sGMLine
    ''' <summary>
    ''' Pt1 and Pt2 each carry a model and a projected position; transforms change the model one,
    ''' while Draw2D and ToLine2D by default read the projected one.
    ''' </summary>
    Public Pt1 As sGMPoint
    Public Pt2 As sGMPoint
    Public MembTag As String
    Public DispTag As String
    Public DrawProps As sDrawProperties
    Public Alive As Boolean

    Public Sub New(ByVal inX1 As Double, ByVal inY1 As Double, ByVal inZ1 As Double, ByVal inX2 As Double, ByVal inY2 As Double, ByVal inZ2 As Double)
        Me.New(New sGMPoint(inX1, inY1, inZ1), New sGMPoint(inX2, inY2, inZ2))
    End Sub

    ''' <summary>
    ''' DispTag is left unset here; only the sLine2D overload fills it.
    ''' </summary>
    Public Sub New(ByVal inPt1 As sGMPoint, ByVal inPt2 As sGMPoint, Optional ByVal inMembTag As String = "")
        MembTag = inMembTag
        Pt1 = inPt1
        Pt2 = inPt2
        Alive = True
        DrawProps = New sDrawProperties(Color.Black)
    End Sub

    ''' <summary>
    ''' From inPt along the vector inDir (the line ends at inPt + inDir).
    ''' </summary>
    Public Sub New(ByVal inPt As sGMPoint, ByVal inDir As sVector3)
        ' The end is built from the model position of inPt, e.g. inPt (1, 2, 3) with inDir (0, 0,
        ' 5) ends at (1, 2, 8); its projected position equals its model one until reprojected.
        Me.New(inPt, New sGMPoint(inPt.Model.X + inDir.X, inPt.Model.Y + inDir.Y, inPt.Model.Z + inDir.Z))
    End Sub

    ''' <summary>
    ''' A plan line at its LevelZ.
    ''' </summary>
    Public Sub New(ByVal inLine As sLine2D)
        ' Both ends lie at the plan line's LevelZ, so the result is horizontal.
        Me.New(inLine.Pt1.X, inLine.Pt1.Y, inLine.LevelZ, inLine.Pt2.X, inLine.Pt2.Y, inLine.LevelZ)
        DispTag = inLine.DispTag
    End Sub

    Public Function Duplicate() As sGMLine
        ' Returning Me hands back a copy of the structure; no fields are rebuilt.
        Return Me
    End Function

    Public Function Length(Optional ByVal inCoord As CoordinateTypes = CoordinateTypes.Model) As Double
        Return Pt1.GetPoint(inCoord).DistanceFromPoint(Pt2.GetPoint(inCoord))
    End Function

    ''' <summary>
    ''' Pt2 - Pt1 in model coordinates.
    ''' </summary>
    Public Function ToVector() As sVector3
        ' Components are narrowed to Single with CSng; e.g. Pt1 (0, 0, 0) and Pt2 (3, 4, 0) give
        ' (3, 4, 0), which GetDirectionVector turns into (0.6, 0.8, 0).
        Return New sVector3(CSng(Pt2.Model.X - Pt1.Model.X), CSng(Pt2.Model.Y - Pt1.Model.Y), CSng(Pt2.Model.Z - Pt1.Model.Z))
    End Function

    ''' <summary>
    ''' ToVector made unit length.
    ''' </summary>
    Public Function GetDirectionVector() As sVector3
        Dim v As sVector3 = ToVector()
        v.Normalize()
        Return v
    End Function

    Public Sub Move(ByVal inDx As Double, ByVal inDy As Double, ByVal inDz As Double)
        ' Only model positions move; call ProjectByMatrix or CopyModelToProj again before drawing
        ' or picking in projected coordinates.
        Pt1.Move(inDx, inDy, inDz)
        Pt2.Move(inDx, inDy, inDz)
    End Sub

    Public Sub Scale(ByVal inSx As Double, ByVal inSy As Double, ByVal inSz As Double)
        Pt1.Scale(inSx, inSy, inSz)
        Pt2.Scale(inSx, inSy, inSz)
    End Sub

    Public Sub RotateAboutZ(ByVal inCX As Double, ByVal inCY As Double)
        Pt1.RotateAboutZ(inCX, inCY)
        Pt2.RotateAboutZ(inCX, inCY)
    End Sub

    Public Sub TransformByMatrix(ByVal inMat As sMatrix)
        Pt1.TransformByMatrix(inMat)
        Pt2.TransformByMatrix(inMat)
    End Sub

    Public Sub ProjectByMatrix(ByVal inMat As sMatrix)
        Pt1.ProjectByMatrix(inMat)
        Pt2.ProjectByMatrix(inMat)
    End Sub

    Public Sub CopyModelToProj()
        Pt1.CopyModelToProj()
        Pt2.CopyModelToProj()
    End Sub

    Public Sub UpdateBounds3D(ByRef inBound As sBounds3D, Optional ByVal inCoord As CoordinateTypes = CoordinateTypes.Model)
        ' inBound is widened, not reset, so seed it before the first line.
        Pt1.UpdateBounds3D(inBound, inCoord)
        Pt2.UpdateBounds3D(inBound, inCoord)
    End Sub

    Public Sub UpdateBounds2D(ByRef inBound As sBounds2D, Optional ByVal inCoord As CoordinateTypes = CoordinateTypes.Projected)
        Pt1.UpdateBounds2D(inBound, inCoord)
        Pt2.UpdateBounds2D(inBound, inCoord)
    End Sub

    ''' <summary>
    ''' The projected line as a plan line (X, Y of Proj).
    ''' </summary>
    Public Function ToLine2D(Optional ByVal inCoord As CoordinateTypes = CoordinateTypes.Projected) As sLine2D
        Dim a As sPoint3D = Pt1.GetPoint(inCoord), b As sPoint3D = Pt2.GetPoint(inCoord)
        ToLine2D = New sLine2D(a.X, a.Y, b.X, b.Y)
        ' LevelZ is the mean end Z in the chosen coordinates, e.g. ends at Z 2 and 6 give 4.
        ToLine2D.LevelZ = (a.Z + b.Z) / 2
        ToLine2D.DispTag = DispTag
        ToLine2D.DrawProps = DrawProps
    End Function

    Public Function Draw2D(ByVal inPaper As Graphics, ByVal inViewer As cGraphicViewerGDI, Optional ByVal inSetDrawProps As Boolean = True) As Boolean
        ' Unlike sGMArea.Draw2D there is no way to draw a line that is not Alive; the result tells
        ' the caller whether it was drawn.
        If Not Alive Then Return False
        Dim a As sPoint3D = Pt1.Proj, b As sPoint3D = Pt2.Proj
        inViewer.DrawLine(inPaper, DrawProps, a.X, a.Y, b.X, b.Y)
        Return True
    End Function
End Structure
