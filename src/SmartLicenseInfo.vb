''' <summary>
''' Holds one process-wide set of license, cover-subscription, service-provider and feature-switch
''' values, reached through the shared Instance method, which creates the object on first use and
''' returns that same object afterwards. Almost every property is a plain get/set over its private
''' field, with no validation and no link between related values, so whatever code fills them keeps
''' them consistent. CoverDateIsValid is the one computed member: each read asks a new
''' SLR.SmartLicenseReader about CoverProductSerialKey, so that key should be assigned before the
''' check is read. Unassigned fields keep their type defaults: Nothing for strings, False for flags,
''' zero for counts, and the minimum Date.
''' </summary>
Public Class SmartLicenseInfo
    ''' <summary>
    ''' Backing store for the single shared object; it stays Nothing until Instance is first called,
    ''' and nothing in this class clears it.
    ''' </summary>
    Private Shared FInstance As SmartLicenseInfo
    Private FAcLicenseModuleHID As String

    Private FProductIsActivate As Boolean
    Private FProductRegisteredToCompanyName As String
    Private FProductRegisteredToCompanyROC As String
    Private FProductSerialKey As String
    ''' <summary>
    ''' A Date never assigned holds the language's minimum Date value rather than Nothing, so
    ''' callers cannot tell "unset" from "set" by checking for Nothing.
    ''' </summary>
    Private FProductActivationDate As Date
    Private FProductLicenseType As String
    ''' <summary>
    ''' Integer field, so it reads as 0 until assigned; nothing here rejects zero or negative
    ''' counts.
    ''' </summary>
    Private FProductLicenseUserCount As Integer
    ''' <summary>
    ''' Kept apart from FProductSerialKey and FCoverSerialKey; this is the key that CoverDateIsValid
    ''' hands to the license reader.
    ''' </summary>
    Private FCoverProductSerialKey As String
    ''' <summary>
    ''' The block flag, its start date and its message are stored independently; setting one never
    ''' changes the others.
    ''' </summary>
    Private FProductIsBlock As Boolean
    Private FProductBlockFromDate As Date
    Private FProductBlockMessage As String

    ''' <summary>
    ''' Expiry date and expired flag are separate fields: assigning a past date does not set
    ''' FProductIsExpired, and the flag can be True with any date.
    ''' </summary>
    Private FProductExpiryDate As Date
    Private FProductIsExpired As Boolean

    Private FServiceProviderName As String
    Private FServiceProviderContactPerson As String
    Private FServiceProviderTelephone As String
    Private FServiceProviderFax As String
    Private FServiceProviderEmail As String
    Private FServiceProviderWebSite As String
    Private FSmartAccWebSite As String


    ''' <summary>
    ''' Cover fields follow the same pattern as the product fields: each is set on its own, with no
    ''' derivation between them.
    ''' </summary>
    Private FCoverIsSubscribe As Boolean
    Private FCoverSerialKey As String
    Private FCoverActivationDate As Date
    Private FCoverExpiryDate As Date
    Private FCoverDaysToExpire As Integer
    Private FCoverYearVersion As Integer


    Private FSmartBizModuleName As String

    Private FProductCountryName As String

    ''' <summary>
    ''' Feature switches read as False until some caller sets them, so a feature counts as off
    ''' unless it is explicitly enabled.
    ''' </summary>
    Private FICenter_Allow_Business_Intelligence As Boolean
    Private FICenter_Allow_Promotion As Boolean
    Private FPOS_CCTV_Integration As Boolean
    Private FPOS_INCard_Integration As Boolean

    ''' <summary>
    ''' Lazy creation: the first call builds the object and every later call returns that same
    ''' reference, so a value set through one caller is seen by all others.
    ''' </summary>
    Public Shared Function Instance() As SmartLicenseInfo
        If FInstance Is Nothing Then
            FInstance = New SmartLicenseInfo
        End If
        ' Assigning to the function name sets the value that Instance returns.
        Instance = FInstance
    End Function

    Public Property AcLicenseModuleHID As String
        Get
            Return FAcLicenseModuleHID
        End Get
        Set(value As String)
            FAcLicenseModuleHID = value
        End Set
    End Property

    Public Property ProductIsActivate As Boolean
        Get
            Return FProductIsActivate
        End Get
        Set(value As Boolean)
            FProductIsActivate = value
        End Set
    End Property

    Public Property ProductRegisteredToCompanyName As String
        Get
            Return FProductRegisteredToCompanyName
        End Get
        Set(value As String)
            FProductRegisteredToCompanyName = value
        End Set
    End Property

    Public Property ProductRegisteredToCompanyROC As String
        Get
            Return FProductRegisteredToCompanyROC
        End Get
        Set(value As String)
            FProductRegisteredToCompanyROC = value
        End Set
    End Property

    Public Property ProductSerialKey As String
        Get
            Return FProductSerialKey
        End Get
        Set(value As String)
            FProductSerialKey = value
        End Set
    End Property
    ''' <summary>
    ''' CoverDateIsValid reads this key on every access; changing it changes the result of the next
    ''' validity check.
    ''' </summary>
    Public Property CoverProductSerialKey As String
        Get
            Return FCoverProductSerialKey
        End Get
        Set(value As String)
            FCoverProductSerialKey = value
        End Set
    End Property

    Public Property ProductActivationDate As Date
        Get
            Return FProductActivationDate
        End Get
        Set(value As Date)
            FProductActivationDate = value
        End Set
    End Property

    Public Property ProductLicenseType As String
        Get
            Return FProductLicenseType
        End Get
        Set(value As String)
            FProductLicenseType = value
        End Set
    End Property

    ''' <summary>
    ''' Stored as given, with no range check, so any Integer, including 0 or a negative number, is
    ''' kept.
    ''' </summary>
    Public Property ProductLicenseUserCount As Integer
        Get
            Return FProductLicenseUserCount
        End Get
        Set(value As Integer)
            FProductLicenseUserCount = value
        End Set
    End Property

    Public Property ProductIsBlock As Boolean
        Get
            Return FProductIsBlock
        End Get
        Set(value As Boolean)
            FProductIsBlock = value
        End Set
    End Property

    Public Property ProductBlockFromDate As Date
        Get
            Return FProductBlockFromDate
        End Get
        Set(value As Date)
            FProductBlockFromDate = value
        End Set
    End Property

    Public Property ProductBlockMessage As String
        Get
            Return FProductBlockMessage
        End Get
        Set(value As String)
            FProductBlockMessage = value
        End Set
    End Property

    Public Property ProductExpiryDate As Date
        Get
            Return FProductExpiryDate
        End Get
        Set(value As Date)
            FProductExpiryDate = value
        End Set
    End Property

    ''' <summary>
    ''' Returns only what was last stored; it is not recomputed from ProductExpiryDate or the
    ''' current date.
    ''' </summary>
    Public Property ProductIsExpired As Boolean
        Get
            Return FProductIsExpired
        End Get
        Set(value As Boolean)
            FProductIsExpired = value
        End Set
    End Property

    ''' <summary>
    ''' The service-provider fields are free-form strings with no format checks; each reads as
    ''' Nothing until assigned.
    ''' </summary>
    Public Property ServiceProviderName As String
        Get
            Return FServiceProviderName
        End Get
        Set(value As String)
            FServiceProviderName = value
        End Set
    End Property

    Public Property ServiceProviderContactPerson As String
        Get
            Return FServiceProviderContactPerson
        End Get
        Set(value As String)
            FServiceProviderContactPerson = value
        End Set
    End Property

    Public Property ServiceProviderTelephone As String
        Get
            Return FServiceProviderTelephone
        End Get
        Set(value As String)
            FServiceProviderTelephone = value
        End Set
    End Property

    Public Property ServiceProviderFax As String
        Get
            Return FServiceProviderFax
        End Get
        Set(value As String)
            FServiceProviderFax = value
        End Set
    End Property

    Public Property ServiceProviderEmail As String
        Get
            Return FServiceProviderEmail
        End Get
        Set(value As String)
            FServiceProviderEmail = value
        End Set
    End Property

    Public Property ServiceProviderWebSite As String
        Get
            Return FServiceProviderWebSite
        End Get
        Set(value As String)
            FServiceProviderWebSite = value
        End Set
    End Property

    Public Property SmartAccWebSite As String
        Get
            Return FSmartAccWebSite
        End Get
        Set(value As String)
            FSmartAccWebSite = value
        End Set
    End Property

    Public Property CoverIsSubscribe As Boolean
        Get
            Return FCoverIsSubscribe
        End Get
        Set(value As Boolean)
            FCoverIsSubscribe = value
        End Set
    End Property

    Public Property CoverSerialKey As String
        Get
            Return FCoverSerialKey
        End Get
        Set(value As String)
            FCoverSerialKey = value
        End Set
    End Property

    Public Property CoverActivationDate As Date
        Get
            Return FCoverActivationDate
        End Get

        Set(value As Date)
            FCoverActivationDate = value
        End Set
    End Property

    Public Property CoverExpiryDate As Date
        Get
            Return FCoverExpiryDate
        End Get
        Set(value As Date)
            FCoverExpiryDate = value
        End Set
    End Property

    ''' <summary>
    ''' Holds a count supplied by the caller; it is not derived from CoverExpiryDate, so the two can
    ''' disagree if only one is updated.
    ''' </summary>
    Public Property CoverDaysToExpire As Integer
        Get
            Return FCoverDaysToExpire
        End Get
        Set(value As Integer)
            FCoverDaysToExpire = value
        End Set
    End Property

    ''' <summary>
    ''' Read-only and not cached: every read constructs a reader and rechecks the key, so two reads
    ''' can differ if CoverProductSerialKey changes in between.
    ''' </summary>
    Public ReadOnly Property CoverDateIsValid As Boolean
        Get
            ' A new reader is created on every read; no reader is kept on the instance between
            ' calls.
            Dim lReader As New SLR.SmartLicenseReader
            ' Passes CoverProductSerialKey, not CoverSerialKey or ProductSerialKey; the meaning of
            ' True or False comes entirely from AgentCheckIsCoverDateValid.
            Return lReader.AgentCheckIsCoverDateValid(CoverProductSerialKey)
        End Get
    End Property


    ''' <summary>
    ''' Plain Integer store that reads as 0 until set; no relation to the cover dates is enforced
    ''' here.
    ''' </summary>
    Public Property CoverYearVersion As Integer
        Get
            Return FCoverYearVersion
        End Get
        Set(value As Integer)
            FCoverYearVersion = value
        End Set
    End Property

    Public Property SmartBizModuleName As String
        Get
            Return FSmartBizModuleName
        End Get
        Set(value As String)
            FSmartBizModuleName = value
        End Set
    End Property


    Public Property ProductCountryName As String
        Get
            Return FProductCountryName
        End Get
        Set(value As String)
            FProductCountryName = value
        End Set
    End Property

    ''' <summary>
    ''' These integration and feature properties are simple Boolean stores; reading them only
    ''' reports what was last assigned, and nothing here checks them against the license type.
    ''' </summary>
    Public Property ICenter_Allow_Business_Intelligence As Boolean
        Get
            Return FICenter_Allow_Business_Intelligence
        End Get
        Set(value As Boolean)
            FICenter_Allow_Business_Intelligence = value
        End Set
    End Property

    Public Property ICenter_Allow_Promotion As Boolean
        Get
            Return FICenter_Allow_Promotion
        End Get
        Set(value As Boolean)
            FICenter_Allow_Promotion = value
        End Set
    End Property

    Public Property POS_CCTV_Integration As Boolean
        Get
            Return FPOS_CCTV_Integration
        End Get
        Set(value As Boolean)
            FPOS_CCTV_Integration = value
        End Set
    End Property

    ''' <summary>
    ''' The last feature switch, like the rest, defaults to False, so a caller that never sets it
    ''' sees the feature as disabled.
    ''' </summary>
    Public Property POS_INCard_Integration As Boolean
        Get
            Return FPOS_INCard_Integration
        End Get
        Set(value As Boolean)
            FPOS_INCard_Integration = value
        End Set
    End Property

End Class
