Imports System.IO.Compression
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid

''' <summary>The rules that the screens and services rest on.</summary>
Public Class RulesTests
    Implements IDisposable

    ''' <summary>
    ''' A new instance per test, so each test gets its own copied data file and port, and Dispose
    ''' puts the connections file back.
    ''' </summary>
    Private ReadOnly FFiles As New ProgramFiles()

    Public Sub Dispose() Implements IDisposable.Dispose
        FFiles.Dispose()
    End Sub

    <Fact>
    Public Sub DaConnectionLoadsAndCreateXMLWritesItBack()
        ' Loads the shipped connections file into a master table and a connection table; the row
        ' added next is saved by CreateXML, and the reload shows that it writes back to the same
        ' file.
        Dim connections As New SmartDaConnection(ProgramFiles.ConnectionsFile)
        Assert.Equal({"True", "Wait"}, {connections.DtMaster.Rows(0)("PoolingEnabled"), connections.DtMaster.Rows(0)("PoolingBehavior")})
        connections.DtConnection.Rows.Add("Second", "Data Source=b.db", "False", "B", "MSSQL")
        Dim data As New DataSet()
        data.Tables.Add(connections.DtMaster)
        data.Tables.Add(connections.DtConnection)
        SmartDaConnection.CreateXML(data)
        Dim reloaded As New SmartDaConnection(ProgramFiles.ConnectionsFile)
        Assert.Equal(10, reloaded.DtMaster.Rows(0)("MaxPoolSize"))
        Assert.Equal({"SmartIBank", "Second"}, reloaded.DtConnection.Rows.Cast(Of DataRow)().Select(Function(r) r("Name")))
        Assert.Equal("MSSQL", reloaded.DtConnection.Rows(1)("ConnectionType"))
        ' Loading the settings again keeps the count at two, so it does not duplicate rows that
        ' are already loaded.
        reloaded.LoadConnectionSettings()
        Assert.Equal(2, reloaded.DtConnection.Rows.Count)
    End Sub

    <Fact>
    Public Sub DaConnectionRefusesAnUnknownElement()
        Dim strFile As String = Path.GetTempFileName()
        ' An element outside the known set, Server here, makes the constructor throw
        ' ArgumentException.
        File.WriteAllText(strFile, "<Connections><Definitions><Definition><Name>A</Name><Server>x</Server></Definition></Definitions></Connections>")
        Assert.Throws(Of ArgumentException)(Function() New SmartDaConnection(strFile))
        File.Delete(strFile)
    End Sub

    <Fact>
    Public Sub EmbeddedDBReadsAndWrites()
        Dim db As SmartServerEmbeddedDB = SmartServerEmbeddedDB.Instance()
        ' The port read back is the free port ProgramFiles wrote into the copy; each update
        ' persists, and writing other values later leaves the port as it was set.
        Assert.Equal(FFiles.Port.ToString(), db.ServerPort())
        db.UpdatePort("9100")
        Assert.Equal("9100", db.ServerPort())
        Assert.Equal(New Date(2099, 12, 31), db.LicenseExpiryDate())
        db.UpdateLicenseExpiryDate(New Date(2031, 1, 2))
        Assert.Equal(New Date(2031, 1, 2), db.LicenseExpiryDate())
        Assert.Equal("", db.retrieveSmartUpdaterPath())
        db.UpdateSmartUpdaterPath("/opt/SmartUpdater.exe")
        Assert.Equal("/opt/SmartUpdater.exe", db.retrieveSmartUpdaterPath())
        Assert.Equal("9100", db.ServerPort())
    End Sub

    <Fact>
    Public Sub EmbeddedDBValuesOnFailure()
        Dim db As SmartServerEmbeddedDB = SmartServerEmbeddedDB.Instance()
        ' Pointing at a missing file makes the port and expiry reads each show an Error box and
        ' return a fallback, an empty port and a fixed date; the updater path reads empty with no
        ' dialog.
        db.DatasetFile = Path.Combine(FFiles.DataFile & ".missing")
        Using answers As New Dialogs(DialogResult.OK, DialogResult.OK)
            Assert.Equal("", db.ServerPort())
            Assert.Equal(New Date(3000, 1, 1), db.LicenseExpiryDate())
            Assert.Equal({"Error", "Error"}, answers.Captions)
        End Using
        Assert.Equal("", db.retrieveSmartUpdaterPath())
    End Sub

    <Fact>
    Public Sub GridLayoutDataRoundTripsAndRefusesBadData()
        Dim view As New GridView()
        view.Columns.Add(New GridColumn With {.FieldName = "Name", .Caption = "Name", .Width = 120})
        ' The layout bytes keep the width of 120, so restoring them after the change puts it back;
        ' an empty array throws nothing, while three arbitrary bytes raise an Exception with the
        ' shown message.
        Dim data As Byte() = SmartLib.GetGridViewLayoutData(view)
        view.Columns(0).Width = 50
        SmartLib.SetGridViewLayoutData(view, data)
        Assert.Equal(120, view.Columns(0).Width)
        SmartLib.SetGridViewLayoutData(view, New Byte() {})
        Assert.Equal("Wrong data format", Assert.Throws(Of Exception)(Sub() SmartLib.SetGridViewLayoutData(view, New Byte() {1, 2, 3})).Message)
    End Sub

    <Fact>
    Public Sub CompressIsGzip()
        ' A thousand repeated characters compress to well under 1000 bytes, and GZipStream gives
        ' the input back, so the output is a gzip stream.
        Dim input As Byte() = Text.Encoding.UTF8.GetBytes(New String("a"c, 1000))
        Dim compressed As Byte() = SmartLib.Compress(input)
        Assert.True(compressed.Length < input.Length)
        Using unzip As New GZipStream(New MemoryStream(compressed), CompressionMode.Decompress), result As New MemoryStream()
            unzip.CopyTo(result)
            Assert.Equal(input, result.ToArray())
        End Using
        Assert.Throws(Of NullReferenceException)(Sub() SmartLib.Compress(Nothing))
    End Sub

    <Fact>
    Public Sub XmlSerializerRoundTripsAndGivesEmptyOnFailure()
        ' The form's DataSet survives the round trip through XML; a Dictionary, which
        ' XmlSerializer cannot serialise, gives an empty string instead of an exception.
        Dim form As New SerializeFileForm With {.RemoteDataset = New DataSet("RemoteData")}
        form.RemoteDataset.Tables.Add("UserData").Columns.Add("Name")
        form.RemoteDataset.Tables(0).Rows.Add("amy")
        Dim xml As String = GenericXmlSerializer.SerializeObject(form)
        Dim back As SerializeFileForm = GenericXmlSerializer.DeserializeObject(Of SerializeFileForm)(xml)
        Assert.Equal("amy", back.RemoteDataset.Tables("UserData").Rows(0)("Name"))
        Assert.Equal("", GenericXmlSerializer.SerializeObject(New Dictionary(Of String, String)))
    End Sub
End Class
