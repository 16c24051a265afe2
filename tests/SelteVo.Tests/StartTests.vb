Imports SelteVo
Imports SelteVo.Globals

' The application state (cApp, cAppDet) is shared, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class StartTests

    Private Shared ReadOnly ResDir As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Resources")

    <Fact>
    Public Sub InitializeApplicationReadsMessagesAndWorkUnits()
        Assert.Equal(FunctionResponse.OK, mDetailing.InitializeApplication())
        ' The messages file's groups are loaded; a handled error takes its text from there.
        Assert.True(cApp.ErrorMessages.Count() >= 1)
        cApp.HandleException(Nothing, "mDetailing.SubMain", "caller's text", ExceptionActions.AddToLog)
        Assert.Contains("Fatal - mDetailing.SubMain: Could not Open the Model File.", cApp.ErrorLog.Last())
        ' WorkUnits.ssf holds the unit codes: code 5 is kN-mm, so 2 m in code 3 (kip-in) units ...
        Dim u As sDOItemUnits
        cApp.WorkUnits.AssignUnitCodes(u, 5)
        Assert.Equal(BasicUnitTypes.Millimeter, u.Length)
        Assert.Equal(BasicUnitTypes.KiloNewton, u.Force)
    End Sub

    <Fact>
    Public Sub MissingResourceFileEndsTheStartWithTheFatalMessage()
        Dim f As String = Path.Combine(ResDir, "General", "WorkUnits.ssf")
        File.Move(f, f & ".away")
        Try
            cApp.ErrorLog.Clear()
            Assert.Equal(FunctionResponse.NotOK, mDetailing.InitializeApplication())
            Assert.Contains("Fatal - mDetailing.MissingResources: Resource Files Could not be opened.", cApp.ErrorLog.Last())
        Finally
            File.Move(f & ".away", f)
        End Try
    End Sub

    ' Each code takes its own branch of the activation's code mapping: ACI (ASTM bars), CSA (ACI
    ' standard, Metric_3 bars), BS and IS (Metric_1 bars, each its own standard and preference file).
    <Theory>
    <InlineData(3, "ACI 318-05", "ASTM", 1, 3, "ACI_315_05")>
    <InlineData(2, "CSA A23.3-04", "Metric_3", 1, 3, "ACI_315_05")>
    <InlineData(6, "BS 8110-97", "Metric_1", 2, 2, "BS_8666_05")>
    <InlineData(5, "IS 456-2000", "Metric_1", 2, 2, "Indian")>
    Public Sub InitialzePreferencesLoadsUnitsScalesRebarsAndPreferences(units As Integer, codes As String, rebarSet As String,
                                                                       scalesID As Integer, sizesID As Integer, detCodes As String)
        Assert.Equal(FunctionResponse.OK, mDetailing.InitializeApplication())
        Dim act As New sDetAppActivation(0)
        act.DataBaseUnits = units
        act.DesignCodes = codes
        WriteActivation(act)
        cAppDet.DetActivation = act
        cAppDet.DetActivation.InitialzePreferences()

        Assert.Equal(rebarSet, cApp.RebarSet.SetName)
        Assert.Equal(scalesID, cAppDet.DrgScales.ScalesID)
        Assert.Equal(sizesID, cAppDet.DrgSizes.SizesID)
        Assert.Equal(detCodes, cAppDet.PrefSets.Memb.DetailingStandards)
        Assert.Equal(rebarSet, cAppDet.PrefMain.Gen.RebarSetName)
        ' Slab bar limits come from the member file: 18 in in the detailing units (inches).
        Assert.Equal(18.0, cAppDet.PrefMain.Memb.Slab.BarSelect.MaxSpacing)
        ' A length of 150 model units (inches) in the detailing units, feet-inches.
        Assert.Equal("12'-6""", cApp.WorkUnits.ConvertUnitAndFormatNumber(150, DataTypes.Length))
        Assert.Equal("(in2)", cApp.WorkUnits.UnitLabel(DataTypes.RebarArea, True))
    End Sub

    ' ReadFromXML sets DetStandards and the rebar set from DesignCodes, as Main does.
    Private Shared Sub WriteActivation(ByRef act As sDetAppActivation)
        Dim f As String = Path.Combine(Path.GetTempPath(), "sv_act_" & Guid.NewGuid().ToString("N") & ".csx")
        File.WriteAllLines(f, {"<ZENLELIXDetAppActivation>", "<ProgName>Detailer</ProgName>",
                               "<DataBaseUnits>" & act.DataBaseUnits & "</DataBaseUnits>",
                               "<DesignCodes>" & act.DesignCodes & "</DesignCodes>", "</ZENLELIXDetAppActivation>"})
        Dim x As New cXMLFile(f, OpenMode.Input)
        act.ReadFromXML(x, "/ZENLELIXDetAppActivation")
        x.CloseFile()
        File.Delete(f)
    End Sub

    ' The other set's designation is read as metric text by ASTM and as an inch "#" size by Metric_1.
    <Theory>
    <InlineData("ASTM", "#5", "7-#5", "T20", "#6")>
    <InlineData("Metric_1", "T16", "7-T16", "#6", "T20")>
    Public Sub RebarSetFindsBarsForAreaAndSpacing(setName As String, pref As String, expected As String, otherDesig As String, matching As String)
        Dim rs As New cRebarSetZENLELIX
        rs.ChangeRebarSet(setName)
        rs.SpacingWidth = 120
        rs.MaxSlabBarSpacing = 18
        rs.MinSlabBarSpacing = 4
        rs.PrefBarSize = rs(pref)
        Dim chk As RebarAstSelectionChecks
        ' 2.0 in2 needs 7 bars of about 0.31 in2; 7 also keeps the spacing within 18 over 120.
        Assert.Equal(expected, rs.GetSlabBarChoiceForAst(2.0, chk))
        Assert.Equal(RebarAstSelectionChecks.WithinLimits, chk)
        Assert.Equal(7, rs.ExpandBarListToArray(expected).GetUpperBound(0))
        ' 0.4 in2 is met by 2 bars, but 120 / 18 asks for 7.
        Assert.StartsWith("7-", rs.GetSlabBarChoiceForAst(0.4, chk))
        ' Past the limits: more bars than MaxNoBars at every size.
        rs.MaxNoBars = 10
        rs.GetSlabBarChoiceForAst(100, chk)
        Assert.Equal(RebarAstSelectionChecks.AstTooLarge, chk)
        Assert.Equal("", rs.GetSlabBarChoiceForAst(0, chk))
        Assert.Equal(RebarAstSelectionChecks.AstTooSmall, chk)
        ' A designation of another set maps to the nearest diameter of this one.
        Assert.Equal(matching, rs.FindMatchingDesig(otherDesig))
    End Sub

End Class
