Option Compare Text

''' <summary>
''' Slots of the general preference files (cDetailingPrefSets); slot 0 is not a file.
''' </summary>
Public Enum DetLocs
    None = 0
    DimsUnits = 1
    ProjInfo = 2
    UnitsFormatsCombined = 3
    ViewPlace = 4
    NumberOfLocations = 5
End Enum

Public Enum DistDirection
    X
    Y
End Enum

''' <summary>
''' Kind of output device; Raster is the screen (OutputDevices.GDIPlus, also 0).
''' </summary>
Public Enum DeviceTypes
    Raster = 0
    Vector = 1
End Enum

''' <summary>
''' Help topic IDs of the editing commands.
''' </summary>
Public Enum AppHelpConstants
    TwoPointExtension = 2010
End Enum
