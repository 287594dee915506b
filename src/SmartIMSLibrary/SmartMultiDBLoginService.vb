#Region "References"
Imports System
Imports RemObjects.SDK
Imports RemObjects.SDK.Server
Imports RemObjects.SDK.Server.ClassFactories
Imports RemObjects.DataAbstract
Imports RemObjects.DataAbstract.Store
Imports RemObjects.DataAbstract.Schema
Imports RemObjects.DataAbstract.Server
Imports RemObjects.DataAbstract.Utils
#End Region

Namespace SmartIMSLibrary
	''' <summary>
	''' Checks a user ID and password against the database connection the client picks, and bars the
	''' account once failed logins reach a limit. On success it stores the user and connection name
	''' in the session and subscribes the client to two approval event sinks; logout undoes both.
	''' The setup turns off every data operation and leaves only schema access, so the schema serves
	''' just the named login queries and commands. The remaining methods list the connection
	''' definitions and give a connection string to a session that has a stored user.
	''' </summary>
	<StandardClassFactory()>
	<Service(Name:="SmartMultiDBLoginService", InvokerClass:=GetType(SmartMultiDBLoginService_Invoker), ActivatorClass:=GetType(SmartMultiDBLoginService_Activator))>
	Public Class SmartMultiDBLoginService
		Inherits MultiDbLoginServiceV5
		Implements ISmartMultiDBLoginService
#Region " Windows Form Designer generated code "
		Public Sub New()
			MyBase.New()

			'This call is required by the Windows Form Designer.
			InitializeComponent()

			'Add any initialization after the InitializeComponent() call

		End Sub

		'Required by the Windows Form Designer
		Private components As System.ComponentModel.Container = Nothing

		'NOTE: The following procedure is required by the Windows Form Designer
		'It can be modified using the Windows Form Designer.  
		'Do not modify it using the code editor.
		Private Sub InitializeComponent()
			AcquireConnection = False
			AllowDataAccess = False
			AllowDynamicSelect = False
			AllowDynamicWhere = False
			AllowExecuteCommands = False
			AllowExecuteSQL = False
			AllowHttpSchemaAccess = True
			AllowSchemaAccess = True
			AllowUpdates = False
			ServiceSchemaName = "SmartIMSService"
		End Sub
		'Dispose cleans up the component and is a required override
		Protected Overrides Sub Dispose(ByVal aDisposing As Boolean)
			If aDisposing Then
				If Not components Is Nothing Then
					components.Dispose()
				End If
			End If

			Call MyBase.Dispose(aDisposing)
		End Sub
#End Region

		''' <summary>
		''' A row from FindAcUser for the ID and password pair is the only path that sets
		''' LoginSuccessful. With no row, the fail count is raised, the barred record is checked and
		''' the session is destroyed, so the client gets no session.
		''' </summary>
		Private Sub SmartMultiDBLoginService_ExecuteLogin(ByVal aSender As BaseLoginService, ByVal e As RemObjects.DataAbstract.Server.MultiDbLoginEventArgs) Handles MyBase.ExecuteLogin
			Try
				Connection = Engine.ConnectionManager.AcquireConnection(e.Connection, True)

				Dim AcUser As IDataReader = ServiceSchema.NewDataReader(Connection, "FindAcUser", New String() {"AcUserID", "PwdLogin"}, New String() {e.UserID, e.Password})
				Try
					If AcUser.Read = False Then
						AcUser.Close()

						Dim comm As IDbCommand = ServiceSchema.NewCommand(Connection, "Update_AcUserFailCount", New String() {"AcUserID"}, New String() {e.UserID})
						comm.ExecuteNonQuery()
						comm.Dispose()

						Dim AcUserBar As IDataReader = ServiceSchema.NewDataReader(Connection, "FindAcUserBarredRecord", New String() {"AcUserID"}, New String() {e.UserID})
						Dim CountFail As Integer
						Dim BarredType As String
						Dim BarredLimit As Integer
						Dim BarredDate As Date
						Try
							' When there are several rows, the last row's values win. With no
							' rows, CountFail and BarredLimit stay 0 and BarredType stays Nothing.
							Do While AcUserBar.Read
								CountFail = AcUserBar.GetValue(0).ToString
								BarredType = AcUserBar.GetValue(1).ToString
								BarredLimit = AcUserBar.GetValue(2).ToString
								BarredDate = AcUserBar.GetValue(3)
							Loop
						Finally
							AcUserBar.Close()
						End Try

						' In Visual Basic, Nothing = "" is True, so a user with no barred record
						' skips this block.
						If Not BarredType = "" And Not BarredType = "BARRED" Then
							' For example, with CountFail 3 and BarredLimit 3, the barred row is
							' inserted and PwdStatus becomes BARRED. Because of the check above,
							' this happens only once.
							If CountFail >= BarredLimit Then
								' The date read from the barred record is used for the barred,
								' create and edit dates.
								Dim Insert As IDbCommand = ServiceSchema.NewCommand(Connection, "Insert_AcUserBarred", New String() {"AcUserBarredID", "AcUserID", "BarredDate", "BarredReason", "CreateBy", "CreateDate", "EditBy", "EditDate", "Stamp"}, New String() {Guid.NewGuid.ToString, e.UserID, BarredDate, "Maximum number of login failure reached", e.UserID, BarredDate, e.UserID, BarredDate, "0"})
								Insert.ExecuteNonQuery()
								Insert.Dispose()

								Dim Update As IDbCommand = ServiceSchema.NewCommand(Connection, "Update_AcUserPwdStatus", New String() {"PwdStatus", "AcUserID"}, New String() {"BARRED", e.UserID})
								Update.ExecuteNonQuery()
								Update.Dispose()
							End If
						End If

						DestroySession()

					Else

						e.LoginSuccessful = True

					End If

				Finally
					' Only the success path reaches this point with the reader still open, because
					' the failure path closes it before running its commands.
					If Not AcUser.IsClosed = True Then
						AcUser.Close()
					End If
				End Try

				If e.LoginSuccessful Then
					e.UserInfo = New UserInfo()
					e.UserInfo.UserID = e.UserID
					e.UserInfo.SessionID = SessionID.ToString()
					' GetConnectionString relies on the UserID session key to recognise a
					' logged-in client.
					Session("UserID") = e.UserID
					Session("DAConnectionName") = e.Connection

					Call SubscribeClientEventSink(GetType(ISmartIMSApprovalEvents))
					Call SubscribeClientEventSink(GetType(ISmartIMSApprovalRespondEvents))
				End If
			Catch ex As Exception
				' The client gets the error, and no half-made session is left.
				e.LoginSuccessful = False
				' The session is destroyed here too, so an error after a successful check does not
				' leave a session with no subscriptions.
				DestroySession()
				Throw
			End Try
		End Sub

		''' <summary>
		''' The subscriptions are removed before the session is destroyed.
		''' </summary>
		Private Sub SmartMultiDBLoginService_ExecuteLogout(ByVal aSender As BaseLoginService, ByVal e As LogoutEventArgs) Handles MyBase.ExecuteLogout
			UnsubscribeClientEventSink(GetType(ISmartIMSApprovalEvents))
			UnsubscribeClientEventSink(GetType(ISmartIMSApprovalRespondEvents))
			DestroySession()
		End Sub

		Public Overridable Function GetConnectionNames() As String() Implements ISmartMultiDBLoginService.GetConnectionNames
			Return Engine.ConnectionManager.ConnectionDefinitions.GetNames
		End Function

		Public Overridable Function GetDefaultConnectionName() As String Implements ISmartMultiDBLoginService.GetDefaultConnectionName
			With Engine.ConnectionManager.ConnectionDefinitions
				If Not .DefaultItem Is Nothing Then
					Return .DefaultItem.Name
				Else
					' An empty string means that no default connection is defined.
					Return ""
				End If
			End With
		End Function

		Public Function GetConnectionString(ByVal ConnectionName As String) As String Implements ISmartMultiDBLoginService.GetConnectionString
			Dim result As String = String.Empty

			' Only a logged-in client gets a connection string.
			If SessionManager.GetExistingSession(SessionID)?("UserID") Is Nothing Then
				Throw New SessionNotFoundException(SessionID)
			End If

			' An unknown connection name leaves the result as String.Empty, so no exception is
			' raised for it.
			Dim ConnectionDef As ConnectionDefinition = Engine.ConnectionManager.ConnectionDefinitions.FindItem(ConnectionName)

			If Not ConnectionDef Is Nothing Then
				result = ConnectionDef.ConnectionString
			End If

			Return result
		End Function

	End Class
End Namespace
