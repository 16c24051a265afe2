''' <summary>
''' Pairs a cross-section with a span X1 to X2 along a beam; Length is the absolute span. CompareTo
''' gives PartailMatch when the lengths are IsEqual and the sections match through
''' CompareObjectsMatch, and None otherwise, including after a failed cast.
''' </summary>
Public Structure sSDXSRange
  Implements IComparable

  Public XS As sSDBeamXS
  Public X1 As Double
  Public X2 As Double
  Public InSlabLins As sLines2D

  Public Function Length() As Double
    Return Math.Abs(X2 - X1)
  End Function

  Public Sub New(ByVal inXS As sSDBeamXS, ByVal inX1 As Double, ByVal inX2 As Double)
    XS = inXS
    X1 = inX1
    X2 = inX2
  End Sub

  Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
    Dim Result As ObjectCompareResults = ObjectCompareResults.None
    Try
      Dim O As sSDXSRange = CType(obj, sSDXSRange)
      Dim aTol As Double = Tol.PointMerge
      If IsEqual(Length(), O.Length()) AndAlso
        CompareObjectsMatch(Me.XS, O.XS, False) Then
        Result = ObjectCompareResults.PartailMatch
      End If
    Catch ex As Exception
    End Try
    Return Result
  End Function
End Structure
