' A WinForms dialog that edits a master/detail set of connection records and a server port, then
' writes them back. LoadData copies rows from a SmartDaConnection read from a file beside the
' executable into the form's dsMaster tables and fills the port box from the embedded DB
' singleton; both form load and undo use it. Saving, from the button or on close, first checks the
' master grid's row count against the license, then writes dsMaster with CreateXML, updates the
' port and calls AcceptChanges, so HasChanges stays false until the next edit. Grid events set
' defaults for new rows and let a connection string be rebuilt through a dialog.
Imports System.ComponentModel
Imports System.Data
Imports DevExpress.XtraGrid.Views.Grid

Public Class svr20010SetupConnection

#Region "Private Function"
    Private Sub LoadData()
        ' The file path is the application directory, a backslash, the assembly name and the
        ' ".daConnections" suffix, e.g. C:\App and Svr give C:\App\Svr.daConnections.
        Dim daConfig As New SmartDaConnection(String.Format("{0}\{1}{2}", My.Application.Info.DirectoryPath, My.Application.Info.AssemblyName, _
                                                            ".daConnections"))
        ' Both tables are emptied before importing, so pressing undo replaces the rows instead of
        ' appending a second copy of them.
        dsMaster.Tables("ConnectionMaster").Rows.Clear()
        dsMaster.Tables("ConnectionDetail").Rows.Clear()

        For Each dtrwMe As DataRow In daConfig.DtMaster.Rows
            ' ImportRow copies each row with its values and row state, so the grid edits
            ' dsMaster's copies and never the rows held by daConfig.
            dsMaster.Tables("ConnectionMaster").ImportRow(dtrwMe)
        Next

        For Each dtrwMe2 As DataRow In daConfig.DtConnection.Rows
            dsMaster.Tables("ConnectionDetail").ImportRow(dtrwMe2)
        Next

        ' This value is also the baseline that FormClosing compares txtPort.Text against.
        txtPort.Text = SmartIBank.SmartServerEmbeddedDB.Instance.ServerPort
    End Sub
#End Region

#Region "Form Event"

    Private Sub svr20010SetupConnection_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LoadData()
        ' The handler is attached to the repository button editor, so it fires for whichever grid
        ' cell uses that editor.
        AddHandler btnConnString.ButtonClick, AddressOf OnRepositoryItemButtonEdit_ButtonClick
    End Sub

#End Region

#Region "button event"
    Private Sub btnUndoSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUndoSettings.Click
        LoadData()
    End Sub


    Private Sub OnRepositoryItemButtonEdit_ButtonClick(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs)
        Dim gvMe As GridView
        Dim objConnString As String

        ' FocusedView is the view the user is working in, which may be a detail view, and the
        ' "ConnectionString" cell is read and written there.
        gvMe = DirectCast(grdMaster.FocusedView, GridView)
        objConnString = (gvMe.GetFocusedRowCellValue("ConnectionString")).ToString()

        Using dlgMe As New SmartROConnectionDialog(objConnString)
            If dlgMe.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                ' Only an OK result changes the cell; cancelling keeps the original string.
                gvMe.SetFocusedRowCellValue("ConnectionString", dlgMe.buildConnectionString)
            End If
        End Using
    End Sub

    Private Sub gvMaster_InitNewRow(sender As Object, e As InitNewRowEventArgs) Handles gvMaster.InitNewRow
        Dim gvMe As GridView
        gvMe = DirectCast(grdMaster.FocusedView, GridView)
        ' Default is stored as the text "False", not a Boolean.
        gvMe.SetFocusedRowCellValue("Default", "False")
        gvMe.SetFocusedRowCellValue("ConnectionType", "MSSQL")
        gvMe.SetFocusedRowCellValue("Description", "New Connection")
    End Sub

    Private Sub btnSaveSetting_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveSetting.Click
        If SmartLicenseInfo.Instance.ProductIsActivate Then
            ' For example, an activated license with a user count of 3 allows 3 master rows; a 4th
            ' shows the warning and returns before anything is written. An unactivated product
            ' allows one row.
            If gvMaster.DataRowCount > SmartLicenseInfo.Instance.ProductLicenseUserCount Then
                MessageBox.Show("Cannot setup more than " & SmartLicenseInfo.Instance.ProductLicenseUserCount & " companies.", "Insufficient Company Setup", _
                                MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If
        Else
            If gvMaster.DataRowCount > 1 Then
                MessageBox.Show("Cannot setup more than 1 company in unactivate product.", "Insufficient Company Setup", _
                                MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If
        End If

        If MessageBox.Show("Are you sure you want to save the settings?", "Save Settigns", MessageBoxButtons.YesNo, _
                           MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes Then
            Try
                ' Steps run in order: if CreateXML throws, the port is not updated and
                ' AcceptChanges is skipped, so the changes stay pending.
                SmartDaConnection.CreateXML(dsMaster)
                SmartServerEmbeddedDB.Instance.UpdatePort(txtPort.Text)
                dsMaster.AcceptChanges()

                MessageBox.Show("Setting successfully saved. You need to restart application in order to refresh the connection.", "Reminder", _
                                      MessageBoxButtons.OK, MessageBoxIcon.Information)
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Save Connection Settings", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Sub
#End Region

    Private Sub svr20010SetupConnection_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' Validate commits the value still in an editor, so the row count and HasChanges include
        ' the last edit.
        Me.Validate()

        If SmartLicenseInfo.Instance.ProductIsActivate Then
            If gvMaster.DataRowCount > SmartLicenseInfo.Instance.ProductLicenseUserCount Then
                MessageBox.Show("Cannot setup more than " & SmartLicenseInfo.Instance.ProductLicenseUserCount & " companies.", "Insufficient Company Setup", _
                                MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If
        Else
            If gvMaster.DataRowCount > 1 Then
                MessageBox.Show("Cannot setup more than 1 company in unactivate product.", "Insufficient Company Setup", _
                                MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If
        End If

        ' The port is not part of dsMaster, so it is compared with the saved port.
        If dsMaster.HasChanges() OrElse txtPort.Text <> SmartServerEmbeddedDB.Instance.ServerPort Then
            ' Answering No lets the form close without writing anything.
            If MessageBox.Show("Do you want to save your setting before close this form?", "Save Change", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                Try
                    SmartDaConnection.CreateXML(dsMaster)
                    SmartServerEmbeddedDB.Instance.UpdatePort(txtPort.Text)
                    dsMaster.AcceptChanges()

                    MessageBox.Show("Setting successfully saved. You need to restart application in order to refresh the connection.", "Reminder", _
                                          MessageBoxButtons.OK, MessageBoxIcon.Information)
                Catch ex As Exception
                    MessageBox.Show(ex.Message, "Save Connection Settings", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    ' The form stays open, so the settings are not lost.
                    e.Cancel = True
                End Try
            End If
        End If
    End Sub
End Class
