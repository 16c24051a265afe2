' Contract for preference sets that load per-standard defaults, refresh from preference sets and
' convert to model units.
Option Strict Off
Option Explicit On

Friend Interface iDetPrefStructure

    Sub InitializeForStandards(ByVal inStandards As DetStandards)
    Sub UpdateFromDetPrefSets()
    Sub ConvertToModelUnits()

End Interface
