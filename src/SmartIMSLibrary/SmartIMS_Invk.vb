Namespace SmartIMSLibrary
''' <summary>
''' Activator for SmartIMSService. The server calls CreateInstance to get a new service object, so
''' every object it makes runs the constructor and its InitializeComponent settings.
''' </summary>
<System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=False), RemObjects.SDK.ActivatorAttribute()> Public Class SmartIMSService_Activator
  Inherits RemObjects.DataAbstract.Server.DataAbstractService_Activator 

  Public Overrides Function CreateInstance() As RemObjects.SDK.IROService
    Return New SmartIMSService
  End Function
  
End Class

''' <summary>
''' Dispatcher for SmartMultiDBLoginService. Methods of the base multi-database login service are
''' handled by the inherited invoker, and this class adds only GetConnectionString.
''' </summary>
<System.Reflection.Obfuscation(Exclude:=True), RemObjects.SDK.Server.InvokerAttribute()> Public Class SmartMultiDBLoginService_Invoker
  Inherits RemObjects.DataAbstract.Server.MultiDbLoginServiceV5_Invoker

  Public Sub New()
    MyBase.New()
  End Sub

  ''' <summary>
  ''' Each Invoke_ method reads the request parameters by name and calls the service through its
  ''' interface. It then writes the response under the service name and a Response-suffixed message
  ''' name, and finalizes the message.
  ''' </summary>
  Public Shared Sub Invoke_GetConnectionString(ByVal __Instance As RemObjects.SDK.IROService, ByVal __Message As RemObjects.SDK.IMessage, ByVal __ServerChannelInfo As RemObjects.SDK.Server.IServerChannelInfo, ByRef __oResponseOptions As RemObjects.SDK.Server.ResponseOptions)
    ' The name arrives as UTF-8 while the result is written as an ANSI string, so the client has
    ' to use the same two encodings.
    Dim aConnectionName As String = __Message.ReadUtf8String("aConnectionName")
    Dim Result As String = CType(__Instance, ISmartMultiDBLoginService).GetConnectionString(aConnectionName)
    __Message.InitializeResponseMessage(CType(__ServerChannelInfo, RemObjects.SDK.IChannel), "SmartIMSLibrary", "SmartMultiDBLoginService", "GetConnectionStringResponse")
    __Message.WriteAnsiString("Result", Result)
    __Message.FinalizeMessage()
    ' roDefault means a normal reply is sent back.
    __oResponseOptions = RemObjects.SDK.Server.ResponseOptions.roDefault
  End Sub

End Class

<System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=False), RemObjects.SDK.ActivatorAttribute()> Public Class SmartMultiDBLoginService_Activator
  Inherits RemObjects.DataAbstract.Server.MultiDbLoginServiceV5_Activator

  ''' <summary>
  ''' Each activation returns a new SmartMultiDBLoginService.
  ''' </summary>
  Public Overrides Function CreateInstance() As RemObjects.SDK.IROService
    Return New SmartMultiDBLoginService
  End Function

End Class

''' <summary>
''' Dispatcher for SmartIMSChatService, with one Invoke_ method per call: Login, Logout, SendMessage
''' and GetLoggedUsers.
''' </summary>
<System.Reflection.Obfuscation(Exclude:=True), RemObjects.SDK.Server.InvokerAttribute()> Public Class SmartIMSChatService_Invoker
  Inherits RemObjects.SDK.Server.Invoker

  Public Sub New()
    MyBase.New()
  End Sub

  Public Shared Sub Invoke_Login(ByVal __Instance As RemObjects.SDK.IROService, ByVal __Message As RemObjects.SDK.IMessage, ByVal __ServerChannelInfo As RemObjects.SDK.Server.IServerChannelInfo, ByRef __oResponseOptions As RemObjects.SDK.Server.ResponseOptions)
    ' Strings in the chat messages use the wide string format in both directions.
    Dim aUserID As String = __Message.ReadWideString("aUserID")
    Dim Result As String = CType(__Instance, ISmartIMSChatService).Login(aUserID)
    __Message.InitializeResponseMessage(CType(__ServerChannelInfo, RemObjects.SDK.IChannel), "SmartIMSLibrary", "SmartIMSChatService", "LoginResponse")
    __Message.WriteWideString("Result", Result)
    __Message.FinalizeMessage()
    __oResponseOptions = RemObjects.SDK.Server.ResponseOptions.roDefault
  End Sub

  Public Shared Sub Invoke_Logout(ByVal __Instance As RemObjects.SDK.IROService, ByVal __Message As RemObjects.SDK.IMessage, ByVal __ServerChannelInfo As RemObjects.SDK.Server.IServerChannelInfo, ByRef __oResponseOptions As RemObjects.SDK.Server.ResponseOptions)
    CType(__Instance, ISmartIMSChatService).Logout()
    __Message.InitializeResponseMessage(CType(__ServerChannelInfo, RemObjects.SDK.IChannel), "SmartIMSLibrary", "SmartIMSChatService", "LogoutResponse")
    __Message.FinalizeMessage()
    ' Logout takes no parameters, and its reply options are roNoResponse, unlike the roDefault of
    ' Login.
    __oResponseOptions = RemObjects.SDK.Server.ResponseOptions.roNoResponse
  End Sub

  Public Shared Sub Invoke_SendMessage(ByVal __Instance As RemObjects.SDK.IROService, ByVal __Message As RemObjects.SDK.IMessage, ByVal __ServerChannelInfo As RemObjects.SDK.Server.IServerChannelInfo, ByRef __oResponseOptions As RemObjects.SDK.Server.ResponseOptions)
    Dim aDestination As String
    ' The message text is read before the destination, which is also the argument order passed to
    ' SendMessage.
    Dim aMessageText As String = __Message.ReadWideString("aMessageText")
    aDestination = __Message.ReadWideString("aDestination")
    CType(__Instance, ISmartIMSChatService).SendMessage(aMessageText, aDestination)
    __Message.InitializeResponseMessage(CType(__ServerChannelInfo, RemObjects.SDK.IChannel), "SmartIMSLibrary", "SmartIMSChatService", "SendMessageResponse")
    __Message.FinalizeMessage()
    __oResponseOptions = RemObjects.SDK.Server.ResponseOptions.roNoResponse
  End Sub

  Public Shared Sub Invoke_GetLoggedUsers(ByVal __Instance As RemObjects.SDK.IROService, ByVal __Message As RemObjects.SDK.IMessage, ByVal __ServerChannelInfo As RemObjects.SDK.Server.IServerChannelInfo, ByRef __oResponseOptions As RemObjects.SDK.Server.ResponseOptions)
    ' The disposer holds the result array so it is disposed after being written, even when writing
    ' fails.
    Dim __ObjectDisposer As RemObjects.SDK.ObjectDisposer = New RemObjects.SDK.ObjectDisposer(1)
    Try
      Dim Result As TUserInfo() = CType(__Instance, ISmartIMSChatService).GetLoggedUsers()
      __ObjectDisposer.Add(Result)
      __Message.InitializeResponseMessage(CType(__ServerChannelInfo, RemObjects.SDK.IChannel), "SmartIMSLibrary", "SmartIMSChatService", "GetLoggedUsersResponse")
      ' The array is written with its declared type TUserInfo(), so each element is streamed as a
      ' TUserInfo.
      __Message.Write("Result", Result, GetType(TUserInfo()), RemObjects.SDK.StreamingFormat.Default)
      __Message.FinalizeMessage()
      __oResponseOptions = RemObjects.SDK.Server.ResponseOptions.roDefault
    Finally
      __ObjectDisposer.Dispose()
    End Try
  End Sub

End Class

<System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=False), RemObjects.SDK.ActivatorAttribute()> Public Class SmartIMSChatService_Activator
  Inherits RemObjects.SDK.Server.ServiceActivator

  Public Overrides Function CreateInstance() As RemObjects.SDK.IROService
    ' Each activation returns a new SmartIMSChatService.
    Return New SmartIMSChatService
  End Function

End Class
End Namespace
