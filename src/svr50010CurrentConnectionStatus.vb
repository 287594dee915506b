' Fills the form's connection master and detail tables from the application's ".daConnections"
' file and shows the embedded server's port, running once when the form loads.
Imports DevExpress
Imports RemObjects.SDK.Server
Imports RemObjects.SDK.Server.RemObjects_SDK_Server
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository


Public Class svr50010CurrentConnectionStatus

    Private Sub LoadData()
        ' Connection
        ' ----------
        Dim daConnection As SmartDaConnection = New SmartDaConnection(String.Format("{0}\{1}{2}", My.Application.Info.DirectoryPath, My.Application.Info.AssemblyName, ".daConnections"))
        Dim dr As DataRow
        Dim drx As DataRow

        ' ConnectionMaster
        ' ----------------
        dsMaster.Tables("ConnectionMaster").Rows.Clear()
        ' Both tables are emptied first so that running LoadData again replaces the rows instead
        ' of adding duplicates.
        dsMaster.Tables("ConnectionDetail").Rows.Clear()

        ' ImportRow copies values by matching column names, so unmatched source columns are
        ' dropped.
        For Each dr In daConnection.DtMaster.Rows
            dsMaster.Tables("ConnectionMaster").ImportRow(dr)
        Next
        For Each drx In daConnection.DtConnection.Rows
            dsMaster.Tables("ConnectionDetail").ImportRow(drx)
        Next

        ' The port comes from the embedded database singleton, not from the connections file.
        txtPort.Text = SmartServerEmbeddedDB.Instance().ServerPort()

    End Sub

    Private Sub svr50010CurrentConnectionStatus_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LoadData()
    End Sub
End Class
