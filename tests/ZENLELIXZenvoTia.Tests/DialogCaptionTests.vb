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
End Class
