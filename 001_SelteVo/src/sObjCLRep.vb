''' <summary>
''' Line, path, reference points, start and end offsets, LoaclAngle and bounds describing one
''' object.
''' </summary>
Public Structure sObjCLRep
    Dim CLine As sGMLine
    Dim CLPath As sGMCLPath
    Dim RefPoints() As sGMPoint
    Dim StartOffset As Double
    Dim EndOffset As Double
    Dim LoaclAngle As Double
    Dim Bounds As sGMBounds


End Structure
