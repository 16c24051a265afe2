' Holds prisms in a 1-based array, slot 0 unused, where Count is the upper bound, and passes
' geometry and drawing calls to each prism in turn. Bounds updates skip prisms that are not Alive
' and Draw2D also skips invisible ones, while moves, scaling, transforms and projection reach
' every prism.
Option Strict Off
Option Explicit On

Public Structure sGMPrisms
    ''' <summary>
    ''' The Long name of the Prisms set.  Notice that the IDName is unique among prisms.
    ''' </summary>
    Dim IDName As String
    Dim Prisims() As sGMPrism
    Public Sub New(ByVal inCount As Integer)
        ReDim Prisims(inCount)
    End Sub
    Public Function Count() As Integer
        If Not Prisims Is Nothing Then
            Count = Prisims.GetUpperBound(0)
        Else
            Count = 0
        End If
    End Function
    Default Public Property Item(ByVal Index As Integer) As sGMPrism
        Get
            Return Prisims(Index)
        End Get
        Set(ByVal value As sGMPrism)
            Prisims(Index) = value
        End Set
    End Property

    ''' <summary>
    ''' Each prism is copied through its own Duplicate; with no array the copy gets one unused slot.
    ''' </summary>
    Public Function Duplicate() As sGMPrisms
        Dim Cnt As Integer, i As Integer
        Duplicate = Me
        Cnt = Count()
        ReDim Duplicate.Prisims(Cnt)
        For i = 1 To Cnt
            Duplicate.Prisims(i) = Prisims(i).Duplicate
        Next i
    End Function
    ''' <summary>
    ''' Appends inAr(1) to inAr(C) after the current last prism, ignoring inAr(0); with 2 prisms
    ''' held and inAr bounded at 3, the array grows to 5 and slots 3 to 5 receive the new ones. When
    ''' nothing is allocated yet, Count is 0 and the copies start at index 1.
    ''' </summary>
    Public Sub AddSolids(ByVal inAr() As sGMPrism)
        Dim i As Integer, A As Integer, C As Integer
        C = inAr.GetUpperBound(0)
        A = Count()
        ReDim Preserve Prisims(A + C)
        For i = 1 To C
            Prisims(A + i) = inAr(i)
        Next i
    End Sub
    Public Sub Move(ByVal inDx As Double, ByVal inDy As Double, ByVal inDz As Double)
        Dim i As Integer
        For i = 1 To Count()
            Prisims(i).Move(inDx, inDy, inDz)
        Next i
    End Sub
    Public Sub Scale(ByVal inDx As Double, ByVal inDy As Double, ByVal inDz As Double)
        Dim i As Integer
        For i = 1 To Count()
            Prisims(i).Scale(inDx, inDy, inDz)
        Next i
    End Sub
    Public Function RotateAboutZ(ByRef CX As Double, ByRef CY As Double) As Object
        Dim i As Integer
        For i = 1 To Count()
            Prisims(i).RotateAboutZ(CX, CY)
        Next i
    End Function
    ''' <summary>
    ''' Prisms whose Alive flag is False do not widen the extents.
    ''' </summary>
    Public Sub UpdateBounds3D(ByRef inBound As sBounds3D, Optional ByVal CoordType As CoordinateTypes = CoordinateTypes.Model)
        Dim i As Integer
        For i = 1 To Count()
            If Prisims(i).Alive Then Prisims(i).UpdateBounds3D(inBound, CoordType)
        Next i
    End Sub
    Public Sub UpdateBounds2D(ByRef inBound As sBounds2D, Optional ByVal CoordType As CoordinateTypes = CoordinateTypes.Projected)
        Dim i As Integer
        For i = 1 To Count()
            If Prisims(i).Alive Then Prisims(i).UpdateBounds2D(inBound, CoordType)
        Next i
    End Sub

    Public Sub CopyModelToProj()
        Dim i As Integer
        For i = 1 To Count()
            Prisims(i).CopyModelToProj()
        Next i
    End Sub
    ''' <summary>
    ''' Transforms reach every prism regardless of Alive, so prisms that are not shown stay in step
    ''' with the rest.
    ''' </summary>
    Public Function TransformByMatrix(ByVal inMat As sMatrix) As Boolean
        Dim i As Integer
        For i = 1 To Count()
            Prisims(i).TransformByMatrix(inMat)
        Next i
    End Function

    Public Function ProjectByMatrix(ByVal inMat As sMatrix) As Boolean
        Dim i As Integer
        For i = 1 To Count()
            Prisims(i).ProjectByMatrix(inMat)
        Next i
    End Function

    ''' <summary>
    ''' Every prism is passed to the viewer without the Alive and Visible checks that Draw2D
    ''' applies.
    ''' </summary>
    Public Function RenderOnOGL(ByVal inViewer As cGraphicViewrOGL) As FunctionResponse
        Dim i As Integer
        For i = 1 To Count()
            Prisims(i).RenderOnOGL(inViewer)
        Next i
    End Function
    Public Function Draw2D(ByVal inPaper As System.Drawing.Graphics, ByVal inViewer As cGraphicViewerGDI, Optional ByVal SetDrawProps As Boolean = True, Optional ByVal DrawInvisible As Boolean = False) As Boolean
        Dim i As Integer
        ' Bounded by Count, so a set with no array allocated draws nothing.
        For i = 1 To Count()
            If Prisims(i).Alive And Prisims(i).DrawProps.Visible Then
                Prisims(i).Draw2D(inPaper, inViewer, SetDrawProps, DrawInvisible)
            End If
        Next i
    End Function

    Public Function SelectAtPoint2D(ByVal inXp As Double, ByVal inYp As Double) As sGMAreas
    End Function
    ''' <summary>
    ''' Only the prisms' Selected flags are cleared; the selection state inside each prism's Solids
    ''' is not touched here.
    ''' </summary>
    Public Sub ClearSelection()
        Dim i As Integer
        For i = 1 To Count()
            Prisims(i).Selected = False
        Next i
    End Sub


End Structure
