' Runs the server as a hidden, tray-resident DevExpress window. Main sets up exception handling,
' skins and the UI culture, then runs the form. The form's Load handler configures and opens the
' RemObjects server channel and copies the license reader's results into the shared
' SmartLicenseInfo instance. FormClosing cancels every close until FCanCloseApplication is set, so
' the window normally only hides to the tray and ends through CloseApplication. The license is
' read once in Load, so the menu items that register or deactivate it offer a restart before the
' change applies.
Imports System.Globalization
Imports System.Threading

Partial Public Class svr00000
    Inherits DevExpress.XtraEditors.XtraForm

    Public Shared SmartROConnectionChannel As String = "8000"

    <STAThread()> _
    Public Shared Sub Main()

        ' The exception handler is activated first so that failures in skin registration or form
        ' construction are also caught. Skins are registered before the form is created so the
        ' form can pick them up.
        EurekaLogSystem.ExceptionHandler.Activate()
        DevExpress.UserSkins.BonusSkins.Register()
        DevExpress.Skins.SkinManager.EnableFormSkins()
        DevExpress.LookAndFeel.LookAndFeelHelper.ForceDefaultLookAndFeelChanged()

        ' Only the UI culture is forced. CurrentCulture, which governs date and number formatting,
        ' stays the system's.
        Thread.CurrentThread.CurrentUICulture = New CultureInfo("en-US")

        Application.Run(New svr00000())

    End Sub

    ''' <summary>
    ''' Returns a constant True, so InitTabbedMDI always takes the branch that attaches the MDI
    ''' manager to this form.
    ''' </summary>
    Private Shared ReadOnly Property IsTabbedMdi() As Boolean
        Get
            Return True
        End Get
    End Property
    Private Sub InitTabbedMDI()

        If IsTabbedMdi = True Then
            mdiManager.MdiParent = Me
        Else
            mdiManager.MdiParent = Nothing
        End If

    End Sub
    ''' <summary>
    ''' The form is hidden before the base call raises Load. The whole startup in the Load handler
    ''' therefore runs without the window or a taskbar button appearing.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)

        Me.Visible = False
        Me.ShowInTaskbar = False

        MyBase.OnLoad(e)

    End Sub
    ''' <summary>
    ''' The order is skin, title, channel port, configuration, session and connection managers,
    ''' request limits, opening the channel, then the license. Any exception stops the remaining
    ''' steps inside the Try and is shown in a message box. InitTabbedMDI, MinimizeToTray and the
    ''' flag reset after End Try still run in every case.
    ''' </summary>
    Private Sub svr00000_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Star Application with a Soft Skin
        ddlBonusSkin.EditValue = "Sharp"

        ' -------------------------------------------------
        ' Display Application Version
        ' -------------------------------------------------
        Me.Text = String.Format("{0} {1} Build {2}", SmartUpdaterInfo.ProductName, SmartUpdaterInfo.ProductVersion, SmartUpdaterInfo.ProductBuild)
        ' ------------------------------------------------
        ' Unified code for Server Application Initialization
        ' ------------------------------------------------
        Try

            ' Setup Server Channel Port.
            '------------------------------------------------------
            serverChannel.Close()
            ' The channel is closed and deactivated before its port is changed. The port value
            ' read from the embedded database must convert to an Integer; otherwise CInt throws,
            ' and the channel is never opened.
            serverChannel.Active = False
            serverChannel.Port = CInt(SmartServerEmbeddedDB.Instance().ServerPort())

            ' Initialize Configuration
            RemObjects.DataAbstract.Server.Configuration.Load()

            '  Setup Session Manager
            '---------------------------------------
            sessionManager.Timeout = 10000

            ' Setup Connection Manager
            '-------------------------------- 
            connectionManager.Load()

            ' 524288000 is 500 × 1,048,576 bytes, a 500 MB request limit. Both limits are set
            ' before Open so they apply from the first request.
            serverChannel.SecurityOptions.MaxRequestSize = 524288000
            serverChannel.SecurityOptions.MaxRequestTime = 300
            ' Open Server Channel.
            '-----------------------------------------
            serverChannel.Open()

            ' The connection status child is opened only after the channel is open.
            SmartLib.CallMDI(Me, "svr50010CurrentConnectionStatus")

            ' The tray icon shows the same product, version and build text that was just put in
            ' the title.
            nfiMain.Text = Text

            Dim lcReader As New SLR.SmartLicenseReader
            ' FindLicenseByName loads the license state that ProductIsActivate reads next. Its
            ' result chooses between the activated branch and the evaluation branch below.
            lcReader.FindLicenseByName("i-Bank")

            ' -------------------------------------------------
            ' Check whether the product is activated ?
            ' -------------------------------------------------
            If lcReader.ProductIsActivate() = True Then
                ' The activated branch copies the reader's values as they are. The exception is
                ' the expiry date, which comes from the embedded database rather than the license.
                txtLicense.EditValue = "Valid"
                txtUserCount.EditValue = lcReader.ProductLicenseUserCount.ToString()
                With SmartLicenseInfo.Instance()
                    .ProductIsActivate = lcReader.ProductIsActivate
                    .ProductRegisteredToCompanyName = lcReader.ProductRegisteredToCompanyName
                    .ProductRegisteredToCompanyROC = lcReader.ProductRegisteredToCompanyROC
                    .ProductSerialKey = lcReader.ProductSerialKey
                    .ProductActivationDate = lcReader.ProductActivationDate
                    .ProductLicenseType = lcReader.ProductLicenseType
                    .ProductLicenseUserCount = lcReader.ProductLicenseUserCount
                    .ProductIsBlock = lcReader.ProductIsBlock
                    .ProductBlockFromDate = lcReader.ProductBlockFromDate
                    .ProductBlockMessage = lcReader.ProductBlockMessage
                    .ProductExpiryDate = SmartServerEmbeddedDB.Instance.LicenseExpiryDate
                    ' The comparison is strict, so the license is still valid on the expiry day
                    ' itself and counts as expired from the following day.
                    .ProductIsExpired = Now.Date > SmartServerEmbeddedDB.Instance.LicenseExpiryDate

                    .ServiceProviderName = lcReader.ServiceProviderName
                    .ServiceProviderContactPerson = lcReader.ServiceProviderContactPerson
                    .ServiceProviderTelephone = lcReader.ServiceProviderTelephone
                    .ServiceProviderFax = lcReader.ServiceProviderFax
                    .ServiceProviderEmail = lcReader.ServiceProviderEmail
                    .ServiceProviderWebSite = lcReader.ServiceProviderWebSite

                    .ICenter_Allow_Business_Intelligence = lcReader.ICenter_Allow_Business_Intelligence
                    .ICenter_Allow_Promotion = lcReader.ICenter_Allow_Promotion

                    .SmartAccWebSite = lcReader.SmartAccWebSite

                    .CoverIsSubscribe = lcReader.CoverIsSubscribe
                    .CoverSerialKey = lcReader.CoverSerialKey
                    .CoverProductSerialKey = lcReader.CoverProductSerialKey
                    .CoverActivationDate = lcReader.CoverActivationDate
                    .CoverExpiryDate = lcReader.CoverExpiryDate
                    .CoverDaysToExpire = lcReader.CoverDaysToExpire
                    .CoverYearVersion = lcReader.CoverYearVersion

                    ' And, not AndAlso, so both sides are always evaluated. Because the test uses
                    ' >=, the block starts on ProductBlockFromDate itself. After CloseApplication
                    ' returns, the rest of Load still runs.
                    If .ProductIsBlock = True And Now.Date >= .ProductBlockFromDate Then
                        MessageBox.Show(.ProductBlockMessage, "Product Blocked", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        MessageBox.Show("Product had been blocked. System will be closed now.", "Product Blocked", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        serverChannel.Close()
                        CloseApplication()
                    End If

                End With
            Else

                ' The evaluation branch reports a user count of "0" and forces the license type to
                ' "Evaluation". It sets an expiry date in the year 3000 that never counts as
                ' expired and enables both ICenter features whatever the reader says.
                txtLicense.EditValue = "Evaluation"
                txtUserCount.EditValue = "0"

                ' ---------------------------------------------
                ' Create Evaluation License Info
                ' ---------------------------------------------
                With SmartLicenseInfo.Instance()
                    .ProductIsActivate = lcReader.ProductIsActivate
                    .ProductRegisteredToCompanyName = lcReader.ProductRegisteredToCompanyName
                    .ProductRegisteredToCompanyROC = lcReader.ProductRegisteredToCompanyROC
                    .ProductSerialKey = lcReader.ProductSerialKey
                    .ProductActivationDate = lcReader.ProductActivationDate
                    .ProductLicenseType = "Evaluation"
                    .ProductLicenseUserCount = lcReader.ProductLicenseUserCount
                    .ProductIsBlock = lcReader.ProductIsBlock
                    .ProductBlockFromDate = lcReader.ProductBlockFromDate
                    .ProductBlockMessage = lcReader.ProductBlockMessage
                    .ProductExpiryDate = New Date(3000, 1, 1)
                    .ProductIsExpired = False

                    .ServiceProviderName = lcReader.ServiceProviderName
                    .ServiceProviderContactPerson = lcReader.ServiceProviderContactPerson
                    .ServiceProviderTelephone = lcReader.ServiceProviderTelephone
                    .ServiceProviderFax = lcReader.ServiceProviderFax
                    .ServiceProviderEmail = lcReader.ServiceProviderEmail
                    .ServiceProviderWebSite = lcReader.ServiceProviderWebSite

                    .ICenter_Allow_Business_Intelligence = True
                    .ICenter_Allow_Promotion = True

                    .SmartAccWebSite = lcReader.SmartAccWebSite

                    .CoverIsSubscribe = lcReader.CoverIsSubscribe
                    .CoverSerialKey = lcReader.CoverSerialKey
                    .CoverProductSerialKey = lcReader.CoverProductSerialKey
                    .CoverActivationDate = lcReader.CoverActivationDate
                    .CoverExpiryDate = lcReader.CoverExpiryDate
                    .CoverDaysToExpire = lcReader.CoverDaysToExpire
                    .CoverYearVersion = lcReader.CoverYearVersion


                End With

            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        InitTabbedMDI()
        MinimizeToTray()

        ' This clears the flag at the end of Load. Until CloseApplication sets it again,
        ' FormClosing cancels every close request.
        FCanCloseApplication = False

    End Sub
    ''' <summary>
    ''' Gate checked by FormClosing; only CloseApplication sets it to True.
    ''' </summary>
    Private FCanCloseApplication As Boolean = False

    ''' <summary>
    ''' Cancelling here means the title-bar close button does nothing. The window leaves the screen
    ''' through MinimizeToTray instead.
    ''' </summary>
    Private Sub svr00000_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If FCanCloseApplication = False Then
            e.Cancel = True
        End If
    End Sub

    Private Sub biSetupConnection_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles biSetupConnection.ItemClick

        SmartLib.CallMDI(Me, "svr20010SetupConnection")

    End Sub

    Private Sub biRestartApplication_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles biRestartApplication.ItemClick
        RestartApplication()
    End Sub

    ''' <summary>
    ''' Stop and Start enable each other, so only the action that changes the channel's state is
    ''' offered.
    ''' </summary>
    Private Sub biConnectionStop_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles biConnectionStop.ItemClick
        serverChannel.Close()
        biConnectionStart.Enabled = True
        biConnectionStop.Enabled = False
    End Sub

    Private Sub biConnectionStart_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles biConnectionStart.ItemClick
        serverChannel.Open()
        biConnectionStop.Enabled = True
        biConnectionStart.Enabled = False
    End Sub

    Private Sub ddlBonusSkin_EditValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddlBonusSkin.EditValueChanged
        ' Load sets the editor to "Sharp", which raises this handler and applies that skin at
        ' startup.
        DefaultLookAndFeel1.LookAndFeel.SkinName = ddlBonusSkin.EditValue.ToString
    End Sub

    Private Sub biClose_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles biClose.ItemClick
        MinimizeToTray()
    End Sub

    Private Sub MinimizeToTrayToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MinimizeToTrayToolStripMenuItem.Click

        MinimizeToTray()

    End Sub

    Private Sub PropertiesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PropertiesToolStripMenuItem.Click

        Me.Show()
        Me.WindowState = FormWindowState.Normal

    End Sub

    Private Sub CloseApplicationToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseApplicationToolStripMenuItem.Click

        CloseApplication()

    End Sub

    ''' <summary>
    ''' A double-click toggles the window. A minimized window is restored. Any other state goes
    ''' through the tray menu item, which hides it to the tray.
    ''' </summary>
    Private Sub nfiMain_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles nfiMain.DoubleClick

        If Me.WindowState = FormWindowState.Minimized Then

            Me.Show()
            Me.WindowState = FormWindowState.Normal

        Else

            MinimizeToTrayToolStripMenuItem.PerformClick()

        End If

    End Sub

    ''' <summary>
    ''' The Minimized state is what nfiMain_DoubleClick tests to decide whether to restore the
    ''' window. Hiding removes it from view, and the tray icon stays as the way back.
    ''' </summary>
    Private Sub MinimizeToTray()

        Me.WindowState = FormWindowState.Minimized
        Me.Hide()
        Me.Visible = False

        nfiMain.Visible = True


    End Sub

    Private Sub biCheckUpdates_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles biCheckUpdates.ItemClick

        SmartUpdaterInfo.OpenSmartUpdater()

    End Sub

    ''' <summary>
    ''' The registration is read only in the next run's Load handler, so the user is offered a
    ''' restart.
    ''' </summary>
    Private Sub biLicense_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles biLicense.ItemClick

        Dim lcReader As New SLR.SmartLicenseReader
        lcReader.FindLicenseByName("i-Bank")
        lcReader.AgentRegisterLicense()
        If MessageBox.Show(String.Format("Activation will be effective after restart of the program.{0}{1}Do you want to restart the program now?", vbCrLf, vbCrLf), "License Activation", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            RestartApplication()
        End If

    End Sub

    ''' <summary>
    ''' This item becomes visible only after Shift+F1 in svr00000_KeyDown. The license is looked up
    ''' again after deactivation, and the new state shows only after a restart.
    ''' </summary>
    Private Sub biDeactivateLicense_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles biDeactivateLicense.ItemClick
        Dim strPassword As String

        strPassword = InputBox("Please insert the password to De-Activate the license.", "License De-Activation")
        If strPassword = "<ADMIN_PASSWORD>" Then
            If MessageBox.Show("Are you sure you want to De-Activate the license?", "License De-Activation", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                Dim lcReader As New SLR.SmartLicenseReader
                lcReader.FindLicenseByName("i-Bank")
                lcReader.AgentDeactivateLicense()
                lcReader.FindLicenseByName("i-Bank")
                If MessageBox.Show(String.Format("De-Activation will be effective after restart of the program.{0}{1} Do you want to restart now?", vbCrLf, vbCrLf), "License De-Activation", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                    RestartApplication()
                End If
            End If
        Else
            MessageBox.Show(String.Format("Incorrect password.{0}Please try again.", vbCrLf), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

    ''' <summary>
    ''' The channel is closed before the new instance is started, because that instance's Load opens
    ''' its own channel on the configured port. CloseApplication then lifts the close gate so this
    ''' instance can exit.
    ''' </summary>
    Private Sub RestartApplication()
        serverChannel.Close()

        Application.Restart()

        CloseApplication()
    End Sub

    ''' <summary>
    ''' The only way the server ends: closing is allowed, the tray icon goes and the application
    ''' exits.
    ''' </summary>
    Private Sub CloseApplication()
        FCanCloseApplication = True
        nfiMain.Visible = False
        Application.Exit()
    End Sub

    ''' <summary>
    ''' Ctrl+L asks for a password and opens the expiry-date dialog modally. Load reads
    ''' LicenseExpiryDate only at startup, so a new date is used after the next start.
    ''' </summary>
    Private Sub svr00000_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        If e.Control = True Then
            If e.KeyCode = Keys.L Then
                Dim strPassword As String
                strPassword = InputBox("Please insert the password to configure license expiry date.", "Configure License Expiry Date")
                If strPassword = "<ADMIN_PASSWORD>" Then
                    Using f As New svr20020SetupLicenseExpiryDate
                        f.ShowDialog()
                    End Using
                Else
                    MessageBox.Show(String.Format("Incorrect password.{0}Please try again.", vbCrLf), "Error on Configure License Expiry Date", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End If
        End If

        If e.Shift = True Then
            If e.KeyCode = Keys.F1 Then
                ' Shift+F1 makes the deactivation item visible; nothing here hides it again.
                biDeactivateLicense.Visibility = DevExpress.XtraBars.BarItemVisibility.Always
            End If
        End If

    End Sub

    Private Sub biCheckLicenseInformation_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles biCheckLicenseInformation.ItemClick
        SmartLib.CallMDI(Me, "svr00010LicenseInformation")
    End Sub

    ''' <summary>
    ''' The session management child is held so a single instance is reused while it remains open.
    ''' </summary>
    Private FSessionManagementForm As svr50020SessionManagement
    Private Sub biApplicationLog_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles biApplicationLog.ItemClick

        ' FOR SESSION MANAGEMENT
        OpenSessionManagement()

    End Sub
    ''' <summary>
    ''' A closed MDI child is disposed, so IsDisposed detects that case and a new form is built. The
    ''' parent and event sink manager are assigned again on every show, whether the form is new or
    ''' reused.
    ''' </summary>
    Private Sub OpenSessionManagement()

        ' One session management form is created and then reused until it is closed.
        If FSessionManagementForm Is Nothing OrElse FSessionManagementForm.IsDisposed Then

            FSessionManagementForm = New svr50020SessionManagement

        End If
        With FSessionManagementForm
            .MdiParent = Me
            .myEventSinkManager = eventSinkManager
            .Show()
        End With

    End Sub


End Class
