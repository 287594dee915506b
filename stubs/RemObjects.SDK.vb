' Stand-in for the RemObjects SDK for .NET, which no registry here serves.
' Only the types and members that SmartIBank uses. IpHttpServerChannel serves HTTP POST on its
' Port at /<dispatcher name> and hands each call to the service named in the message.
'
' BinMessage is a binary format of this stand-in's own (not the product's):
' - little-endian; a string is an Int32 byte count then UTF-8 bytes, -1 for Nothing
'   (AnsiString, WideString and Utf8String alike);
' - a message is the client ID (16 bytes, as Guid.ToByteArray), the interface (service) name,
'   the message name, then its values in the order written: Boolean 1 byte, Int32 4 bytes,
'   DateTime an Int64 of ticks, Binary an Int32 length then the bytes (-1 for Nothing), a complex
'   type one byte 0 (Nothing) or 1 then its fields as its WriteComplex writes them, an array an
'   Int32 count (-1 for Nothing) then its elements;
' - a request's message name is the method's name; its response carries the same client ID, the
'   service name and "<method>Response", then its values (names are not sent; order is). A method
'   whose invoker sets roNoResponse answers an empty body. An error answers HTTP 500 with the
'   message name "Exception" and two strings: the exception's type name and its message;
' - events: a request with an empty interface name and the message name "GetEvents" answers an
'   Int32 count, then each event queued for that client ID as an Int32 length and the event
'   message (client ID, sink name, event name, its values), and empties that queue.

Imports System.IO
Imports System.Net
Imports System.Reflection
Imports System.Text

Namespace RemObjects.SDK
    Public Enum StreamingFormat
        [Default]
        AnsiString
        WideString
        Utf8String
    End Enum

    <AttributeUsage(AttributeTargets.Property)>
    Public Class StreamAsAttribute
        Inherits Attribute
        Public Sub New(ByVal aFormat As StreamingFormat)
            Format = aFormat
        End Sub
        Public ReadOnly Property Format As StreamingFormat
    End Class

    <AttributeUsage(AttributeTargets.Class)>
    Public Class RemotableAttribute
        Inherits Attribute
        Public Property ActivatorClass As Type
    End Class

    <AttributeUsage(AttributeTargets.Class)>
    Public Class ActivatorAttribute
        Inherits Attribute
    End Class

    Public MustInherit Class TypeActivator
        Public MustOverride Function CreateInstance() As Object
    End Class

    Public Interface IROService
    End Interface

    Public Interface IChannel
    End Interface

    ''' <summary>Disposes what it was given.</summary>
    Public Class ObjectDisposer
        Implements IDisposable
        Private ReadOnly FItems As New List(Of Object)
        Public Sub New(ByVal aCapacity As Integer)
        End Sub
        Public Sub Add(ByVal aItem As Object)
            FItems.Add(aItem)
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            For Each item As Object In FItems
                If TypeOf item Is IDisposable Then CType(item, IDisposable).Dispose()
            Next
            FItems.Clear()
        End Sub
    End Class

    ''' <summary>Reads and writes named values in order.</summary>
    Public MustInherit Class Serializer
        Public ReadOnly Property RecordStrictOrder As Boolean
            Get
                Return True
            End Get
        End Property
        Public MustOverride Function ReadAnsiString(ByVal aName As String) As String
        Public MustOverride Function ReadWideString(ByVal aName As String) As String
        Public MustOverride Function ReadUtf8String(ByVal aName As String) As String
        Public MustOverride Function ReadInt32(ByVal aName As String) As Integer
        Public MustOverride Sub WriteAnsiString(ByVal aName As String, ByVal aValue As String)
        Public MustOverride Sub WriteWideString(ByVal aName As String, ByVal aValue As String)
        Public MustOverride Sub WriteUtf8String(ByVal aName As String, ByVal aValue As String)
        Public MustOverride Sub WriteInt32(ByVal aName As String, ByVal aValue As Integer)
    End Class

    Public Interface IMessage
        ReadOnly Property ClientID As Guid
        ReadOnly Property InterfaceName As String
        ReadOnly Property MessageName As String
        Function ReadAnsiString(ByVal aName As String) As String
        Function ReadWideString(ByVal aName As String) As String
        Function ReadUtf8String(ByVal aName As String) As String
        Function ReadInt32(ByVal aName As String) As Integer
        Function ReadBoolean(ByVal aName As String) As Boolean
        Sub WriteAnsiString(ByVal aName As String, ByVal aValue As String)
        Sub WriteWideString(ByVal aName As String, ByVal aValue As String)
        Sub WriteUtf8String(ByVal aName As String, ByVal aValue As String)
        Sub WriteInt32(ByVal aName As String, ByVal aValue As Integer)
        Sub WriteBoolean(ByVal aName As String, ByVal aValue As Boolean)
        Sub WriteDateTime(ByVal aName As String, ByVal aValue As Date)
        Sub Write(ByVal aName As String, ByVal aValue As Object, ByVal aType As Type, ByVal aFormat As StreamingFormat)
        Sub InitializeResponseMessage(ByVal aChannel As Object, ByVal aLibraryName As String, ByVal aInterfaceName As String, ByVal aMessageName As String)
        Sub InitializeEventMessage(ByVal aChannel As Object, ByVal aInterfaceName As String, ByVal aMessageName As String)
        Sub FinalizeMessage()
    End Interface

    ''' <summary>The binary message format described at the top of this file.</summary>
    Public Class BinMessage
        Inherits Serializer
        Implements IMessage

        Private FReader As BinaryReader
        Private FBuffer As MemoryStream
        Private FWriter As BinaryWriter

        Public Property ContentType As String = "application/octet-stream"
        ''' <summary>
        ''' MaxMessageSize and MaxDecompressedMessageSize are kept but never checked in this stub,
        ''' so a message of any size is read and written; the SDK's BinMessage refuses messages over
        ''' these limits.
        ''' </summary>
        Public Property MaxMessageSize As Integer
        Public Property MaxDecompressedMessageSize As Integer
        Public Property SerializerInstance As Object
        Public Property ClientID As Guid Implements IMessage.ClientID
        Public Property InterfaceName As String Implements IMessage.InterfaceName
        Public Property MessageName As String Implements IMessage.MessageName

        ''' <summary>A new message of the same settings, for one call or event.</summary>
        Public Function Clone() As BinMessage
            Return New BinMessage With {.ContentType = ContentType, .MaxMessageSize = MaxMessageSize, .MaxDecompressedMessageSize = MaxDecompressedMessageSize}
        End Function

        ''' <summary>Reads the header; the values follow as the invoker reads them.</summary>
        Public Sub ReadFromStream(ByVal aStream As Stream)
            FReader = New BinaryReader(aStream, Encoding.UTF8)
            ClientID = New Guid(FReader.ReadBytes(16))
            InterfaceName = ReadString()
            MessageName = ReadString()
        End Sub

        Public Sub InitializeMessage(ByVal aClientID As Guid, ByVal aInterfaceName As String, ByVal aMessageName As String)
            ClientID = aClientID
            InterfaceName = aInterfaceName
            MessageName = aMessageName
            FBuffer = New MemoryStream()
            FWriter = New BinaryWriter(FBuffer, Encoding.UTF8)
            FWriter.Write(aClientID.ToByteArray())
            WriteString(aInterfaceName)
            WriteString(aMessageName)
        End Sub

        Public Function ToArray() As Byte()
            Return If(FBuffer Is Nothing, New Byte() {}, FBuffer.ToArray())
        End Function

        Public Sub InitializeResponseMessage(ByVal aChannel As Object, ByVal aLibraryName As String, ByVal aInterfaceName As String, ByVal aMessageName As String) Implements IMessage.InitializeResponseMessage
            InitializeMessage(ClientID, aInterfaceName, aMessageName)
        End Sub

        Public Sub InitializeEventMessage(ByVal aChannel As Object, ByVal aInterfaceName As String, ByVal aMessageName As String) Implements IMessage.InitializeEventMessage
            InitializeMessage(ClientID, aInterfaceName, aMessageName)
        End Sub

        Public Sub FinalizeMessage() Implements IMessage.FinalizeMessage
            FWriter.Flush()
        End Sub

        Private Function ReadString() As String
            Dim length As Integer = FReader.ReadInt32()
            If length < 0 Then Return Nothing
            Return Encoding.UTF8.GetString(FReader.ReadBytes(length))
        End Function

        Private Sub WriteString(ByVal aValue As String)
            WriteString(FWriter, aValue)
        End Sub

        ''' <summary>An Int32 byte count then the UTF-8 bytes, -1 for Nothing.</summary>
        Public Shared Sub WriteString(ByVal aWriter As BinaryWriter, ByVal aValue As String)
            If aValue Is Nothing Then
                aWriter.Write(-1)
            Else
                Dim bytes As Byte() = Encoding.UTF8.GetBytes(aValue)
                aWriter.Write(bytes.Length)
                aWriter.Write(bytes)
            End If
        End Sub

        Public Overrides Function ReadAnsiString(ByVal aName As String) As String Implements IMessage.ReadAnsiString
            Return ReadString()
        End Function
        Public Overrides Function ReadWideString(ByVal aName As String) As String Implements IMessage.ReadWideString
            Return ReadString()
        End Function
        Public Overrides Function ReadUtf8String(ByVal aName As String) As String Implements IMessage.ReadUtf8String
            Return ReadString()
        End Function
        Public Overrides Function ReadInt32(ByVal aName As String) As Integer Implements IMessage.ReadInt32
            Return FReader.ReadInt32()
        End Function
        Public Function ReadBoolean(ByVal aName As String) As Boolean Implements IMessage.ReadBoolean
            Return FReader.ReadByte() <> 0
        End Function
        Public Overrides Sub WriteAnsiString(ByVal aName As String, ByVal aValue As String) Implements IMessage.WriteAnsiString
            WriteString(aValue)
        End Sub
        Public Overrides Sub WriteWideString(ByVal aName As String, ByVal aValue As String) Implements IMessage.WriteWideString
            WriteString(aValue)
        End Sub
        Public Overrides Sub WriteUtf8String(ByVal aName As String, ByVal aValue As String) Implements IMessage.WriteUtf8String
            WriteString(aValue)
        End Sub
        Public Overrides Sub WriteInt32(ByVal aName As String, ByVal aValue As Integer) Implements IMessage.WriteInt32
            FWriter.Write(aValue)
        End Sub
        Public Sub WriteBoolean(ByVal aName As String, ByVal aValue As Boolean) Implements IMessage.WriteBoolean
            FWriter.Write(If(aValue, CByte(1), CByte(0)))
        End Sub
        Public Sub WriteDateTime(ByVal aName As String, ByVal aValue As Date) Implements IMessage.WriteDateTime
            FWriter.Write(aValue.Ticks)
        End Sub

        Public Sub Write(ByVal aName As String, ByVal aValue As Object, ByVal aType As Type, ByVal aFormat As StreamingFormat) Implements IMessage.Write
            If aType Is GetType(String) Then
                WriteString(CStr(aValue))
            ElseIf aType Is GetType(Integer) Then
                FWriter.Write(CInt(aValue))
            ElseIf aType Is GetType(Boolean) Then
                WriteBoolean(aName, CBool(aValue))
            ElseIf aType Is GetType(Date) Then
                WriteDateTime(aName, CDate(aValue))
            ElseIf aType Is GetType(Types.Binary) Then
                If aValue Is Nothing Then
                    FWriter.Write(-1)
                Else
                    Dim bytes As Byte() = CType(aValue, Types.Binary).ToArray()
                    FWriter.Write(bytes.Length)
                    FWriter.Write(bytes)
                End If
            ElseIf aType.IsArray Then
                Dim items As Array = CType(aValue, Array)
                FWriter.Write(If(items Is Nothing, -1, items.Length))
                If items IsNot Nothing Then
                    For Each item As Object In items
                        Write(aName, item, aType.GetElementType(), aFormat)
                    Next
                End If
            ElseIf aValue Is Nothing Then
                FWriter.Write(CByte(0))
            Else
                FWriter.Write(CByte(1))
                CType(aValue, Types.ComplexType).WriteComplex(Me)
            End If
        End Sub
    End Class
End Namespace

Namespace RemObjects.SDK.Types
    ''' <summary>A structure whose fields travel in the order its WriteComplex writes them.</summary>
    Public MustInherit Class ComplexType
        Implements INotifyPropertyChanged
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
        Protected Sub TriggerPropertyChanged(ByVal aPropertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(aPropertyName))
        End Sub
        Public MustOverride Sub ReadComplex(ByVal aSerializer As Serializer)
        Public MustOverride Sub WriteComplex(ByVal aSerializer As Serializer)
    End Class

    ''' <summary>A block of bytes.</summary>
    Public Class Binary
        Inherits MemoryStream
        Public Sub New()
        End Sub
        Public Overloads Sub Write(ByVal aBytes As Byte(), ByVal aCount As Integer)
            Write(aBytes, 0, aCount)
        End Sub
    End Class
End Namespace

Namespace RemObjects.SDK.Helpers
    Public NotInheritable Class StreamHelpers
        Public Shared Sub CopyFromStreamToStream(ByVal aSource As Stream, ByVal aDestination As Stream)
            aSource.CopyTo(aDestination)
        End Sub
    End Class
End Namespace

Namespace RemObjects.SDK.Server.ClassFactories
    <AttributeUsage(AttributeTargets.Class)>
    Public Class StandardClassFactoryAttribute
        Inherits Attribute
    End Class
End Namespace

Namespace RemObjects.SDK.Server
    Public Enum ResponseOptions
        roDefault
        roNoResponse
    End Enum

    Public Enum ClientAccessPolicyType
        None
        AllowAll
    End Enum

    Public Interface IServerChannelInfo
        Inherits IChannel
    End Interface

    <AttributeUsage(AttributeTargets.Class)>
    Public Class ServiceAttribute
        Inherits Attribute
        Public Property Name As String
        Public Property InvokerClass As Type
        Public Property ActivatorClass As Type
    End Class

    <AttributeUsage(AttributeTargets.Class)>
    Public Class InvokerAttribute
        Inherits Attribute
    End Class

    <AttributeUsage(AttributeTargets.Class)>
    Public Class EventSinkProxyAttribute
        Inherits Attribute
        Public Property Name As String
        Public Property EventSink As Type
    End Class

    Public Class Invoker
    End Class

    Public MustInherit Class ServiceActivator
        Public MustOverride Function CreateInstance() As IROService
    End Class

    ''' <summary>The named values of one client.</summary>
    Public Interface ISession
        ReadOnly Property SessionID As Guid
        Default Property Item(ByVal aName As String) As Object
    End Interface

    Public Class MemorySession
        Implements ISession
        Private ReadOnly FValues As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Public Sub New(ByVal aSessionID As Guid)
            SessionID = aSessionID
        End Sub
        Public ReadOnly Property SessionID As Guid Implements ISession.SessionID
        Default Public Property Item(ByVal aName As String) As Object Implements ISession.Item
            Get
                Dim value As Object = Nothing
                SyncLock FValues
                    FValues.TryGetValue(aName, value)
                End SyncLock
                Return value
            End Get
            Set(ByVal value As Object)
                SyncLock FValues
                    FValues(aName) = value
                End SyncLock
            End Set
        End Property
    End Class

    ''' <summary>One session per client ID. The last one made is the one services use.</summary>
    Public Class SessionManager
        Inherits Component
        Private ReadOnly FSessions As New Dictionary(Of Guid, ISession)
        Public Shared Property Current As SessionManager
        ''' <summary>
        ''' Timeout is never read in this stub, so a session lasts until DeleteSession removes it;
        ''' the SDK's session managers drop sessions left idle longer than this.
        ''' </summary>
        Public Property Timeout As Integer

        Public Sub New()
            Current = Me
        End Sub

        Public Function GetSession(ByVal aSessionID As Guid) As ISession
            SyncLock FSessions
                If Not FSessions.ContainsKey(aSessionID) Then FSessions.Add(aSessionID, New MemorySession(aSessionID))
                Return FSessions(aSessionID)
            End SyncLock
        End Function

        Public Function GetExistingSession(ByVal aSessionID As Guid) As ISession
            SyncLock FSessions
                Return If(FSessions.ContainsKey(aSessionID), FSessions(aSessionID), Nothing)
            End SyncLock
        End Function

        Public Sub DeleteSession(ByVal aSessionID As Guid)
            SyncLock FSessions
                FSessions.Remove(aSessionID)
            End SyncLock
        End Sub

        Public Sub GetAllSessions(ByVal aList As List(Of Guid))
            SyncLock FSessions
                aList.AddRange(FSessions.Keys)
            End SyncLock
        End Sub

        Public Sub GetAllSessions(ByVal aList As List(Of ISession))
            SyncLock FSessions
                aList.AddRange(FSessions.Values)
            End SyncLock
        End Sub
    End Class

    Public Class MemorySessionManager
        Inherits SessionManager
    End Class

    ''' <summary>The event messages waiting for each client ID.</summary>
    Public Class MemoryMessageQueueManager
        Inherits Component
        Private Shared ReadOnly FQueues As New Dictionary(Of Guid, List(Of Byte()))

        Public Shared Sub Enqueue(ByVal aClientID As Guid, ByVal aMessage As Byte())
            SyncLock FQueues
                If Not FQueues.ContainsKey(aClientID) Then FQueues.Add(aClientID, New List(Of Byte()))
                FQueues(aClientID).Add(aMessage)
            End SyncLock
        End Sub

        Public Shared Function Dequeue(ByVal aClientID As Guid) As List(Of Byte())
            SyncLock FQueues
                Dim messages As List(Of Byte()) = Nothing
                If FQueues.TryGetValue(aClientID, messages) Then FQueues.Remove(aClientID)
                Return If(messages, New List(Of Byte()))
            End SyncLock
        End Function
    End Class

    Public Interface IEventTargets
        ReadOnly Property Targets As Guid()
    End Interface

    Public Interface IServerEventChannel
        Sub DispatchEvent(ByVal aMessage As IMessage, ByVal aEventSinkType As Type, ByVal aTargets As IEventTargets)
    End Interface

    Public Class EventTargets
        Implements IEventTargets
        Public Sub New(ByVal aTargets As Guid())
            Targets = aTargets
        End Sub
        Public ReadOnly Property Targets As Guid() Implements IEventTargets.Targets
    End Class

    ''' <summary>Keeps which sessions subscribed to which event sink, and queues their events.</summary>
    Public Class EventSinkManager
        Inherits Component
        Implements IServerEventChannel
        Private Shared ReadOnly FSubscribers As New Dictionary(Of Type, HashSet(Of Guid))
        Public Property Message As IMessage

        Public Shared Sub Subscribe(ByVal aSessionID As Guid, ByVal aEventSinkType As Type)
            SyncLock FSubscribers
                If Not FSubscribers.ContainsKey(aEventSinkType) Then FSubscribers.Add(aEventSinkType, New HashSet(Of Guid))
                FSubscribers(aEventSinkType).Add(aSessionID)
            End SyncLock
        End Sub

        Public Shared Sub Unsubscribe(ByVal aSessionID As Guid, ByVal aEventSinkType As Type)
            SyncLock FSubscribers
                If FSubscribers.ContainsKey(aEventSinkType) Then FSubscribers(aEventSinkType).Remove(aSessionID)
            End SyncLock
        End Sub

        Public Shared Function Subscribers(ByVal aEventSinkType As Type) As Guid()
            SyncLock FSubscribers
                If Not FSubscribers.ContainsKey(aEventSinkType) Then Return New Guid() {}
                Return FSubscribers(aEventSinkType).ToArray()
            End SyncLock
        End Function

        Public Sub DispatchEvent(ByVal aMessage As IMessage, ByVal aEventSinkType As Type, ByVal aTargets As IEventTargets) Implements IServerEventChannel.DispatchEvent
            Dim bytes As Byte() = CType(aMessage, BinMessage).ToArray()
            For Each target As Guid In aTargets.Targets
                MemoryMessageQueueManager.Enqueue(target, bytes)
            Next
        End Sub
    End Class

    Public MustInherit Class EventSinkProxy
        Protected __Message As IMessage
        Protected __ServerEventChannel As IServerEventChannel
        Protected __EventTargets As IEventTargets
        Public Sub New(ByVal aMessage As IMessage, ByVal aServerEventChannel As IServerEventChannel, ByVal aEventTargets As IEventTargets)
            __Message = aMessage
            __ServerEventChannel = aServerEventChannel
            __EventTargets = aEventTargets
        End Sub
        Protected MustOverride Function __GetInterfaceName() As String
        Protected MustOverride Function __GetEventSinkType() As Type
    End Class

    ''' <summary>A remote service; one instance serves one call of one client.</summary>
    Public Class Service
        Inherits Component
        Implements IROService

        Public Property ClientID As Guid

        Public ReadOnly Property SessionManager As SessionManager
            Get
                Return SessionManager.Current
            End Get
        End Property

        Public ReadOnly Property SessionID As Guid
            Get
                Return ClientID
            End Get
        End Property

        Public ReadOnly Property Session As ISession
            Get
                Return SessionManager.GetSession(ClientID)
            End Get
        End Property

        Public Sub DestroySession()
            SessionManager.DeleteSession(ClientID)
        End Sub

        Public Sub SubscribeClientEventSink(ByVal aEventSinkType As Type)
            EventSinkManager.Subscribe(ClientID, aEventSinkType)
        End Sub

        Public Sub UnsubscribeClientEventSink(ByVal aEventSinkType As Type)
            EventSinkManager.Unsubscribe(ClientID, aEventSinkType)
        End Sub

        ''' <summary>The proxy for the sink, aimed at every other subscribed session.</summary>
        Public Function GetEventSink(ByVal aEventSinkType As Type) As Object
            Return GetEventSink(aEventSinkType, EventSinkManager.Subscribers(aEventSinkType).Where(Function(g) g <> ClientID).ToArray())
        End Function

        ''' <summary>The proxy for the sink, aimed at the sessions given.</summary>
        Public Function GetEventSink(ByVal aEventSinkType As Type, ByVal ParamArray aSessions As Guid()) As Object
            For Each proxyType As Type In ServiceTypes.All()
                Dim attr As EventSinkProxyAttribute = proxyType.GetCustomAttribute(Of EventSinkProxyAttribute)()
                If attr IsNot Nothing AndAlso attr.EventSink Is aEventSinkType Then
                    Return Activator.CreateInstance(proxyType, New BinMessage With {.ClientID = ClientID}, New EventSinkManager(), New EventTargets(aSessions))
                End If
            Next
            Throw New InvalidOperationException("No event sink proxy for " & aEventSinkType.Name)
        End Function

        ''' <summary>Runs before the invoker; a service may refuse the call here.</summary>
        Protected Friend Overridable Sub Activate(ByVal aClientID As Guid)
            ClientID = aClientID
        End Sub

        Protected Friend Overridable Sub Deactivate()
        End Sub
    End Class

    ''' <summary>The types of the loaded assemblies, where services and proxies are looked up.</summary>
    Public NotInheritable Class ServiceTypes
        Public Shared Function All() As IEnumerable(Of Type)
            Return AppDomain.CurrentDomain.GetAssemblies().Where(Function(a) Not a.IsDynamic AndAlso Not a.GlobalAssemblyCache).SelectMany(AddressOf LoadableTypes)
        End Function

        Private Shared Function LoadableTypes(ByVal aAssembly As Assembly) As IEnumerable(Of Type)
            Try
                Return aAssembly.GetTypes()
            Catch ex As ReflectionTypeLoadException
                Return ex.Types.Where(Function(t) t IsNot Nothing)
            End Try
        End Function
    End Class

    Public Class MessageDispatcher
        Public Sub New(ByVal aName As String, ByVal aMessage As IMessage)
            Name = aName
            Message = aMessage
        End Sub
        Public ReadOnly Property Name As String
        Public ReadOnly Property Message As IMessage
    End Class

    Public Class MessageDispatchers
        Inherits List(Of MessageDispatcher)
        Public Overloads Sub Add(ByVal aName As String, ByVal aMessage As IMessage)
            Add(New MessageDispatcher(aName, aMessage))
        End Sub
    End Class

    Public Class HttpServerSettings
        Public Property Port As Integer
        Public Property ServerName As String
    End Class

    Public Class ServerSecurityOptions
        ''' <summary>
        ''' MaxRequestSize and MaxRequestTime are never read in this stub, so no request is cut off
        ''' for its size or its duration, as the SDK's server channel would do.
        ''' </summary>
        Public Property MaxRequestSize As Integer
        Public Property MaxRequestTime As Integer
    End Class

    ''' <summary>Serves HTTP POST at /dispatcher-name on its Port while open.</summary>
    Public Class IpHttpServerChannel
        Inherits Component
        Implements ISupportInitialize, IServerChannelInfo

        Private FListener As HttpListener

        Public ReadOnly Property Dispatchers As New MessageDispatchers
        Public ReadOnly Property HttpServer As New HttpServerSettings
        Public ReadOnly Property SecurityOptions As New ServerSecurityOptions
        Public Property Port As Integer
        ''' <summary>
        ''' SendClientAccessPolicyXml and SendCrossOriginHeader are ignored in this stub: Serve
        ''' sends no client access policy file and adds no cross-origin header, unlike the SDK's
        ''' channel, which does both when they are set.
        ''' </summary>
        Public Property SendClientAccessPolicyXml As ClientAccessPolicyType
        Public Property SendCrossOriginHeader As Boolean

        Public Property Active As Boolean
            Get
                Return FListener IsNot Nothing
            End Get
            Set(ByVal value As Boolean)
                If value Then Open() Else Close()
            End Set
        End Property

        Public Sub Open()
            If FListener IsNot Nothing Then Return
            Dim listener As New HttpListener()
            listener.Prefixes.Add(String.Format("http://+:{0}/", Port))
            listener.Start()
            FListener = listener
            Dim worker As New Threading.Thread(Sub() Listen(listener)) With {.IsBackground = True}
            worker.Start()
        End Sub

        Public Sub Close()
            If FListener Is Nothing Then Return
            Dim listener As HttpListener = FListener
            FListener = Nothing
            listener.Close()
        End Sub

        Private Sub Listen(ByVal aListener As HttpListener)
            Do While aListener.IsListening
                Dim context As HttpListenerContext
                Try
                    context = aListener.GetContext()
                Catch ex As Exception
                    Return
                End Try
                Threading.ThreadPool.QueueUserWorkItem(Sub() Serve(context))
            Loop
        End Sub

        Private Sub Serve(ByVal aContext As HttpListenerContext)
            Dim response As HttpListenerResponse = aContext.Response
            Try
                Dim dispatcher As MessageDispatcher = Dispatchers.FirstOrDefault(Function(d) "/" & d.Name = aContext.Request.Url.AbsolutePath)
                If dispatcher Is Nothing OrElse aContext.Request.HttpMethod <> "POST" Then
                    response.StatusCode = 404
                Else
                    Dim body As Byte() = Dispatch(CType(dispatcher.Message, BinMessage), aContext.Request.InputStream, response.StatusCode)
                    response.ContentType = CType(dispatcher.Message, BinMessage).ContentType
                    response.OutputStream.Write(body, 0, body.Length)
                End If
            Catch ex As ObjectDisposedException
                ' The listener has already answered this request itself (411 without a length).
            Catch ex As Exception
                response.StatusCode = 500
            Finally
                response.Close()
            End Try
        End Sub

        ''' <summary>Runs one request message and gives the response body.</summary>
        Public Function Dispatch(ByVal aMessage As BinMessage, ByVal aRequest As Stream, ByRef aStatusCode As Integer) As Byte()
            Dim message As BinMessage = aMessage.Clone()
            Try
                message.ReadFromStream(aRequest)
                If String.IsNullOrEmpty(message.InterfaceName) AndAlso message.MessageName = "GetEvents" Then Return GetEvents(message.ClientID)
                Dim serviceType As Type = ServiceTypes.All().FirstOrDefault(Function(t) t.GetCustomAttribute(Of ServiceAttribute)() IsNot Nothing AndAlso t.GetCustomAttribute(Of ServiceAttribute)().Name = message.InterfaceName)
                If serviceType Is Nothing Then Throw New InvalidOperationException(String.Format("Unknown service {0}", message.InterfaceName))
                Dim attr As ServiceAttribute = serviceType.GetCustomAttribute(Of ServiceAttribute)()
                Dim invoke As MethodInfo = attr.InvokerClass.GetMethod("Invoke_" & message.MessageName, BindingFlags.Public Or BindingFlags.Static Or BindingFlags.FlattenHierarchy)
                If invoke Is Nothing Then Throw New InvalidOperationException(String.Format("Unknown method {0} of {1}", message.MessageName, message.InterfaceName))
                Dim instance As Service
                If attr.ActivatorClass IsNot Nothing Then
                    instance = CType(CType(Activator.CreateInstance(attr.ActivatorClass), ServiceActivator).CreateInstance(), Service)
                Else
                    instance = CType(Activator.CreateInstance(serviceType), Service)
                End If
                Try
                    instance.Activate(message.ClientID)
                    Dim args As Object() = {instance, message, Me, ResponseOptions.roDefault}
                    invoke.Invoke(Nothing, args)
                    If CType(args(3), ResponseOptions) = ResponseOptions.roNoResponse Then Return New Byte() {}
                    Return message.ToArray()
                Finally
                    instance.Deactivate()
                    instance.Dispose()
                End Try
            Catch ex As Exception
                Dim inner As Exception = If(TypeOf ex Is TargetInvocationException AndAlso ex.InnerException IsNot Nothing, ex.InnerException, ex)
                aStatusCode = 500
                Dim errorMessage As BinMessage = aMessage.Clone()
                errorMessage.InitializeMessage(message.ClientID, message.InterfaceName, "Exception")
                errorMessage.WriteUtf8String("Type", inner.GetType().Name)
                errorMessage.WriteUtf8String("Message", inner.Message)
                errorMessage.FinalizeMessage()
                Return errorMessage.ToArray()
            End Try
        End Function

        Private Shared Function GetEvents(ByVal aClientID As Guid) As Byte()
            Using buffer As New MemoryStream(), writer As New BinaryWriter(buffer)
                Dim events As List(Of Byte()) = MemoryMessageQueueManager.Dequeue(aClientID)
                writer.Write(events.Count)
                For Each item As Byte() In events
                    writer.Write(item.Length)
                    writer.Write(item)
                Next
                writer.Flush()
                Return buffer.ToArray()
            End Using
        End Function

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            Close()
            MyBase.Dispose(disposing)
        End Sub
    End Class
End Namespace
