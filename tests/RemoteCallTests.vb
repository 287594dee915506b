Imports RemObjects.SDK.Server

''' <summary>Remote calls over HTTP: chat, errors, sessions, events.</summary>
Public Class RemoteCallTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit makes a new instance per test, so each test gets its own server, session manager and
    ''' port, and Dispose shuts that server down afterwards.
    ''' </summary>
    Private ReadOnly FServer As New TestServer()
    Private ReadOnly FSessionManager As MemorySessionManager = FServer.SessionManager
    Private ReadOnly FPort As Integer = FServer.Port

    Public Sub Dispose() Implements IDisposable.Dispose
        FServer.Dispose()
    End Sub

    ''' <summary>
    ''' The reply holds an Int32 count, then for each user a byte that must be 1, a name string and
    ''' a second string that is read and dropped; the names come back in the order they were read.
    ''' </summary>
    Private Function ReadUsers(ByVal aResponse As RemoteClient.Response) As List(Of String)
        Dim users As New List(Of String)
        For i As Integer = 1 To aResponse.Reader.ReadInt32()
            Assert.Equal(1, aResponse.Reader.ReadByte())
            users.Add(aResponse.ReadString())
            aResponse.ReadString()
        Next
        Return users
    End Function

    <Fact>
    Public Sub ChatLoginMessagesAndLogout()
        Dim ann As New RemoteClient(FPort), bob As New RemoteClient(FPort), cid As New RemoteClient(FPort)
        ' Each client sends its own random ID with every call, which is how the server tells the
        ' three apart; the login reply returns that ID in braces.
        Dim login As RemoteClient.Response = ann.Call("SmartIMSChatService", "Login", "ann")
        Assert.Equal(200, login.StatusCode)
        Assert.Equal("LoginResponse", login.MessageName)
        Assert.Equal("{" & ann.ClientID.ToString() & "}", login.ReadString())
        bob.Call("SmartIMSChatService", "Login", "bob")
        cid.Call("SmartIMSChatService", "Login", "cid")

        ' Each client's queue is drained here, so the checks after it see only the events that
        ' later calls cause.
        Dim onLogin As RemoteClient.Response = ann.GetEvents().Last()
        Assert.Equal("HTTPChatEvents", onLogin.InterfaceName)
        Assert.Equal("OnLogin", onLogin.MessageName)
        bob.GetEvents()
        cid.GetEvents()

        ' A new client logging in with the same name in other letter case gets status 500 and an
        ' Exception message, so names clash regardless of case; the first string is skipped and
        ' the second holds the text.
        Dim again As RemoteClient.Response = New RemoteClient(FPort).Call("SmartIMSChatService", "Login", "ANN")
        Assert.Equal(500, again.StatusCode)
        Assert.Equal("Exception", again.MessageName)
        again.ReadString()
        Assert.Equal("User ANN already logged in!", again.ReadString())

        ' An empty recipient returns an empty body and reaches every other logged-in client with
        ' the flag False, never the sender itself.
        Assert.Equal(0, ann.Call("SmartIMSChatService", "SendMessage", "hello all", "").Body.Length)
        Dim publicMessage As RemoteClient.Response = bob.GetEvents().Single()
        Assert.Equal("OnSendMessage", publicMessage.MessageName)
        Assert.Equal({"ANN", "hello all"}, {publicMessage.ReadString(), publicMessage.ReadString()})
        Assert.False(publicMessage.Reader.ReadBoolean())
        Assert.Single(cid.GetEvents())
        Assert.Empty(ann.GetEvents())

        ' Naming a recipient sends the message to that client alone, with the flag True.
        ann.Call("SmartIMSChatService", "SendMessage", "psst", "cid")
        Assert.Empty(bob.GetEvents())
        Dim privateMessage As RemoteClient.Response = cid.GetEvents().Single()
        Assert.Equal({"ANN", "psst"}, {privateMessage.ReadString(), privateMessage.ReadString()})
        Assert.True(privateMessage.Reader.ReadBoolean())

        Assert.Contains("ann", ReadUsers(bob.Call("SmartIMSChatService", "GetLoggedUsers")))
        ' Logout raises OnLogout for the others, drops the name from the user list and removes the
        ' session.
        ann.Call("SmartIMSChatService", "Logout")
        Dim onLogout As RemoteClient.Response = bob.GetEvents().Single()
        Assert.Equal({"OnLogout", "ANN"}, {onLogout.MessageName, onLogout.ReadString()})
        Assert.DoesNotContain("ann", ReadUsers(bob.Call("SmartIMSChatService", "GetLoggedUsers")))
        Assert.Null(FSessionManager.GetExistingSession(ann.ClientID))
        bob.Call("SmartIMSChatService", "Logout")
        cid.Call("SmartIMSChatService", "Logout")
    End Sub

    <Fact>
    Public Sub ServerLibOpensItsChannelOnPort8000()
        ' The library's singleton listens on the fixed port 8000, apart from the test server, and
        ' the test closes its channel at the end.
        Dim lib8000 As SmartServerLib = SmartServerLib.Instance()
        Assert.Equal(8000, lib8000.SmartServerChannel.Port)
        Assert.True(lib8000.SmartServerChannel.Active)
        Assert.Equal(200, New RemoteClient(8000).Call("SmartIMSChatService", "GetLoggedUsers").StatusCode)
        lib8000.SmartServerChannel.Close()
    End Sub
End Class
