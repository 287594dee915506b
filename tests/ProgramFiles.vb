''' <summary>The program's data files for one test: SmartIBankServer.dat as a copy on a free port,
''' and SmartIBank.daConnections put back as shipped afterwards.</summary>
Public Class ProgramFiles
    Implements IDisposable

    Public Shared ReadOnly Folder As String = AppDomain.CurrentDomain.BaseDirectory
    Public Shared ReadOnly ConnectionsFile As String = Path.Combine(Folder, "SmartIBank.daConnections")
    Public ReadOnly DataFile As String = Path.GetTempFileName()
    Public ReadOnly Port As Integer = TestServer.FreePort()
    Private ReadOnly FConnections As String = File.ReadAllText(ConnectionsFile)

    Public Sub New()
        File.WriteAllText(DataFile, File.ReadAllText(Path.Combine(Folder, "SmartIBankServer.dat")).Replace("<ServerPort>8000<", "<ServerPort>" & Port & "<"))
        SmartServerEmbeddedDB.Instance().DatasetFile = DataFile
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        SmartServerEmbeddedDB.Instance().DatasetFile = Path.Combine(Folder, "SmartIBankServer.dat")
        File.Delete(DataFile)
        File.WriteAllText(ConnectionsFile, FConnections)
    End Sub
End Class
