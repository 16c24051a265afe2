''' <summary>
''' Groups three factor sets, ModelToDrg, DrgToModel and FromAToB, each an sDOItemUnitFactor.
''' </summary>
Public Structure sDOUnitConvertors
    Dim ModelToDrg As sDOItemUnitFactor
    Dim DrgToModel As sDOItemUnitFactor
    Dim FromAToB As sDOItemUnitFactor
End Structure
