' Holds the user's preferences as two sets: a member detailing set loaded from a resource file
' chosen by the detailing standard, and a general set built from one resource file per location
' slot. InitializeFromSystemFiles or its InBinary twin must run first, because it creates both
' sets and every later lookup, write and read uses them. UpdateFromProjectFile then overlays saved
' values by passing each XML node to the set that owns its tag, and WriteValuesToXML writes the
' same two-node layout. Lookups work either by preference category name or by fixed position
' inside the member set. Option Compare Text makes every tag and name match here ignore case.
Option Compare Text

Public Class cDetailingPrefSets
    Inherits cBaseCollection

    ''' <summary>
    ''' Created by the InitializeMembPref methods. GetDetPrefVal reaches its preference groups by
    ''' fixed position.
    ''' </summary>
    Private myDetPrefSet As cDetailingPrefSet
    ''' <summary>
    ''' Created by the InitializeGenPref methods, with one preference per resource file, in slot
    ''' index order.
    ''' </summary>
    Private myGenPrefSet As cDetailingPrefSet

    Public Property PrefDisplayLabelLength As String

    Public Property PrefDisplayLabelForce As String

    ''' <summary>
    ''' XMLTag names the node this object writes. With "/" in front, it is also the end tag that
    ''' UpdateFromProjectFile and ReadValuesFromXML stop on.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        XMLTag = "UserPrefernces"
        Caption = "User Prefernces"
    End Sub

    Public Property Memb As cDetailingPrefSet
        Get
            Return myDetPrefSet
        End Get
        Set(ByVal value As cDetailingPrefSet)
            myDetPrefSet = value
        End Set
    End Property
    Public Property Gen As cDetailingPrefSet
        Get
            Return myGenPrefSet
        End Get
        Set(ByVal value As cDetailingPrefSet)
            myGenPrefSet = value
        End Set
    End Property
    ''' <summary>
    ''' Order matters: SetPrefValUnitMain writes into the general set, so it must run after
    ''' InitializeGenPrefFromSystemFiles. The standard and rebar set it stores come from
    ''' cAppDet.DetActivation, not from inAct.
    ''' </summary>
    Public Function InitializeFromSystemFiles(ByVal inAct As sDetAppActivation) As FunctionResponse
        InitializeMembPrefFromSystemFiles(inAct.DetStandards)
        ' The standard's file names its scales from one list; the units pick the active list.
        myDetPrefSet.UpdateForDrawingScalesChange()
        InitializeGenPrefFromSystemFiles()

        SetPrefValUnitMain(DetDimensionUnitMain.DetStandard, cAppDet.DetActivation.DetStandards)
        SetPrefValUnitMain(DetDimensionUnitMain.RebarSet, cAppDet.DetActivation.RebarSet)

    End Function

    ''' <summary>
    ''' Standards that no Case names fall back to the US file. If the file cannot be opened, the
    ''' method throws and the previous member set stays in place. Otherwise a fresh set replaces it,
    ''' read up to "/PrefSet".
    ''' </summary>
    Public Function InitializeMembPrefFromSystemFiles(ByVal inCodes As DetStandards) As FunctionResponse
        Dim myfile As String = ""
        Select Case inCodes
            Case DetStandards.ACI_315_05
                myfile = "MainDetPrefsUSCodes.CSFD"
            Case DetStandards.BS_8666_05
                myfile = "MainDetPrefsBSCodes.CSFD"
            Case DetStandards.Indian
                myfile = "MainDetPrefsISCodes.CSFD"
            Case Else
                myfile = "MainDetPrefsUSCodes.CSFD"
        End Select

        myfile = cAppDet.GetPathPrefixFormFile & myfile
        Dim myXMLFile As New cXMLFile(myfile, OpenMode.Input)

        If myXMLFile.IsFileOpen Then
            myDetPrefSet = New cDetailingPrefSet
            myDetPrefSet.XMLTag = "MemberDetailing"
            myDetPrefSet.ReadFromXML(myXMLFile, "/PrefSet")
            myXMLFile.CloseFile()
        Else
            Throw New Exception("Resource Files Not Found.")
        End If
        Return FunctionResponse.OK
    End Function

    ''' <summary>
    ''' The general set is replaced before any file is read. If a later file is missing, the throw
    ''' leaves a set that holds only the files read before it.
    ''' </summary>
    Public Function InitializeGenPrefFromSystemFiles() As FunctionResponse
        myGenPrefSet = New cDetailingPrefSet
        myGenPrefSet.XMLTag = "General"

        Dim myfile As String
        ' Each DetLocs value serves as an array index, so the preferences end up in DetLocs order,
        ' not in the order of these assignments. Slots given no file name stay empty and the loop
        ' skips them.
        Dim myfiles(DetLocs.NumberOfLocations - 1) As String
        myfiles(DetLocs.DimsUnits) = "DimensionUnits.CSFD"
        myfiles(DetLocs.ProjInfo) = "ProjectInformation.CSFD"
        myfiles(DetLocs.UnitsFormatsCombined) = "UnitFormatsCombined.CSFD"
        myfiles(DetLocs.ViewPlace) = "ViewPlaceOptions.CSFD"

        For i As Integer = 1 To myfiles.GetUpperBound(0)
            myfile = myfiles(i)
            If myfile <> "" Then
                myfile = cAppDet.GetPathPrefixFormFile & myfile
                Dim myXMLFile As New cXMLFile(myfile, OpenMode.Input)

                If myXMLFile.IsFileOpen Then
                    Dim myPref As New cDetPreferance
                    myPref.ReadFromXML(myXMLFile, "/Prefernce")
                    myXMLFile.CloseFile()
                    myGenPrefSet.Preferences.Add(myPref)
                Else
                    Throw New Exception("Resource Files Not Found.")
                End If
            End If
        Next i

        Return FunctionResponse.OK
    End Function

    ''' <summary>
    ''' Returns NotOK only when the file cannot be opened. Read errors still propagate, but Finally
    ''' closes the file first. Both sets must already exist, because ReadValuesFromXML dispatches on
    ''' their tags.
    ''' </summary>
    Public Function UpdateFromProjectFile(ByVal inFile As String) As FunctionResponse
        Dim myXMLFile As New cXMLFile(inFile, OpenMode.Input)
        If Not myXMLFile.IsFileOpen Then Return FunctionResponse.NotOK
        Try
            Me.ReadValuesFromXML(myXMLFile, "/" & Me.XMLTag)
        Finally
            myXMLFile.CloseFile()
        End Try
        Return FunctionResponse.OK
    End Function

    ''' <summary>
    ''' Takes the same steps and XML reads as InitializeFromSystemFiles, except that it does not
    ''' call UpdateForDrawingScalesChange.
    ''' </summary>
    Public Function InitializeFromSystemFilesInBinary(ByVal inAct As sDetAppActivation) As FunctionResponse
        InitializeMembPrefFromSystemFilesInBinary(inAct.DetStandards)
        InitializeGenPrefFromSystemFilesInBinary()
        SetPrefValUnitMain(DetDimensionUnitMain.DetStandard, cAppDet.DetActivation.DetStandards)
        SetPrefValUnitMain(DetDimensionUnitMain.RebarSet, cAppDet.DetActivation.RebarSet)
    End Function

    Public Function InitializeMembPrefFromSystemFilesInBinary(ByVal inCodes As DetStandards) As FunctionResponse
        Dim myfile As String = ""
        Select Case inCodes
            Case DetStandards.ACI_315_05
                myfile = "MainDetPrefsUSCodes.CSFD"
            Case DetStandards.BS_8666_05
                myfile = "MainDetPrefsBSCodes.CSFD"
            Case DetStandards.Indian
                myfile = "MainDetPrefsISCodes.CSFD"
            Case Else
                myfile = "MainDetPrefsUSCodes.CSFD"
        End Select

        myfile = cAppDet.GetPathPrefixFormFile & myfile
        Dim myXMLFile As New cXMLFile(myfile, OpenMode.Input)

        If myXMLFile.IsFileOpen Then
            myDetPrefSet = New cDetailingPrefSet
            myDetPrefSet.XMLTag = "MemberDetailing"
            myDetPrefSet.ReadFromXML(myXMLFile, "/PrefSet")
            myXMLFile.CloseFile()
        Else
            Throw New Exception("Resource Files Not Found.")
        End If
        Return FunctionResponse.OK
    End Function

    Public Function InitializeGenPrefFromSystemFilesInBinary() As FunctionResponse
        myGenPrefSet = New cDetailingPrefSet
        myGenPrefSet.XMLTag = "General"

        Dim myfile As String
        ' The names are assigned in a different order than in InitializeGenPrefFromSystemFiles,
        ' but the index loop gives the same preference order.
        Dim myfiles(DetLocs.NumberOfLocations - 1) As String
        myfiles(DetLocs.DimsUnits) = "DimensionUnits.CSFD"
        myfiles(DetLocs.ProjInfo) = "ProjectInformation.CSFD"
        myfiles(DetLocs.ViewPlace) = "ViewPlaceOptions.CSFD"
        myfiles(DetLocs.UnitsFormatsCombined) = "UnitFormatsCombined.CSFD"

        For i As Integer = 1 To myfiles.GetUpperBound(0)
            myfile = myfiles(i)
            If myfile <> "" Then
                myfile = cAppDet.GetPathPrefixFormFile & myfile
                Dim myXMLFile As New cXMLFile(myfile, OpenMode.Input)

                If myXMLFile.IsFileOpen Then
                    Dim myPref As New cDetPreferance
                    myPref.ReadFromXML(myXMLFile, "/Prefernce")
                    myXMLFile.CloseFile()
                    myGenPrefSet.Preferences.Add(myPref)
                Else
                    Throw New Exception("Resource Files Not Found.")
                End If
            End If
        Next i

        Return FunctionResponse.OK

    End Function


    ''' <summary>
    ''' Searches the general set first, then the member set, and returns the first preference whose
    ''' GetEnumCategory equals the enum's name, ignoring case. A category present in both sets
    ''' resolves to the general one. If neither set has it, the getter returns Nothing.
    ''' </summary>
    Default Public Property MainPrefernce(ByVal inEnum As DetPrefOptsMain) As cDetPreferance
        Get
            For i As Integer = 0 To myGenPrefSet.Preferences.Count - 1
                Dim myPref As cDetPreferance = myGenPrefSet.Preferences(i)
                Dim myCat As String = myPref.GetEnumCategory
                If inEnum.ToString = myCat Then
                    Return myPref
                End If
            Next
            For i As Integer = 0 To myDetPrefSet.Preferences.Count - 1
                Dim myPref As cDetPreferance = myDetPrefSet.Preferences(i)
                Dim myCat As String = myPref.GetEnumCategory
                If inEnum.ToString = myCat Then
                    Return myPref
                End If
            Next
        End Get
        Set(ByVal value As cDetPreferance)

        End Set
    End Property

    Public Function Add(ByVal inObj As cDetailingPrefSet, Optional ByVal inKey As String = "") As cDetailingPrefSet
        If inKey = "" Then
            inKey = inObj.IDName
        End If
        Me.List.Add(inObj)

        If inObj.IDName = "" Then
            inObj.IDName = Me.List.Count
        End If
        Return inObj
    End Function
    Public Sub Remove(ByVal Index As Integer)
        If Index > Me.Count - 1 Or Index < 0 Then Exit Sub
        List.RemoveAt(Index)
    End Sub
    Public ReadOnly Property Item(ByVal Index As Integer) As cDetailingPrefSet
        Get
            Return CType(List.Item(Index), cDetailingPrefSet)
        End Get
    End Property

#Region "XML Write and Read"
    ''' <summary>
    ''' Writes the general set before the member set, each one indent level deeper than the
    ''' enclosing node. ReadValuesFromXML matches by tag, so reading does not depend on this order.
    ''' </summary>
    Public Overloads Function WriteValuesToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) As Boolean
        inFile.WriteNodeStart(XMLTag, inTabs)
        myGenPrefSet.WriteValuesToXML(inFile, inTabs + 1)
        myDetPrefSet.WriteValuesToXML(inFile, inTabs + 1)
        inFile.WriteNodeEnd(XMLTag, inTabs)
    End Function

    ''' <summary>
    ''' Reads line by line. When a set's tag appears, that set reads on from there, and the caller's
    ''' end tag is passed to it. Lines with other tags are skipped. Reading stops at inEndTag, at
    ''' this object's own closing tag, or at end of file.
    ''' </summary>
    Public Overloads Function ReadValuesFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean

        While Not inFile.EOF
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case myGenPrefSet.XMLTag
                    myGenPrefSet.ReadValuesFromXML(inFile, inEndTag)
                Case myDetPrefSet.XMLTag
                    myDetPrefSet.ReadValuesFromXML(inFile, inEndTag)
                Case inEndTag, "/" & XMLTag
                    Exit While
            End Select
        End While

    End Function

    ''' <summary>
    ''' Returns False without writing anything. Saving goes through WriteValuesToXML.
    ''' </summary>
    Public Overrides Function WriteToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) As Boolean
        'Not needed. Dont use this function
    End Function

    ''' <summary>
    ''' Returns False without reading anything. Loading goes through ReadValuesFromXML.
    ''' </summary>
    Public Overrides Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean
        'Not needed. Dont use this function
    End Function
#End Region


    ''' <summary>
    ''' Walks the control tree depth first. A control whose Name matches a preference entry takes
    ''' the entry's caption as its text and its description as help text, and is registered on that
    ''' entry. Child controls are visited whether or not the parent matched.
    ''' </summary>
    Private Sub UpdateFormControlFromXML(ByVal inPref As cDetPreferance, ByVal inCtrl As Control, _
                                         ByVal inHlpProv As HelpProvider)
        Dim myCompName As String = inCtrl.Name
        Dim myFoundPref As cDetPreferance = inPref.FindPreferncesForEnum(myCompName)

        If Not myFoundPref Is Nothing Then
            inCtrl.Text = myFoundPref.Caption
            inHlpProv.SetHelpString(inCtrl, myFoundPref.Description)
            myFoundPref.CurrentControl(myCompName) = inCtrl
        End If
        For i As Integer = 0 To inCtrl.Controls.Count - 1
            UpdateFormControlFromXML(inPref, inCtrl.Controls.Item(i), inHlpProv)
        Next i
    End Sub

    ''' <summary>
    ''' Each overload reads the member set's preference at a fixed position (slab 0, beam 1, footing
    ''' 2, mat 3, beam HRS 4, column 5, column HRS 6, wall 7) and looks up the value by the enum's
    ''' name. The groups in the standard's resource file must therefore appear in that order.
    ''' </summary>
    Public Function GetDetPrefVal(ByVal inEnum As DetPrefOptsMainSlab) As Object
        Return myDetPrefSet.Preferences.Item(0).Item(inEnum.ToString)
    End Function
    Public Function GetDetPrefVal(ByVal inEnum As DetPrefOptsMainBeam) As Object
        Return myDetPrefSet.Preferences.Item(1).Item(inEnum.ToString)
    End Function

    Public Function GetDetPrefVal(ByVal inEnum As DetPrefOptsMainBeamHRS) As Object
        Return myDetPrefSet.Preferences.Item(4).Item(inEnum.ToString)
    End Function

    Public Function GetDetPrefVal(ByVal inEnum As DetPrefOptsMainColumn) As Object
        Return myDetPrefSet.Preferences.Item(5).Item(inEnum.ToString)
    End Function

    Public Function GetDetPrefVal(ByVal inEnum As DetPrefOptsMainColumnHRS) As Object
        Return myDetPrefSet.Preferences.Item(6).Item(inEnum.ToString)
    End Function

    Public Function GetDetPrefVal(ByVal inEnum As DetPrefOptsMainWall) As Object
        Return myDetPrefSet.Preferences.Item(7).Item(inEnum.ToString)
    End Function

    Public Function GetDetPrefVal(ByVal inEnum As DetPrefOptsMainFooting) As Object
        Return myDetPrefSet.Preferences.Item(2).Item(inEnum.ToString)
    End Function

    Public Function GetDetPrefVal(ByVal inEnum As DetPrefOptsMainMat) As Object
        Return myDetPrefSet.Preferences.Item(3).Item(inEnum.ToString)
    End Function

    Public Sub SetPrefValUnitMain(ByVal inEnum As DetDimensionUnitMain, ByVal inVal As Object)
        ' Needs the general set to exist. The value is stored under the enum's name, for example
        ' "RebarSet".
        myGenPrefSet.GetMainPreference(DetPrefOptsMain.DetDimensionUnitMain)(inEnum.ToString) = inVal
    End Sub

    ''' <summary>
    ''' Reads through the application-wide cAppDet.PrefSets.Gen, not this object's general set. On
    ''' any other instance it does not see values stored by SetPrefValUnitMain.
    ''' </summary>
    Public Function GetPrefValUnitMain(ByVal inEnum As DetDimensionUnitMain) As Object
        Return cAppDet.PrefSets.Gen.GetMainPreference(DetPrefOptsMain.DetDimensionUnitMain)(inEnum.ToString)
    End Function


    Public Property PrefValUnitFormatMeter(ByVal inEnum As DetDimensionFormatMetric) As Object
        Get
            Return myGenPrefSet.GetMainPreference(DetPrefOptsMain.DetDimensionFormatMetric)(inEnum.ToString)
        End Get
        Set(inVal As Object)

        End Set
    End Property


    ''' <summary>
    ''' Project information values sit in the general set under the DetProjectInfo preference, keyed
    ''' by the enum's name.
    ''' </summary>
    Public Function GetPrefValProjInfo(ByVal inEnum As DetProjectInfo) As Object
        Return myGenPrefSet.GetMainPreference(DetPrefOptsMain.DetProjectInfo)(inEnum.ToString)
    End Function

    Public Sub SetPrefValProjInfo(ByVal inEnum As DetProjectInfo, ByVal inVal As Object)
        myGenPrefSet.GetMainPreference(DetPrefOptsMain.DetProjectInfo)(inEnum.ToString) = inVal
    End Sub


End Class
