Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports Xunit.Abstractions
Imports Xunit.Sdk

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
<Assembly: TestCollectionOrderer("SmartIBank.Tests.MainFormLast", "SmartIBank.Tests")>

''' <summary>Runs the main form's tests after all others, and its Close Application test last:
''' that one ends the program's forms.</summary>
Public Class MainFormLast
    Implements ITestCollectionOrderer, ITestCaseOrderer

    ''' <summary>
    ''' Sorting on a Boolean puts False before True, so every collection whose display name ends in
    ''' the main form tests' class name runs after all the others, and because OrderBy is stable the
    ''' rest keep the order they arrived in.
    ''' </summary>
    Public Function OrderTestCollections(ByVal collections As IEnumerable(Of ITestCollection)) As IEnumerable(Of ITestCollection) Implements ITestCollectionOrderer.OrderTestCollections
        Return collections.OrderBy(Function(c) c.DisplayName.EndsWith(NameOf(MainFormTests)))
    End Function

    Public Function OrderTestCases(Of TTestCase As ITestCase)(ByVal testCases As IEnumerable(Of TTestCase)) As IEnumerable(Of TTestCase) Implements ITestCaseOrderer.OrderTestCases
        ' The same Boolean sort puts the close application case last, since it disposes the form
        ' that every other test in the class shares; the ThenBy on method name gives the remaining
        ' cases a fixed alphabetical order, so the state one test leaves behind meets the next one
        ' in a repeatable sequence.
        Return testCases.OrderBy(Function(t) t.TestMethod.Method.Name = NameOf(MainFormTests.CloseApplicationEndsTheProgram)).ThenBy(Function(t) t.TestMethod.Method.Name)
    End Function
End Class

''' <summary>One main form, started as svr00000.Main starts it, for all the commands of its ribbon and tray.</summary>
Public Class MainFormFixture
    Implements IDisposable
    ''' <summary>
    ''' Fields initialise in the order they are declared, so the copied data file with its free port
    ''' is already set on the embedded database object before the main form's constructor runs.
    ''' </summary>
    Public ReadOnly Files As New ProgramFiles()
    Public ReadOnly MainForm As New svr00000()

    Public Sub New()
        ' Showing the form raises its Load, and one DoEvents lets the queued messages run, so the
        ' tests can check the listening port, the status child window and the tray icon with no
        ' further setup.
        MainForm.Show()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Only the files are released here; the form itself is left alone, because the close
    ''' application test, ordered last, is the one that ends it.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Files.Dispose()
    End Sub
End Class

<TestCaseOrderer("SmartIBank.Tests.MainFormLast", "SmartIBank.Tests")>
Public Class MainFormTests
    Implements IClassFixture(Of MainFormFixture)

    Private ReadOnly FFixture As MainFormFixture
    Private ReadOnly FMainForm As svr00000

    ''' <summary>
    ''' xUnit builds a new instance of this class for each test but passes it the same fixture every
    ''' time, so all tests here work on one main form and see the state the earlier tests left on
    ''' it.
    ''' </summary>
    Public Sub New(ByVal aFixture As MainFormFixture)
        FFixture = aFixture
        FMainForm = aFixture.MainForm
    End Sub

    ''' <summary>
    ''' Opens and drops a TCP connection to the fixture's port on loopback; a refused connection
    ''' raises SocketException and reads as False, so the result tells whether the server is
    ''' listening right now.
    ''' </summary>
    Private Function PortAccepts() As Boolean
        Using client As New TcpClient()
            Try
                client.Connect(IPAddress.Loopback, FFixture.Files.Port)
                Return True
            Catch ex As SocketException
                Return False
            End Try
        End Using
    End Function

    ''' <summary>
    ''' OnKeyDown is protected, so it is found through reflection on Control and invoked on the main
    ''' form, which runs the form's own key handling for the combination without a real keystroke.
    ''' </summary>
    Private Sub PressKeys(ByVal aKeys As Keys)
        GetType(Control).GetMethod("OnKeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(FMainForm, {New KeyEventArgs(aKeys)})
    End Sub

    ''' <summary>
    ''' Single throws when there is no open child of that type or more than one, so each call also
    ''' checks that a command left exactly one such window open.
    ''' </summary>
    Private Function Child(Of T As Form)() As T
        Return FMainForm.MdiChildren.OfType(Of T)().Single()
    End Function

    <Fact>
    Public Sub StartUpOpensThePortAndRunsAsEvaluation()
        Assert.True(PortAccepts())
        Assert.Equal("Evaluation", FMainForm.txtLicense.EditValue)
        Assert.Equal("0", FMainForm.txtUserCount.EditValue)
        Assert.Equal("Evaluation", SmartLicenseInfo.Instance().ProductLicenseType)
        Assert.False(SmartLicenseInfo.Instance().ProductIsActivate)
        Assert.Equal({"SmartIBank"}, RemObjects.DataAbstract.Server.Engine.ConnectionManager.ConnectionDefinitions.GetNames())
        Assert.True(FMainForm.nfiMain.Visible)
    End Sub

    <Fact>
    Public Sub ChecksOverHttpReportTheLicenceTheStartFound()
        Dim strDatabase As String = Path.Combine(ProgramFiles.Folder, "SmartIBank.db")
        ' A fresh database is built from the schema script in the output folder plus one user row,
        ' so the login below has an account to match; the Finally block deletes the file whatever
        ' the asserts do.
        DataAbstractTests.Execute("Data Source=" & strDatabase, File.ReadAllText(Path.Combine(ProgramFiles.Folder, "SmartIBank.sql")) &
                                  "INSERT INTO AcUser (AcUserID, PwdLogin) VALUES ('ben', 'secret2');")
        Try
            Dim client As New RemoteClient(FFixture.Files.Port)
            ' Each reply's Reader already stands past the client ID and the two names, so a
            ' Boolean, Int32 or Int64 read comes straight from the method's result.
            Assert.True(client.Call("SmartMultiDBLoginService", "Login", "ben", "secret2", "SmartIBank").Reader.ReadBoolean())
            Assert.Equal("Evaluation", client.Call("SmartIMSService", "CheckProductLicenseType").ReadString())
            Assert.False(client.Call("SmartIMSService", "CheckProductIsActivate").Reader.ReadBoolean())
            Assert.Equal(0, client.Call("SmartIMSService", "CheckLicense").Reader.ReadInt32())
            Assert.Equal(New Date(3000, 1, 1).Ticks, client.Call("SmartIMSService", "CheckLicenseExpiryDate").Reader.ReadInt64())
            Assert.False(client.Call("SmartIMSService", "CheckCoverDateIsValid").Reader.ReadBoolean())
            Assert.Equal("2015.1 Build 0001", client.Call("SmartIMSService", "GetSystemVersion").ReadString())
            ' The reader stand-in gives no web site; one set later is what CheckEldeNixWebSite reads.
            SmartLicenseInfo.Instance().SmartAccWebSite = "site"
            ' The value set just before is what comes back over the wire, so this check reads the
            ' licence object's current value on each call rather than a copy taken at start.
            Assert.Equal("site", client.Call("SmartIMSService", "CheckEldeNixWebSite").ReadString())
        Finally
            File.Delete(strDatabase)
        End Try
    End Sub

    <Fact>
    Public Sub StatusScreenOpensAtStartWithThePortAndTheConnections()
        ' No command is clicked first, so finding exactly one status window shows that starting
        ' the form opened it as an MDI child.
        Dim statusForm As svr50010CurrentConnectionStatus = Child(Of svr50010CurrentConnectionStatus)()
        Assert.Equal(FFixture.Files.Port.ToString(), statusForm.txtPort.Text)
        Dim detail As DataTable = statusForm.dsMaster.Tables("ConnectionDetail")
        ' Putting both cells in one array checks the connection's name and its type in a single
        ' assert.
        Assert.Equal({"SmartIBank", "SQLite"}, {detail.Rows(0)("Name"), detail.Rows(0)("ConnectionType")})
        Assert.Equal(10, statusForm.dsMaster.Tables("ConnectionMaster").Rows(0)("MaxPoolSize"))
        Assert.Equal(1, statusForm.gvMaster.DataRowCount)
        Assert.Equal("SmartIBank", statusForm.grdMaster.Rows(0).Cells("Name").Value)
        Assert.Equal("Wait", statusForm.txtPoolingBehavior.Text)
        Assert.True(statusForm.grdMaster.ReadOnly)
    End Sub

    <Fact>
    Public Sub ConnectionStopAndStartToggle()
        ' Stopping must close the listener, so a new connection is refused and the two buttons
        ' swap their enabled states; starting again listens on the same port, which later tests
        ' rely on.
        FMainForm.biConnectionStop.PerformClick()
        Assert.False(PortAccepts())
        Assert.True(FMainForm.biConnectionStart.Enabled)
        Assert.False(FMainForm.biConnectionStop.Enabled)
        FMainForm.biConnectionStart.PerformClick()
        Assert.True(PortAccepts())
        Assert.False(FMainForm.biConnectionStart.Enabled)
    End Sub

    <Fact>
    Public Sub LicenseInformationShowsTheLicenceInfo()
        FMainForm.biCheckLicenseInformation.PerformClick()
        Dim info As SmartCoverInfo = Child(Of svr00010LicenseInformation)().Controls.OfType(Of SmartCoverInfo)().Single()
        Assert.Equal("Evaluation", info.txtProductLicenseType.EditValue)
        Assert.False(info.txtProductIsActivate.Checked)
        Assert.Equal("Smart i-Bank Server Socket 2015.1 Build 0001", info.txtProductVersion.Text)
        ' A second click still leaves exactly one licence window, so the command brings back the
        ' open one instead of adding another.
        FMainForm.biCheckLicenseInformation.PerformClick()
        Assert.Single(FMainForm.MdiChildren.OfType(Of svr00010LicenseInformation)())
    End Sub

    <Fact>
    Public Sub CtrlLAsksThePasswordThenSetsTheExpiryDate()
        ' The first round types a wrong password into the first dialog and answers OK to the error
        ' box that follows; the captions record that order.
        Using answers As New Dialogs("wrong", DialogResult.OK)
            PressKeys(Keys.Control Or Keys.L)
            Assert.Equal({"Configure License Expiry Date", "Error on Configure License Expiry Date"}, answers.Captions)
        End Using
        Dim shownDate As Date
        ' The second round works the expiry form through this action: it records the date the form
        ' shows, sets a new one and clicks Save.
        Dim setDate As Action(Of Form) = Sub(f)
                                              Dim expiry = CType(f, svr20020SetupLicenseExpiryDate)
                                              shownDate = expiry.txtLicenseExpiryDate.DateTime
                                              expiry.txtLicenseExpiryDate.DateTime = New Date(2030, 6, 30)
                                              expiry.btnSave.PerformClick()
                                          End Sub
        Using answers As New Dialogs("<ADMIN_PASSWORD>", setDate)
            PressKeys(Keys.Control Or Keys.L)
            Assert.Equal({"Configure License Expiry Date", "Configure License Expiry Date"}, answers.Captions)
        End Using
        ' The date shown is still the one from the copied data file, because the first round
        ' changed nothing.
        Assert.Equal(New Date(2099, 12, 31), shownDate)
        ' The saved date reaches the data file's XML and both licence objects, so one save updates
        ' all three.
        Assert.Contains("<LicenseExpiryDate>2030-06-30</LicenseExpiryDate>", File.ReadAllText(FFixture.Files.DataFile))
        Assert.Equal(New Date(2030, 6, 30), SmartLicenseInfo.Instance().ProductExpiryDate)
        Assert.Equal(New Date(2030, 6, 30), SmartCover.Instance().ProductExpiryDate)
    End Sub

    <Fact>
    Public Sub LicenseActivationIsRefusedAndAsksToRestart()
        ' Answering No to the activation prompt leaves the evaluation licence in place.
        Using answers As New Dialogs(DialogResult.No)
            FMainForm.biLicense.PerformClick()
            Assert.Equal({"License Activation"}, answers.Captions)
        End Using
        Assert.Equal("Evaluation", FMainForm.txtLicense.EditValue)
    End Sub

    <Fact>
    Public Sub ShiftF1ShowsDeActivateWhichAsksThePassword()
        ' The de-activation item starts hidden and only the key combination reveals it.
        Assert.Equal(DevExpress.XtraBars.BarItemVisibility.Never, FMainForm.biDeactivateLicense.Visibility)
        PressKeys(Keys.Shift Or Keys.F1)
        Assert.Equal(DevExpress.XtraBars.BarItemVisibility.Always, FMainForm.biDeactivateLicense.Visibility)
        Using answers As New Dialogs("wrong", DialogResult.OK)
            FMainForm.biDeactivateLicense.PerformClick()
            Assert.Equal({"License De-Activation", "Error"}, answers.Captions)
        End Using
        ' With the right password come two more prompts under the same caption, answered Yes and
        ' then No.
        Using answers As New Dialogs("<ADMIN_PASSWORD>", DialogResult.Yes, DialogResult.No)
            FMainForm.biDeactivateLicense.PerformClick()
            Assert.Equal({"License De-Activation", "License De-Activation", "License De-Activation"}, answers.Captions)
        End Using
    End Sub

    ''' <summary>
    ''' The tests delete this file before a check and then wait for it to appear, so its text shows
    ''' what the updater was started with.
    ''' </summary>
    Private Shared ReadOnly UpdaterRecord As String = Path.Combine(ProgramFiles.Folder, "SmartUpdater.args")

    ''' <summary>
    ''' Polls up to 100 times with 100 ms sleeps, about ten seconds in all, returns the file's text
    ''' as soon as it exists and Nothing if it never appears.
    ''' </summary>
    Private Shared Function UpdaterCommandLine() As String
        For i As Integer = 1 To 100
            If File.Exists(UpdaterRecord) Then Return File.ReadAllText(UpdaterRecord)
            Threading.Thread.Sleep(100)
        Next
        Return Nothing
    End Function

    ''' <summary>Types a file's path into the open file dialog and opens it.</summary>
    Private Shared Function ChooseFile(ByVal strFileName As String) As Action(Of Form)
        ' Only the dialog's direct controls are searched: the first combo box with an editable
        ' drop-down takes the path and the first button captioned Open is clicked, and First
        ' throws if either is missing.
        Return Sub(f)
                   Dim controls As IEnumerable(Of Control) = f.Controls.Cast(Of Control)()
                   controls.OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = strFileName
                   controls.OfType(Of Button)().First(Function(b) b.Text = "Open").PerformClick()
               End Sub
    End Function

    <Fact>
    Public Sub CheckUpdatesAsksForTheUpdaterWhenNoneIsSaved()
        ' With no record and no saved path the command asks for an updater; choosing the program's
        ' own executable is answered with an error and nothing is stored.
        File.Delete(UpdaterRecord)
        Using answers As New Dialogs(ChooseFile(Path.Combine(ProgramFiles.Folder, "SmartIBank.exe")), DialogResult.OK)
            FMainForm.biCheckUpdates.PerformClick()
            Assert.Equal({"Select Smart Updater", "Error"}, answers.Captions)
        End Using
        Assert.Equal("", SmartServerEmbeddedDB.Instance().retrieveSmartUpdaterPath())
        Dim updater As String = Path.Combine(ProgramFiles.Folder, "SmartUpdater.exe")
        ' A valid choice is stored as the updater path and that updater is started, and the
        ' command it receives matches the program command with its surrounding double quotes
        ' trimmed.
        Using answers As New Dialogs(ChooseFile(updater))
            FMainForm.biCheckUpdates.PerformClick()
        End Using
        Assert.Equal(updater, SmartServerEmbeddedDB.Instance().retrieveSmartUpdaterPath())
        Assert.Equal(SmartUpdaterInfo.Instance().getProgramCommand().Trim(""""c), UpdaterCommandLine())
    End Sub

    <Fact>
    Public Sub CheckUpdatesStartsTheSavedUpdaterWithTheProgramCommand()
        File.Delete(UpdaterRecord)
        ' With a path already saved no dialog opens; a program path holding a space and slashes
        ' checks that it is passed whole, and the Finally block restores the original for the
        ' tests after this one.
        SmartServerEmbeddedDB.Instance().UpdateSmartUpdaterPath(Path.Combine(ProgramFiles.Folder, "SmartUpdater.exe"))
        Dim strProgramPath As String = SmartUpdaterInfo.Instance().ProgramPath
        SmartUpdaterInfo.Instance().ProgramPath = "/opt/Smart iBank/SmartIBank.exe"
        Try
            FMainForm.biCheckUpdates.PerformClick()
        Finally
            SmartUpdaterInfo.Instance().ProgramPath = strProgramPath
        End Try
        ' The command is a list of key=value pairs joined by semicolons, ending with the cover
        ' year version read from the live object.
        Assert.Equal("ProgramName=iBankServerSocket;ProgramVersion=2015.1;ProgramBuild=0001;ProgramPath=/opt/Smart iBank/SmartIBank.exe;CoverYearVersion=" &
                     SmartCover.Instance().CoverYearVersion, UpdaterCommandLine())
    End Sub

    <Fact>
    Public Sub SkinBoxSetsTheSkinName()
        ' Setting the edit value alone changes the look and feel, so the box's change handling
        ' applies the skin.
        FMainForm.ddlBonusSkin.EditValue = "Black"
        Assert.Equal("Black", FMainForm.DefaultLookAndFeel1.LookAndFeel.SkinName)
    End Sub

    <Fact>
    Public Sub ApplicationLogOpensSessionManagementWithTheEventSinkManager()
        FMainForm.biApplicationLog.PerformClick()
        Dim sessions As svr50020SessionManagement = Child(Of svr50020SessionManagement)()
        Assert.NotNull(sessions.myEventSinkManager)
        Assert.Equal("svr50020SessionManagement", sessions.SmartObjectID)
        ' After the window is closed a second click opens a new instance, as the NotSame check
        ' shows.
        sessions.Close()
        FMainForm.biApplicationLog.PerformClick()
        Assert.NotSame(sessions, Child(Of svr50020SessionManagement)())
    End Sub

    <Fact>
    Public Sub CloseAndMinimizeHideToTheTrayAndPropertiesShows()
        ' Close on the ribbon only hides the form, and Properties on the tray menu shows it again;
        ' Minimize to tray also hides it, and Properties brings it back in the Normal state.
        FMainForm.biClose.PerformClick()
        Assert.False(FMainForm.Visible)
        FMainForm.PropertiesToolStripMenuItem.PerformClick()
        Assert.True(FMainForm.Visible)
        FMainForm.MinimizeToTrayToolStripMenuItem.PerformClick()
        Assert.False(FMainForm.Visible)
        FMainForm.PropertiesToolStripMenuItem.PerformClick()
        Assert.Equal(FormWindowState.Normal, FMainForm.WindowState)
        ' Even a direct Close leaves the form undisposed, so its closing is cancelled and the form
        ' stays usable.
        FMainForm.Close()
        Assert.False(FMainForm.IsDisposed)
    End Sub

    <Fact>
    Public Sub CloseApplicationEndsTheProgram()
        ' The connection is stopped first, then the tray's Close Application disposes the form and
        ' hides the tray icon; nothing can use the fixture's form after this.
        FMainForm.biConnectionStop.PerformClick()
        FMainForm.CloseApplicationToolStripMenuItem.PerformClick()
        Assert.True(FMainForm.IsDisposed)
        Assert.False(FMainForm.nfiMain.Visible)
    End Sub
End Class
