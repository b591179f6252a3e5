Class Program

    Private Sub New()
    End Sub

    ''' <summary>
    ''' The main entry point for the application.
    ''' </summary>
    <STAThread()> _
    Shared Sub Main()
        Application.EnableVisualStyles()
        Application.SetCompatibleTextRenderingDefault(False)
        ' The controller creates, binds and wires the form, and Run shows it until it closes.
        Application.Run(New FormController().View())
    End Sub

End Class
