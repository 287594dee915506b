''' <summary>
''' Edits a connection string: a field for each of its parts, and OK/Cancel. buildConnectionString
''' joins the parts back.
''' </summary>
Public Class SmartROConnectionDialog
    Inherits DevExpress.XtraEditors.XtraForm

    Private ReadOnly FParts As New Dictionary(Of String, DevExpress.XtraEditors.TextEdit)

    Public Sub New(ByVal strConnectionString As String)
        Dim builder As New System.Data.Common.DbConnectionStringBuilder()
        builder.ConnectionString = strConnectionString
        Dim y As Integer = 12
        For Each strKey As String In builder.Keys
            Me.Controls.Add(New DevExpress.XtraEditors.LabelControl With {.Text = strKey, .Location = New Point(12, y + 3)})
            Dim txtPart As New DevExpress.XtraEditors.TextEdit With {.Name = strKey, .Location = New Point(150, y), .Width = 300}
            txtPart.EditValue = builder(strKey)
            FParts.Add(strKey, txtPart)
            Me.Controls.Add(txtPart)
            y += 28
        Next
        Dim btnOK As New DevExpress.XtraEditors.SimpleButton With {.Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(294, y + 8)}
        Dim btnCancel As New DevExpress.XtraEditors.SimpleButton With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Location = New Point(375, y + 8)}
        Me.Controls.AddRange(New Control() {btnOK, btnCancel})
        Me.AcceptButton = btnOK
        Me.CancelButton = btnCancel
        Me.Text = "Connection String"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ClientSize = New Size(462, y + 44)
    End Sub

    Public ReadOnly Property buildConnectionString As String
        Get
            Dim builder As New System.Data.Common.DbConnectionStringBuilder()
            For Each part As KeyValuePair(Of String, DevExpress.XtraEditors.TextEdit) In FParts
                builder(part.Key) = part.Value.Text
            Next
            Return builder.ConnectionString
        End Get
    End Property

End Class
