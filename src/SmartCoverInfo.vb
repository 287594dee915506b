''' <summary>
''' Shows the licence's product activation, cover subscription, service provider and
''' module-permission details on this form, copying each value from one SmartLicenseInfo object into
''' its editor when the form loads.
''' </summary>
Public Class SmartCoverInfo

    Private Sub SmartCoverInfo_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' A single object from SmartLicenseInfo.Instance() supplies every field below, so all the
        ' values come from the same read.
        Dim Cover As SmartLicenseInfo = SmartLicenseInfo.Instance()
        '//DISPLAY PRODUCT INFO
        txtProductIsActivate.Checked = Cover.ProductIsActivate
        ' Boolean flags go to Checked, and every other value is assigned to EditValue as it is,
        ' with no conversion or null check here.
        txtProductRegisteredToCompanyName.EditValue = Cover.ProductRegisteredToCompanyName

        txtProductRegisteredToCompanyROC.EditValue = Cover.ProductRegisteredToCompanyROC
        txtProductActivationDate.EditValue = Cover.ProductActivationDate
        txtProductSerialKey.EditValue = Cover.ProductSerialKey
        txtProductLicenseType.EditValue = Cover.ProductLicenseType
        txtProductLicenseUserCount.EditValue = Cover.ProductLicenseUserCount

        '//DISPLAY COVER INFO
        txtCoverValidSubscriber.Checked = Cover.CoverIsSubscribe

        txtCoverSerialKey.EditValue = Cover.CoverProductSerialKey
        txtCoverActivateDate.EditValue = Cover.CoverActivationDate
        txtCoverExpiryDate.EditValue = Cover.CoverExpiryDate
        ' Days to expire is taken as stored, not worked out here from the expiry date above, so
        ' the two values are never checked against each other.
        txtCoverDaysToExpire.EditValue = Cover.CoverDaysToExpire
        txtCoverYearVersion.EditValue = Cover.CoverYearVersion

        ' Version text is the product's own, not read from the licence info.
        txtProductVersion.Text = String.Format("{0} {1} Build {2}", SmartUpdaterInfo.ProductName, SmartUpdaterInfo.ProductVersion, SmartUpdaterInfo.ProductBuild)

        '//DISPLAY SERVICE PROVIDER INFO
        txtServiceProviderName.EditValue = Cover.ServiceProviderName
        txtServiceProviderContactPerson.EditValue = Cover.ServiceProviderContactPerson
        txtServiceProviderTelephone.EditValue = Cover.ServiceProviderTelephone
        txtServiceProviderFax.EditValue = Cover.ServiceProviderFax
        txtServiceProviderEmail.EditValue = Cover.ServiceProviderEmail
        txtServiceProviderWebSite.EditValue = Cover.ServiceProviderWebSite
        txtServiceProviderSmartAccWebSite.EditValue = Cover.SmartAccWebSite

        '//DISPLAY BUSINESS INTELLIGENCE INFO
        txtIsBusinessIntelligenceModuleEnabled.Checked = Cover.ICenter_Allow_Business_Intelligence
        txtIsPromotionModuleEnabled.Checked = Cover.ICenter_Allow_Promotion

        ' Setting the local to Nothing only drops this reference; the object returned by
        ' Instance() is not disposed or changed.
        Cover = Nothing

    End Sub
End Class
