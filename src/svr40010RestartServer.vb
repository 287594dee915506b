''' <summary>
''' Form holding a restart button whose click handler is wired through Handles btnRestart.Click.
''' </summary>
Public Class svr40010RestartServer
    Private Sub btnRestart_Click(sender As System.Object, e As System.EventArgs) Handles btnRestart.Click

    End Sub

End Class
