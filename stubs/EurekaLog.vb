' Stand-in for EurekaLog's exception handler, which no registry here serves: it catches what the
' program leaves unhandled and shows it.

Namespace EurekaLogSystem
    Public NotInheritable Class ExceptionHandler
        Public Shared Sub Activate()
            Application.SetUnhandledExceptionMode(UnhandledExceptionMode.CatchException)
            AddHandler Application.ThreadException, Sub(sender, e) Show(e.Exception)
            AddHandler AppDomain.CurrentDomain.UnhandledException, Sub(sender, e) Show(TryCast(e.ExceptionObject, Exception))
        End Sub

        Private Shared Sub Show(ByVal ex As Exception)
            MessageBox.Show(If(ex Is Nothing, "Unknown error", ex.ToString()), "Unhandled Exception", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Sub
    End Class
End Namespace
