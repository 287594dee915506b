''' <summary>
''' The licence information screen: it holds the SmartCoverInfo control, which shows SmartLicenseInfo.
''' </summary>
Public Class svr00010LicenseInformation
    Inherits DevExpress.XtraEditors.XtraForm

    Public Sub New()
        Me.Name = "svr00010LicenseInformation"
        Me.Text = "License Information"
        Me.ClientSize = New System.Drawing.Size(340, 720)
        Me.Controls.Add(New SmartCoverInfo With {.Dock = DockStyle.Fill})
    End Sub

End Class
