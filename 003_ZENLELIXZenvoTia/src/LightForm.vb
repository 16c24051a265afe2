''' <summary>
''' Lets the user adjust a light's ambient, diffuse and specular colours, its direction and its
''' specular power through track bars and a text box. On load, each group's current values are read
''' from sys.Graphics.Light and copied into the bars, scaled by 100. Scrolling a bar divides its
''' value by 100 and passes it, with a component index, to that group's setter. Each setter reads
''' every component back from the light, replaces the chosen one and writes the whole set back, so
''' the light holds the state and the bars do not. The public sys field must be assigned before the
''' form loads, because every handler reaches the light through it.
''' </summary>
Public Class LightForm
    ''' <summary>
    ''' Assigned by the form's owner. Every method here reads it through sys.Graphics.Light without
    ''' checking it first.
    ''' </summary>
    Public sys As DX11.System.System

    ''' <summary>
    ''' Copies the ambient colour into the bars at 100 steps per unit, so 0.4 shows as 40; the bars
    ''' run alpha, red, green, blue. Setting Value in code does not raise Scroll, so nothing is
    ''' written back. A scaled component outside a bar's Minimum..Maximum throws
    ''' ArgumentOutOfRangeException.
    ''' </summary>
    Private Sub InitializeAmbientColor()
        Dim r As Single = sys.Graphics.Light.AmbientColor.X
        Dim g As Single = sys.Graphics.Light.AmbientColor.Y
        Dim b As Single = sys.Graphics.Light.AmbientColor.Z
        Dim a As Single = sys.Graphics.Light.AmbientColor.W

        TrackBar1.Value = CInt(a * 100)
        TrackBar2.Value = CInt(r * 100)
        TrackBar3.Value = CInt(g * 100)
        TrackBar4.Value = CInt(b * 100)

    End Sub

    ''' <summary>
    ''' Value / 100 is floating-point division, so a bar at 37 gives 0.37. Index 1 selects the alpha
    ''' component.
    ''' </summary>
    Private Sub TrackBar1_Scroll(sender As System.Object, e As System.EventArgs) Handles TrackBar1.Scroll
        Dim r As Single = TrackBar1.Value / 100

        SetAmbientLight(r, 1)

    End Sub

    Private Sub TrackBar2_Scrol(sender As System.Object, e As System.EventArgs) Handles TrackBar2.Scroll
        Dim r As Single = TrackBar2.Value / 100

        SetAmbientLight(r, 2)

    End Sub

    Private Sub TrackBar3_Scroll(sender As System.Object, e As System.EventArgs) Handles TrackBar3.Scroll
        Dim r As Single = TrackBar3.Value / 100

        SetAmbientLight(r, 3)

    End Sub

    Private Sub TrackBar4_Scroll(sender As System.Object, e As System.EventArgs) Handles TrackBar4.Scroll
        Dim r As Single = TrackBar4.Value / 100

        SetAmbientLight(r, 4)

    End Sub

    ''' <summary>
    ''' Read-modify-write: all four components are fetched from the light, the one named by index is
    ''' replaced (1 alpha, 2 red, 3 green, 4 blue), and the full colour is written back. This way
    ''' moving one bar keeps the other three. Any index outside 1..4 writes the colour back
    ''' unchanged. The result is always True, and no caller uses it.
    ''' </summary>
    Private Function SetAmbientLight(ByVal Value As Single, ByVal index As Integer) As Boolean
        Dim r As Single = sys.Graphics.Light.AmbientColor.X
        Dim g As Single = sys.Graphics.Light.AmbientColor.Y
        Dim b As Single = sys.Graphics.Light.AmbientColor.Z
        Dim a As Single = sys.Graphics.Light.AmbientColor.W


        Select Case index
            Case Is = 1
                a = Value

            Case Is = 2
                r = Value

            Case Is = 3
                g = Value

            Case Is = 4
                b = Value

        End Select

        sys.Graphics.Light.SetAmbientColor(r, g, b, a)

        Return True

    End Function

    ''' <summary>
    ''' Direction has no W component, so only three bars are filled. Their numbering runs backwards:
    ''' TrackBar7 takes X, TrackBar6 takes Y and TrackBar5 takes Z.
    ''' </summary>
    Private Sub InitializeLightDirection()
        Dim x As Single = sys.Graphics.Light.Direction.X
        Dim y As Single = sys.Graphics.Light.Direction.Y
        Dim z As Single = sys.Graphics.Light.Direction.Z

        TrackBar7.Value = CInt(x * 100)
        TrackBar6.Value = CInt(y * 100)
        TrackBar5.Value = CInt(z * 100)

    End Sub

    Private Sub TrackBar7_Scrol(sender As System.Object, e As System.EventArgs) Handles TrackBar7.Scroll
        Dim r As Single = TrackBar7.Value / 100

        SetLightDirection(r, 1)

    End Sub

    Private Sub TrackBar6_Scroll(sender As System.Object, e As System.EventArgs) Handles TrackBar6.Scroll
        Dim r As Single = TrackBar6.Value / 100

        SetLightDirection(r, 2)

    End Sub

    Private Sub TrackBar5_Scroll(sender As System.Object, e As System.EventArgs) Handles TrackBar5.Scroll
        Dim r As Single = TrackBar5.Value / 100

        SetLightDirection(r, 3)

    End Sub

    ''' <summary>
    ''' Same read-modify-write as SetAmbientLight, over three components: index 1 is X, 2 is Y, 3 is
    ''' Z. The direction is written exactly as composed from the bar values, with no rescaling here.
    ''' </summary>
    Private Function SetLightDirection(ByVal Value As Single, ByVal index As Integer) As Boolean

        Dim x As Single = sys.Graphics.Light.Direction.X
        Dim y As Single = sys.Graphics.Light.Direction.Y
        Dim z As Single = sys.Graphics.Light.Direction.Z


        Select Case index
            Case Is = 1
                x = Value

            Case Is = 2
                y = Value

            Case Is = 3
                z = Value

        End Select

        sys.Graphics.Light.SetDirection(x, y, z)

        Return True

    End Function

    ''' <summary>
    ''' These bars are also numbered backwards: TrackBar11 takes alpha, TrackBar10 red, TrackBar9
    ''' green and TrackBar8 blue.
    ''' </summary>
    Private Sub InitializeDiffuseColor()
        Dim r As Single = sys.Graphics.Light.DiffuseColor.X
        Dim g As Single = sys.Graphics.Light.DiffuseColor.Y
        Dim b As Single = sys.Graphics.Light.DiffuseColor.Z
        Dim a As Single = sys.Graphics.Light.DiffuseColor.W

        TrackBar11.Value = CInt(a * 100)
        TrackBar10.Value = CInt(r * 100)
        TrackBar9.Value = CInt(g * 100)
        TrackBar8.Value = CInt(b * 100)

    End Sub

    Private Sub TrackBar11_Scroll(sender As System.Object, e As System.EventArgs) Handles TrackBar11.Scroll
        Dim r As Single = TrackBar11.Value / 100

        SetDiffuseLight(r, 1)

    End Sub

    Private Sub TrackBar10_Scrol(sender As System.Object, e As System.EventArgs) Handles TrackBar10.Scroll
        Dim r As Single = TrackBar10.Value / 100

        SetDiffuseLight(r, 2)

    End Sub

    Private Sub TrackBar9_Scroll(sender As System.Object, e As System.EventArgs) Handles TrackBar9.Scroll
        Dim r As Single = TrackBar9.Value / 100

        SetDiffuseLight(r, 3)

    End Sub

    Private Sub TrackBar8_Scroll(sender As System.Object, e As System.EventArgs) Handles TrackBar8.Scroll
        Dim r As Single = TrackBar8.Value / 100

        SetDiffuseLight(r, 4)

    End Sub

    ''' <summary>
    ''' Same index mapping and read-modify-write as SetAmbientLight, applied to the diffuse colour.
    ''' </summary>
    Private Function SetDiffuseLight(ByVal Value As Single, ByVal index As Integer) As Boolean
        Dim r As Single = sys.Graphics.Light.DiffuseColor.X
        Dim g As Single = sys.Graphics.Light.DiffuseColor.Y
        Dim b As Single = sys.Graphics.Light.DiffuseColor.Z
        Dim a As Single = sys.Graphics.Light.DiffuseColor.W


        Select Case index
            Case Is = 1
                a = Value

            Case Is = 2
                r = Value

            Case Is = 3
                g = Value

            Case Is = 4
                b = Value

        End Select

        sys.Graphics.Light.SetDiffuseColor(r, g, b, a)

        Return True

    End Function

    ''' <summary>
    ''' After the four colour bars, this writes the specular power into the text box. That
    ''' assignment raises TextChanged, which pushes the same power to both the light and the
    ''' spotlight, so the spotlight takes the light's power when the form loads.
    ''' </summary>
    Private Sub InitializeSpacularColor()
        Dim r As Single = sys.Graphics.Light.SpecularColor.X
        Dim g As Single = sys.Graphics.Light.SpecularColor.Y
        Dim b As Single = sys.Graphics.Light.SpecularColor.Z
        Dim a As Single = sys.Graphics.Light.SpecularColor.W

        TrackBar15.Value = CInt(a * 100)
        TrackBar14.Value = CInt(r * 100)
        TrackBar13.Value = CInt(g * 100)
        TrackBar12.Value = CInt(b * 100)

        txtSpecularPower.Text = sys.Graphics.Light.SpecularPower

    End Sub

    Private Sub TrackBar15_Scroll(sender As System.Object, e As System.EventArgs) Handles TrackBar15.Scroll
        Dim r As Single = TrackBar15.Value / 100

        SetSpecularLight(r, 1)

    End Sub

    Private Sub TrackBar14_Scrol(sender As System.Object, e As System.EventArgs) Handles TrackBar14.Scroll
        Dim r As Single = TrackBar14.Value / 100

        SetSpecularLight(r, 2)

    End Sub

    Private Sub TrackBar13_Scroll(sender As System.Object, e As System.EventArgs) Handles TrackBar13.Scroll
        Dim r As Single = TrackBar13.Value / 100

        SetSpecularLight(r, 3)

    End Sub

    Private Sub TrackBar12_Scroll(sender As System.Object, e As System.EventArgs) Handles TrackBar12.Scroll
        Dim r As Single = TrackBar12.Value / 100

        SetSpecularLight(r, 4)

    End Sub

    ''' <summary>
    ''' Same index mapping and read-modify-write as SetAmbientLight, applied to the specular colour.
    ''' </summary>
    Private Function SetSpecularLight(ByVal Value As Single, ByVal index As Integer) As Boolean
        Dim r As Single = sys.Graphics.Light.SpecularColor.X
        Dim g As Single = sys.Graphics.Light.SpecularColor.Y
        Dim b As Single = sys.Graphics.Light.SpecularColor.Z
        Dim a As Single = sys.Graphics.Light.SpecularColor.W

        Select Case index
            Case Is = 1
                a = Value

            Case Is = 2
                r = Value

            Case Is = 3
                g = Value

            Case Is = 4
                b = Value

        End Select

        sys.Graphics.Light.SetSpecularColor(r, g, b, a)

        Return True

    End Function

    ''' <summary>
    ''' Empty text counts as 0, and text that does not parse becomes -1. A parsed negative number
    ''' also reaches the else branch. Example: "12.5" sets both lights to 12.5, while "abc" restores
    ''' the light's current power.
    ''' </summary>
    Private Sub txtSpecularPower_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtSpecularPower.TextChanged
        Dim value As Single

        If txtSpecularPower.Text = "" Then
            value = 0
        ElseIf Not Single.TryParse(txtSpecularPower.Text, value) Then
            value = -1
        End If

        If value >= 0 Then
            sys.Graphics.Light.SetSpecularPower(value)
            ' Specular power is shared: the spotlight always receives the same accepted value as
            ' the directional light.
            sys.Graphics.SpotLight.SetSpecularPower(value)
        Else
            ' Restoring the text raises TextChanged again. The restored value parses as
            ' non-negative, so it is reapplied to both lights and the recursion stops after one
            ' more pass.
            txtSpecularPower.Text = sys.Graphics.Light.SpecularPower
        End If


    End Sub

    ''' <summary>
    ''' Each initializer reads a different light property, so their order does not matter. All of
    ''' them need sys to be assigned before the form is shown.
    ''' </summary>
    Private Sub LightForm_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        InitializeAmbientColor()
        InitializeLightDirection()
        InitializeDiffuseColor()
        InitializeSpacularColor()
    End Sub
End Class
