Imports System.Windows.Forms
Imports ZENLELIX.ZenvoTia

<Collection("ZenvoTia core")>
Public Class DialogCaptionTests
    ''' <summary>
    ''' On a 96-dpi screen the calculator's buttons keep their designer height of 22 pixels, the
    ''' least in which Mono draws a button's caption.
    ''' </summary>
    <Fact>
    Public Sub CalculatorButtonsKeepTheHeightThatShowsTheirCaptions()
        Dim model = CoreFixture.NewModel()
        Dim heights As New List(Of String)
        Using dialog = DialogScript.For(Of fCalculator)(
            Sub(f)
                For Each name In {"cmdCalculate", "cmdInsert", "cmdMemory1", "cmdMemory2", "cmdRecall1", "cmdRecall2", "cmdOK", "cmdCancel"}
                    heights.Add(name & " " & f.Controls.Find(name, True)(0).Height)
                Next
            End Sub)
            ' Shift and a double-click on a length box open the calculator.
            Assert.True(fFormBase.TextBoxDoubleClickShared(model, New TextBox With {.Tag = "Length", .Text = "100"}, True))
            dialog.Check()
        End Using
        Assert.Equal({"cmdCalculate 22", "cmdInsert 22", "cmdMemory1 22", "cmdMemory2 22", "cmdRecall1 22", "cmdRecall2 22", "cmdOK 22", "cmdCancel 22"}, heights)
    End Sub

    ''' <summary>The tool strip's Cancel keeps the width OK is given from it, so both captions show.</summary>
    <Fact>
    Public Sub ToolStripCancelKeepsTheWidthOfItsCaption()
        Using form As New fUnitsSet(CoreFixture.NewModel())
            form.Show()
            Application.DoEvents()
            Dim strip = DirectCast(form.Controls.Find("ToolStrip2", True)(0), ToolStrip)
            Dim ok = strip.Items("cmdOK"), cancel = strip.Items("cmdCancel")
            Assert.Equal(ok.Width, cancel.Width)
            Assert.True(cancel.Width >= TextRenderer.MeasureText(cancel.Text, cancel.Font).Width, "Cancel is " & cancel.Width & " px")
        End Using
    End Sub
End Class
