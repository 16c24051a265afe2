''' <summary>
''' Declares an abstract drawing contract: derived classes supply line, wide-line and polygon
''' drawing in screen or real coordinates, plus Start, Finish and Paint, each taking an ipw integer
''' first and returning a Boolean. No member has a body here, so how anything is rendered, and any
''' call order, comes from the overriding class.
''' </summary>
Public MustInherit Class cDrawObjectModelBase
    ''' <summary>
    ''' Auto-implemented and not tied to the ipw argument the members take; nothing shown reads or
    ''' sets it.
    ''' </summary>
    Property WindowNumber As Integer

    ''' <summary>
    ''' Callers that omit the optional arguments get Tfactor 255, EndCap 0, and isDotted and
    ''' DashedLine False.
    ''' </summary>
    Public MustOverride Function DrawLineInScreenCoordinates(ipw As Integer, X1 As Double, Y1 As Double, X2 As Double, Y2 As Double, Color As Integer, Thick As Single, IsDashed As Boolean, Optional Tfactor As Integer = 255, Optional isDotted As Boolean = False, Optional EndCap As Integer = 0,
                    Optional DashedLine As Boolean = False) As Boolean
    ''' <summary>
    ''' Unlike the screen version, each endpoint carries a z value; the optional defaults are the
    ''' same.
    ''' </summary>
    Public MustOverride Function DrawLineInRealCoordinates(ipw As Integer, x1 As Double, y1 As Double, z1 As Double, x2 As Double, y2 As Double, z2 As Double, clr As Integer, Thick As Single, IsDashed As Boolean, Optional Tfactor As Integer = 255, Optional isDotted As Boolean = False, Optional EndCap As Integer = 0,
                    Optional DashedLine As Boolean = False) As Boolean
    Public MustOverride Function DrawWideLineInScreenCoordinates(ipw As Integer, X1 As Double, Y1 As Double, X2 As Double, Y2 As Double, Color As Integer, Thick As Single, Optional IsDotted As Boolean = False, Optional Tfactor As Integer = 255, Optional isDotted2 As Boolean = False, Optional EndCap As Integer = 0) As Boolean

    Public MustOverride Function DrawNSided(ipw As Integer, x() As Double, y() As Double, z() As Double, n As Integer, EColor As Integer, FColor As Integer, Tfactor As Integer, UseScreenCoordinates As Boolean, AddLines As Boolean) As Boolean

    Public MustOverride Function Start(ipw As Integer, Optional ByVal isnew As Boolean = False, Optional DonotChangeModelArea As Boolean = False, Optional UseOriginalBackGround As Boolean = False) As Boolean

    Public MustOverride Function Finish(ipw As Integer) As Boolean
    Public MustOverride Function Paint(ipw As Integer) As Boolean

    Public MustOverride Property perfontdim As Double
End Class
