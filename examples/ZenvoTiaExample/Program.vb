' The library's start: does what a host program of ZENLELIX.ZenvoTia does before it shows a form
' (the application's shared state, its program control and an object model), then opens the
' graph examples' StartForm.
'   ZenvoTiaExample.exe
Imports ZENLELIX.ZenvoTia

Public Module Program

    <STAThread()>
    Public Sub Main()
        Application.EnableVisualStyles()
        Application.SetCompatibleTextRenderingDefault(False)

        ' Unit settings, calculator and the collection of object models.
        xApplication.InitializeApplication()
        ' The host's hooks; the library's defaults serve here.
        xApplication.ProgramControl = New cProgramControl
        ' A new object model becomes the current one.
        xApplication.ProgramControl.SetNewObjectModel()

        Application.Run(New StartForm())
    End Sub

End Module
