Imports System.Windows.Forms
Imports ZENLELIX.ZenvoTia
Imports ZENLELIX.ZenvoTia.DX11.Graphics

Public Class DX11Tests
    ' A host starts the 3D view: DX11.System.System.Run on a picture box. This machine has no Direct3D 11, so the
    ' device creation fails; the view must say so through GraphicsCardFailed and the messages array, not throw.
    <Fact>
    Public Sub RunOnAPictureBoxReportsTheMissingDeviceThroughGraphicsCardFailed()
        Using box As New PictureBox With {.Width = 320, .Height = 240}
            ' Fully qualified, because DX11.System would otherwise clash with the .NET System
            ' namespace.
            Dim view As New ZENLELIX.ZenvoTia.DX11.System.System()
            Dim raised As Exception = Nothing
            Dim sender As Object = Nothing
            ' Captures the sender and the exception the event passes, for the assertions after
            ' Run.
            AddHandler view.GraphicsCardFailed, Sub(s, value, ex)
                                                    sender = s
                                                    raised = ex
                                                End Sub
            ' Starts as Nothing; Run fills this ByRef array with its messages.
            Dim messages() As String = Nothing

            view.Run(box, messages)

            Assert.NotNull(raised)
            Assert.Same(view, sender)
            ' Entries may be Nothing, so they are tested before StartsWith is called.
            Assert.Contains(messages, Function(m) m IsNot Nothing AndAlso m.StartsWith("Could not initialize Direct3D 11: "))
            ' After the failure no device is kept.
            Assert.Null(view.Graphics.D3D.Device)
        End Using
    End Sub

    ' LightForm (the form key L opens) shows the view's light and writes the edits back to it.
    <Fact>
    Public Sub LightFormShowsAndEditsTheLightOfTheView()
        Using box As New PictureBox With {.Width = 320, .Height = 240}
            Dim view As New ZENLELIX.ZenvoTia.DX11.System.System()
            ' Run is given no message array here. Even with the device failing, the view's
            ' Graphics object takes the lights set below.
            view.Run(box, Nothing)
            view.Graphics.Light = New Light()
            view.Graphics.Light.SetAmbientColor(0.15F, 0.25F, 0.35F, 1.0F)
            view.Graphics.Light.SetDirection(0.0F, 0.5F, 1.0F)
            view.Graphics.Light.SetSpecularPower(32.0F)
            view.Graphics.SpotLight = New Light()

            ' sys is set before Show, so the form reads the view's lights when it opens.
            Using form As New LightForm With {.sys = view}
                form.Show()
                Dim bar = Function(name As String) DirectCast(form.Controls.Find(name, True).Single(), TrackBar)
                ' The bars show light values times 100: ambient 0.25 as 25, and the 0.5 set above
                ' as 50.
                Assert.Equal(25, bar("TrackBar3").Value)
                Assert.Equal(50, bar("TrackBar6").Value)

                bar("TrackBar3").Value = 60
                ' Setting Value does not raise Scroll, so OnScroll is invoked by reflection to run
                ' the form's handler as a user drag would.
                GetType(TrackBar).GetMethod("OnScroll", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(bar("TrackBar3"), {EventArgs.Empty})
                ' The bar value 60 reaches the light as 0.6.
                Assert.Equal(0.6F, view.Graphics.Light.AmbientColor.Y, 3)

                Dim power = DirectCast(form.Controls.Find("txtSpecularPower", True).Single(), TextBox)
                ' The spot light, created without settings, reads 32 once the form has been shown.
                Assert.Equal(32.0F, view.Graphics.SpotLight.SpecularPower)
                power.Text = "20"
                ' Typing a number updates the light at once.
                Assert.Equal(20.0F, view.Graphics.Light.SpecularPower)
                power.Text = "abc"
                ' Text that is not a number is refused, and the box keeps the last valid value.
                Assert.Equal("20", power.Text)
            End Using
        End Using
    End Sub
End Class
