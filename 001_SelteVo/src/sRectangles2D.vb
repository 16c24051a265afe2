Option Compare Text
Option Strict Off
Option Explicit On

''' <summary>
''' 1-based list of rectangles (view outlines on a sheet) with the Outline that holds them; used to
''' lay views out in rows and split the rows into sheets.
''' </summary>
Public Structure sRectangles2D
    Public IDName As String
    Public Items() As sRectangle2D
    Public Outline As sRectangle2D

    Public Function Count() As Integer
        If Items Is Nothing Then
            ReDim Items(0)
            Return 0
        End If
        Return Items.GetUpperBound(0)
    End Function

    Default Public Property Item(ByVal Index As Integer) As sRectangle2D
        Get
            Return Items(Index)
        End Get
        Set(ByVal value As sRectangle2D)
            Items(Index) = value
        End Set
    End Property

    Public Sub Add(ByVal inRect As sRectangle2D)
        Dim n As Integer = Count()
        ReDim Preserve Items(n + 1)
        Items(n + 1) = inRect
    End Sub

    Public Sub Move(ByVal inDx As Double, ByVal inDy As Double)
        For i As Integer = 1 To Count()
            Items(i).Move(inDx, inDy)
        Next
        Outline.Move(inDx, inDy)
    End Sub

    ''' <summary>
    ''' The rectangle that just holds all items.
    ''' </summary>
    Public Function ComputeSize() As sRectangle2D
        Dim n As Integer = Count()
        If n = 0 Then Return New sRectangle2D(0, 0, 0, 0)
        Dim x1 As Double = Double.MaxValue, y1 As Double = Double.MaxValue, x2 As Double = -Double.MaxValue, y2 As Double = -Double.MaxValue
        For i As Integer = 1 To n
            x1 = Math.Min(x1, Items(i).X1) : y1 = Math.Min(y1, Items(i).Y1)
            x2 = Math.Max(x2, Items(i).X1 + Items(i).Width) : y2 = Math.Max(y2, Items(i).Y1 + Items(i).Height)
        Next
        Return New sRectangle2D(x1, y1, x2 - x1, y2 - y1)
    End Function

    ''' <summary>
    ''' Lays the items out in rows from the left, inGapX apart, starting a new row below when the
    ''' next item would pass inWidth; rows are inGapY apart, the first with its top at Y = 0. Within a
    ''' row the items line up on their bottoms (Bot), tops (Top) or middles (Mid).
    ''' </summary>
    Public Sub ArrangeAlongWidth(ByVal inGapX As Double, ByVal inWidth As Double, ByVal inGapY As Double, ByVal inAlign As VerAlignTypes)
        Dim n As Integer = Count()
        Dim i As Integer = 1
        Dim top As Double = 0
        While i <= n
            ' Take the items of this row.
            Dim j As Integer = i
            Dim w As Double = Items(i).Width
            Dim h As Double = Items(i).Height
            While j < n AndAlso w + inGapX + Items(j + 1).Width <= inWidth
                j += 1
                w += inGapX + Items(j).Width
                h = Math.Max(h, Items(j).Height)
            End While
            Dim x As Double = 0
            For k As Integer = i To j
                Items(k).X1 = x
                Select Case inAlign
                    Case VerAlignTypes.Top : Items(k).Y1 = top - Items(k).Height
                    Case VerAlignTypes.Mid : Items(k).Y1 = top - h / 2 - Items(k).Height / 2
                    Case Else : Items(k).Y1 = top - h
                End Select
                x += Items(k).Width + inGapX
            Next
            top -= h + inGapY
            i = j + 1
        End While
    End Sub

    ''' <summary>
    ''' Splits the arranged items, in order, into groups each no taller than inHeight (an item
    ''' taller than that gets a group of its own); the result is 1-based.
    ''' </summary>
    Public Function GetGroupsForHeight(ByVal inHeight As Double) As sRectangles2D()
        Dim groups(0) As sRectangles2D
        Dim cur As sRectangles2D
        Dim curTop, curBot As Double
        For i As Integer = 1 To Count()
            Dim t As Double = Items(i).Y1 + Items(i).Height, b As Double = Items(i).Y1
            If cur.Count > 0 AndAlso Math.Max(curTop, t) - Math.Min(curBot, b) > inHeight + cApp.Tol.PointMerge Then
                ReDim Preserve groups(groups.Length)
                groups(groups.GetUpperBound(0)) = cur
                cur = New sRectangles2D
            End If
            If cur.Count = 0 Then
                curTop = t : curBot = b
            Else
                curTop = Math.Max(curTop, t) : curBot = Math.Min(curBot, b)
            End If
            cur.Add(Items(i))
        Next
        If cur.Count > 0 Then
            ReDim Preserve groups(groups.Length)
            groups(groups.GetUpperBound(0)) = cur
        End If
        Return groups
    End Function
End Structure
