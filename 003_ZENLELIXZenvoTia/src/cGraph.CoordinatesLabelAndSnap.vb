Imports System.Drawing

Partial Public Class cGraph
  Inherits cModelBase


#Region " Private fields "


#End Region 'Private fields

#Region " Private properties"
  '
  'These properties are not shown in the property pages.
  'They should not be shown in the property grid
  'and they should not be copied, cloned, etc.
  '


#End Region 'Private properties


  Public Function GetCoordinatesLabel(ByVal MyType As cGraph.eCoordinatesLabelType, ByVal x As Double, ByVal y As Double, ByVal SecondaryX As String, ByVal SecondaryY As String, Optional ByVal PFNumber As Integer = -1, Optional ByVal PFPoint As Integer = -1) As String

    Dim MyAxis As cGraphAxis
    Dim CoordinatesLabel As String
    Dim CoordinateText As String
    Dim SecondaryText As String
    Dim SecondaryExists As Boolean
    Dim MyExtent As eCoordinatesLabelTextExtent
    Dim XYText As String
    Dim UnitsText As String = ""
    '
    CoordinatesLabel = ""

    ' Max and Min labels use their own extent setting. The others use the coordinates extent.
    If MyType = eCoordinatesLabelType.NotSnapped Then
      MyExtent = m_CoordinatesLabelTextExtent
    ElseIf MyType = eCoordinatesLabelType.Snapped Then
      MyExtent = m_CoordinatesLabelTextExtent
      CoordinatesLabel = CoordinatesLabel & "Snapped to" & Space(1)
    ElseIf MyType = eCoordinatesLabelType.Max Then
      MyExtent = m_MaxMinLabelTextExtent
      CoordinatesLabel = CoordinatesLabel & "Max:" & Space(1)
    ElseIf MyType = eCoordinatesLabelType.Min Then
      MyExtent = m_MaxMinLabelTextExtent
      CoordinatesLabel = CoordinatesLabel & "Min:" & Space(1)
    End If

    SecondaryExists = False
    CoordinateText = ""

    Dim XYValue As Double
    Dim i As Integer
    For i = 1 To 2

      If i = 1 Then
        MyAxis = XAxis
        SecondaryText = SecondaryX
        XYValue = x
      Else
        MyAxis = YAxis
        SecondaryText = SecondaryY
        XYValue = y
      End If

      With MyAxis
        If .SecondaryAxis.ReplacesPrimaryAxis And SecondaryText <> "" Then
          XYText = SecondaryText
        Else
          XYText = cDisplayUnit.GetDisplayValueWithNoConversion(XYValue, .UnitsTypeForLabels)
          If UnitsText <> "" Then
            XYText = XYText & Space(1) & UnitsText
          End If
          If Not .SecondaryAxis.ReplacesPrimaryAxis And SecondaryText <> "" Then
            SecondaryExists = True
          End If
        End If
      End With

      CoordinateText = CoordinateText & XYText
      ' After the X pass the text is "(x, ", and the Y pass closes it. For example, the result
      ' is "(1.5, 2)".
      If i = 1 Then
        CoordinateText = "(" & CoordinateText & "," & Space(1)
      Else
        CoordinateText = CoordinateText & ")"
      End If

    Next

    CoordinatesLabel = CoordinatesLabel & CoordinateText

    Select Case MyExtent
      Case eCoordinatesLabelTextExtent.PrimaryAndSecondary, eCoordinatesLabelTextExtent.PrimaryAndSecondaryAndPointInfo
        ' When either axis has a secondary value that does not replace its primary, both
        ' non-empty secondary strings are listed.
        If SecondaryExists Then
          CoordinatesLabel = CoordinatesLabel & Space(3) & "("
          If SecondaryX <> "" Then
            CoordinatesLabel = CoordinatesLabel & SecondaryX
          End If
          If SecondaryY <> "" Then
            If SecondaryX <> "" Then
              CoordinatesLabel = CoordinatesLabel & "," & Space(1)
            End If
            CoordinatesLabel = CoordinatesLabel & SecondaryY
          End If
          CoordinatesLabel = CoordinatesLabel & ")"
        End If
    End Select

    Select Case MyExtent
      Case eCoordinatesLabelTextExtent.PrimaryAndPointInfo, eCoordinatesLabelTextExtent.PrimaryAndSecondaryAndPointInfo
        If PFNumber >= 0 Then
          CoordinatesLabel = CoordinatesLabel & Space(3) & "["

          ' PFNumber must be a valid index whenever it is 0 or more. A blank legend falls back
          ' to the function number.
          If Trim(m_PlotFunction(PFNumber).LegendText) <> "" Then
            CoordinatesLabel = CoordinatesLabel & m_PlotFunction(PFNumber).LegendText
          Else
            CoordinatesLabel = CoordinatesLabel & "Plot Function" & Space(1) & CStr(PFNumber)
          End If

          If PFPoint >= 0 Then
            CoordinatesLabel = CoordinatesLabel & ", Point" & Space(1) & CStr(PFPoint)
          End If

          CoordinatesLabel = CoordinatesLabel & "]"
        End If
    End Select


    ' Indicate the snapping range if we snapped to the line segment
    If MyType = eCoordinatesLabelType.Snapped And PFNumber >= 0 And PFPoint >= 0 Then
      If m_SnapType = eSnapType.ToPlotFunctionLine Then
        Dim StartLeft As Integer
        Dim StopRight As Integer
        Dim MrgX As Integer
        Dim MrgY As Integer
        StartLeft = PFPoint
        StopRight = PFPoint
        Select Case m_SnapToFunctionLineDirection
          Case eSnapToFunctionLineDirection.Horizontal
            ' No run is searched when the secondary axis replaces the primary, so no
            ' Before/After text is added.
            If Not m_YAxis.SecondaryAxis.ReplacesPrimaryAxis Then

              ' We want to allow for a tolerance that is 10 digits smaller than the total range
              Dim yMrg As Double

              ' The tolerance is the saved vertical range times 1e-10. For example, a range of
              ' 0..500 gives 5e-8.
              yMrg = (Math.Abs(m_SavedEndY - m_SavedStartY)) * 1.0E-10

              ' Point was snapped so it belongs on the line
              ' If the points before and after were also snapped, then they have the same y coordinate
              For MrgX = PFPoint - 1 To 0 Step -1
                ' This walks left from the snapped point while each neighbour's unscaled Y
                ' matches within yMrg, so StartLeft ends at the first point of that flat run.
                If Math.Abs(m_PlotFunction(PFNumber).PlotPoints.Item(PFPoint).Y - m_PlotFunction(PFNumber).PlotPoints.Item(MrgX).Y) <= yMrg Then
                  StartLeft = MrgX
                Else
                  Exit For
                End If
              Next

              For MrgX = PFPoint + 1 To m_PlotFunction(PFNumber).PlotPoints.Count - 1
                If Math.Abs(m_PlotFunction(PFNumber).PlotPoints.Item(PFPoint).Y - m_PlotFunction(PFNumber).PlotPoints.Item(MrgX).Y) <= yMrg Then
                  StopRight = MrgX
                Else
                  Exit For
                End If
              Next
            End If
          Case eSnapToFunctionLineDirection.Vertical
            If Not m_XAxis.SecondaryAxis.ReplacesPrimaryAxis Then

              ' We want to allow for a tolerance that is 10 digits smaller than the total range
              Dim xMrg As Double

              xMrg = (Math.Abs(m_SavedEndX - m_SavedStartX)) * 1.0E-10
              ' Point was snapped so it belongs on the line
              ' If the points before and after were also snapped, then they have the same x coordinate
              For MrgY = PFPoint - 1 To 0 Step -1
                If Math.Abs(m_PlotFunction(PFNumber).PlotPoints.Item(PFPoint).X - m_PlotFunction(PFNumber).PlotPoints.Item(MrgY).X) <= xMrg Then
                  StartLeft = MrgY
                Else
                  Exit For
                End If
              Next
              For MrgY = PFPoint + 1 To m_PlotFunction(PFNumber).PlotPoints.Count - 1
                If Math.Abs(m_PlotFunction(PFNumber).PlotPoints.Item(PFPoint).X - m_PlotFunction(PFNumber).PlotPoints.Item(MrgY).X) <= xMrg Then
                  StopRight = MrgY
                Else
                  Exit For
                End If
              Next
            End If
        End Select


        ' The Before/After text is added only when the run holds more than the snapped point
        ' itself.
        If StartLeft <> StopRight Then
          Dim LineText As String
          LineText = Space(3) & "{Before:" & Space(1)
          LineText = LineText & cDisplayUnit.GetDisplayValueWithNoConversion(m_PlotFunction.Item(PFNumber).PlotPoints.Item(StartLeft).X, m_XAxis.UnitsTypeForLabels)
          LineText = LineText & "," & Space(1)
          LineText = LineText & cDisplayUnit.GetDisplayValueWithNoConversion(m_PlotFunction.Item(PFNumber).PlotPoints.Item(StartLeft).Y, m_YAxis.UnitsTypeForLabels)
          LineText = LineText & Space(4) & "After:" & Space(1)
          LineText = LineText & cDisplayUnit.GetDisplayValueWithNoConversion(m_PlotFunction.Item(PFNumber).PlotPoints.Item(StopRight).X, m_XAxis.UnitsTypeForLabels)
          LineText = LineText & "," & Space(1)
          LineText = LineText & cDisplayUnit.GetDisplayValueWithNoConversion(m_PlotFunction.Item(PFNumber).PlotPoints.Item(StopRight).Y, m_YAxis.UnitsTypeForLabels)
          LineText = LineText & "}"
          CoordinatesLabel = CoordinatesLabel & LineText
        End If
      End If
    End If


    Return CoordinatesLabel
  End Function

  ' Given the coordinates of a point in x,y space, 
  ' Return the coordinates of the mouse pixel
  ' that would point to that x,y.
  ' Returns FALSE if x or y is zero on a log axis.
  Public Function SetMousePixelsFromCoordinates(ByVal x As Double, ByVal y As Double, ByRef MouseX As Double, ByRef MouseY As Double) As Boolean

    SetMousePixelsFromCoordinates = True
    ' Determine if the returned point is valid
    If m_XAxis.AxisType = cGraphAxis.eAxisType.Log Then
      ' Only an exact zero clears the result. MouseX is still written from the unconverted
      ' value, so callers must check the return value before using it.
      If x = 0.0# Then
        SetMousePixelsFromCoordinates = False
      Else
        x = Math.Log10(x)
      End If
    End If
    ' This maps the start of the range to the left edge and the end to the right edge. For
    ' example, X=50, Width=400, range 0..10 and x=2.5 give 50 + 400*2.5/10 = 150. Equal start
    ' and end give an infinite or NaN pixel.
    MouseX = m_SavedPlotRectangle.X +
              (m_SavedPlotRectangle.Width * (x - m_SavedStartX)) /
              (m_SavedEndX - m_SavedStartX)

    If m_YAxis.AxisType = cGraphAxis.eAxisType.Log Then
      If y = 0.0# Then
        SetMousePixelsFromCoordinates = False
      Else
        y = Math.Log10(y)
      End If
    End If
    ' This is measured from the top, so EndY maps to Y and StartY maps to Y+Height. For example,
    ' Y=20, Height=300, range 0..10 and y=5 give 20 - 300*(5-10)/10 = 170.
    MouseY = m_SavedPlotRectangle.Y -
              (m_SavedPlotRectangle.Height * (y - m_SavedEndY) /
              (m_SavedEndY - m_SavedStartY))

  End Function

  Public Function GetPixelLengthVertical() As Double
    ' This is the data units per vertical pixel, in log10 units on a log axis. For example, a
    ' range of 0..10 over 500 pixels gives 0.02.
    Return (m_SavedEndY - m_SavedStartY) / m_SavedPlotRectangle.Height
  End Function

  Private Sub m_PicBox_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_PicBox.SizeChanged
    DrawNow(True, True)
  End Sub

  ' Determine if snapping to the plot function in the 
  ' indicated range is possible.
  Private Function DoSnap(ByVal x As Integer, ByVal y As Integer, ByRef SnapX As Integer, ByRef SnapY As Integer, ByRef PFNumber As Integer, ByRef PFPoint As Integer) As Boolean

    Dim StartPoint As Integer
    Dim StopPoint As Integer

    Dim HaveSnap As Boolean
    Dim Dist As Double
    Dim BestDist As Double
    Dim Tolerance As Double = CDbl(Me.m_SnapTolerance)

    Dim StartX As Double
    Dim StopX As Double
    Dim StartY As Double
    Dim StopY As Double

    ' Initialize best snap distance as our snap tolerance.
    ' If we don't find any point within this range then
    ' no snapping occurs.
    BestDist = Tolerance

    Try

      HaveSnap = False
      PFNumber = -1
      PFPoint = -1

      ' Determine if we are snapping.
      ' If so, look for a plot function that spans this x coordinate
      ' and is at least one point within range.
      ' Don't snap to vertex if mouse cursor is outside the plot rectangle.

      If Not m_SavedPlotRectangle.Contains(x, y) Then Return False

      ' Don't snap if we are doing an annotation drag because that 
      ' gives the impression that we are snapping to the annotation, 
      ' which isn't the case.
      If m_DoingAnnotationDrag Then Return False

      ' Don't snap if we are doing a zoom.  This seems to be needed
      ' to avoid slowing down the response to the mouse.
      If m_DoingZoom Then Return False

      Select Case m_SnapType

        Case eSnapType.None
          Return False

        Case eSnapType.ToPoints
          ' Point snapping searches every function.
          StartPoint = 0
          StopPoint = Me.PlotFunction.Count - 1

        Case eSnapType.ToPlotFunctionLine
          Dim FoundOne As Boolean
          FoundOne = False
          If (Me.PlotFunction.Count > 0) Then
            If (Me.m_SnapFunction >= 0) And
                (Me.m_SnapFunction <= (Me.PlotFunction.Count - 1)) Then
              If Me.PlotFunction.Item(m_SnapFunction).Alive Then
                FoundOne = True
                StartPoint = m_SnapFunction
                StopPoint = StartPoint
                ' PFNumber is set before any point is tested. It stays at the snap function even
                ' when nothing snaps, so the return value must be checked before it is used.
                PFNumber = StartPoint
              End If
            End If
          End If
          If Not FoundOne Then Return False
      End Select

      StartX = m_SavedStartX
      StopX = m_SavedEndX

      ' The saved range is in log10 units on a log axis. It is turned back into data units here,
      ' and the pixel formulas below take Log10 of it again.
      If m_XAxis.AxisType = cGraphAxis.eAxisType.Log Then
        StartX = 10.0# ^ StartX
        StopX = 10.0# ^ StopX
      End If

      StartY = m_SavedStartY
      StopY = m_SavedEndY

      If m_YAxis.AxisType = cGraphAxis.eAxisType.Log Then
        StartY = 10.0# ^ StartY
        StopY = 10.0# ^ StopY
      End If

      Dim i As Integer
      Dim MyFunction As cGraphPlotFunction
      For i = StartPoint To StopPoint

        MyFunction = Me.PlotFunction.Item(i)

        ' Functions that are not alive, hidden or empty are never snapped to.
        If MyFunction.Alive And MyFunction.Visible And MyFunction.PlotPoints.Count > 0 Then

          Dim SkipIt As Boolean
          Dim k As Integer
          Dim xval As Integer
          Dim yval As Integer
          For k = 0 To MyFunction.PlotPoints.Count - 1

            SkipIt = False
            If m_SnapType = eSnapType.ToPoints Then
              SkipIt = True
            End If

            If m_SnapType = eSnapType.ToPlotFunctionLine Then
              If m_SnapToFunctionLineDirection = eSnapToFunctionLineDirection.Vertical Then
                If m_SnapToFunctionLineType = eSnapToFunctionLineType.LineAndPoints Then
                  SkipIt = True
                End If
              Else
                If m_SnapToFunctionLineDirection = eSnapToFunctionLineDirection.Horizontal Then
                  If m_SnapToFunctionLineType = eSnapToFunctionLineType.LineAndPoints Then
                    If m_SnapToFunctionLinePointType = eSnapToFunctionLinePointType.ToMouseCursor Then
                      SkipIt = True
                    End If
                  End If
                End If
              End If
            End If

            ' Despite its name, SkipIt set True here means this point's x pixel is computed and
            ' checked against the plot rectangle. It does not drop the point.
            If SkipIt Then

              ' Calculate x pixel location for this point.
              If m_XAxis.AxisType = cGraphAxis.eAxisType.Linear Then
                ' The scaled point value is mapped across the plot width. For example, X=50,
                ' Width=400, range 0..100 and a value of 25 give 50 + 0.25*400 = 150.
                xval = CInt(m_SavedPlotRectangle.X +
                            (MyFunction.PlotPoints.Item(k).X * MyFunction.ScaleFactorX -
                            StartX) / (StopX - StartX) * m_SavedPlotRectangle.Width)
              ElseIf m_XAxis.AxisType = cGraphAxis.eAxisType.Log Then
                ' Log10 is undefined for zero or negative values, so such a point is skipped
                ' rather than mapped.
                If MyFunction.PlotPoints.Item(k).X * MyFunction.ScaleFactorX <= 0.0# Then
                  ' This should never happen, but just continue if it does happen.
                  Continue For
                End If
                ' On a log axis the position is proportional in log10 space. For example, range
                ' 1..1000, a value of 10 and Width=400 give 1/3*400 = 133.3 past X, which CInt
                ' rounds.
                xval = CInt(m_SavedPlotRectangle.X +
                            (Math.Log10(MyFunction.PlotPoints.Item(k).X * MyFunction.ScaleFactorX) -
                            Math.Log10(StartX)) /
                            (Math.Log10(StopX) -
                            Math.Log10(StartX)) *
                            m_SavedPlotRectangle.Width)
              End If

              ' Make sure x location is within range
              If xval < m_SavedPlotRectangle.X OrElse
                 xval > m_SavedPlotRectangle.X + m_SavedPlotRectangle.Width Then
                ' Points whose pixel falls outside the plot rectangle cannot be snapped to.
                Continue For
              End If
            End If

            SkipIt = False
            If m_SnapType = eSnapType.ToPoints Then
              SkipIt = True
            End If

            If m_SnapType = eSnapType.ToPlotFunctionLine Then
              If m_SnapToFunctionLineDirection = eSnapToFunctionLineDirection.Horizontal Then
                If m_SnapToFunctionLineType = eSnapToFunctionLineType.LineAndPoints Then
                  SkipIt = True
                End If
              Else
                If m_SnapToFunctionLineDirection = eSnapToFunctionLineDirection.Vertical Then
                  If m_SnapToFunctionLineType = eSnapToFunctionLineType.LineAndPoints Then
                    If m_SnapToFunctionLinePointType = eSnapToFunctionLinePointType.ToMouseCursor Then
                      SkipIt = True
                    End If
                  End If
                End If
              End If
            End If

            ' In the same way, SkipIt True here means the y pixel is computed and range-checked
            ' for this point.
            If SkipIt Then

              ' Calculate y pixel location for this point.
              If m_YAxis.AxisType = cGraphAxis.eAxisType.Linear Then
                ' The Height is subtracted so larger values sit higher on screen. For example,
                ' Y=20, Height=300, range 0..10 and a value of 5 give 20 + 300 - 150 = 170.
                yval = CInt(m_SavedPlotRectangle.Y +
                           m_SavedPlotRectangle.Height -
                           (MyFunction.PlotPoints.Item(k).Y * MyFunction.ScaleFactorY -
                           StartY) / (StopY - StartY) * m_SavedPlotRectangle.Height)

              ElseIf m_YAxis.AxisType = cGraphAxis.eAxisType.Log Then
                If MyFunction.PlotPoints.Item(k).Y * MyFunction.ScaleFactorY <= 0.0# Then
                  ' This should never happen, but just continue if it does happen.
                  Continue For
                End If
                yval = CInt(m_SavedPlotRectangle.Y +
                            m_SavedPlotRectangle.Height -
                           (Math.Log10(MyFunction.PlotPoints.Item(k).Y * MyFunction.ScaleFactorY) -
                           Math.Log10(StartY)) /
                           (Math.Log10(StopY) -
                           Math.Log10(StartY)) *
                           m_SavedPlotRectangle.Height)

              End If

              ' Make sure y location is within range
              If yval > m_SavedPlotRectangle.Y + m_SavedPlotRectangle.Height OrElse
                 yval < m_SavedPlotRectangle.Y Then
                Continue For
              End If
            End If

            ' At this point we are within the x,y range.

            ' Check it out in more detail.  If distance looks good,
            ' set up the point and function of the best snap so far.
            Select Case m_SnapType

              Case eSnapType.None
                ' We will never get here

              Case eSnapType.ToPoints
                ' Point snapping uses the straight-line pixel distance.
                Dist = Math.Sqrt((xval - x) ^ 2 + (yval - y) ^ 2)

              Case eSnapType.ToPlotFunctionLine

                Select Case Me.m_SnapToFunctionLineType

                  Case eSnapToFunctionLineType.LineOnly
                    Select Case Me.m_SnapToFunctionLineDirection
                      Case eSnapToFunctionLineDirection.Horizontal
                        Dist = Math.Abs(yval - y)
                      Case eSnapToFunctionLineDirection.Vertical
                        Dist = Math.Abs(xval - x)
                    End Select

                  Case eSnapToFunctionLineType.LineAndPoints
                    Select Case Me.m_SnapToFunctionLinePointType

                      ' Crosshair snapping measures along one axis only, so the point with the
                      ' nearest row or column wins.
                      Case eSnapToFunctionLinePointType.ToMouseCrosshair
                        Select Case Me.m_SnapToFunctionLineDirection
                          Case eSnapToFunctionLineDirection.Horizontal
                            Dist = Math.Abs(yval - y)
                          Case eSnapToFunctionLineDirection.Vertical
                            Dist = Math.Abs(xval - x)
                        End Select

                      Case eSnapToFunctionLinePointType.ToMouseCursor
                        Dist = Math.Sqrt((xval - x) ^ 2 + (yval - y) ^ 2)

                    End Select

                End Select

            End Select

            ' Determine if this point is closest so far
            If Dist <= BestDist Then
              ' BestDist starts at the tolerance, so nothing farther than m_SnapTolerance pixels
              ' snaps. The <= test lets a later point at the same distance replace an earlier
              ' one.
              HaveSnap = True
              BestDist = Dist
              PFNumber = i
              PFPoint = k

              ' Set up the x and y coordinate of the snapped point
              Select Case m_SnapType

                Case eSnapType.None
                  ' This should never happen

                Case eSnapType.ToPoints
                  SnapX = xval
                  SnapY = yval

                Case eSnapType.ToPlotFunctionLine
                  ' For line snapping only one output coordinate is written. The other keeps
                  ' whatever value the caller passed in.
                  Select Case Me.m_SnapToFunctionLineDirection
                    Case eSnapToFunctionLineDirection.Horizontal
                      ' Since we move horizontally based on the x coordinate of the mouse cursor
                      ' the y coordinate best represents the true location, so snap to that.
                      SnapY = yval
                    Case eSnapToFunctionLineDirection.Vertical
                      ' Similarly, use x value
                      SnapX = xval
                  End Select

              End Select

            End If

          Next 'k

        End If

      Next 'i

      DoSnap = HaveSnap

    Catch ex As Exception
      ' Any exception reports no snap. The ByRef outputs may already have been partly changed by
      ' then.
      DoSnap = False
    End Try

    Return DoSnap

  End Function

  ' Determine if snapping to the plot function in the 
  ' indicated range is possible.
  Private Function DoSnapForRightClick(ByVal x As Integer, ByVal y As Integer, ByRef PFNumber As Integer) As Boolean
    ' Only the nearest function is returned, not a point on it.
    Dim i As Integer
    Dim PlotFunction As cGraphPlotFunction

    ' Tolerance for the point-on-line test
    Dim factor As Double = CDbl(Me.m_SnapTolerance)

    ' Initialize best snap distance as twice our snap tolerance.
    ' If we don't find any point within this range then
    ' no snapping occurs.
    Dim BestDist As Double = 2 * factor

    Dim HaveSnap As Boolean
    Dim Dist As Double
    Dim xtmp As Double
    Dim ytmp As Double
    Dim StartX As Double
    Dim StopX As Double
    Dim StartY As Double
    Dim StopY As Double
    Dim ix1 As Double
    Dim iy1 As Double
    Dim ix2 As Double
    Dim iy2 As Double
    Dim dRs As Double

    Dim k As Integer

    Try

      HaveSnap = False

      ' Don't snap to vertex if mouse cursor is outside the plot rectangle.

      If Not m_SavedPlotRectangle.Contains(x, y) Then Return False

      ' Don't snap if we are doing an annotation drag because that 
      ' gives the impression that we are snapping to the annotation, 
      ' which isn't the case.
      If m_DoingAnnotationDrag Then Return False

      ' Don't snap if we are doing a zoom.  This seems to be needed
      ' to avoid slowing down the response to the mouse.
      If m_DoingZoom Then Return False

      ' Look for a plot function that spans this x coordinate
      ' and is at least one point within range.

      PFNumber = -1

      StartX = m_SavedStartX
      StopX = m_SavedEndX

      If m_XAxis.AxisType = cGraphAxis.eAxisType.Log Then
        StartX = 10.0# ^ StartX
        StopX = 10.0# ^ StopX
      End If

      StartY = m_SavedStartY
      StopY = m_SavedEndY

      If m_YAxis.AxisType = cGraphAxis.eAxisType.Log Then
        StartY = 10.0# ^ StartY
        StopY = 10.0# ^ StopY
      End If

      For i = 0 To Me.PlotFunction.Count - 1
        PlotFunction = Me.PlotFunction.Item(i)
        If PlotFunction.Alive And PlotFunction.Visible And PlotFunction.PlotPoints.Count > 0 Then
          ' Each pass handles the segment from point k-1 to point k. A function with a single
          ' point has no segments and never snaps here.
          For k = 1 To PlotFunction.PlotPoints.Count - 1
            ' Calculate the two end points of this line segment
            If k = 1 Then
              ' Calculate x pixel location for starting point
              If m_XAxis.AxisType = cGraphAxis.eAxisType.Linear Then
                ix1 = CInt(m_SavedPlotRectangle.X +
                            (PlotFunction.PlotPoints.Item(k - 1).X * PlotFunction.ScaleFactorX -
                            StartX) / (StopX - StartX) * m_SavedPlotRectangle.Width)
              ElseIf m_XAxis.AxisType = cGraphAxis.eAxisType.Log Then
                If PlotFunction.PlotPoints.Item(k - 1).X * PlotFunction.ScaleFactorX <= 0.0# Then
                  ' This should never happen, but just continue if it does happen.
                  Continue For
                End If
                ix1 = CInt(m_SavedPlotRectangle.X +
                            (xMath.ALog10(PlotFunction.PlotPoints.Item(k - 1).X * PlotFunction.ScaleFactorX) -
                            xMath.ALog10(StartX)) /
                            (xMath.ALog10(StopX) -
                            xMath.ALog10(StartX)) *
                            m_SavedPlotRectangle.Width)
              End If
            Else
              ' After the first segment, the start point is the previous segment's end, so each
              ' vertex is converted to pixels only once.
              ix1 = ix2
            End If

            ' Calculate x pixel location for ending point
            If m_XAxis.AxisType = cGraphAxis.eAxisType.Linear Then
              ix2 = CInt(m_SavedPlotRectangle.X +
                          (PlotFunction.PlotPoints.Item(k).X * PlotFunction.ScaleFactorX -
                          StartX) / (StopX - StartX) * m_SavedPlotRectangle.Width)
            ElseIf m_XAxis.AxisType = cGraphAxis.eAxisType.Log Then
              If PlotFunction.PlotPoints.Item(k).X * PlotFunction.ScaleFactorX <= 0.0# Then
                ' This should never happen, but just continue if it does happen.
                Continue For
              End If
              ix2 = CInt(m_SavedPlotRectangle.X +
                          (xMath.ALog10(PlotFunction.PlotPoints.Item(k).X * PlotFunction.ScaleFactorX) -
                          xMath.ALog10(StartX)) /
                          (xMath.ALog10(StopX) -
                          xMath.ALog10(StartX)) *
                          m_SavedPlotRectangle.Width)
            End If

            ' Make sure either point is within range
            If ix1 < m_SavedPlotRectangle.X And ix2 < m_SavedPlotRectangle.X Then Continue For
            ' A segment is dropped only when both ends lie beyond the same edge. A segment that
            ' crosses the rectangle is still tested.
            If ix1 > m_SavedPlotRectangle.X + m_SavedPlotRectangle.Width And ix2 > m_SavedPlotRectangle.X + m_SavedPlotRectangle.Width Then Continue For

            If k = 1 Then
              ' Calculate y pixel location for starting point
              If m_YAxis.AxisType = cGraphAxis.eAxisType.Linear Then
                iy1 = CInt(m_SavedPlotRectangle.Y +
                           m_SavedPlotRectangle.Height -
                           (PlotFunction.PlotPoints.Item(k - 1).Y * PlotFunction.ScaleFactorY -
                           StartY) / (StopY - StartY) * m_SavedPlotRectangle.Height)

              ElseIf m_YAxis.AxisType = cGraphAxis.eAxisType.Log Then
                If PlotFunction.PlotPoints.Item(k - 1).Y * PlotFunction.ScaleFactorY <= 0.0# Then
                  ' This should never happen, but just continue if it does happen.
                  Continue For
                End If
                iy1 = CInt(m_SavedPlotRectangle.Y +
                            m_SavedPlotRectangle.Height -
                           (xMath.ALog10(PlotFunction.PlotPoints.Item(k - 1).Y * PlotFunction.ScaleFactorY) -
                           xMath.ALog10(StartY)) /
                           (xMath.ALog10(StopY) -
                           xMath.ALog10(StartY)) *
                           m_SavedPlotRectangle.Height)

              End If

            Else
              iy1 = iy2
            End If

            ' Calculate y pixel location for ending point
            If m_YAxis.AxisType = cGraphAxis.eAxisType.Linear Then
              iy2 = CInt(m_SavedPlotRectangle.Y +
                         m_SavedPlotRectangle.Height -
                         (PlotFunction.PlotPoints.Item(k).Y * PlotFunction.ScaleFactorY -
                         StartY) / (StopY - StartY) * m_SavedPlotRectangle.Height)

            ElseIf m_YAxis.AxisType = cGraphAxis.eAxisType.Log Then
              If PlotFunction.PlotPoints.Item(k).Y * PlotFunction.ScaleFactorY <= 0.0# Then
                ' This should never happen, but just continue if it does happen.
                Continue For
              End If
              iy2 = CInt(m_SavedPlotRectangle.Y +
                          m_SavedPlotRectangle.Height -
                         (xMath.ALog10(PlotFunction.PlotPoints.Item(k).Y * PlotFunction.ScaleFactorY) -
                         xMath.ALog10(StartY)) /
                         (xMath.ALog10(StopY) -
                         xMath.ALog10(StartY)) *
                         m_SavedPlotRectangle.Height)

            End If

            ' Make sure either point is within range
            If iy1 < m_SavedPlotRectangle.Y And iy2 < m_SavedPlotRectangle.Y Then Continue For
            If iy1 > m_SavedPlotRectangle.Y + m_SavedPlotRectangle.Height And iy2 > m_SavedPlotRectangle.Y + m_SavedPlotRectangle.Height Then Continue For

            ' If the line is within range, then see if the point is on the line
            ' We don't want the tolerance to just be the width of the plot function line
            ' We would like to be able to click the right mouse button to the top or bottom
            ' of the closest vertical bar.
            If xMath.PointonLineXYWithTol(x, y, ix1, iy1, ix2, iy2, factor, dRs) Then
              ' Line is within range.  See if it's closest yet based on non-snapped
              ' point on line that we assume the user wanted to click on.
              xtmp = ix1 + dRs * (ix2 - ix1)
              ' dRs is the fraction along the segment from (ix1, iy1): 0 is that end and 1 is
              ' (ix2, iy2). For example, dRs 0.25 on (100,200)-(140,200) gives (110,200).
              ytmp = iy1 + dRs * (iy2 - iy1)
              Dist = Math.Sqrt((xtmp - x) ^ 2 + (ytmp - y) ^ 2)
              ' The strict < test means the first segment found at a given distance keeps the
              ' snap.
              If Dist < BestDist Then
                HaveSnap = True
                BestDist = Dist
                PFNumber = i
              End If
            End If

          Next ' k

        End If
      Next

      Return HaveSnap

    Catch ex As Exception
      Return False
    End Try

  End Function

  Private Function GetPlotFunctionYCoordinateFromX(ByVal x As Double, ByRef y As Double, ByVal PFNumber As Integer) As Boolean

    ' Given the x coordinate of a point and the plot function number
    ' return the corresponding y coordinate on this function.  If
    ' the x value is not within plot function range then return false.

    If PFNumber < 0 Then Return False

    Dim i As Integer
    Dim xlo As Double
    Dim xhi As Double
    Dim pct As Double
    Dim PlotFunction As cGraphPlotFunction
    Dim ylo As Double
    Dim yhi As Double

    ' PFNumber is checked only against negatives. It must also be a valid index into
    ' PlotFunction.
    PlotFunction = Me.PlotFunction.Item(PFNumber)

    ' Compare x with x coordinate tolerance
    Dim t As Double
    t = Math.Abs(Me.m_SavedStartX)
    If Math.Abs(Me.m_SavedEndX) > t Then
      t = Math.Abs(Me.m_SavedEndX)
    End If
    Dim xtol As Double
    ' The match tolerance is 1e-8 of the larger end of the saved X range. For example, a range
    ' of -200..50 gives t=200 and xtol=2e-6.
    xtol = 0.00000001 * t

    ' A function with fewer than two points returns False. The first segment that spans x wins,
    ' even if later segments also span it.
    For i = 0 To PlotFunction.PlotPoints.Count - 2
      If PlotFunction.PlotPoints.Item(i).X <=
          PlotFunction.PlotPoints.Item(i + 1).X Then
        ' The ends are ordered so xlo <= xhi, which lets segments with descending x match as
        ' well.
        xlo = PlotFunction.PlotPoints.Item(i).X * PlotFunction.ScaleFactorX
        xhi = PlotFunction.PlotPoints.Item(i + 1).X * PlotFunction.ScaleFactorX
      Else
        xlo = PlotFunction.PlotPoints.Item(i + 1).X * PlotFunction.ScaleFactorX
        xhi = PlotFunction.PlotPoints.Item(i).X * PlotFunction.ScaleFactorX
      End If

      If xlo <= x + xtol AndAlso xhi >= x - xtol Then
        ' This x value is within the current line segment --

        ' If it's a log axis, then to use x as the percent in range 
        ' calculation we first need to convert xlo and xhi to log values
        If m_XAxis.AxisType = cGraphAxis.eAxisType.Log Then
          If xlo = 0.0# Then
            xlo = m_SavedStartX
          End If
          If xlo <= 0.0# Then
            Return False
          End If
          xlo = Math.Log10(xlo)
          If xhi = 0.0# Then
            xhi = m_SavedStartX
          End If
          If xhi <= 0.0# Then
            Return False
          End If
          xhi = Math.Log10(xhi)
        End If

        ' Calculate percentage in range that the x value corresponds
        ' to for this line segment
        If Math.Abs(xhi - xlo) <= 1.0E-30 * t Then
          ' A segment with no x width gives pct 0, so y becomes the y of the xlo end.
          pct = 0.0#
        ElseIf m_XAxis.AxisType = cGraphAxis.eAxisType.Linear Then
          pct = (x - xlo) / (xhi - xlo)
        ElseIf m_XAxis.AxisType = cGraphAxis.eAxisType.Log Then
          pct = (Math.Log10(x) - xlo) / (xhi - xlo)
        End If

        ' Calculate corresponding y value
        If PlotFunction.PlotPoints.Item(i).X <=
            PlotFunction.PlotPoints.Item(i + 1).X Then
          ' ylo and yhi come from the same endpoints as xlo and xhi, so pct runs from the xlo
          ' end.
          ylo = PlotFunction.PlotPoints.Item(i).Y * PlotFunction.ScaleFactorY
          yhi = PlotFunction.PlotPoints.Item(i + 1).Y * PlotFunction.ScaleFactorY
        Else
          ylo = PlotFunction.PlotPoints.Item(i + 1).Y * PlotFunction.ScaleFactorY
          yhi = PlotFunction.PlotPoints.Item(i).Y * PlotFunction.ScaleFactorY
        End If
        If m_YAxis.AxisType = cGraphAxis.eAxisType.Linear Then
          ' For example, the segment (2,10)-(4,30) with x=3 gives pct 0.5 and y=20. Because of
          ' xtol, pct can fall slightly outside 0..1.
          y = ylo + pct * (yhi - ylo)
        ElseIf m_YAxis.AxisType = cGraphAxis.eAxisType.Log Then
          If ylo = 0.0# Then
            ylo = m_SavedStartY
          End If
          If ylo <= 0.0# Then
            Return False
          End If
          ylo = Math.Log10(ylo)
          If yhi = 0.0# Then
            yhi = m_SavedStartY
          End If
          If yhi <= 0.0# Then
            Return False
          End If
          yhi = Math.Log10(yhi)
          ' On a log axis the interpolation is done in log10 space. For example, ylo=10,
          ' yhi=1000 and pct 0.5 give 10^2 = 100.
          y = ylo + pct * (yhi - ylo)
          y = 10.0# ^ y
        End If
        Return True
      End If
    Next

    Return False

  End Function

End Class 'cGraph
