' Stand-in for the licence reader SLR (SmartLicenseReader), which no registry here serves.
' It stands for a licence server that always refuses: no licence is found, activation and
' deactivation are refused and ProductIsActivate is False, so the program runs as Evaluation.

Namespace SLR
    Public Class SmartLicenseReader
        ''' <summary>Looks up the licence of the product; none is ever found.</summary>
        Public Function FindLicenseByName(ByVal strProductName As String) As Boolean
            Return False
        End Function

        ''' <summary>Asks the licence server to activate; it refuses.</summary>
        Public Function AgentRegisterLicense() As Boolean
            Return False
        End Function

        ''' <summary>Asks the licence server to deactivate; it refuses.</summary>
        Public Function AgentDeactivateLicense() As Boolean
            Return False
        End Function

        Public Function AgentCheckIsCoverDateValid(ByVal strCoverProductSerialKey As String) As Boolean
            Return False
        End Function

        Public ReadOnly Property ProductIsActivate As Boolean
        Public ReadOnly Property ProductRegisteredToCompanyName As String
        Public ReadOnly Property ProductRegisteredToCompanyROC As String
        Public ReadOnly Property ProductSerialKey As String
        Public ReadOnly Property ProductActivationDate As Date
        Public ReadOnly Property ProductLicenseType As String
        Public ReadOnly Property ProductLicenseUserCount As Integer
        Public ReadOnly Property ProductIsBlock As Boolean
        Public ReadOnly Property ProductBlockFromDate As Date
        Public ReadOnly Property ProductBlockMessage As String
        Public ReadOnly Property ServiceProviderName As String
        Public ReadOnly Property ServiceProviderContactPerson As String
        Public ReadOnly Property ServiceProviderTelephone As String
        Public ReadOnly Property ServiceProviderFax As String
        Public ReadOnly Property ServiceProviderEmail As String
        Public ReadOnly Property ServiceProviderWebSite As String
        Public ReadOnly Property ICenter_Allow_Business_Intelligence As Boolean
        Public ReadOnly Property ICenter_Allow_Promotion As Boolean
        Public ReadOnly Property SmartAccWebSite As String
        Public ReadOnly Property CoverIsSubscribe As Boolean
        Public ReadOnly Property CoverSerialKey As String
        Public ReadOnly Property CoverProductSerialKey As String
        Public ReadOnly Property CoverActivationDate As Date
        Public ReadOnly Property CoverExpiryDate As Date
        Public ReadOnly Property CoverDaysToExpire As Integer
        Public ReadOnly Property CoverYearVersion As Integer
    End Class
End Namespace
