' Holds one shared RemObjects server setup: an in-memory session manager, a binary message format
' and an HTTP server channel that dispatches to it. The first call to Instance runs the
' constructor, which builds these objects and activates the channel. The properties only swap the
' stored references afterwards.
Imports RemObjects.DataAbstract.Server
Imports RemObjects.DataAbstract
Imports RemObjects.SDK.Server
Imports RemObjects.SDK

Public Class SmartServerLib
  Private Shared FInstance As SmartServerLib

  Public Property SmartServerPort() As String
    Get
      Return FSmartServerPort
    End Get
    Set(ByVal value As String)
      FSmartServerPort = value
    End Set
  End Property
  Private FSmartServerPort As String

  Public Property SmartSessionManager() As SessionManager
    Get
      Return FSmartSessionManager
    End Get
    Set(ByVal value As SessionManager)
      FSmartSessionManager = value
    End Set
  End Property
  Private FSmartSessionManager As SessionManager

  Public Property SmartConnectionManager() As ConnectionManager
    Get
      Return FSmartConnectionManager
    End Get
    Set(ByVal value As ConnectionManager)
      FSmartConnectionManager = value
    End Set
  End Property
  Private FSmartConnectionManager As ConnectionManager

  Public Property SmartServerChannel() As IpHttpServerChannel
    Get
      Return FSmartServerChannel
    End Get
    Set(ByVal value As IpHttpServerChannel)
      FSmartServerChannel = value
    End Set
  End Property
  Private FSmartServerChannel As IpHttpServerChannel

  Public Property SmartMessage() As BinMessage
    Get
      Return FSmartMessage
    End Get
    Set(ByVal value As BinMessage)
      FSmartMessage = value
    End Set
  End Property
  Private FSmartMessage As BinMessage

#Region " Constructor "
  Protected Sub New()
    ' On a new instance the backing field is Nothing, which VB's = treats as equal to
    ' String.Empty, so the port always becomes "8000" here.
    If SmartServerPort = String.Empty Then
      ' DEFAULT PORT
      SmartServerPort = "8000"
    End If
    FSmartSessionManager = New MemorySessionManager()
    FSmartMessage = New BinMessage
    FSmartServerChannel = New IpHttpServerChannel
    With FSmartServerChannel
      ' The channel copies the port only here: CInt("8000") gives 8000. Setting SmartServerPort
      ' later changes the field, not the active channel.
      .Port = CInt(SmartServerPort)
      .Dispatchers.Add("bin", FSmartMessage)
      ' Activation happens inside the constructor, so the channel is already on when Instance
      ' returns.
      .Active = True
    End With
  End Sub

  Public Shared Function Instance() As SmartServerLib
    If FInstance Is Nothing Then
      FInstance = New SmartServerLib
    End If
    Return FInstance
  End Function
#End Region
End Class
