''' <summary>
''' Starts the program: the ownership check first, then the start menu.
''' </summary>
Module modMain
    <STAThread()>
    Public Sub Main()
        log4net.Config.BasicConfigurator.Configure()
        Application.EnableVisualStyles()
        Application.SetCompatibleTextRenderingDefault(False)

        If Not fomAuth.IsAuthorized() Then
            Using auth As New fomAuth
                If auth.ShowDialog() <> DialogResult.OK Then
                    Return
                End If
            End Using
        End If

        Application.Run(My.Forms.fomStartMenu)
    End Sub
End Module
