Namespace SmartIMSLibrary

    ' The remote interfaces that the services implement and that the invokers and event sink
    ' proxies cast to.
    Public Interface ISmartIMSService
        Function CheckLicense() As Integer
        Function CheckLicenseUserCount() As Integer
        Function CheckLicenseExpiryDate() As Date
        Function CheckProductIsActivate() As Boolean
        Function CheckProductRegisteredToCompanyName() As String
        Function CheckProductRegisteredToCompanyROC() As String
        Function CheckProductSerialKey() As String
        Function CheckProductActivationDate() As Date
        Function CheckProductExpiryDate() As Date
        Function CheckProductIsExpired() As Boolean
        Function CheckProductLicenseType() As String
        Function CheckProductLicenseUserCount() As Integer
        Function CheckProductIsBlock() As Boolean
        Function CheckProductBlockFromDate() As Date
        Function CheckProductBlockMessage() As String
        Function CheckProductAllow_Business_Intelligence() As Boolean
        Function CheckProductAllow_Promotion() As Boolean
        Function CheckCoverIsSubscribe() As Boolean
        Function CheckCoverSerialKey() As String
        Function CheckCoverActivateDate() As Date
        Function CheckCoverExpiryDate() As Date
        Function CheckCoverDaysToExpire() As Integer
        Function CheckCoverYearVersion() As Integer
        Function CheckCoverDateIsValid() As Boolean
        Function CheckServiceProviderName() As String
        Function CheckServiceProviderContactPerson() As String
        Function CheckServiceProviderTelephone() As String
        Function CheckServiceProviderFax() As String
        Function CheckServiceProviderEmail() As String
        Function CheckServiceProviderWebSite() As String
        Function CheckEldeNixWebSite() As String
        Function CustomSQLGetData(ByVal aSQLText As String, ByVal aIncludeSchema As System.Boolean, ByVal aMaxRecords As System.Int32) As RemObjects.SDK.Types.Binary
        Function CustomSQLExecuteCommand(ByVal aSQLText As String) As Int32
        Function CompressDataToFile(ByVal SQL As String, ByVal FileName As String, ByVal ConnectionString As String) As Boolean
        Function CompressDataToRecord(ByVal SQL As String, ByVal FileName As String, ByVal FileSource As String, ByVal ConnectionString As String) As Boolean
        Sub SendRequestForApproval(ByVal strTransactionID As String)
        Sub SendRespondForApproval(ByVal strTransactionID As String)
        Function GetSessionUserList() As TUserInfo()
        Function GetFileList() As TFileInfo()
        Function DownloadFilePart(ByVal FileName As String, ByVal PartNo As Integer, ByVal PartSize As Integer) As RemObjects.SDK.Types.Binary
        Function DownloadFile(ByVal FileName As String) As RemObjects.SDK.Types.Binary
        Sub RemoveFile(ByVal FileName As String)
        Function GetSystemVersion() As String
    End Interface

    ''' <summary>
    ''' Implemented by SmartIMSChatService. Login must come first in a session, because Logout and
    ''' SendMessage read the user ID that Login stores there.
    ''' </summary>
    Public Interface ISmartIMSChatService
        Function Login(ByVal aUserID As String) As String
        Sub Logout()
        Sub SendMessage(ByVal aMessageText As String, ByVal aDestination As String)
        Function GetLoggedUsers() As TUserInfo()
    End Interface

    Public Interface ISmartMultiDBLoginService
        Function GetConnectionNames() As String()
        Function GetDefaultConnectionName() As String
        Function GetConnectionString(ByVal ConnectionName As String) As String
    End Interface

    ''' <summary>
    ''' Raised by the chat service through HTTPChatEvents_EventSinkProxy to subscribed clients.
    ''' OnLogin carries the whole TUserInfo, while OnLogout and OnSendMessage carry only user ID
    ''' strings.
    ''' </summary>
    Public Interface IHTTPChatEvents
        Sub OnLogin(ByVal aUserInfo As TUserInfo)
        Sub OnLogout(ByVal aUserID As String)
        Sub OnSendMessage(ByVal aSenderUserID As String, ByVal aMessage As String, ByVal aIsPrivateMessage As Boolean)
    End Interface

    ''' <summary>
    ''' SmartIMSChatService subscribes clients to this interface at Login and unsubscribes them at
    ''' Logout, alongside IHTTPChatEvents.
    ''' </summary>
    Public Interface IHTTPChatServerEvents
        Sub OnMandatoryClose(ByVal aClientID As String, ByVal aReason As String)
        Sub OnSystemShutdown(ByVal aShutdownDelay As Integer, ByVal aReason As String)
    End Interface

    ''' <summary>
    ''' Delivered to clients through SmartIMSApprovalEvents_EventSinkProxy as a transaction ID plus
    ''' the approver's user ID.
    ''' </summary>
    Public Interface ISmartIMSApprovalEvents
        Sub OnRequestApproval(ByVal aTransactionID As String, ByVal aApproverUserID As String)
    End Interface

    ''' <summary>
    ''' Delivered through SmartIMSApprovalRespondEvents_EventSinkProxy as a transaction ID plus the
    ''' requestor's ID.
    ''' </summary>
    Public Interface ISmartIMSApprovalRespondEvents
        Sub OnRespondApproval(ByVal aTransactionID As String, ByVal aRequestorID As String)
    End Interface


    ''' <summary>
    ''' Remotable record of one file's name, size and type name. Its strings are streamed as
    ''' AnsiString, unlike the WideString used by TUserInfo. Each setter raises
    ''' TriggerPropertyChanged with the property's name.
    ''' </summary>
    <System.Reflection.Obfuscation(Exclude:=True)> _
    <RemObjects.SDK.RemotableAttribute(ActivatorClass:=GetType(TFileInfo_Activator))> _
    Public Class TFileInfo
        Inherits RemObjects.SDK.Types.ComplexType

        Private __FileName As String
        Private __Size As Integer
        Private __TypeName As String

        <RemObjects.SDK.StreamAsAttribute(RemObjects.SDK.StreamingFormat.AnsiString)> _
        Public Overridable Property FileName() As String
            Get
                Return __FileName
            End Get
            Set(ByVal value As String)
                __FileName = value
                TriggerPropertyChanged("FileName")
            End Set
        End Property

        ''' <summary>
        ''' Size is an Integer and is streamed as Int32, so values are limited to the Int32 range.
        ''' </summary>
        Public Overridable Property Size() As Integer
            Get
                Return __Size
            End Get
            Set(ByVal value As Integer)
                __Size = value
                TriggerPropertyChanged("Size")
            End Set
        End Property

        <RemObjects.SDK.StreamAsAttribute(RemObjects.SDK.StreamingFormat.AnsiString)> _
        Public Overridable Property TypeName() As String
            Get
                Return __TypeName
            End Get
            Set(ByVal value As String)
                __TypeName = value
                TriggerPropertyChanged("TypeName")
            End Set
        End Property

        ''' <summary>
        ''' Both branches read the same fields in the same order, FileName, Size, TypeName. That
        ''' order has to match WriteComplex, or a strict-order reader would assign values to the
        ''' wrong fields.
        ''' </summary>
        Public Overrides Sub ReadComplex(ByVal aSerializer As RemObjects.SDK.Serializer)
            If aSerializer.RecordStrictOrder Then
                FileName = aSerializer.ReadAnsiString("FileName")
                Size = aSerializer.ReadInt32("Size")
                TypeName = aSerializer.ReadAnsiString("TypeName")
            Else
                FileName = aSerializer.ReadAnsiString("FileName")
                Size = aSerializer.ReadInt32("Size")
                TypeName = aSerializer.ReadAnsiString("TypeName")
            End If
        End Sub

        ''' <summary>
        ''' This write order is what ReadComplex expects, so a field added here must be added at the
        ''' same position there.
        ''' </summary>
        Public Overrides Sub WriteComplex(ByVal aSerializer As RemObjects.SDK.Serializer)
            If aSerializer.RecordStrictOrder Then
                aSerializer.WriteAnsiString("FileName", FileName)
                aSerializer.WriteInt32("Size", Size)
                aSerializer.WriteAnsiString("TypeName", TypeName)
            Else
                aSerializer.WriteAnsiString("FileName", FileName)
                aSerializer.WriteInt32("Size", Size)
                aSerializer.WriteAnsiString("TypeName", TypeName)
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Named as the ActivatorClass in TFileInfo's RemotableAttribute. The framework uses it to
    ''' create an empty TFileInfo, which ReadComplex then fills.
    ''' </summary>
    <RemObjects.SDK.ActivatorAttribute()> _
    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=False)> _
    Public Class TFileInfo_Activator
        Inherits RemObjects.SDK.TypeActivator

        Public Sub New()
            MyBase.New()
        End Sub

        Public Overrides Function CreateInstance() As Object
            Return New TFileInfo()
        End Function
    End Class

    ' Object used to represent a User.
    ' This object can be augmented with additional information, like pictures, to be shared with other clients.
    <System.Reflection.Obfuscation(Exclude:=True)> _
    <RemObjects.SDK.RemotableAttribute(ActivatorClass:=GetType(TUserInfo_Activator))> _
    Public Class TUserInfo
        Inherits RemObjects.SDK.Types.ComplexType

        ''' <summary>
        ''' These backing fields are set only through the properties, so every change also raises a
        ''' property-changed notification.
        ''' </summary>
        Private __UserID As String
        Private __SessionID As String

        ' The Unique ID of the User.
        <RemObjects.SDK.StreamAsAttribute(RemObjects.SDK.StreamingFormat.WideString)> _
        Public Overridable Property UserID() As String
            Get
                Return __UserID
            End Get
            Set(ByVal value As String)
                __UserID = value
                TriggerPropertyChanged("UserID")
            End Set
        End Property

        ''' <summary>
        ''' Holds the string form of the server session ID, which SmartIMSChatService.Login assigns.
        ''' Clients use it to tell users' sessions apart.
        ''' </summary>
        <RemObjects.SDK.StreamAsAttribute(RemObjects.SDK.StreamingFormat.WideString)> _
        Public Overridable Property SessionID() As String
            Get
                Return __SessionID
            End Get
            Set(ByVal value As String)
                __SessionID = value
                TriggerPropertyChanged("SessionID")
            End Set
        End Property

        ''' <summary>
        ''' In strict order, UserID is read before SessionID; otherwise SessionID comes first. Each
        ''' branch mirrors the same branch of WriteComplex, so both sides have to take the same
        ''' branch for the values to land in the right fields.
        ''' </summary>
        Public Overrides Sub ReadComplex(ByVal aSerializer As RemObjects.SDK.Serializer)
            If aSerializer.RecordStrictOrder Then
                UserID = aSerializer.ReadWideString("UserID")
                SessionID = aSerializer.ReadWideString("SessionID")
            Else
                SessionID = aSerializer.ReadWideString("SessionID")
                UserID = aSerializer.ReadWideString("UserID")
            End If
        End Sub

        ''' <summary>
        ''' The field order in each branch must stay in step with the matching branch of
        ''' ReadComplex.
        ''' </summary>
        Public Overrides Sub WriteComplex(ByVal aSerializer As RemObjects.SDK.Serializer)
            If aSerializer.RecordStrictOrder Then
                aSerializer.WriteWideString("UserID", UserID)
                aSerializer.WriteWideString("SessionID", SessionID)
            Else
                aSerializer.WriteWideString("SessionID", SessionID)
                aSerializer.WriteWideString("UserID", UserID)
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Referenced by TUserInfo's RemotableAttribute. It supplies the empty instance that
    ''' deserialization fills through ReadComplex.
    ''' </summary>
    <RemObjects.SDK.ActivatorAttribute()> _
    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=False)> _
    Public Class TUserInfo_Activator
        Inherits RemObjects.SDK.TypeActivator

        Public Sub New()
            MyBase.New()
        End Sub

        Public Overrides Function CreateInstance() As Object
            Return New TUserInfo()
        End Function
    End Class

End Namespace
