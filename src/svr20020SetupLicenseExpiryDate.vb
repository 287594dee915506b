''' <summary>
''' Edits the license expiry date: on load it shows the date stored in the embedded database, and on
''' save it writes the chosen date back there, copies it to the two shared license singletons, then
''' closes.
''' </summary>
Public Class svr20020SetupLicenseExpiryDate
    Private Sub svr20020SetupLicenseExpiryDate_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load
        txtLicenseExpiryDate.DateTime = SmartServerEmbeddedDB.Instance().LicenseExpiryDate()
    End Sub

    Private Sub btnSave_Click(sender As System.Object, e As System.EventArgs) Handles btnSave.Click
        SmartServerEmbeddedDB.Instance().UpdateLicenseExpiryDate(txtLicenseExpiryDate.DateTime)
        SmartLicenseInfo.Instance.ProductExpiryDate = txtLicenseExpiryDate.DateTime
        SmartCover.Instance().ProductExpiryDate = txtLicenseExpiryDate.DateTime
        Me.Close()
    End Sub
End Class
