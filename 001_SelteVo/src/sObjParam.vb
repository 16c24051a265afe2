' Holds one named parameter whose value and limits are strings, converts numeric values between
' length, force and temperature units, and writes and reads itself as an ObjParameter node. Option
' Compare Text makes the DataType check, the unit categories and the tag matching
' case-insensitive.
Option Compare Text
Imports vb = Microsoft.VisualBasic
Imports sysmath = System.Math

Public Structure sObjParam
    Public IDName As String
    Public ParamType As String
    Public Label As String
    Public Value As String
    Public Units As String
    Public Desc As String
    Public Editable As Boolean
    Public Visible As Boolean
    Public MinVal As String
    Public MaxVal As String
    Public DataType As String
    Public IsComputed As Boolean
    Public Tag As String

    ''' <summary>
    ''' Structure assignment copies every field, and the fields are immutable strings and Booleans,
    ''' so the copy shares nothing that can later change.
    ''' </summary>
    Public Function Duplicate() As sObjParam
        Duplicate = Me

    End Function

    ''' <summary>
    ''' Only Number values change. Units must name the current unit on entry and is then replaced by
    ''' the target, so a later call converts from there. Other ParamTypes still pass through
    ''' StringToNumber and back, which rewrites Value in ToString form.
    ''' </summary>
    Public Function ConvertUnits(inNewLengthUnit As String, inNewForceUnit As String, inNewTempUnit As String,
                                     Optional inApproxFactors As Boolean = False) As FunctionResponse

        If DataType = "Number" Then
            Dim myVal As Double = cApp.StringToNumber(Value)
            Select Case ParamType
                Case "Length", "L"
                    myVal = cApp.WorkUnits.ConvertLength(Units, inNewLengthUnit, myVal, inApproxFactors)
                    Units = inNewLengthUnit
                Case "Force", "F"
                    myVal = cApp.WorkUnits.ConvertForce(Units, inNewForceUnit, myVal, inApproxFactors)
                    Units = inNewForceUnit
                Case "Temp", "Temperature", "T"
                    myVal = cApp.WorkUnits.ConvertTemperature(Units, inNewTempUnit, myVal, inApproxFactors)
                    Units = inNewTempUnit
            End Select
            Value = myVal.ToString
        End If

    End Function

    Public Function WriteToXML(ByRef inFile As cXMLFile, inTabs As Integer) As Boolean
        With inFile
            .WriteNodeStart("ObjParameter", inTabs)
            .WriteValueLine("IDName", IDName, inTabs + 1)
            .WriteValueLine("Type", ParamType, inTabs + 1)
            .WriteValueLine("Label", Label, inTabs + 1)
            .WriteValueLine("Value", Value, inTabs + 1)
            .WriteValueLine("Units", Units, inTabs + 1)
            ' Editable and Visible are written only when False, and ReadFromXML leaves them alone
            ' when they are absent. A True value therefore survives a round trip only if the
            ' reading structure already holds True.
            If Editable = False Then .WriteValueLine("Editable", Editable.ToString, inTabs + 1)
            If Visible = False Then .WriteValueLine("Visible", Visible.ToString, inTabs + 1)
            .WriteValueLine("MinVal", MinVal, inTabs + 1)
            .WriteValueLine("MaxVal", MaxVal, inTabs + 1)
            If IsComputed Then .WriteValueLine("DataSource", "Computed", inTabs + 1)
            .WriteValueLine("DataType", DataType, inTabs + 1)
            .WriteValueLine("Desc", Desc, inTabs + 1)
            .WriteNodeEnd("ObjParameter", inTabs)
        End With
    End Function

    ''' <summary>
    ''' Reads tag lines until inEndTag, /ObjParameter or end of file; unknown tags are skipped, and
    ''' fields with no line keep their current values.
    ''' </summary>
    Public Function ReadFromXML(ByRef inFile As cXMLFile, ByVal inEndTag As String) As Boolean

        With inFile
            Do While Not .EOF
                .ReadNextLine()
                Select Case .TagText
                    Case "IDName" : IDName = .ValString
                    Case "Type" : ParamType = .ValString
                    Case "Label" : Label = .ValString
                    Case "Value" : Value = .ValString
                    Case "Units" : Units = .ValString
                    Case "Editable" : Editable = .ValString
                    Case "Visible" : Visible = .ValString
                    Case "MinVal" : MinVal = .ValString
                    Case "MaxVal" : MaxVal = .ValString
                    Case "DataType" : DataType = .ValString
                    Case "Desc" : Desc = .ValString
                    Case "DataSource"
                        If .ValString = "Computed" Then IsComputed = True
                    Case inEndTag, "/ObjParameter"
                        Exit Do
                End Select
            Loop
        End With

    End Function
End Structure
