Imports System.Drawing
Imports System.Windows.Forms
Imports SelteVo
Imports SelteVo.Globals

' Edit View Text on B-1:Elevation of the SAFE sample.
Public Class EditorTextTests

    ' The editor draws each label once, as the entity the user edits: once every label is deleted
    ' (dragged over and Delete; callouts stay) the editor shows, zoomed to all, what it shows when
    ' it is opened again after OK.
    <Fact>
    Public Sub DeletedLabelsLeaveTheEditorPicture()
        SafeSession()
        Dim shown As New List(Of Bitmap)
        Using w As New fDetMain
            GetControls(w).OfType(Of ListBox)().First().SelectedIndex = AllDrawings().ToList().FindIndex(Function(d) d.Caption = "Beam Rebar")
            WhenOpen(Of fCDEditorText)(Sub(ed)
                                         Mouse(ed.picMain, "OnMouseDown", 1, 1)
                                         Mouse(ed.picMain, "OnMouseMove", ed.picMain.Width - 2, ed.picMain.Height - 2)
                                         Mouse(ed.picMain, "OnMouseUp", ed.picMain.Width - 2, ed.picMain.Height - 2)
                                         ed.miDelete.PerformClick()
                                         Click(ed.picMain, 1, 1)
                                         ed.miZoomAll.PerformClick()
                                         shown.Add(New Bitmap(ed.picMain.Image))
                                         ed.miOK.PerformClick()
                                     End Sub, Sub() w.EditViewText())
            WhenOpen(Of fCDEditorText)(Sub(ed)
                                         ed.miZoomAll.PerformClick()
                                         shown.Add(New Bitmap(ed.picMain.Image))
                                     End Sub, Sub() w.EditViewText())
        End Using
        Dim diff As Integer = 0
        For y As Integer = 0 To shown(0).Height - 1
            For x As Integer = 0 To shown(0).Width - 1
                If shown(0).GetPixel(x, y) <> shown(1).GetPixel(x, y) Then diff += 1
            Next
        Next
        Assert.Equal(0, diff)
    End Sub
End Class
