Imports System.Net
Imports System.Net.Sockets
Imports RemObjects.SDK
Imports RemObjects.SDK.Server

''' <summary>A channel on a free port, set up as the main form's designer sets it up.</summary>
Public Class TestServer
    Implements IDisposable

    Public ReadOnly Channel As New IpHttpServerChannel()
    Public ReadOnly SessionManager As New MemorySessionManager()
    Public ReadOnly Port As Integer = FreePort()

    Public Sub New()
        ' The services live in the program's assembly, which the running server has loaded.
        Assert.NotNull(GetType(svr00000).Assembly)
        Channel.Dispatchers.Add(New MessageDispatcher("bin", New BinMessage()))
        Channel.Port = Port
        Channel.Open()
    End Sub

    Public Shared Function FreePort() As Integer
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        FreePort = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
    End Function

    Public Function NewClient() As RemoteClient
        Return New RemoteClient(Port)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Channel.Close()
    End Sub
End Class
