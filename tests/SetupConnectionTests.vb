Imports System.Reflection

''' <summary>The Setup Connection screen, opened inside a main window as the ribbon opens it.</summary>
Public Class SetupConnectionTests
    Implements IDisposable

    ''' <summary>
    ''' The files are made first, so the data file and its port are in place before the screen
    ''' opens.
    ''' </summary>
    Private ReadOnly FFiles As New ProgramFiles()
    ''' <summary>
    ''' CallMDI opens the screen by name as an MDI child of this container, the same way the ribbon
    ''' opens it.
    ''' </summary>
    Private ReadOnly FParent As New DevExpress.XtraEditors.XtraForm With {.IsMdiContainer = True}
    Private ReadOnly FForm As svr20010SetupConnection

    Public Sub New()
        ' Each test starts with activation off; the company limit test turns it on and then off
        ' again.
        SmartLicenseInfo.Instance().ProductIsActivate = False
        FParent.Show()
        SmartLib.CallMDI(FParent, "svr20010SetupConnection")
        FForm = FParent.MdiChildren.OfType(Of svr20010SetupConnection)().Single()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Closing can ask whether to save; the queued No answers that prompt without saving, and
        ' the parent and then the files are released afterwards.
        Using New Dialogs(DialogResult.No)
            FForm.Close()
        End Using
        FParent.Dispose()
        FFiles.Dispose()
    End Sub

    Private ReadOnly Property Detail As DataTable
        Get
            Return FForm.dsMaster.Tables("ConnectionDetail")
        End Get
    End Property

    ''' <summary>
    ''' The navigator sits inside the grid, and Single throws unless there is exactly one.
    ''' </summary>
    Private Function Navigator() As BindingNavigator
        Return FForm.grdMaster.Controls.OfType(Of BindingNavigator)().Single()
    End Function

    ''' <summary>
    ''' Adds a row through the navigator, fills two fields on the focused row, and EndEdit commits
    ''' them to the detail table; the other columns take the defaults checked in the first test.
    ''' </summary>
    Private Sub AddSecondCompany()
        Navigator().AddNewItem.PerformClick()
        FForm.gvMaster.SetFocusedRowCellValue("Name", "Second")
        FForm.gvMaster.SetFocusedRowCellValue("ConnectionString", "Data Source=second.db")
        FForm.bsDetail.EndEdit()
    End Sub

    <Fact>
    Public Sub ShowsAddsSavesAndUndoes()
        Assert.Equal("SmartIBank", FForm.grdMaster.Rows(0).Cells("Name").Value)
        Assert.Equal(FFiles.Port.ToString(), FForm.txtPort.Text)
        Assert.Equal("10", FForm.txtMaxPoolSize.Text)

        AddSecondCompany()
        ' A new row defaults to not default, MSSQL and a placeholder description.
        Assert.Equal({"False", "MSSQL", "New Connection"}, {Detail.Rows(1)("Default"), Detail.Rows(1)("ConnectionType"), Detail.Rows(1)("Description")})
        ' Without activation a second company is refused on save with a warning, and deleting it
        ' leaves one row again.
        Using answers As New Dialogs(DialogResult.OK)
            FForm.btnSaveSetting.PerformClick()
            Assert.Equal({"Insufficient Company Setup"}, answers.Captions)
        End Using
        Navigator().DeleteItem.PerformClick()
        Assert.Equal(1, FForm.gvMaster.DataRowCount)

        FForm.grdMaster.Rows(0).Cells("Description").Value = "Changed"
        FForm.txtPort.Text = "9001"
        ' Yes confirms the save and OK closes the reminder; both the connections file and the port
        ' in the data file are written.
        Using answers As New Dialogs(DialogResult.Yes, DialogResult.OK)
            FForm.btnSaveSetting.PerformClick()
            Assert.Equal({"Save Settigns", "Reminder"}, answers.Captions)
        End Using
        Assert.Contains("<Description>Changed</Description>", File.ReadAllText(ProgramFiles.ConnectionsFile))
        Assert.Equal("9001", SmartServerEmbeddedDB.Instance().ServerPort())

        FForm.grdMaster.Rows(0).Cells("Description").Value = "Not saved"
        ' Undo reloads the last saved values, so the unsaved description is lost.
        FForm.btnUndoSettings.PerformClick()
        Assert.Equal("Changed", Detail.Rows(0)("Description"))
    End Sub

    <Fact>
    Public Sub DefaultIsACheckStoringTrueOrFalse()
        Dim grid As DevExpress.XtraGrid.GridControl = FForm.grdMaster
        ' The Default cell is a check box showing the stored "True"; unchecking it through the
        ' editing cell and committing both the grid and the binding source stores the string
        ' "False".
        Dim cell = CType(grid.Rows(0).Cells("Default"), DataGridViewCheckBoxCell)
        Assert.Equal(True, cell.FormattedValue)
        grid.CurrentCell = cell
        grid.BeginEdit(False)
        CType(cell, IDataGridViewEditingCell).EditingCellFormattedValue = False
        grid.NotifyCurrentCellDirty(True)
        grid.EndEdit()
        FForm.bsDetail.EndEdit()
        Assert.Equal("False", Detail.Rows(0)("Default"))
    End Sub

    <Fact>
    Public Sub ConnectionStringButtonWritesTheNewRowsString()
        Navigator().AddNewItem.PerformClick()
        Dim grid As DevExpress.XtraGrid.GridControl = FForm.grdMaster
        Dim column As Integer = grid.Columns("ConnectionString").Index
        Using answers As New Dialogs("Data Source=127.0.0.1,1433;User ID=sa")
            ' OnCellContentClick is protected, so it is invoked through reflection for the
            ' connection string column of row 1, the new row; the dialog gets the typed string and
            ' OK, and the string lands in that row once committed.
            GetType(DataGridView).GetMethod("OnCellContentClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(grid, {New DataGridViewCellEventArgs(column, 1)})
            Assert.Equal({"Connection String"}, answers.Captions)
        End Using
        FForm.gvMaster.SetFocusedRowCellValue("Name", "Second")
        FForm.bsDetail.EndEdit()
        Assert.Equal("Data Source=127.0.0.1,1433;User ID=sa", Detail.Rows(1)("ConnectionString"))
    End Sub

    <Fact>
    Public Sub CompanyLimitFollowsTheLicence()
        ' With activation on and a user count of 1, two companies are refused; a count of 2 lets
        ' the save through, and switching activation off again makes closing refuse with the same
        ' warning.
        AddSecondCompany()
        SmartLicenseInfo.Instance().ProductIsActivate = True
        SmartLicenseInfo.Instance().ProductLicenseUserCount = 1
        Using answers As New Dialogs(DialogResult.OK)
            FForm.btnSaveSetting.PerformClick()
            Assert.Equal({"Insufficient Company Setup"}, answers.Captions)
        End Using
        SmartLicenseInfo.Instance().ProductLicenseUserCount = 2
        Using answers As New Dialogs(DialogResult.Yes, DialogResult.OK)
            FForm.btnSaveSetting.PerformClick()
            Assert.Equal({"Save Settigns", "Reminder"}, answers.Captions)
        End Using
        Assert.Contains("<Name>Second</Name>", File.ReadAllText(ProgramFiles.ConnectionsFile))
        SmartLicenseInfo.Instance().ProductIsActivate = False
        Using answers As New Dialogs(DialogResult.OK)
            FForm.Close()
            Assert.Equal({"Insufficient Company Setup"}, answers.Captions)
        End Using
    End Sub

    <Fact>
    Public Sub ClosingWithChangesAsksToSave()
        ' The connections file is replaced by a directory of the same name, so after Yes the save
        ' fails with an error box and the form stays open; once the directory is removed, the
        ' second close saves normally.
        FForm.grdMaster.Rows(0).Cells("Description").Value = "Unsaved"
        File.Delete(ProgramFiles.ConnectionsFile)
        Directory.CreateDirectory(ProgramFiles.ConnectionsFile)
        Try
            Using answers As New Dialogs(DialogResult.Yes, DialogResult.OK)
                FForm.Close()
                Assert.Equal({"Save Change", "Save Connection Settings"}, answers.Captions)
            End Using
            Assert.False(FForm.IsDisposed)
        Finally
            Directory.Delete(ProgramFiles.ConnectionsFile)
        End Try
        Using answers As New Dialogs(DialogResult.Yes, DialogResult.OK)
            FForm.Close()
            Assert.Equal({"Save Change", "Reminder"}, answers.Captions)
        End Using
        Assert.Contains("<Description>Unsaved</Description>", File.ReadAllText(ProgramFiles.ConnectionsFile))
    End Sub
End Class
