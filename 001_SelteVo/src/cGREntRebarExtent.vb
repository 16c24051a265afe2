Option Compare Text
Imports System.Drawing

''' <summary>
''' A rebar extent strip being edited in a region view: its callout (sLineDotCall) is drawn and
''' moved with the extent. Moving it slides the extent along the quad centre line; the next mouse
''' move reports the changed extent through CallModified.
''' </summary>
Public Class cGREntRebarExtent
    Inherits cGraphicEntity

    Public Event CallModified(ByVal sender As cGREntRebarExtent, ByVal outExt As sRebarExtentStrip)

    Private myExt As iRebarExtent
    Private myParent As Object
    Private myCLine As sLine2D
    Private myLimits As sBounds2D
    Private myModified As Boolean

    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' inParent is the region that owns the extent, inScale the view scale, inCLine the quad
    ''' centre line the extent slides along and inLimits the bounds it may not leave.
    ''' </summary>
    Public Sub New(ByVal inExt As sRebarExtentStrip, ByVal inCall As sLineDotCall, ByVal inParent As Object,
                   ByVal inScale As Double, ByVal inCLine As sLine2D, ByVal inLimits As sBounds2D)
        MyBase.New()
        myExt = inExt
        myEnt = TryCast(CObj(inCall), iGraphicEntity2D)
        myParent = inParent
        myScaleFactor = inScale
        myCLine = inCLine
        myLimits = inLimits
    End Sub
    ''' <summary>
    ''' Only the part of the move along the centre line is taken, and none that would take the
    ''' callout outside the limits.
    ''' </summary>
    Public Overrides Sub Move(ByVal inDx As Double, ByVal inDy As Double)
        Dim Lx As Double = myCLine.Pt2.X - myCLine.Pt1.X, Ly As Double = myCLine.Pt2.Y - myCLine.Pt1.Y
        Dim L As Double = Math.Sqrt(Lx * Lx + Ly * Ly)
        If L = 0 Then Exit Sub
        Dim D As Double = (inDx * Lx + inDy * Ly) / L
        Dim Mx As Double = D * Lx / L, Mvy As Double = D * Ly / L
        Dim B As sBounds2D = GetBounds()
        If myLimits.IsValid And B.IsValid Then
            B.Move(Mx, Mvy)
            If B.MinX < myLimits.MinX Or B.MaxX > myLimits.MaxX Or B.MinY < myLimits.MinY Or B.MaxY > myLimits.MaxY Then Exit Sub
        End If
        If myEnt IsNot Nothing Then myEnt.Move(Mx, Mvy)
        If myExt IsNot Nothing Then myExt.Move(D * myScaleFactor, 0, 0)
        myModified = True
    End Sub
    Public Sub OnMouseMove(ByRef inArgs As sMouseMovement, ByVal inDrawMode As GrViewerModes)
        If myModified And myExt IsNot Nothing Then
            myModified = False
            RaiseEvent CallModified(Me, CType(myExt, sRebarExtentStrip))
        End If
    End Sub
End Class
