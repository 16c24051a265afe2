''' <summary>
''' Application-wide switches for unit display and conversion (xApplication.DisplayUnitSettings).
''' </summary>
Public Class cUnitDisplaySettings
    Public Property CreatingTablesForDBInteractive As Boolean
    Public Property DBInteractive As Boolean
    Public Property DoNotConvertUnits As Boolean
    Public Property IgnoreCurrentTableControl As Boolean
    ''' <summary>Exponent of the nonlinear damping coefficient used in its unit conversion.</summary>
    Public Property NLDampCExp As Double
    Public Property ShowUnformatted As Boolean
End Class
