''' <summary>
''' Holds the placement mode (None, AutoWrap or ScaleToFit) for plan, elevation and table views. It
''' also holds the X and Y gaps between views and a flag for starting beam elevations on a new line.
''' Both constructors set the gaps to 1.5 and 2 and the flag to True, and the constructor taking a
''' Double ignores its value. UpdateFromPrefs then overrides each mode from the main view-placement
''' preference. It tests the divide, keep and scale flags in that order, so when several are set
''' scale-to-fit wins, and a mode with no flag set keeps its earlier value.
''' </summary>
Public Structure sDOViewPlaceOpts
    Public Plans As DetViewPlaceOpts
    Public Elevations As DetViewPlaceOpts
    Public Tables As DetViewPlaceOpts
    Public ViewGapX As Double
    Public ViewGapY As Double
    Public BeamEleOnNewLine As Boolean
    Public Sub New(inDefault As Double)
        Plans = DetViewPlaceOpts.None
        Elevations = DetViewPlaceOpts.AutoWrap
        Tables = DetViewPlaceOpts.AutoWrap
        ViewGapX = 1.5
        ViewGapY = 2
        BeamEleOnNewLine = True
    End Sub
    Public Sub New(inPlan As DetViewPlaceOpts, inXS As DetViewPlaceOpts, inEle As DetViewPlaceOpts, inTable As DetViewPlaceOpts)
        Plans = inPlan : Elevations = inXS : Tables = inTable
        ViewGapX = 1.5
        ViewGapY = 2
        BeamEleOnNewLine = True
    End Sub

    Public Function UpdateFromPrefs() As FunctionResponse
        Dim pref As cDetPreferance = cAppDet.PrefSets.Gen.GetMainPreference(DetPrefOptsMain.DetViewPlaceOptsMain)
        If pref.Item(DetViewPlaceOptsMain.PlanDivideToFit.ToString) Then Plans = DetViewPlaceOpts.AutoWrap
        If pref.Item(DetViewPlaceOptsMain.PlanKeepView.ToString) Then Plans = DetViewPlaceOpts.None
        If pref.Item(DetViewPlaceOptsMain.PlanScaleToFit.ToString) Then Plans = DetViewPlaceOpts.ScaleToFit
        If pref.Item(DetViewPlaceOptsMain.SectsDivideToFit.ToString) Then Elevations = DetViewPlaceOpts.AutoWrap
        If pref.Item(DetViewPlaceOptsMain.SectsKeepView.ToString) Then Elevations = DetViewPlaceOpts.None
        If pref.Item(DetViewPlaceOptsMain.SectsScaleToFit.ToString) Then Elevations = DetViewPlaceOpts.ScaleToFit
        If pref.Item(DetViewPlaceOptsMain.TableDivideToFit.ToString) Then Tables = DetViewPlaceOpts.AutoWrap
        If pref.Item(DetViewPlaceOptsMain.TableKeepView.ToString) Then Tables = DetViewPlaceOpts.None
        If pref.Item(DetViewPlaceOptsMain.TableScaleToFit.ToString) Then Tables = DetViewPlaceOpts.ScaleToFit
    End Function
End Structure
