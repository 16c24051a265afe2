''' <summary>
''' Footing region for one rebar strip layer, with length, width and top and bottom Ast peaks.
''' </summary>
Public Structure sFootingDetRegion
    Dim LayerID As RebarStripLayerTypes
    Dim Length As Double
    Dim Width As Double
    Dim AstPeakT As sSDAstPeak
    Dim AstPeakB As sSDAstPeak
End Structure
