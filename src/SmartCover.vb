Partial Public Class SmartCover
    ''' <summary>
    ''' Holds the shared object once Instance has built it. After that, callers get the values that
    ''' SmartLicenseInfo held at the first call, even if SmartLicenseInfo changes later.
    ''' </summary>
    Private Shared FInstance As SmartCover

    ''' <summary>
    ''' Being private, this runs only from Instance, so the copy from SmartLicenseInfo happens once
    ''' for each object created.
    ''' </summary>
    Private Sub New()
        Me.InitCoverInfo()
    End Sub

    ''' <summary>
    ''' Lazily creates the single shared instance. The constructor is private, so every caller
    ''' gets this same object, and InitCoverInfo runs only when it is first created.
    ''' </summary>
    Public Shared Function Instance() As SmartCover
        If FInstance Is Nothing Then
            FInstance = New SmartCover
        End If

        ' A second call skips creation and returns the object built by the first call, without
        ' copying from SmartLicenseInfo again.
        Return SmartCover.FInstance
    End Function

    ''' <summary>
    ''' These are plain stored values: ProductIsExpired and CoverDaysToExpire are not recomputed
    ''' from the dates and change only when assigned.
    ''' </summary>
    Public Property ProductIsActivate() As Boolean

    Public Property ProductRegisteredToCompanyName() As String

    Public Property ProductRegisteredToCompanyROC() As String

    Public Property ProductSerialKey() As String

    Public Property ProductActivationDate() As Date

    Public Property ProductExpiryDate() As Date

    Public Property ProductIsExpired() As Boolean

    Public Property ProductLicenseType() As String

    Public Property ProductLicenseUserCount() As Integer

    Public Property ProductIsBlock() As Boolean

    Public Property ProductBlockFromDate() As Date

    Public Property ProductBlockMessage() As String

    Public Property ProductAllow_Business_Intelligence() As Boolean


    ''' <summary>
    ''' The Cover values below come from the subscription fields of SmartLicenseInfo, and they are
    ''' filled by the same single copy as the Product values.
    ''' </summary>
    Public Property CoverIsSubscribe() As Boolean

    Public Property CoverSerialKey() As String

    Public Property CoverActivateDate() As Date

    Public Property CoverExpiryDate() As Date

    ''' <summary>
    ''' This is a copied count, not derived from CoverExpiryDate. If SmartLicenseInfo held 30 at
    ''' first access, this stays 30 on later days unless it is assigned.
    ''' </summary>
    Public Property CoverDaysToExpire() As Integer

    Public Property CoverYearVersion() As Integer


    Public Property ServiceProviderName() As String

    Public Property ServiceProviderContactPerson() As String

    Public Property ServiceProviderTelephone() As String

    Public Property ServiceProviderFax() As String

    Public Property ServiceProviderEmail() As String

    Public Property ServiceProviderWebSite() As String

    Public Property SmartAccWebSite() As String

    ''' <summary>
    ''' Copies the values that the main form put in SmartLicenseInfo at start.
    ''' </summary>
    Private Sub InitCoverInfo()
        ' The With block reads SmartLicenseInfo.Instance() once, so every field is copied from the
        ' same object.
        With SmartLicenseInfo.Instance()
            ProductIsActivate = .ProductIsActivate
            ProductRegisteredToCompanyName = .ProductRegisteredToCompanyName
            ProductRegisteredToCompanyROC = .ProductRegisteredToCompanyROC
            ProductSerialKey = .ProductSerialKey
            ProductActivationDate = .ProductActivationDate
            ProductExpiryDate = .ProductExpiryDate
            ProductIsExpired = .ProductIsExpired
            ProductLicenseType = .ProductLicenseType
            ProductLicenseUserCount = .ProductLicenseUserCount
            ProductIsBlock = .ProductIsBlock
            ProductBlockFromDate = .ProductBlockFromDate
            ProductBlockMessage = .ProductBlockMessage
            ' The source member has a different name from this property. Renaming either side
            ' means updating this mapping.
            ProductAllow_Business_Intelligence = .ICenter_Allow_Business_Intelligence

            CoverIsSubscribe = .CoverIsSubscribe
            CoverSerialKey = .CoverSerialKey
            ' The source member is named CoverActivationDate and this property is
            ' CoverActivateDate, so search for both names when tracing the value.
            CoverActivateDate = .CoverActivationDate
            CoverExpiryDate = .CoverExpiryDate
            CoverDaysToExpire = .CoverDaysToExpire
            CoverYearVersion = .CoverYearVersion

            ServiceProviderName = .ServiceProviderName
            ServiceProviderContactPerson = .ServiceProviderContactPerson
            ServiceProviderTelephone = .ServiceProviderTelephone
            ServiceProviderFax = .ServiceProviderFax
            ServiceProviderEmail = .ServiceProviderEmail
            ServiceProviderWebSite = .ServiceProviderWebSite
            SmartAccWebSite = .SmartAccWebSite
        End With
    End Sub
End Class
