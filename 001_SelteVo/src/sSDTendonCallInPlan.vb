Option Strict On
''' <summary>
''' structure class to store the tendon calls for its call in plan
''' its call in plan is different from the group calls
''' </summary>
''' <remarks></remarks>
Public Structure sSDTendonCallInPlan

    ''' <summary>
    ''' caption for this group of tendons.
    ''' only filled in after the call to set major=minor.
    ''' </summary>
    ''' <remarks></remarks>
    Public Caption As String

    ''' <summary>
    ''' CL averaged from the tendon CLs
    ''' </summary>
    ''' <remarks></remarks>
    Public CLine As sLine2D

    ''' <summary>
    ''' y left in plan view
    ''' </summary>
    ''' <remarks></remarks>
    Public YLeft As Double
    ''' <summary>
    ''' y right in plan view
    ''' </summary>
    ''' <remarks></remarks>
    Public YRight As Double

    ''' <summary>
    ''' the tendons contains in this callinplan structure
    ''' </summary>
    ''' <remarks></remarks>
    Public Tendons As sSDTendons

    ''' <summary>
    ''' a single tendon that may be used as a general refernce for this group
    ''' maybe the left most tendon in a grouping
    ''' </summary>
    ''' <remarks></remarks>
    Public RefTendon As sSDTendon

    ''' <summary>
    ''' get the total width, this should sum yleft+yright
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetWidth() As Double
        ' Both parts are non-negative distances from the CLine tendon; a single-tendon call has a
        ' width of 0.
        Return YLeft + YRight
    End Function

    ''' <summary>
    ''' create a force value caption for the tendons.  Use the
    ''' max spacing as one check to see if one force for the group
    ''' or multiple forces should be assigned to the caption.
    ''' </summary>
    ''' <param name="inMaxSpacing"> max spacing to be used in the group
    ''' spacing.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetForceCaption(ByVal inMaxSpacing As Double) As String

        Dim sVal As String
        Dim gYWidth As Double = Me.GetWidth()
        Dim group As Integer = Me.Tendons.Count

        Dim spacing As Double
        Dim force As Double

        If (group > 0) And (gYWidth > 0.0) Then
            ' Spacing divides the width by the gaps between tendons. For example, 4
            ' tendons over a width of 12 give 4.
            spacing = gYWidth / Math.Max(group - 1, 1)
            force = 0.0
            For tnd As Integer = 1 To group
                force += Me.Tendons.Items(tnd).JackingForce
            Next

            ' Below the maximum spacing, the caption shows the total force of all tendons in the
            ' call.
            If (spacing < inMaxSpacing) Then
                'one force:
                sVal = cApp.WorkUnits.ConvertUnitAndFormatNumber(force, DataTypes.Force)
                sVal = sVal & " " & cApp.WorkUnits.UnitLabel(DataTypes.Force, True)

            Else
                'many forces:
                force = force * CDbl(cAppDet.PrefMain.Units.UnitConvertors.ModelToDrg.Force)
                gYWidth = gYWidth * CDbl(cAppDet.PrefMain.Units.UnitConvertors.ModelToDrg.Length)
                ' Otherwise the caption is force per unit width in drawing units. For example, 400
                ' over 12 gives "33.33", and the format adds thousands separators.
                force = force / gYWidth
                sVal = Format(force, "###,###,##0.0#")
                sVal = sVal & " (" & cApp.WorkUnits.UnitLabel(DataTypes.Force, False) & "/" & _
                    cApp.WorkUnits.UnitLabel(DataTypes.Length, False) & ")"
            End If
            Return sVal
        Else
            ' Zero width with one tendon shows that tendon's force; every other case reaches the
            ' end and returns Nothing.
            If (group = 1) Then
                force = Me.Tendons.Items(1).JackingForce
                sVal = cApp.WorkUnits.ConvertUnitAndFormatNumber(force, DataTypes.Force)
                sVal = sVal & " " & cApp.WorkUnits.UnitLabel(DataTypes.Force, True)
                Return sVal
            End If
        End If


    End Function

End Structure
