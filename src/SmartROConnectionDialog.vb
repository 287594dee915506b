''' <summary>
''' Edits a connection string: one field holding the whole string, and OK/Cancel. A new
''' connection opens it blank. buildConnectionString returns what was written.
''' </summary>
Public Class SmartROConnectionDialog
    Inherits DevExpress.XtraEditors.XtraForm

    Private ReadOnly txtConnectionString As New DevExpress.XtraEditors.TextEdit With {.Location = New Point(12, 12), .Width = 438}

    Public Sub New(ByVal strConnectionString As String)
        txtConnectionString.EditValue = strConnectionString
        Dim btnOK As New DevExpress.XtraEditors.SimpleButton With {.Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(294, 44)}
        Dim btnCancel As New DevExpress.XtraEditors.SimpleButton With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Location = New Point(375, 44)}
        Me.Controls.AddRange(New Control() {txtConnectionString, btnOK, btnCancel})
        Me.AcceptButton = btnOK
        Me.CancelButton = btnCancel
        Me.Text = "Connection String"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ClientSize = New Size(462, 80)
    End Sub

    Public ReadOnly Property buildConnectionString As String
        Get
            Return txtConnectionString.Text
        End Get
    End Property

End Class
