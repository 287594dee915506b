Namespace SmartIMSLibrary

    ' Event sink proxy declaration for IHTTPChatEvents
    <RemObjects.SDK.Server.EventSinkProxyAttribute(Name:="HTTPChatEvents", EventSink:=GetType(IHTTPChatEvents))> _
    Public Class HTTPChatEvents_EventSinkProxy
        Inherits RemObjects.SDK.Server.EventSinkProxy
        Implements IHTTPChatEvents

        ''' <summary>
        ''' Keeps the message, event channel and target set passed in here, and every event method
        ''' below builds on them.
        ''' </summary>
        Public Sub New(ByVal aMessage As RemObjects.SDK.IMessage, ByVal aServerEventChannel As RemObjects.SDK.Server.IServerEventChannel, ByVal aEventTargets As RemObjects.SDK.Server.IEventTargets)
            MyBase.New(aMessage, aServerEventChannel, aEventTargets)
        End Sub

        ''' <summary>
        ''' Must match the Name in this class's EventSinkProxyAttribute. It is written into every
        ''' event message as the interface name the receiving client dispatches on.
        ''' </summary>
        Protected Overrides Function __GetInterfaceName() As String
            Return "HTTPChatEvents"
        End Function

        ''' <summary>
        ''' Returned to DispatchEvent so the channel can route the event to sessions subscribed to
        ''' IHTTPChatEvents, such as those subscribed in SmartIMSChatService.Login.
        ''' </summary>
        Protected Overrides Function __GetEventSinkType() As System.Type
            Return GetType(IHTTPChatEvents)
        End Function

        ''' <summary>
        ''' Every event method follows the same four steps: start an event message named after the
        ''' interface and method, write each argument by name in declared order, finalize, then
        ''' dispatch to the targets. Argument names and order have to match what clients read.
        ''' </summary>
        Public Overridable Sub OnLogin(ByVal aUserInfo As TUserInfo) Implements IHTTPChatEvents.OnLogin
            __Message.InitializeEventMessage(__ServerEventChannel, __GetInterfaceName(), "OnLogin")
            ' The TUserInfo is streamed as a complex type, which calls its WriteComplex, so
            ' clients receive UserID and SessionID in that type's field order.
            __Message.Write("aUserInfo", aUserInfo, GetType(TUserInfo), RemObjects.SDK.StreamingFormat.Default)
            __Message.FinalizeMessage()
            __ServerEventChannel.DispatchEvent(__Message, __GetEventSinkType(), __EventTargets)
        End Sub

        Public Overridable Sub OnLogout(ByVal aUserID As String) Implements IHTTPChatEvents.OnLogout
            __Message.InitializeEventMessage(__ServerEventChannel, __GetInterfaceName(), "OnLogout")
            ' Written as WideString, matching the WideString streaming of TUserInfo.UserID.
            __Message.WriteWideString("aUserID", aUserID)
            __Message.FinalizeMessage()
            __ServerEventChannel.DispatchEvent(__Message, __GetEventSinkType(), __EventTargets)
        End Sub

        Public Overridable Sub OnSendMessage(ByVal aSenderUserID As String, ByVal aMessage As String, ByVal aIsPrivateMessage As Boolean) Implements IHTTPChatEvents.OnSendMessage
            __Message.InitializeEventMessage(__ServerEventChannel, __GetInterfaceName(), "OnSendMessage")
            __Message.WriteWideString("aSenderUserID", aSenderUserID)
            __Message.WriteWideString("aMessage", aMessage)
            ' The flag is how a client tells a private message from a public one, since
            ' SendMessage sets it only for messages sent to a named destination.
            __Message.WriteBoolean("aIsPrivateMessage", aIsPrivateMessage)
            __Message.FinalizeMessage()
            __ServerEventChannel.DispatchEvent(__Message, __GetEventSinkType(), __EventTargets)
        End Sub
    End Class

    ' Event sink proxy declaration for IHTTPChatServerEvents
    <RemObjects.SDK.Server.EventSinkProxyAttribute(Name:="HTTPChatServerEvents", EventSink:=GetType(IHTTPChatServerEvents))> _
    Public Class HTTPChatServerEvents_EventSinkProxy
        Inherits RemObjects.SDK.Server.EventSinkProxy
        Implements IHTTPChatServerEvents

        Public Sub New(ByVal aMessage As RemObjects.SDK.IMessage, ByVal aServerEventChannel As RemObjects.SDK.Server.IServerEventChannel, ByVal aEventTargets As RemObjects.SDK.Server.IEventTargets)
            MyBase.New(aMessage, aServerEventChannel, aEventTargets)
        End Sub

        ''' <summary>
        ''' Must match the Name in this class's EventSinkProxyAttribute, because it identifies the
        ''' interface in each outgoing event message.
        ''' </summary>
        Protected Overrides Function __GetInterfaceName() As String
            Return "HTTPChatServerEvents"
        End Function

        Protected Overrides Function __GetEventSinkType() As System.Type
            Return GetType(IHTTPChatServerEvents)
        End Function

        ''' <summary>
        ''' Sends the client ID and reason to every subscribed target, using the same four steps as
        ''' the chat event proxy.
        ''' </summary>
        Public Overridable Sub OnMandatoryClose(ByVal aClientID As String, ByVal aReason As String) Implements IHTTPChatServerEvents.OnMandatoryClose
            __Message.InitializeEventMessage(__ServerEventChannel, __GetInterfaceName(), "OnMandatoryClose")
            __Message.WriteWideString("aClientID", aClientID)
            __Message.WriteWideString("aReason", aReason)
            __Message.FinalizeMessage()
            __ServerEventChannel.DispatchEvent(__Message, __GetEventSinkType(), __EventTargets)
        End Sub

        Public Overridable Sub OnSystemShutdown(ByVal aShutdownDelay As Integer, ByVal aReason As String) Implements IHTTPChatServerEvents.OnSystemShutdown
            __Message.InitializeEventMessage(__ServerEventChannel, __GetInterfaceName(), "OnSystemShutdown")
            ' The delay is written as a raw Int32, and this code applies no unit or range check to
            ' it.
            __Message.WriteInt32("aShutdownDelay", aShutdownDelay)
            __Message.WriteWideString("aReason", aReason)
            __Message.FinalizeMessage()
            __ServerEventChannel.DispatchEvent(__Message, __GetEventSinkType(), __EventTargets)
        End Sub
    End Class

    ' Event sink proxy declaration for ISmartIMSApprovalEvents
    ' Server sends the message to the designated approver via the SMARTiMS server
    <RemObjects.SDK.Server.EventSinkProxyAttribute(Name:="SmartIMSApprovalEvents", EventSink:=GetType(ISmartIMSApprovalEvents))> _
    Public Class SmartIMSApprovalEvents_EventSinkProxy
        Inherits RemObjects.SDK.Server.EventSinkProxy
        Implements ISmartIMSApprovalEvents

        Public Sub New(ByVal aMessage As RemObjects.SDK.IMessage, ByVal aServerEventChannel As RemObjects.SDK.Server.IServerEventChannel, ByVal aEventTargets As RemObjects.SDK.Server.IEventTargets)
            MyBase.New(aMessage, aServerEventChannel, aEventTargets)
        End Sub

        ''' <summary>
        ''' Must match the Name in this class's EventSinkProxyAttribute, because clients dispatch on
        ''' this interface name.
        ''' </summary>
        Protected Overrides Function __GetInterfaceName() As String
            Return "SmartIMSApprovalEvents"
        End Function

        Protected Overrides Function __GetEventSinkType() As System.Type
            Return GetType(ISmartIMSApprovalEvents)
        End Function

        ''' <summary>
        ''' Packs the transaction ID and approver ID as wide strings in that order and dispatches
        ''' the event to this proxy's targets.
        ''' </summary>
        Public Overridable Sub OnRequestApproval(ByVal aTransactionID As String, ByVal aApproverUserID As String) Implements ISmartIMSApprovalEvents.OnRequestApproval
            __Message.InitializeEventMessage(__ServerEventChannel, __GetInterfaceName(), "OnRequestApproval")
            __Message.WriteWideString("aTransactionID", aTransactionID)
            __Message.WriteWideString("aApproverUserID", aApproverUserID)
            __Message.FinalizeMessage()
            __ServerEventChannel.DispatchEvent(__Message, __GetEventSinkType(), __EventTargets)
        End Sub
    End Class

    ' Event sink proxy declaration for ISmartIMSApprovalRespondEvents
    ' Server sends the respond from the designated approver via the SMARTiMS server
    <RemObjects.SDK.Server.EventSinkProxyAttribute(Name:="SmartIMSApprovalRespondEvents", EventSink:=GetType(ISmartIMSApprovalRespondEvents))> _
    Public Class SmartIMSApprovalRespondEvents_EventSinkProxy
        Inherits RemObjects.SDK.Server.EventSinkProxy
        Implements ISmartIMSApprovalRespondEvents

        Public Sub New(ByVal aMessage As RemObjects.SDK.IMessage, ByVal aServerEventChannel As RemObjects.SDK.Server.IServerEventChannel, ByVal aEventTargets As RemObjects.SDK.Server.IEventTargets)
            MyBase.New(aMessage, aServerEventChannel, aEventTargets)
        End Sub

        ''' <summary>
        ''' Must match the Name in this class's EventSinkProxyAttribute, because clients dispatch on
        ''' this interface name.
        ''' </summary>
        Protected Overrides Function __GetInterfaceName() As String
            Return "SmartIMSApprovalRespondEvents"
        End Function

        Protected Overrides Function __GetEventSinkType() As System.Type
            Return GetType(ISmartIMSApprovalRespondEvents)
        End Function

        ''' <summary>
        ''' Packs the transaction ID and requestor ID as wide strings in that order and dispatches
        ''' the event to this proxy's targets.
        ''' </summary>
        Public Overridable Sub OnRespondApproval(ByVal aTransactionID As String, ByVal aRequestorID As String) Implements ISmartIMSApprovalRespondEvents.OnRespondApproval
            __Message.InitializeEventMessage(__ServerEventChannel, __GetInterfaceName(), "OnRespondApproval")
            __Message.WriteWideString("aTransactionID", aTransactionID)
            __Message.WriteWideString("aRequestorID", aRequestorID)
            __Message.FinalizeMessage()
            __ServerEventChannel.DispatchEvent(__Message, __GetEventSinkType(), __EventTargets)
        End Sub
    End Class

End Namespace
