' Describes one form control read from XML and builds Windows Forms controls from that
' description. The builder methods lay out one row from Location and Size using the tab stops: the
' caption goes between stops 1 and 2, the input starts at stop 2, and a unit label starts at stop
' 3. Each builder appends its new controls to the caller's cWinControls in the order it creates
' them. Because this is a structure, ReadFromXML fills only the copy it is called on.
Option Compare Text

Public Structure sUIControl
    Dim ClassName As String
    Dim Size As Size
    Dim Location As Point
    Dim DataSource As String
    Dim Level As String
    Dim Tabs() As Integer
    Dim BackColor As System.Drawing.Color


#Region "Functions"
    ''' <summary>
    ''' Back colour is applied only when one was set. The default Color value equals Color.Empty, so
    ''' a BackColor never read leaves the control's own colour.
    ''' </summary>
    Public Sub SetControlSize(ByRef inCtrl As Control)
        With inCtrl

            .Width = Me.Size.Width
            .Height = Me.Size.Height
            .Left = Me.Location.X
            .Top = Me.Location.Y
            If Not Me.BackColor.Equals(System.Drawing.Color.Empty) Then
                .BackColor = Me.BackColor
            End If
        End With
    End Sub

    ''' <summary>
    ''' Worked example: Location (10,20), Size 300x21 and Tabs {0,5,120,200} give a label 111 wide
    ''' at left 15, top 23, and a combo 180 wide at left 130, top 20.
    ''' </summary>
    Public Function AddComboGroupControls(ByVal inCtrls As cWinControls, _
                                          ByVal inLblCap As String, _
                                          ByVal inList() As String, _
                                          ByVal inText As String) As cWinControls
        With Me

            Dim myCtrlLbl As Control = New Label
            myCtrlLbl.Width = .TabStop(2) - .TabStop(1) - 4
            myCtrlLbl.Height = 17
            myCtrlLbl.Left = .Location.X + .TabStop(1)
            myCtrlLbl.Top = .Location.Y + 3
            myCtrlLbl.Text = inLblCap
            myCtrlLbl.ForeColor = Color.FromKnownColor(KnownColor.ControlText)
            inCtrls.Add(myCtrlLbl)

            Dim myCtrl As Control = New ComboBox
            With CType(myCtrl, ComboBox)
                .Width = Me.Size.Width - Me.TabStop(2)
                .Height = Me.Size.Height
                .Left = Me.Location.X + Me.TabStop(2)
                .Top = Me.Location.Y
                .ForeColor = Color.FromKnownColor(KnownColor.ControlText)
                ' DropDownList lets the user pick only listed items, so the selection below
                ' decides the text shown.
                .DropDownStyle = ComboBoxStyle.DropDownList

                ' GetUpperBound(0) >= 0 needs at least one entry. An empty list leaves the
                ' combo empty with nothing selected.
                If Not inList Is Nothing AndAlso inList.GetUpperBound(0) >= 0 Then
                    .Items.AddRange(inList)

                    Try
                        ' Selects the item equal to inText, ignoring case. With no match, or no
                        ' inText, the first item is selected, and any error during selection also
                        ' falls back to the first item.
                        If inText <> "" Then
                            Dim ind As Integer = -1
                            For i As Integer = 0 To .Items.Count - 1
                                If CStr(.Items(i)) = inText Then
                                    ind = i
                                    Exit For
                                End If
                            Next
                            If ind > -1 Then
                                .SelectedIndex = ind
                            Else
                                .SelectedIndex = 0
                            End If
                        Else
                            .SelectedIndex = 0
                        End If

                    Catch ex As Exception

                        .SelectedIndex = 0
                    End Try
                End If
            End With
            inCtrls.Add(myCtrl)
        End With
    End Function

    ''' <summary>
    ''' Uses the same row layout as AddComboGroupControls, but the caption is a check box of full
    ''' row height with no 3-pixel offset. Both style branches create a CheckBox.
    ''' </summary>
    Public Function AddCheckedComboControls(ByVal inCtrls As cWinControls, _
                                          ByVal inLblCap As String, _
                                          ByVal inList() As String, _
                                          ByVal inText As String) As cWinControls
        With Me
            Dim myCtrlLbl As Control
            Select Case cApp.UserInterfaceStyle
                Case UserInterfaceStyle.XP
                    myCtrlLbl = New CheckBox
                Case Else
                    myCtrlLbl = New CheckBox
            End Select

            myCtrlLbl.Width = .TabStop(2) - .TabStop(1) - 4
            myCtrlLbl.Height = .Size.Height
            myCtrlLbl.Left = .Location.X + .TabStop(1)
            myCtrlLbl.Top = .Location.Y
            myCtrlLbl.Text = inLblCap
            myCtrlLbl.ForeColor = Color.FromKnownColor(KnownColor.ControlText)
            inCtrls.Add(myCtrlLbl)

            Dim myCtrl As Control = New ComboBox
            With CType(myCtrl, ComboBox)
                .Width = Me.Size.Width - Me.TabStop(2)
                .Height = Me.Size.Height
                .Left = Me.Location.X + Me.TabStop(2)
                .Top = Me.Location.Y

                If Not inList Is Nothing AndAlso inList.GetUpperBound(0) >= 0 Then
                    .Items.AddRange(inList)

                    Try
                        ' A non-empty inText is set through SelectedText instead of being matched
                        ' against the items. Empty text or an exception selects the first item.
                        If inText <> "" Then

                            .SelectedText = inText
                        Else
                            .SelectedIndex = 0
                        End If

                    Catch ex As Exception

                        .SelectedIndex = 0
                    End Try
                End If
            End With
            inCtrls.Add(myCtrl)
        End With
    End Function


    ''' <summary>
    ''' Builds a label, a text box between stops 2 and 3, and an optional unit label after stop 3 at
    ''' least 30 wide. Example: Size width 300 and Tabs {0,5,120,200} give a text box 76 wide at
    ''' left 130 and a unit label 96 wide at left 210.
    ''' </summary>
    Public Function AddTextGroupControls(ByVal inCtrls As cWinControls, _
                                          ByVal inLblCap As String, _
                                          ByVal inText As String, _
                                          ByVal inUnit As String) As Integer
        With Me
            Dim myCtrlLbl As Control = New Label
            myCtrlLbl.Width = .TabStop(2) - .TabStop(1) - 4
            myCtrlLbl.Height = 17
            myCtrlLbl.Left = .Location.X + .TabStop(1)
            myCtrlLbl.Top = .Location.Y + 3
            myCtrlLbl.Text = inLblCap
            myCtrlLbl.ForeColor = Color.FromKnownColor(KnownColor.ControlText)
            inCtrls.Add(myCtrlLbl)


            Dim myCtrl As Control = New TextBox
            myCtrl.Width = .TabStop(3) - .TabStop(2) - 4
            myCtrl.Height = .Size.Height
            myCtrl.Left = .Location.X + .TabStop(2)
            myCtrl.Top = .Location.Y
            myCtrl.Text = inText
            myCtrl.ForeColor = Color.FromKnownColor(KnownColor.ControlText)
            inCtrls.Add(myCtrl)

            If inUnit <> "" Then
                myCtrl = New Label
                With CType(myCtrl, Label)
                    .Width = Math.Max(30, Me.Size.Width - Me.TabStop(3) - 4)
                    .Height = 17
                    .Left = Me.Location.X + Me.TabStop(3)
                    .Top = Me.Location.Y + 3
                    .Text = inUnit
                    .ForeColor = Color.FromKnownColor(KnownColor.ControlText)
                End With
                inCtrls.Add(myCtrl)
            End If
        End With
    End Function


    ''' <summary>
    ''' Returns 0, the Integer default, when Tabs is unset or inID is past its last index, so a
    ''' missing stop measures from the row's left edge.
    ''' </summary>
    Public Function TabStop(ByVal inID As Integer) As Integer
        If Not Me.Tabs Is Nothing AndAlso inID <= Me.Tabs.GetUpperBound(0) Then
            Return Me.Tabs(inID)
        End If
    End Function

#End Region


    ''' <summary>
    ''' Level is reset to "Advance" first and keeps that value unless the XML has a Level tag. Other
    ''' fields keep their earlier values unless their tag appears. Reading stops at inEndTag or end
    ''' of file.
    ''' </summary>
    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean
        Level = "Advance"
        While Not inFile.EOF
            inFile.ReadNextLine()
            Select Case inFile.TagText
                Case "ClassName"
                    ClassName = inFile.ValString
                Case "Level"
                    Level = inFile.ValString
                Case "Size"
                    ' A missing W or H defaults to 24, and a missing X or Y to 0. The doubles are
                    ' converted to Integer with banker's rounding, so 24.5 becomes 24. Assigning
                    ' Me.Size.Width works only because Size is a field, not a property.
                    Dim mySizePairs() As String = inFile.AttributesPairString(",")
                    Me.Size.Width = cXMLFile.FindDblAttrFromPairList(mySizePairs, "W", 24)
                    Me.Size.Height = cXMLFile.FindDblAttrFromPairList(mySizePairs, "H", 24)
                Case "Location"
                    Dim myLocPairs() As String = inFile.AttributesPairString(",")
                    Me.Location.X = cXMLFile.FindDblAttrFromPairList(myLocPairs, "X", 0)
                    Me.Location.Y = cXMLFile.FindDblAttrFromPairList(myLocPairs, "Y", 0)
                Case "DataSource"
                    Me.DataSource = inFile.ValString
                Case "BackColor"
                    ' Color.FromName expects a colour name such as "Red".
                    Me.BackColor = System.Drawing.Color.FromName(inFile.ValString)
                Case "TabStops"
                    ' TabStop reads its offsets from this array.
                    Tabs = ParseListToArray(inFile.ValString)
                Case inEndTag
                    Exit While
            End Select

        End While
    End Function


End Structure
