Namespace SmartIMSLibrary

    ' Service implementation for ISmartIMSChatService
    <RemObjects.SDK.Server.ServiceAttribute(Name:="SmartIMSChatService", InvokerClass:=GetType(SmartIMSChatService_Invoker), ActivatorClass:=GetType(SmartIMSChatService_Activator))> _
    <RemObjects.SDK.Server.ClassFactories.StandardClassFactoryAttribute()> _
    Public Class SmartIMSChatService
        Inherits RemObjects.SDK.Server.Service
        Implements ISmartIMSChatService

        Private components As System.ComponentModel.Container
        ''' <summary>
        ''' Shared by every service instance and keyed by the upper-cased user ID, so "Bob" and
        ''' "BOB" count as one user. Each read and write happens inside SyncLock on this dictionary,
        ''' because calls from different clients can run at the same time.
        ''' </summary>
        Private Shared m_UsersList As New Dictionary(Of String, TUserInfo)  'which is a hash table. [Hash must be Shared.]

        Public Sub New()
            MyBase.New()
            components = Nothing
            InitializeComponent()
        End Sub

        Private Sub InitializeComponent()
        End Sub

        Protected Overrides Sub Dispose(ByVal aDisposing As Boolean)
            If aDisposing Then
                If components IsNot Nothing Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(aDisposing)
        End Sub

        Private ReadOnly Property ChatEvents() As IHTTPChatEvents
            Get
                Return CType(GetEventSink(GetType(IHTTPChatEvents)), IHTTPChatEvents)
            End Get
        End Property

        Private ReadOnly Property ChatServerEvents() As IHTTPChatServerEvents
            Get
                Return CType(GetEventSink(GetType(IHTTPChatServerEvents)), IHTTPChatServerEvents)
            End Get
        End Property

        ''' <summary>
        ''' Holds the upper-cased key that Login stores in the session. Logout passes it to Remove,
        ''' so it must match the dictionary key exactly, and SendMessage reports it as the sender.
        ''' </summary>
        Private Property UserID() As String
            Get
                Return Session("ChatBoxUserID").ToString()
            End Get
            Set(ByVal value As String)
                Session("ChatBoxUserID") = value
            End Set
        End Property

        ''' <summary>
        ''' Rejects a second login for the same ID, in any casing, by throwing before any state
        ''' changes. Otherwise it records the user, subscribes this session to both event
        ''' interfaces, broadcasts OnLogin and returns the session ID in braces, e.g. a session ID
        ''' "abc" gives "{abc}".
        ''' </summary>
        Public Overridable Function Login(ByVal aUserID As String) As String Implements ISmartIMSChatService.Login
            Dim lKey As String = aUserID.ToUpper()
            Dim lResult As String
            Dim lUserInfo As TUserInfo

            ' The duplicate check and the Add run under one lock, so two concurrent logins with
            ' the same ID cannot both pass the check.
            SyncLock m_UsersList
                If m_UsersList.ContainsKey(lKey) Then
                    Throw New Exception(String.Format("User {0} already logged in!", aUserID))
                End If
                lUserInfo = New TUserInfo()
                lUserInfo.UserID = aUserID
                lUserInfo.SessionID = SessionID.ToString()
                lResult = "{" & lUserInfo.SessionID & "}"

                m_UsersList.Add(lKey, lUserInfo)
                Me.UserID = lKey
            End SyncLock

            'Add a subscribing clients
            SubscribeClientEventSink(GetType(IHTTPChatEvents))
            ' The subscriptions are made before OnLogin is raised, so later broadcasts reach this
            ' client.
            SubscribeClientEventSink(GetType(IHTTPChatServerEvents))

            'Notify other of this new login.
            ChatEvents.OnLogin(lUserInfo)
            Return lResult
        End Function

        ''' <summary>
        ''' OnLogout is broadcast while the session and its UserID still exist. It carries the
        ''' upper-cased key, so a user who logged in as "Bob" gets OnLogin with "Bob" but OnLogout
        ''' with "BOB".
        ''' </summary>
        Public Overridable Sub Logout() Implements ISmartIMSChatService.Logout
            ChatEvents.OnLogout(Me.UserID)

            SyncLock m_UsersList
                m_UsersList.Remove(Me.UserID)
            End SyncLock

            UnsubscribeClientEventSink(GetType(IHTTPChatEvents))
            UnsubscribeClientEventSink(GetType(IHTTPChatServerEvents))

            ' Runs last, after the unsubscriptions, because everything above still reads from the
            ' session.
            DestroySession()
        End Sub

        ''' <summary>
        ''' An empty or Nothing destination broadcasts the message with the private flag False.
        ''' Otherwise it scans every server session for a ChatBoxUserID that matches ignoring case
        ''' and sends only to the first match, with the flag True. If no session matches, nothing is
        ''' sent and no error is raised.
        ''' </summary>
        Public Overridable Sub SendMessage(ByVal aMessageText As String, ByVal aDestination As String) Implements ISmartIMSChatService.SendMessage
            Dim lSessions As List(Of RemObjects.SDK.Server.ISession)
            Dim lChatEvents As IHTTPChatEvents

            If String.IsNullOrEmpty(aDestination) Then
                'Public
                ChatEvents.OnSendMessage(Me.UserID, aMessageText, False)  'public
            Else
                'Private
                lSessions = New List(Of RemObjects.SDK.Server.ISession)
                SessionManager.GetAllSessions(lSessions)
                For Each lSession As RemObjects.SDK.Server.ISession In lSessions
                    ' A session of another service holds no chat user.
                    If String.Equals(CStr(lSession("ChatBoxUserID")), aDestination, StringComparison.OrdinalIgnoreCase) Then
                        ' Passing the single session ID as the target list limits the event to
                        ' that one client instead of all subscribers.
                        lChatEvents = CType(Me.GetEventSink(GetType(IHTTPChatEvents), New Guid() {lSession.SessionID}), IHTTPChatEvents)
                        lChatEvents.OnSendMessage(Me.UserID, aMessageText, True)  'private
                        Exit For
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Copies a snapshot under the lock so callers never see the live collection. With no
        ''' users, Count - 1 is -1, which declares a zero-length array, so an empty array is
        ''' returned.
        ''' </summary>
        Public Overridable Function GetLoggedUsers() As TUserInfo() Implements ISmartIMSChatService.GetLoggedUsers
            SyncLock m_UsersList
                Dim lUsers(m_UsersList.Values.Count - 1) As TUserInfo
                m_UsersList.Values.CopyTo(lUsers, 0)
                Return lUsers
            End SyncLock
        End Function

    End Class

End Namespace
