Option Compare Text

''' <summary>
''' The bars of a detailed object or sub model: each call to AddBar gives a bar mark and one
''' schedule row (member, mark, size, number, shape and length). The table, schedule and BOQ views
''' are made from the rows.
''' </summary>
Public Class cRebarSchedule

    Private Structure sRebarSchedRow
        Dim Member As String
        Dim Mark As String
        Dim Desig As String
        Dim Nos As Integer
        Dim Shape As sRebarShape
    End Structure

    Private myRows As New List(Of sRebarSchedRow)
    Private myCaption As String = ""

    Public Sub New()
    End Sub

    Public Sub New(ByVal inCap As String)
        myCaption = inCap
    End Sub

    Public Sub Clear()
        myRows.Clear()
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return myRows.Count
        End Get
    End Property

    ''' <summary>
    ''' Adds inNos bars of size inDesig bent to inShape for member inMember; returns the new mark
    ''' (the member caption and the row number, e.g. "S1-3").
    ''' </summary>
    Public Function AddBar(ByVal inMember As String, ByVal inDesig As String, ByVal inNos As Integer, ByVal inShape As sRebarShape) As String
        Dim R As sRebarSchedRow
        R.Member = inMember
        R.Desig = inDesig
        R.Nos = inNos
        R.Shape = inShape
        R.Mark = inMember & "-" & (myRows.Count + 1).ToString
        myRows.Add(R)
        Return R.Mark
    End Function

    Private Function Length(ByVal inRow As sRebarSchedRow) As Double
        Return inRow.Shape.TotalLength
    End Function

    Private Function NewTableView(ByVal inCap As String, ByVal inNRows As Integer, ByVal ParamArray inCols() As String) As sTextTable
        Dim NC As Integer = inCols.Length
        Dim T As New sTextTable(0.0, 0.0, NC * 1.25, (inNRows + 1) * 0.3, inNRows + 1, NC)
        For C As Integer = 1 To NC
            T.DefineColumn(C, 1.25, inCols(C - 1), HorAlignTypes.Mid)
        Next
        T.DefineRow(1, 0.3, VerAlignTypes.Mid, inCols)
        Return T
    End Function

    Private Function MakeView(ByVal inCap As String, ByVal inTable As sTextTable) As sView2D
        Dim V As New sView2D(inCap)
        V.Tables.Add(inTable)
        V.Caption.MainText = inCap
        V.Caption.MainDispTag = RCDetViewItems.ViewCaption.ToString
        Return V
    End Function

    ''' <summary>
    ''' One row per mark: member, mark, size, number and length.
    ''' </summary>
    Public Function RebarTableView(ByVal inCap As String) As sView2D
        Dim T As sTextTable = NewTableView(inCap, myRows.Count, "Member", "Mark", "Size", "Nos", "Length")
        For I As Integer = 0 To myRows.Count - 1
            With myRows(I)
                T.DefineRow(I + 2, 0.3, VerAlignTypes.Mid, .Member, .Mark, .Desig, .Nos.ToString, _
                            cApp.WorkUnits.ConvertUnitAndFormatNumber(Length(myRows(I)), DataTypes.Length))
            End With
        Next
        Return MakeView(inCap, T)
    End Function

    ''' <summary>
    ''' The bending schedule: the table's rows with each bar's shape code.
    ''' </summary>
    Public Function RebarScheduleView(ByVal inCap As String) As sView2D
        Dim T As sTextTable = NewTableView(inCap, myRows.Count, "Member", "Mark", "Size", "Nos", "Shape", "Length")
        For I As Integer = 0 To myRows.Count - 1
            With myRows(I)
                T.DefineRow(I + 2, 0.3, VerAlignTypes.Mid, .Member, .Mark, .Desig, .Nos.ToString, .Shape.PlaceCode.ToString, _
                            cApp.WorkUnits.ConvertUnitAndFormatNumber(Length(myRows(I)), DataTypes.Length))
            End With
        Next
        Return MakeView(inCap, T)
    End Function

    ''' <summary>
    ''' Bill of quantities: total length and weight per bar size.
    ''' </summary>
    Public Function GenerateRebarBOQ(ByVal inCap As String) As sView2D
        Dim Sizes As New List(Of String)
        Dim Lens As New List(Of Double)
        For Each R As sRebarSchedRow In myRows
            Dim K As Integer = Sizes.IndexOf(R.Desig)
            If K < 0 Then Sizes.Add(R.Desig) : Lens.Add(0) : K = Sizes.Count - 1
            Lens(K) += R.Nos * Length(R)
        Next
        Dim T As sTextTable = NewTableView(inCap, Sizes.Count, "Size", "Total Length", "Weight")
        For I As Integer = 0 To Sizes.Count - 1
            T.DefineRow(I + 2, 0.3, VerAlignTypes.Mid, Sizes(I), _
                        cApp.WorkUnits.ConvertUnitAndFormatNumber(Lens(I), DataTypes.Length), _
                        cApp.WorkUnits.ConvertUnitAndFormatNumber(Lens(I) * cApp.RebarSet.Weight(Sizes(I)), DataTypes.Weight))
        Next
        Return MakeView(inCap, T)
    End Function

    Public Function GenerateTableView() As sView2D
        Return GenerateRebarBOQ(myCaption & " BOQ")
    End Function

End Class
