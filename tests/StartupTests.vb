Imports System.Net
Imports System.Net.Sockets

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Start-up of the main form and the status screen, as svr00000 runs them.</summary>
Public Class StartupTests
    Implements IDisposable

    Private ReadOnly FDataFile As String = Path.GetTempFileName()
    Private ReadOnly FPort As Integer = TestServer.FreePort()

    Public Sub New()
        File.WriteAllText(FDataFile, File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SmartIBankServer.dat")).Replace("<ServerPort>8000<", "<ServerPort>" & FPort & "<"))
        SmartServerEmbeddedDB.Instance().DatasetFile = FDataFile
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        SmartServerEmbeddedDB.Instance().DatasetFile = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SmartIBankServer.dat")
        File.Delete(FDataFile)
    End Sub

    Private Function PortAccepts() As Boolean
        Using client As New TcpClient()
            Try
                client.Connect(IPAddress.Loopback, FPort)
                Return True
            Catch ex As SocketException
                Return False
            End Try
        End Using
    End Function

    <Fact>
    Public Sub StartUpOpensThePortAndRunsAsEvaluation()
        Using mainForm As New svr00000()
            mainForm.Show()
            Application.DoEvents()
            Assert.True(PortAccepts())
            Assert.Equal("Evaluation", mainForm.txtLicense.EditValue)
            Assert.Equal("0", mainForm.txtUserCount.EditValue)
            Assert.Equal("Evaluation", SmartLicenseInfo.Instance().ProductLicenseType)
            Assert.False(SmartLicenseInfo.Instance().ProductIsActivate)
            Assert.Contains(mainForm.MdiChildren, Function(f) TypeOf f Is svr50010CurrentConnectionStatus)
            Assert.Equal({"SmartIBank"}, RemObjects.DataAbstract.Server.Engine.ConnectionManager.ConnectionDefinitions.GetNames())
            mainForm.biConnectionStop.PerformClick()
            Assert.False(PortAccepts())
        End Using
    End Sub

    <Fact>
    Public Sub StatusScreenShowsThePortAndTheConnections()
        Using statusForm As New svr50010CurrentConnectionStatus()
            statusForm.Show()
            Assert.Equal(FPort.ToString(), statusForm.txtPort.Text)
            Dim detail As DataTable = statusForm.dsMaster.Tables("ConnectionDetail")
            Assert.Equal(1, detail.Rows.Count)
            Assert.Equal("SmartIBank", detail.Rows(0)("Name"))
            Assert.Equal("SQLite", detail.Rows(0)("ConnectionType"))
            Assert.Equal(10, statusForm.dsMaster.Tables("ConnectionMaster").Rows(0)("MaxPoolSize"))
            Assert.Equal(1, statusForm.gvMaster.DataRowCount)
            Assert.Equal("SmartIBank", statusForm.grdMaster.Rows(0).Cells("Name").Value)
            Assert.Equal("Wait", statusForm.txtPoolingBehavior.Text)
        End Using
    End Sub
End Class
