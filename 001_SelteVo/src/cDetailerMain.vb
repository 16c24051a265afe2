' Runs the detailer's whole life cycle through shared state on cApp and cAppDet.
' InitializeApplication resets that state (paths, print documents, work units, a default
' activation), and InitializeDetailer then picks the detailer object from the activation's
' ProgName. The detailer can be started with a caller's activation, run as a library through
' RunDetailing and RunAsDLL, or reloaded from a file with OpenDetailing. SaveDetailing and
' CloseApplication write the activation, model and drawings back to XML. The model overload of
' RunAsDLL, ShowDrawings and the save and open paths use cAppDet.Detailer and the other shared
' objects set by an earlier initialization.
Option Compare Text
Imports System.IO

#Region "DetailingClasses"
Public Class cDetailerMain
    Public Function InitializeDetailer(ByVal inAppActivation As sDetAppActivation) As Boolean
        ' Sets up what the program's start does before a run: the application, then the
        ' detailer's view properties and the preferences.
        If InitializeApplication() = FunctionResponse.NotOK Then Return False
        ' The caller's activation replaces the default one InitializeApplication has just created,
        ' so the ProgName and preferences used below come from the caller.
        cAppDet.DetActivation = inAppActivation
        ' The private overload's result is ignored here; the code shown only ever returns OK from
        ' it.
        InitializeDetailer()
        cAppDet.DetActivation.InitialzePreferences()
        Return True
    End Function
    ''' <summary>
    ''' Saves the session to the drawings file, then writes a separate return-message file that
    ''' reports whether the save worked and where it went.
    ''' </summary>
    Public Function CloseApplication(ByVal inForm As Form) As FunctionResponse
        Dim myDetModelFile As String = cAppDet.DetActivation.GetFileNameModel
        Dim myDetMsgFile As String = cAppDet.DetActivation.GetFileNameReturnMessage
        Dim myDetDrgsFile As String = cAppDet.DetActivation.GetFileNameDrawings
        Dim myDetBackUpFile As String = cAppDet.DetActivation.GetFileNameBackup
        Dim myCageDrgsFile As String = cAppDet.DetActivation.GetFileNameRebarCage

        Dim myDetFile As New cXMLFile(myDetDrgsFile, OpenMode.Output)
        Dim myMsg As String
        Dim myDet As Boolean
        Try
            ' The header holds the running application's product version and company name, read at
            ' run time from Application.
            myDetFile.WriteHeaderLine("SAFEDetailer-" & Application.ProductVersion & " (" & Application.CompanyName & ")")
            ' The sections go out in a fixed order, all at level 0: state, activation, model,
            ' drawings.
            Call cAppDet.WriteStateToXML(myDetFile, 0)

            cAppDet.DetActivation.WriteToXML(myDetFile, 0)
            cAppDet.DetModel.WriteToXML(myDetFile, 0)
            cAppDet.Drawings.WriteToXML(myDetFile, 0)

            myDetFile.CloseFile()
            myMsg = "OK"
            myDet = True

        Catch ex As Exception
            ' The file is closed on failure as well, so its handle is released before the message
            ' file is opened.
            myDetFile.CloseFile()
            myMsg = "NotOK"
            myDet = False
        End Try
        ' The backup is a copy of the model file, and it is taken only when the drawings were
        ' written without an exception.
        If myDet = True Then FileCopy(myDetModelFile, myDetBackUpFile)

        ' Writing the return message is best effort: any exception is swallowed, and the result
        ' returned still reflects only the drawings save.
        Try
            Dim myMsgFile As New cXMLFile(myDetMsgFile, OpenMode.Output)
            cAppDet.DetClosing.ReturnMessage = myMsg
            cAppDet.DetClosing.DetAvailable = myDet
            ' DetAvailable and DetCurrent both mirror the save result, so a failed save marks the
            ' detailing as neither available nor current.
            cAppDet.DetClosing.DetCurrent = myDet
            cAppDet.DetClosing.CurrentDetFile = myDetDrgsFile
            cAppDet.DetClosing.WriteToXML(myMsgFile, 1)
            myMsgFile.CloseFile()
        Catch ex As Exception
        End Try
        Return If(myDet, FunctionResponse.OK, FunctionResponse.NotOK)
    End Function

    ''' <summary>
    ''' Builds a fresh global state: a new cAppDet as the current app, fixed tolerance digits, text
    ''' size, language and UI settings, paths under the application base folder, three print
    ''' documents and US work units. Any exception is logged as fatal and turned into NotOK.
    ''' </summary>
    Private Function InitializeApplication() As FunctionResponse
        Try
            cApp.CurrentApp = New cAppDet
            cApp.Tol.DoubleDigits = 5
            cApp.CurrentTextSizeInInch = 0.15
            cApp.LocalLanguage = LocalLanguages.English
            cApp.UserInterfaceLevel = UserInterfaceLevels.Advance
            cApp.UserInterfaceStyle = UserInterfaceStyle.XP
            ' TempPath is set to the application base here and overwritten with the system temp
            ' folder below, so the later value is the one in effect.
            cApp.AppPath = AppDomain.CurrentDomain.SetupInformation.ApplicationBase
            cApp.TempPath = AppDomain.CurrentDomain.SetupInformation.ApplicationBase
            ' Paths are joined by plain concatenation, so AppPath is expected to end with a
            ' directory separator; the images path ends without one.
            cApp.ResurcePath = cApp.AppPath & "Resources\"
            cApp.ImagesPath = cApp.ResurcePath & "General\Images"
            cApp.HelpFilePath = cApp.AppPath & "SAFE2014Detailer.chm"
            cApp.OutputDevice = OutputDevices.GDIPlus
            cApp.TempPath = System.IO.Path.GetTempPath

            cApp.PrintDocDrg = New System.Drawing.Printing.PrintDocument
            cApp.PrintDocRpt = New System.Drawing.Printing.PrintDocument
            cApp.PrintDocView = New System.Drawing.Printing.PrintDocument

            Dim mySSFPath As String = cApp.ResurcePath & "General\WorkUnits.ssf"
            cApp.WorkUnits = New cWorkUnitsZENLELIX
            ' Work units are loaded from the resource folder in the US system, and the current
            ' unit type is set to match.
            cApp.WorkUnits.InitializeFromFile(mySSFPath, WorkUnitTypes.US)
            cApp.CurrentUnitsType = WorkUnitTypes.US

            ' The activation is reset to a default. Callers with their own activation assign it
            ' after this call, as InitializeDetailer(inAppActivation) and RunAsDLL do.
            cAppDet.DetActivation = New sDetAppActivation(0)

        Catch ex As Exception
            ' The message is matched exactly but without regard to case under Option Compare Text;
            ' any other text is reported as a general initialization failure.
            If ex.Message = "Resource Files Not Found." Then
                cApp.HandleException(ex, "mDetailing.MissingResources", "Resource Files Could not be opened." & _
                      " Detailer will Exit Now. If this Error occurs repeatedly, please contact ZENLELIX for support",
                      ExceptionActions.ShowMessageAndLog, ExceptionLevels.Fatal)
            Else
                cApp.HandleException(ex, "mDetailing.InitializeApplication", "Could not Initialize the Program." & _
                                " Detailer will Exit Now. If this Error occurs repeatedly, please contact ZENLELIX for support",
                                ExceptionActions.ShowMessageAndLog, ExceptionLevels.Fatal)
            End If
            Return FunctionResponse.NotOK
        End Try
        Return FunctionResponse.OK
    End Function

    ''' <summary>
    ''' Picks the detailer from ProgName, which is compared case-insensitively under Option
    ''' Compare Text. "Detailer" and any unrecognised name both get the standalone detailer.
    ''' </summary>
    Private Function InitializeDetailer() As FunctionResponse
        Select Case cAppDet.DetActivation.ProgName
            Case "SAFE"
                cAppDet.Detailer = New cDetailerSAFE()
            Case "ETABS"
                cAppDet.Detailer = New cDetailerETABS()
            Case "Detailer"
                cAppDet.Detailer = New cDetailerStandAlone()
            Case Else
                cAppDet.Detailer = New cDetailerStandAlone()
        End Select
        ' View properties are set up on whichever detailer was chosen, so every branch above must
        ' leave cAppDet.Detailer set.
        cAppDet.Detailer.InitializeViewProperties()
        Return FunctionResponse.OK
    End Function

    ''' <summary>
    ''' Runs the file-based path and returns whatever cAppDet.DetModel holds afterwards; the numeric
    ''' status of RunAsDLL is not checked.
    ''' </summary>
    Public Function RunDetailing(ByVal inNewFile As String, ByVal inOldFile As String) As cDetailedModel
        RunDetailing = Nothing
        Call RunAsDLL(inNewFile)
        RunDetailing = cAppDet.DetModel
    End Function
    ''' <summary>
    ''' The model overload of RunAsDLL builds a new DetModel, so on success the object returned is
    ''' that new model.
    ''' </summary>
    Public Function RunDetailing(ByVal inNewModel As sSDModel, ByVal inPrevModel As cDetailedModel, ByVal inDetOpts As DetailingRunOpts) As cDetailedModel
        RunDetailing = Nothing
        Call RunAsDLL(inNewModel, inPrevModel, inDetOpts)
        RunDetailing = cAppDet.DetModel
    End Function
    ''' <summary>
    ''' Returns 1 when the detailer starts and 2 when StartApplicationAsDLL throws. It returns 0,
    ''' the Double default, when initialization fails or the activation file cannot be opened.
    ''' </summary>
    Private Function RunAsDLL(ByVal inDetFile As String) As Double
        Dim myFile As String = inDetFile
        cApp.ForRelease = False
        If InitializeApplication() = FunctionResponse.NotOK Then Exit Function
        ' An empty name means there is no activation file: a default activation is used and its
        ' ProgName picks the detailer.
        If myFile <> "" Then
            Dim Infile As New cXMLFile(myFile, OpenMode.Input)
            If Infile.IsFileOpen Then
                ' Reads the activation up to its closing tag, then records this file as the model
                ' file name, which CloseApplication later copies to the backup.
                cAppDet.DetActivation.ReadFromXML(Infile, "/ZENLELIXDetAppActivation")
                Infile.CloseFile()
                cAppDet.DetActivation.GetFileNameModel = myFile
            Else
                cApp.HandleException(Nothing, "mDetailing.SubMain", "Could not Open the Model File. Detailer will Exit.", ExceptionActions.ShowMessageAndLog, ExceptionLevels.Fatal)
                Exit Function
            End If
        Else
            cAppDet.DetActivation = New sDetAppActivation(0)
        End If
        ' The detailer is chosen after the activation is read, so a ProgName from the file takes
        ' effect.
        InitializeDetailer()
        Try
            cAppDet.Detailer.StartApplicationAsDLL()
        Catch ex As Exception
            If ex.Message = "Resource Files Not Found." Then
                cApp.HandleException(ex, "mDetailing.MissingResources", "Resource Files Could not be opened. Detailer will Exit Now. If this Error occurs repeatedly, please contact ZENLELIX for support",
                                       ExceptionActions.ShowMessageAndLog, ExceptionLevels.Fatal)
            Else
                cApp.HandleException(ex, "mDetailing.InitializeApplication", "Could not Initialize the Program. Detailer will Exit Now. If this Error occurs repeatedly, please contact ZENLELIX for support",
                ExceptionActions.ShowMessageAndLog, ExceptionLevels.Fatal)
            End If
            Return 2
        End Try
        Return 1
    End Function
    ''' <summary>
    ''' Builds a new detailing model from the given model, generates its sub-models, then runs
    ''' detailing against the previous model and options. Exceptions are logged as fatal and
    ''' returned as NotOK.
    ''' </summary>
    Public Function RunAsDLL(ByVal inNewModel As sSDModel, ByVal inPrevModel As cDetailedModel, ByVal inDetOpts As DetailingRunOpts) As FunctionResponse
        Try
            cAppDet.DetModel = New cDetModelSAFE
            cAppDet.DetModel.Caption = "SAFE Detailing Model"
            ' Each new model gets a fresh ID from the shared generator, so repeated runs do not
            ' reuse IDs.
            cAppDet.DetModel.IDName = cAppDet.GenerateDetItemID(DetItemTypes.Model)

            ' The main model is generated before the sub-models, and StartDetailingProcess then
            ' works on the model as built by both steps.
            cAppDet.DetModel.GenerateMainModelDirectly(inNewModel)
            cAppDet.DetModel.GenerateSubModels()

            cAppDet.Detailer.StartDetailingProcess(inPrevModel, inDetOpts)

        Catch ex As Exception
            If ex.Message = "Resource Files Not Found." Then
                cApp.HandleException(ex, "mDetailing.MissingResources", "Resource Files Could not be opened. Detailer will Exit Now. If this Error occurs repeatedly, please contact ZENLELIX for support",
                                       ExceptionActions.ShowMessageAndLog, ExceptionLevels.Fatal)
            Else
                cApp.HandleException(ex, "mDetailing.InitializeApplication", "Could not Initialize the Program. Detailer will Exit Now. If this Error occurs repeatedly, please contact ZENLELIX for support",
                ExceptionActions.ShowMessageAndLog, ExceptionLevels.Fatal)
            End If
            Return FunctionResponse.NotOK
        End Try
        Return FunctionResponse.OK
    End Function

    ''' <summary>
    ''' Hands the display of drawings to whichever detailer InitializeDetailer chose.
    ''' </summary>
    Public Function ShowDrawings() As Boolean
        Call cAppDet.Detailer.ShowDrawingsAsDLL()
    End Function
    ''' <summary>
    ''' Writes one outer information node holding the activation and, according to the flags, a
    ''' settings block, the model and the drawings, at nesting levels 0 to 2; OpenDetailing reads
    ''' this layout back. It returns NotOK when the file does not open or when the model or drawings
    ''' write throws.
    ''' </summary>
    Public Function SaveDetailing(ByVal inFile As String, ByVal inSaveSettings As Boolean, ByVal inSaveModel As Boolean,
                                  ByVal inSaveDrawings As Boolean) As FunctionResponse
        Dim myFile As New cXMLFile(inFile, OpenMode.Output)
        Dim myLev As Integer = 0
        Dim myWritten As Boolean = True
        If myFile.IsFileOpen Then
            myFile.WriteHeaderLine("SAFEDetailer-" & Application.ProductVersion & " (" & Application.CompanyName & ")")
            myFile.WriteNodeStart("SAFEDetInformation", myLev)

            ' The activation is always written and is not guarded by a Try.
            cAppDet.DetActivation.WriteToXML(myFile, myLev + 1)
            If inSaveSettings Then
                ' The settings block nests run options, preference sets, view options and main
                ' preferences one level deeper, at level 2.
                myFile.WriteNodeStart("DetSettings", myLev + 1)
                cAppDet.DetRunOptions.WriteToXML(myFile, myLev + 2)
                cAppDet.PrefSets.WriteValuesToXML(myFile, myLev + 2)
                cApp.ViewOptions.WriteToXML(myFile, myLev + 2, True)
                cAppDet.PrefMain.WriteToXML(myFile, myLev + 2, "MainPrefOpts")
                myFile.WriteNodeEnd("DetSettings", myLev + 1)
            End If
            If inSaveModel Then
                Try
                    cAppDet.DetModel.WriteToXML(myFile, myLev + 1)
                Catch ex As Exception
                    ' A failed section only clears the flag, so the later sections and the closing
                    ' node are still written and the file is still closed.
                    myWritten = False
                End Try
            End If
            If inSaveDrawings Then
                Try
                    cAppDet.Drawings.WriteToXML(myFile, myLev + 1)
                Catch ex As Exception
                    myWritten = False
                End Try
            End If

            myFile.WriteNodeEnd("SAFEDetInformation", myLev)
            myFile.CloseFile()
            Return If(myWritten, FunctionResponse.OK, FunctionResponse.NotOK)
        End If
        Return FunctionResponse.NotOK
    End Function
    ''' <summary>
    ''' Reads a file in the SaveDetailing layout, replacing the shared drawings, model and
    ''' activation, then rebuilds the design code and rebars. It returns the new model, or Nothing
    ''' when the file does not open or any step throws.
    ''' </summary>
    Public Function OpenDetailing(ByVal inFile As String) As cDetailedModel
        OpenDetailing = Nothing

        Dim myFile As New cXMLFile(inFile, OpenMode.Input)
        If myFile.IsFileOpen Then
            ' The drawings are cleared before parsing starts, even if parsing later fails.
            cAppDet.Drawings.Clear()
            Try
                cAppDet.DetModel = New cDetModelSAFE()
                cAppDet.DetModel.Caption = "SAFE Detailing Model"
                cAppDet.DetModel.IDName = cAppDet.GenerateDetItemID(DetItemTypes.Model)

                ' Tags may appear in any order and are matched without regard to case. Each reader
                ' consumes lines up to its own end tag, and unknown tags fall through to the empty
                ' Case Else.
                While Not myFile.EOF
                    Call myFile.ReadNextLine()
                    Select Case myFile.TagText
                        Case "ZENLELIXDetAppActivation"
                            ' A new activation object is created before reading, replacing the
                            ' previous session's object.
                            cAppDet.DetActivation = New sDetAppActivation(0)
                            Call cAppDet.DetActivation.ReadFromXML(myFile, myFile.TagTextEnd)
                        Case "DetRunOptions"
                            Call cAppDet.DetRunOptions.ReadFromXML(myFile, myFile.TagTextEnd)
                        Case "UserPrefernces"
                            Call cAppDet.PrefSets.ReadValuesFromXML(myFile, myFile.TagTextEnd)
                        Case "ViewOptions"
                            Call cApp.ViewOptions.ReadFromXML(myFile, myFile.TagTextEnd)
                        Case "MainPrefOpts"
                            Call cAppDet.PrefMain.ReadFromXML(myFile, myFile.TagTextEnd)
                        Case "SAFEDetailingModel"
                            Call cAppDet.DetModel.ReadFromXML(myFile, myFile.TagTextEnd)
                        Case "Drawings"
                            Call cAppDet.Drawings.ReadFromXML(myFile, myFile.TagTextEnd)
                        ' Parsing stops at the outer end tag; anything after it is not read.
                        Case "/SAFEDetInformation"
                            Exit While
                        Case Else
                    End Select
                End While
                myFile.CloseFile()
                ' The concrete design code follows the activation's detailing standard; any
                ' standard not listed gets the same class as the first case.
                Select Case cAppDet.DetActivation.DetStandards
                    Case DetStandards.ACI_315_05
                        cApp.DesignCodeRC = New cDsnCodeConcRC_ACI_05(4, 60, 40)
                    Case DetStandards.BS_8666_05
                        cApp.DesignCodeRC = New cDsnCodeConcRC_BS_97(40, 60, 40)
                    Case DetStandards.Indian
                        cApp.DesignCodeRC = New cDsnCodeConcRC_IS_456_2000(40, 60, 40)
                    Case Else
                        cApp.DesignCodeRC = New cDsnCodeConcRC_ACI_05(40, 60, 40)
                End Select
                ' Preferences are refreshed from the loaded sets and converted to model units
                ' before rebars are generated, and the stored rebar edits are applied last, on top
                ' of the regenerated rebars.
                cAppDet.PrefMain.UpdateFromDetPrefSets()
                cAppDet.PrefMain.ConvertToModelUnits()
                cAppDet.DetModel.GenerateRebars()
                cAppDet.DetModel.ApplyEditedRebarsToCurrent()
                Return cAppDet.DetModel
            Catch ex As Exception
                myFile.CloseFile()
                cApp.HandleException(ex, "Detailer Main", "Can not Open Model", ExceptionActions.ShowMessageAndLog)
                Return Nothing
            End Try
        Else
            ' The file is closed even though it did not open, and the function then returns
            ' Nothing.
            myFile.CloseFile()
        End If
    End Function
    ''' <summary>
    ''' Wraps the given slab in a temporary slab detailing object and produces a section view,
    ''' without bars, along inXLine; inSx scales the vertical margins.
    ''' </summary>
    Public Function GetSlabSystemSectionView(ByVal inObj As sSDSlabObject, ByVal inXLine As sLine2D,
                                             ByVal inViewDepth As Double, ByVal inSx As Double, ByVal inSY As Double,
                                             ByVal inDx1 As Double, ByVal inDx2 As Double) As sView2D
        Dim myDetObj As New cDetObjSlabRC("SLab1", MemberTypes.Slab)
        myDetObj.SDSlabObject = inObj
        Dim myBeam As sLine2D = inXLine
        Dim myScale As Double = inSx
        ' The bound runs along the line's length in X and a fixed band from -36 to 36 across it,
        ' in the line's own units.
        Dim myVBound = New sBounds2D(0, -36, myBeam.Length, 36)
        Dim myVNear As Double = myVBound.Near
        Dim myVLeft As Double = -1
        Dim myVRight As Double = myBeam.Length
        ' Up and down widen the band by one scale unit. For example, with inSx = 2 the vertical
        ' range becomes -38 to 38.
        Dim myVUp As Double = myVBound.MinY - (1 * myScale)
        Dim myVDown As Double = myVBound.MaxY + (1 * myScale)
        Dim myvFar As Double = -1
        Dim myVFar1 As Double = 100
        Dim myVBound3D As sBounds3D
        ' X runs from -1 to the length plus both end extensions, and depth runs from -1 to 100.
        myVBound3D = New sBounds3D(myVLeft, myVUp, myvFar, myVRight + inDx1 + inDx2, myVDown, myVFar1)

        ' The line is offset by the bound's Near value, then lengthened or shortened at its two
        ' ends by inDx1 and inDx2.
        myBeam = myBeam.GetOffsetLine(myVNear)
        myBeam.ExpandShrink(inDx1, inDx2, False)

        Dim Center As New sPoint3D
        Dim myLine As New sLine3D(myBeam)
        Dim myView As New cDetBaseView("ID", "Section", MemberDetViewTypes.SectionNoBars,
                                       inSx, inSY, myVBound3D, myDetObj, myLine, Center, "")
        myDetObj.GenerateNewView(myView)
        Dim myView2D As sView2D = myView.View2D

        ' GridSys is indexed from 1 here. When a grid system exists, dimension margins are turned
        ' off on the first one, and then the entity list and the bounds are recomputed in that
        ' order.
        If myView2D.GridSystems.Count > 0 Then myView2D.GridSystems.GridSys(1).AddDimMargin = False
        myView2D.UpdateEntitiesList()
        myView2D.ComputeBounds()

        Return myView2D
    End Function
End Class

#End Region
