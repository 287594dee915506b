Imports System.Data.Common
Imports System.IO.Compression
Imports System.Text
Imports RemObjects.DataAbstract.Server

''' <summary>Logins and SmartIMSService calls over HTTP, on a SQLite database made by the stubs' script.</summary>
Public Class DataAbstractTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance of this class for each test and disposes it afterwards, so each
    ''' test gets its own server, temp folder and database.
    ''' </summary>
    Private ReadOnly FServer As New TestServer()
    Private ReadOnly FFolder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
    Private ReadOnly FConnectionString As String
    ''' <summary>
    ''' This folder lies beside the test binaries, not in FFolder, so Dispose leaves it and the
    ''' files the tests write there in place.
    ''' </summary>
    Private ReadOnly FDataSync As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DataSync")

    Public Sub New()
        Directory.CreateDirectory(FFolder)
        FConnectionString = "Data Source=" & Path.Combine(FFolder, "SmartIBank.db")
        ' The schema script and the seed rows run as one command text on a fresh file: two users,
        ' and approval T1 linking amy and ben, which the approval test routes events between.
        Execute(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SmartIBank.sql")) &
                "INSERT INTO AcUser (AcUserID, PwdLogin) VALUES ('amy', 'secret'), ('ben', 'secret2');" &
                "INSERT INTO AcCusApproval VALUES ('T1', 'amy', 'ben');")
        Dim daConnections As String = Path.Combine(FFolder, "Test.daConnections")
        ' Two definitions: Test, the default, points at this test's file, and Other points at a
        ' path the tests never open. GetConnectionNames is expected to list them in this order.
        File.WriteAllText(daConnections, "<Connections><Definitions><Definition><Name>Test</Name><ConnectionString>" & FConnectionString &
                          "</ConnectionString><Default>True</Default><Description /><ConnectionType>SQLite</ConnectionType></Definition>" &
                          "<Definition><Name>Other</Name><ConnectionString>Data Source=x</ConnectionString><Default>False</Default><Description /><ConnectionType>SQLite</ConnectionType></Definition></Definitions></Connections>")
        Call New ConnectionManager().Load(daConnections)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        FServer.Dispose()
        Directory.Delete(FFolder, True)
    End Sub

    Private Function Execute(ByVal strSQL As String) As Object
        Return Execute(FConnectionString, strSQL)
    End Function

    ''' <summary>
    ''' Opens a fresh connection per call and returns the first column of the first row. SQLite
    ''' integers come back as Long, hence the 1L and 0L the tests compare with.
    ''' </summary>
    Public Shared Function Execute(ByVal strConnectionString As String, ByVal strSQL As String) As Object
        Using connection As DbConnection = DbProviderFactories.GetFactory("Mono.Data.Sqlite").CreateConnection()
            connection.ConnectionString = strConnectionString
            connection.Open()
            Using command As DbCommand = connection.CreateCommand()
                command.CommandText = strSQL
                Return command.ExecuteScalar()
            End Using
        End Using
    End Function

    ''' <summary>
    ''' A refused login still answers 200 with False as its first value, so this returns Nothing for
    ''' a refused login and the logged-in client otherwise.
    ''' </summary>
    Private Function Login(ByVal strUser As String, ByVal strPassword As String) As RemoteClient
        Dim client As RemoteClient = FServer.NewClient()
        Dim response As RemoteClient.Response = client.Call("SmartMultiDBLoginService", "Login", strUser, strPassword, "Test")
        Assert.Equal(200, response.StatusCode)
        Return If(response.Reader.ReadBoolean(), client, Nothing)
    End Function

    <Fact>
    Public Sub LoginHoldsTheUserAndLogoutEndsIt()
        Dim client As RemoteClient = FServer.NewClient()
        Dim response As RemoteClient.Response = client.Call("SmartMultiDBLoginService", "Login", "amy", "secret", "Test")
        ' The reply carries True, a byte 1, the user name and the client's ID as text, in that
        ' order.
        Assert.Equal("LoginResponse", response.MessageName)
        Assert.True(response.Reader.ReadBoolean())
        Assert.Equal(1, response.Reader.ReadByte())
        Assert.Equal({"amy", client.ClientID.ToString()}, {response.ReadString(), response.ReadString()})
        Dim session = FServer.SessionManager.GetExistingSession(client.ClientID)
        Assert.Equal({"amy", "Test"}, {session("UserID"), session("DAConnectionName")})
        ' Logout drops the session; after it, service calls such as GetSystemVersion fail with
        ' 500.
        client.Call("SmartMultiDBLoginService", "Logout")
        Assert.Null(FServer.SessionManager.GetExistingSession(client.ClientID))
        Assert.Equal(500, client.Call("SmartIMSService", "GetSystemVersion").StatusCode)
        ' Naming an undefined connection fails with a DAException message and creates no session.
        Dim undefined As RemoteClient.Response = client.Call("SmartMultiDBLoginService", "Login", "amy", "secret", "None")
        Assert.Equal(500, undefined.StatusCode)
        Assert.Equal({"DAException", "Connection None is not defined"}, {undefined.ReadString(), undefined.ReadString()})
        Assert.Null(FServer.SessionManager.GetExistingSession(client.ClientID))
    End Sub

    <Fact>
    Public Sub WrongPasswordsBarTheUserAtTheLimit()
        ' FailCount rises by one for each wrong password. With the script's defaults, the first
        ' two failures leave amy unbarred and the third bars her.
        Assert.Null(Login("amy", "wrong"))
        Assert.Equal(1L, Execute("SELECT FailCount FROM AcUser WHERE AcUserID = 'amy'"))
        Assert.Null(Login("amy", "wrong"))
        Assert.Equal(0L, Execute("SELECT COUNT(*) FROM AcUserBarred"))
        Assert.Null(Login("amy", "wrong"))
        Assert.Equal(1L, Execute("SELECT COUNT(*) FROM AcUserBarred WHERE AcUserID = 'amy'"))
        Assert.Equal("BARRED", Execute("SELECT PwdStatus FROM AcUser WHERE AcUserID = 'amy'"))
        ' Once amy is barred, even the right password is refused, and a further failure adds no
        ' second AcUserBarred row; ben's login is untouched.
        Assert.Null(Login("amy", "secret"))
        Assert.Null(Login("amy", "wrong"))
        Assert.Equal(1L, Execute("SELECT COUNT(*) FROM AcUserBarred"))
        Assert.NotNull(Login("ben", "secret2"))
    End Sub

    <Fact>
    Public Sub ConnectionNamesDefaultAndString()
        Dim client As RemoteClient = FServer.NewClient()
        Dim names As RemoteClient.Response = client.Call("SmartMultiDBLoginService", "GetConnectionNames")
        Assert.Equal(2, names.Reader.ReadInt32())
        Assert.Equal({"Test", "Other"}, {names.ReadString(), names.ReadString()})
        Assert.Equal("Test", client.Call("SmartMultiDBLoginService", "GetDefaultConnectionName").ReadString())
        ' Connection names and the default are given before login, but GetConnectionString needs a
        ' session and answers 500 without one.
        Assert.Equal(500, client.Call("SmartMultiDBLoginService", "GetConnectionString", "Test").StatusCode)
        client = Login("amy", "secret")
        Assert.Equal(FConnectionString, client.Call("SmartMultiDBLoginService", "GetConnectionString", "Test").ReadString())
        ' After login, a known name gives its connection string and an unknown one gives an empty
        ' string, not an error.
        Assert.Equal("", client.Call("SmartMultiDBLoginService", "GetConnectionString", "None").ReadString())
    End Sub

    <Fact>
    Public Sub CustomSQLReadsAndWrites()
        Dim client As RemoteClient = Login("ben", "secret2")
        ' The command's reply is the count of rows it changed, here both users.
        Assert.Equal(2, client.Call("SmartIMSService", "CustomSQLExecuteCommand", "UPDATE AcUser SET FailLimit = 5").Reader.ReadInt32())
        Dim data As RemoteClient.Response = client.Call("SmartIMSService", "CustomSQLGetData", "SELECT AcUserID, FailLimit FROM AcUser ORDER BY AcUserID", True, -1)
        ' The data stream holds an Int32 the test skips, the column count, the names, a Boolean
        ' and the .NET type names. Then each row follows, led by a byte 1, until another byte ends
        ' them.
        data.Reader.ReadInt32()
        Assert.Equal(2, data.Reader.ReadInt32())
        Assert.Equal({"AcUserID", "FailLimit"}, {data.ReadString(), data.ReadString()})
        Assert.True(data.Reader.ReadBoolean())
        ' FailLimit is reported as System.Int64 because SQLite integers read as Long.
        Assert.Equal({"System.String", "System.Int64"}, {data.ReadString(), data.ReadString()})
        Dim rows As New List(Of String)
        Do While data.Reader.ReadByte() = 1
            rows.Add(data.ReadString() & "=" & data.ReadString())
        Loop
        Assert.Equal({"amy=5", "ben=5"}, rows)
        ' SQL that fails in the database comes back as status 500.
        Assert.Equal(500, client.Call("SmartIMSService", "CustomSQLGetData", "SELECT * FROM NoTable", False, -1).StatusCode)
    End Sub

    <Fact>
    Public Sub SessionsAndApprovalEventsReachTheirUsers()
        Dim amy As RemoteClient = Login("amy", "secret"), ben As RemoteClient = Login("ben", "secret2")
        Dim users As RemoteClient.Response = amy.Call("SmartIMSService", "GetSessionUserList")
        ' Only the two logged-in users count; the chat clients below connect afterwards.
        Assert.Equal(2, users.Reader.ReadInt32())
        ' Chat sessions hold no UserID; private messages and approvals pass over them.
        Dim eve As RemoteClient = FServer.NewClient(), fay As RemoteClient = FServer.NewClient()
        eve.Call("SmartIMSChatService", "Login", "eve")
        fay.Call("SmartIMSChatService", "Login", "fay")
        Assert.Equal(200, eve.Call("SmartIMSChatService", "SendMessage", "psst", "fay").StatusCode)
        Dim message As RemoteClient.Response = fay.GetEvents().Single()
        ' The private message arrives as fay's one event, with the sender's name upper-cased.
        Assert.Equal({"EVE", "psst"}, {message.ReadString(), message.ReadString()})
        ' A request on T1 goes to ben, the other user on that row, and not back to amy; the
        ' response goes the other way. Single asserts that exactly one event arrived.
        amy.Call("SmartIMSService", "SendRequestForApproval", "T1")
        Assert.Empty(amy.GetEvents())
        Dim request As RemoteClient.Response = ben.GetEvents().Single()
        Assert.Equal({"SmartIMSApprovalEvents", "OnRequestApproval", "T1", "ben"}, {request.InterfaceName, request.MessageName, request.ReadString(), request.ReadString()})
        ben.Call("SmartIMSService", "SendRespondForApproval", "T1")
        Assert.Empty(ben.GetEvents())
        Dim respond As RemoteClient.Response = amy.GetEvents().Single()
        Assert.Equal({"OnRespondApproval", "T1", "amy"}, {respond.MessageName, respond.ReadString(), respond.ReadString()})
        eve.Call("SmartIMSChatService", "Logout")
        fay.Call("SmartIMSChatService", "Logout")
    End Sub

    <Fact>
    Public Sub DataSyncFilesListDownloadInPartsAndRemove()
        ' DataSync sits in the binaries' folder and outside.txt one level above it, so
        ' ../outside.txt names a file outside DataSync.
        Directory.CreateDirectory(FDataSync)
        File.WriteAllBytes(Path.Combine(FDataSync, "sync.bin"), Enumerable.Range(0, 10).Select(Function(i) CByte(i)).ToArray())
        File.WriteAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "outside.txt"), "no")
        Dim client As RemoteClient = Login("ben", "secret2")
        Dim list As RemoteClient.Response = client.Call("SmartIMSService", "GetFileList")
        Dim names As New List(Of String)
        ' Each list entry is a byte, the name, an Int32 and a string; only the names are kept.
        For i As Integer = 1 To list.Reader.ReadInt32()
            list.Reader.ReadByte()
            names.Add(list.ReadString())
            list.Reader.ReadInt32()
            list.ReadString()
        Next
        Assert.Contains("sync.bin", names)
        Dim whole As RemoteClient.Response = client.Call("SmartIMSService", "DownloadFile", "sync.bin")
        ' DownloadFile answers the byte count, then the bytes.
        Assert.Equal(10, whole.Reader.ReadInt32())
        ' The expected bytes fit part 3, counted from 1, in parts of 4 bytes: offset (3 - 1) × 4 =
        ' 8, leaving only bytes 8 and 9 of the 10.
        Dim part As RemoteClient.Response = client.Call("SmartIMSService", "DownloadFilePart", "sync.bin", 3, 4)
        Assert.Equal(2, part.Reader.ReadInt32())
        Assert.Equal(New Byte() {8, 9}, part.Reader.ReadBytes(2))
        ' A name that climbs out of DataSync is refused for both download and removal, and the
        ' file outside stays.
        Assert.Equal(500, client.Call("SmartIMSService", "DownloadFile", "../outside.txt").StatusCode)
        Assert.Equal(500, client.Call("SmartIMSService", "RemoveFile", "../outside.txt").StatusCode)
        Assert.True(File.Exists(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "outside.txt")))
        client.Call("SmartIMSService", "RemoveFile", "sync.bin")
        Assert.False(File.Exists(Path.Combine(FDataSync, "sync.bin")))
    End Sub

    ''' <summary>Starts the SQL Server stand-in over this test's database and defines a connection to
    ''' it; gives its connection string.</summary>
    Private Function StartSqlServer(ByRef aServer As Process) As String
        ' A free port for the server process, and the SQLite file path taken from this test's
        ' connection string.
        Dim port As Integer = TestServer.FreePort()
        Dim database As String = FConnectionString.Substring("Data Source=".Length)
        aServer = Process.Start(New ProcessStartInfo("mono", String.Format("""{0}"" {1} ""{2}""", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SqlServer.exe"), port, database)) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        ' Waits for the server's first output line, printed once it listens, so the client does
        ' not connect too early.
        aServer.StandardOutput.ReadLine()
        ' Encrypt=false matches the pre-login answer, which offers no encryption. Assigning to the
        ' function's name sets the returned value, which the next line also reads.
        StartSqlServer = String.Format("Data Source=127.0.0.1,{0};User ID=sa;Password=sa;Encrypt=false", port)
        Engine.ConnectionManager.ConnectionDefinitions.Add(New ConnectionDefinition With {.Name = "Sql", .ConnectionString = StartSqlServer, .ConnectionType = "MSSQL"})
    End Function

    <Fact>
    Public Sub CompressDataToFileZipsTheRowsIntoDataSync()
        Dim sqlServer As Process = Nothing
        Dim strConnection As String = StartSqlServer(sqlServer)
        Try
            Dim client As RemoteClient = Login("ben", "secret2")
            ' Both calls use the same name: the second replaces the zip, so only ben remains, and
            ' no loose users.xml is left in DataSync.
            Assert.True(client.Call("SmartIMSService", "CompressDataToFile", "SELECT AcUserID, FailLimit FROM AcUser", "users", strConnection).Reader.ReadBoolean())
            Assert.True(client.Call("SmartIMSService", "CompressDataToFile", "SELECT AcUserID FROM AcUser WHERE AcUserID = 'ben'", "users", strConnection).Reader.ReadBoolean())
            Assert.False(File.Exists(Path.Combine(FDataSync, "users.xml")))
            Using zip As ZipArchive = ZipFile.OpenRead(Path.Combine(FDataSync, "users.zip")), reader As New StreamReader(zip.GetEntry("users.xml").Open())
                Dim xml As String = reader.ReadToEnd()
                Assert.Contains("<xs:schema", xml)
                Assert.Contains("<AcUserID>ben</AcUserID>", xml)
                Assert.DoesNotContain("<AcUserID>amy</AcUserID>", xml)
            End Using
            Dim list As RemoteClient.Response = client.Call("SmartIMSService", "GetFileList")
            Assert.Contains("users.zip", Encoding.UTF8.GetString(list.Body))
            Dim download As RemoteClient.Response = client.Call("SmartIMSService", "DownloadFile", "users.zip")
            Assert.Equal(File.ReadAllBytes(Path.Combine(FDataSync, "users.zip")), download.Reader.ReadBytes(download.Reader.ReadInt32()))
            ' Adding Database=master to the connection string makes the call fail with 500.
            Assert.Equal(500, client.Call("SmartIMSService", "CompressDataToFile", "SELECT AcUserID FROM AcUser", "other", strConnection & ";Database=master").StatusCode)
        Finally
            ' The server is killed in Finally so that a failed assertion does not leave its
            ' process running.
            sqlServer.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub CompressDataToRecordInsertsTheGzippedRows()
        Dim sqlServer As Process = Nothing
        Dim strConnection As String = StartSqlServer(sqlServer)
        Try
            Dim client As RemoteClient = Login("ben", "secret2")
            ' The call inserts one AcFileCompressed row holding the name, the source and the
            ' gzipped XML of a SerializeFileForm, whose UserData table holds the selected rows.
            Assert.True(client.Call("SmartIMSService", "CompressDataToRecord", "SELECT AcUserID FROM AcUser", "users", "POS", strConnection).Reader.ReadBoolean())
            Assert.Equal("users|POS", Execute("SELECT FileName || '|' || FileSource FROM AcFileCompressed"))
            Dim compressed As Byte() = CType(Execute("SELECT FileCompressed FROM AcFileCompressed"), Byte())
            Using unzip As New StreamReader(New GZipStream(New MemoryStream(compressed), CompressionMode.Decompress))
                Dim form As SerializeFileForm = GenericXmlSerializer.DeserializeObject(Of SerializeFileForm)(unzip.ReadToEnd())
                Assert.Equal({"amy", "ben"}, form.RemoteDataset.Tables("UserData").Rows.Cast(Of DataRow)().Select(Function(r) r("AcUserID")))
            End Using
            ' Failing SQL gives False here rather than 500, while Database=master still fails with
            ' 500. Neither adds a row, so the count stays 1.
            Assert.False(client.Call("SmartIMSService", "CompressDataToRecord", "SELECT * FROM NoTable", "users", "POS", strConnection).Reader.ReadBoolean())
            Assert.Equal(500, client.Call("SmartIMSService", "CompressDataToRecord", "SELECT AcUserID FROM AcUser", "other", "POS", strConnection & ";Database=master").StatusCode)
            Assert.Equal(1L, Execute("SELECT COUNT(*) FROM AcFileCompressed"))
        Finally
            sqlServer.Kill()
        End Try
    End Sub
End Class
