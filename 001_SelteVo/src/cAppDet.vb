Option Compare Text

Namespace Globals

    ''' <summary>
    ''' The detailer's shared state: activation, preferences, model, drawings and the ID counter.
    ''' The project imports this class, so its members are reached as cAppDet.X, Globals.cAppDet.X
    ''' or plain X. cApp.CurrentApp holds an instance.
    ''' </summary>
    Public Class cAppDet

        Public Shared DetActivation As sDetAppActivation
        Public Shared DetClosing As sDetAppClosing
        Public Shared DetRunOptions As sDetRunOptions
        Public Shared PrefMain As sDetailingPrefMain
        Public Shared PrefSets As cDetailingPrefSets
        Public Shared DrgScales As sDODrawingScalesList
        Public Shared DrgSizes As sDODrawingSizesList
        Public Shared Detailer As cDetailer
        Public Shared Property DetModel As cDetailedModel
        Public Shared Drawings As New cDrawings
        Public Shared CurrentDetObj As cDetailedObject
        Public Shared AllowLayerIDInBarCall As Boolean

        Private Shared myLastItemID As Integer

        ''' <summary>
        ''' A new ID, unique in the session and in saved state: the type and a running number, e.g.
        ''' "BaseView-17".
        ''' </summary>
        Public Shared Function GenerateDetItemID(ByVal inType As DetItemTypes) As String
            myLastItemID += 1
            Return inType.ToString & "-" & myLastItemID.ToString
        End Function

        ''' <summary>
        ''' The bar call text: mark, designation and placement code (when there is one), joined by
        ''' inSep. Example: ("MK-01", "#5", TE1, "|") gives "MK-01|#5|TE1".
        ''' </summary>
        Public Shared Function GenerateRebarCall(ByVal inMark As String, ByVal inDesig As String, ByVal inPlace As RebarPlacementCodes,
                                                 Optional ByVal inSep As String = " ") As String
            Dim s As String = ""
            If inMark <> "" Then s = inMark & inSep
            s &= inDesig
            If AllowLayerIDInBarCall AndAlso inPlace <> RebarPlacementCodes.None Then s &= inSep & inPlace.ToString
            Return s
        End Function

        ''' <summary>
        ''' The call of a group of bars given as inSep-separated lists (one mark, designation and
        ''' placement per bar): the count and call of each distinct bar, e.g. "|#8|#8" gives "2-#8".
        ''' </summary>
        Public Shared Function GenerateRebarCall(ByVal inMarks As String, ByVal inDesigs As String, ByVal inPlaces As String,
                                                 ByVal inSep As String) As String
            Dim ds() As String = inDesigs.Split(inSep.ToCharArray), ms() As String = inMarks.Split(inSep.ToCharArray)
            Dim ps() As String = inPlaces.Split(inSep.ToCharArray)
            Dim calls As New List(Of String), counts As New List(Of Integer)
            For i As Integer = 0 To ds.GetUpperBound(0)
                If ds(i).Trim = "" Then Continue For
                Dim p As RebarPlacementCodes = RebarPlacementCodes.None
                If i <= ps.GetUpperBound(0) Then [Enum].TryParse(ps(i).Trim, p)
                Dim c As String = GenerateRebarCall(If(i <= ms.GetUpperBound(0), ms(i).Trim, ""), ds(i).Trim, p)
                Dim k As Integer = calls.IndexOf(c)
                If k < 0 Then calls.Add(c) : counts.Add(1) Else counts(k) += 1
            Next
            Return String.Join(", ", calls.Select(Function(c, k) counts(k).ToString & "-" & c))
        End Function

        ''' <summary>
        ''' Folder of the preference (.CSFD) files, ending with a separator.
        ''' </summary>
        Public Shared Function GetPathPrefixFormFile() As String
            Return cApp.AppPath & "Resources\Forms\"
        End Function

        ''' <summary>
        ''' Folder of the error-messages file, ending with a separator.
        ''' </summary>
        Public Shared Function GetPathPrefixMessageFile() As String
            Return cApp.AppPath & "Resources\General\"
        End Function

        ''' <summary>
        ''' Saves the ID counter, so IDs made after reopening stay unique.
        ''' </summary>
        Public Shared Function WriteStateToXML(ByRef inFile As cXMLFile, ByVal inTabs As Integer) As Boolean
            inFile.WriteNodeStart("DetAppState", inTabs)
            inFile.WriteValueLine("LastItemID", myLastItemID.ToString, inTabs + 1)
            inFile.WriteNodeEnd("DetAppState", inTabs)
            Return True
        End Function
        ''' <summary>
        ''' Reads the ID counter back; the counter never goes below the IDs this session made.
        ''' </summary>
        Public Shared Function ReadStateFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean
            Do Until inFile.EOF
                inFile.ReadNextLine()
                If inFile.TagText = "LastItemID" Then myLastItemID = Math.Max(myLastItemID, inFile.ValInteger)
                If inFile.TagText = inEndTag Then Exit Do
            Loop
            Return True
        End Function

    End Class

End Namespace
