' Lists the graph examples and opens each one on request. Every button handler builds the matching
' example form with this form's Model, shows it modally, and disposes it afterwards. ShowDialog
' blocks until the example is closed, and a form shown that way is not disposed when it closes, so
' the explicit Dispose call frees it.
Option Strict On
Option Explicit On

Imports System.Windows.Forms
Imports System.Drawing.Drawing2D

''' <summary>
''' Contains a listing of the various graph examples.
''' </summary>
Public Class StartForm
    Inherits fFormBase

    ''' <summary>
    ''' Unlike the example forms, this constructor passes no model to the base. The handlers read
    ''' Me.Model from the base and hand it on.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub cmdExample1_Click( _
            ByVal sender As System.Object, _
            ByVal e As System.EventArgs _
        ) Handles cmdExample1.Click
        Dim form As GraphExampleForm1

        ' Each example gets the same Model instance as this launcher.
        form = New GraphExampleForm1(Me.Model)
        form.ShowDialog()
        ' Runs only after the user closes the dialog, because ShowDialog returns at that point.
        form.Dispose()

    End Sub

    Private Sub cmdExample2_Click( _
            ByVal sender As System.Object, _
            ByVal e As System.EventArgs _
        ) Handles cmdExample2.Click
        Dim form As GraphExampleForm2

        form = New GraphExampleForm2(Me.Model)
        form.ShowDialog()
        form.Dispose()

    End Sub

    Private Sub cmdExample3_Click( _
            ByVal sender As System.Object, _
            ByVal e As System.EventArgs _
        ) Handles cmdExample3.Click
        Dim form As GraphExampleForm3

        form = New GraphExampleForm3(Me.Model)
        form.ShowDialog()
        form.Dispose()

    End Sub

    Private Sub cmdExample4_Click( _
            ByVal sender As System.Object, _
            ByVal e As System.EventArgs _
        ) Handles cmdExample4.Click
        Dim form As GraphExampleForm4

        form = New GraphExampleForm4(Me.Model)
        form.ShowDialog()
        form.Dispose()

    End Sub

    Private Sub cmdExample5_Click( _
            ByVal sender As System.Object, _
            ByVal e As System.EventArgs _
        ) Handles cmdExample5.Click
        Dim form As GraphExampleForm5

        form = New GraphExampleForm5(Me.Model)
        form.ShowDialog()
        form.Dispose()

    End Sub

    Private Sub cmdExample6_Click( _
            ByVal sender As System.Object, _
            ByVal e As System.EventArgs _
        ) Handles cmdExample6.Click
        Dim form As GraphExampleForm6

        ' Example 6 is the crosshair snap demo.
        form = New GraphExampleForm6(Me.Model)
        form.ShowDialog()
        form.Dispose()

    End Sub
End Class
