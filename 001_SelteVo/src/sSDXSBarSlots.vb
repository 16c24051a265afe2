' Lays out reinforcing bar positions in a section as a set of points, with each point's W holding
' its row number, or 1. One constructor spreads bars evenly across a net width in as many rows as
' the minimum spacing needs. The other fills a web width first and then steps the remaining bars
' out into left and right flanges. Points are centred on X = 0 with the first row at Y = 0, and
' the move, rotate and flip calls then place them in the section.
Option Explicit On
Option Strict Off

Public Structure sSDXSBarSlots
   Public Slots As sPoints2D
   Private myNRow As Integer
   Private myNCol As Integer

   Public Sub New(inNetWid As Double, inNBars As Integer, inMinBarCC As Double)
      Dim ii As Integer
      Dim rows As Integer
      Dim cols As Integer
      Dim locx As Double
      Dim locy As Double
      Dim spcx As Double
      Dim holder As Exception = Nothing
      Dim i As Integer
      Dim j As Integer

      If inNBars = 1 Then
         Slots = New sPoints2D(1)
         Slots(1) = New sPoint2D(0, 0)
         myNRow = 1
         myNCol = 1
         Exit Sub
      End If

      ' i is how many bars fit in one row at the minimum spacing, with CInt rounding to nearest.
      ' For net width 10, spacing 3 and 6 bars, i is 4, giving 2 rows of 4 columns: 8 slots, more
      ' than the bar count, with bars 10/3 apart.
      i = CInt(inNetWid / inMinBarCC) + 1
      If i >= inNBars Then
         rows = 1
         cols = inNBars
      Else
         Try
            rows = CInt(Math.Ceiling(inNBars / i))
            cols = i
         Catch holder
            Select Case cApp.ForRelease
               Case True
            End Select
         End Try
      End If
      If cols > 1 Then spcx = (inNetWid) / (cols - 1) Else spcx = 0
      j = rows * cols
      Slots = New sPoints2D(j)
      For ii = 1 To rows
         locy = (ii - 1) * inMinBarCC
         i = 0
         ' Odd columns step in from the left edge and even columns from the right edge, so the
         ' slot order alternates outer left, outer right, moving inward. With 4 columns and width
         ' 10 the x values in order are -5, 5, -1.67 and 1.67.
         For jj As Integer = 1 To cols Step 2
            i += 1
            locx = (i - 1) * spcx - inNetWid / 2
            j = (ii - 1) * cols + jj
            Slots(j) = New sPoint2D(locx, locy)
            Slots.Points(j).W = ii
         Next jj
         i = 0
         For jj As Integer = 2 To cols Step 2
            i += 1
            locx = inNetWid / 2 - (i - 1) * spcx
            j = (ii - 1) * cols + jj
            Slots(j) = New sPoint2D(locx, locy)
            Slots.Points(j).W = ii
         Next jj
      Next ii
      myNRow = rows
      myNCol = cols
   End Sub

   Public Sub New(inWebW As Double, inLeftW As Double, inRightW As Double, inNBars As Integer, inMinBarCC As Double)
      Dim lftx As Double
      Dim rhtx As Double
      Dim j As Integer
      Dim i As Integer
      Dim ldx As Integer
      Dim cnt As Integer
      Dim spcx As Double

      Select Case inNBars
         Case 1
            Slots = New sPoints2D(1)
            Slots(1) = New sPoint2D(0, 0)
            myNRow = 1
            myNCol = 1
            Exit Sub

         Case 2
            Slots = New sPoints2D(2)
            Slots(1) = New sPoint2D(-inWebW / 2, 0)
            Slots(2) = New sPoint2D(inWebW / 2, 0)
            myNRow = 1
            myNCol = 2
            Exit Sub

         Case Else
            Slots = New sPoints2D(inNBars * 2)
      End Select

      ' Web bars number up to webW divided by the spacing, capped at inNBars, and are set across
      ' the web in the same alternating order; the rest, ldx, go to the flanges. When the web fits
      ' no bar, every bar goes to the flanges.
      i = CInt(inWebW / inMinBarCC)
      If i > inNBars Then i = inNBars
      ldx = inNBars - i
      j = 0
      cnt = 0
      If i > 1 Then spcx = (inWebW) / (i - 1) Else spcx = 0
      For ii As Integer = 1 To i Step 2
         cnt = cnt + 1
         j = j + 1
         Dim locx As Double = (cnt - 1) * spcx - inWebW / 2
         Slots(j) = New sPoint2D(locx, 0)
         Slots.Points(j).W = 1.0R
      Next ii
      cnt = 0
      For ii As Integer = 2 To i Step 2
         cnt = cnt + 1
         j = j + 1
         Dim locx As Double = inWebW / 2 - (cnt - 1) * spcx
         Slots(j) = New sPoint2D(locx, 0)
         Slots.Points(j).W = 1.0R
      Next ii
      ' Flange bars start 1.5 spacings past each web face and alternate left then right. A side
      ' already at its flange width leaves its turn to the other; only with both full is a bar
      ' used up unplaced, so fewer than inNBars slots can result.
      If ldx > 0 Then
         ' Positions are distances from the section centre and are compared with inLeftW and
         ' inRightW, so those limits are measured from the centre too. With web 12 and spacing 4,
         ' the first flange bars sit at -12 and 12.
         lftx = inWebW / 2 + inMinBarCC * 1.5R
         rhtx = inWebW / 2 + inMinBarCC * 1.5R
         i = 0
         Do While i < ldx
            If lftx < inLeftW Then
               j = j + 1
               Slots(j) = New sPoint2D(-lftx, 0)
               Slots.Points(j).W = 1.0R
               lftx = lftx + inMinBarCC
               i = i + 1
            ElseIf rhtx >= inRightW Then
               i = i + 1
            End If
            If i >= ldx Then Exit Do
            If rhtx < inRightW Then
               j = j + 1
               Slots(j) = New sPoint2D(rhtx, 0)
               Slots.Points(j).W = 1.0R
               rhtx = rhtx + inMinBarCC
               i = i + 1
            ElseIf lftx >= inLeftW Then
               i = i + 1
            End If
         Loop
      End If
      ' Trims to the slots filled; for three or more bars this constructor leaves Rows and Cols at
      ' zero.
      ReDim Preserve Slots.Points(j)
   End Sub

   Public Sub FlipAboutX()
      Slots.FlipAboutX()
   End Sub

   Public Sub Move(inDx As Double, inDy As Double)
      Slots.Move(inDx, inDy)
   End Sub

   Public Sub Rotate(inAng As Double)
      Slots.Rotate(inAng)
   End Sub

   Public ReadOnly Property Rows() As Integer
      Get
         Return myNRow
      End Get
   End Property

   Public ReadOnly Property Cols() As Integer
      Get
         Return myNCol
      End Get
   End Property

End Structure
