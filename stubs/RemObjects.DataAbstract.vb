' Stand-in for RemObjects Data Abstract for .NET, which no registry here serves.
' Only the types and members that SmartIBank uses.
' - ConnectionManager.Load reads the connection definitions from <AssemblyName>.daConnections in
'   the program's folder; a definition's ConnectionType picks the ADO.NET provider through
'   DbProviderFactories (MSSQL: System.Data.SqlClient, SQLite: Mono.Data.Sqlite).
' - A schema is the file <ServiceSchemaName>.daSchema in the program's folder, in this format:
'     <Schema><Command Name="FindAcUser">SELECT ... WHERE AcUserID = @AcUserID</Command>...</Schema>
'   Each command takes its values as parameters named @<name> as the caller passes them.
' - Bin2DataStreamer writes a reader into a Binary: Int32 column count, each column name (a string
'   as in BinMessage), Boolean 1 byte whether types follow, then each column's .NET type name;
'   then each row as a byte 1 and its values as strings (-1 for null); a byte 0 ends the rows.
' - MultiDbLoginServiceV5, on the wire of BinMessage: Login(aUserID, aPassword, aConnectionName:
'   strings) raises ExecuteLogin and answers LoginSuccessful (Boolean) and the UserInfo (a complex
'   type: UserID, SessionID); Logout raises ExecuteLogout and answers nothing;
'   GetConnectionNames answers an array of strings, GetDefaultConnectionName a string.

Imports System.Data.Common
Imports System.IO
Imports System.Text
Imports System.Xml.Linq
Imports RemObjects.SDK
Imports RemObjects.SDK.Server

Namespace RemObjects.DataAbstract
    Public Class DAException
        Inherits Exception
        Public Sub New(ByVal aMessage As String)
            MyBase.New(aMessage)
        End Sub
    End Class

    Public Enum StreamerInitialization
        Read
        Write
    End Enum

    ''' <summary>An open ADO.NET connection and its transaction.</summary>
    Public Interface IAbstractConnection
        ReadOnly Property DbConnection As IDbConnection
        ReadOnly Property InTransaction As Boolean
        Property CurrentTransaction As IDbTransaction
        Function NewCommand(ByVal aSQL As String, ByVal aCommandType As CommandType) As IDbCommand
    End Interface

    Public Class AbstractConnection
        Implements IAbstractConnection
        Public Sub New(ByVal aConnection As IDbConnection)
            DbConnection = aConnection
        End Sub
        Public ReadOnly Property DbConnection As IDbConnection Implements IAbstractConnection.DbConnection
        Public Property CurrentTransaction As IDbTransaction Implements IAbstractConnection.CurrentTransaction
        Public ReadOnly Property InTransaction As Boolean Implements IAbstractConnection.InTransaction
            Get
                Return CurrentTransaction IsNot Nothing
            End Get
        End Property
        Public Function NewCommand(ByVal aSQL As String, ByVal aCommandType As CommandType) As IDbCommand Implements IAbstractConnection.NewCommand
            Dim command As IDbCommand = DbConnection.CreateCommand()
            command.CommandText = aSQL
            command.CommandType = aCommandType
            command.Transaction = CurrentTransaction
            Return command
        End Function
    End Class

    ''' <summary>Writes data readers into a Binary in the format at the top of this file.</summary>
    Public Class Bin2DataStreamer
        Inherits Component
        Private FWriter As BinaryWriter

        Public Sub New(ByVal aContainer As IContainer)
            aContainer.Add(Me)
        End Sub

        Public Property SendReducedDelta As Boolean

        Public Sub InitializeStreamer(ByVal aStream As Stream, ByVal aMode As StreamerInitialization)
            FWriter = New BinaryWriter(aStream, Encoding.UTF8)
        End Sub

        Public Sub WriteDataReader(ByVal aReader As IDataReader, ByVal aSchema As Schema.SchemaDataTable, ByVal aMaxRecords As Integer, ByVal aIncludeSchema As Boolean)
            FWriter.Write(aSchema.FieldNames.Count)
            aSchema.FieldNames.ForEach(AddressOf WriteString)
            FWriter.Write(aIncludeSchema)
            If aIncludeSchema Then aSchema.FieldTypes.ForEach(Sub(t) WriteString(t.FullName))
            Dim count As Integer = 0
            Do While (aMaxRecords < 0 OrElse count < aMaxRecords) AndAlso aReader.Read()
                FWriter.Write(CByte(1))
                For i As Integer = 0 To aReader.FieldCount - 1
                    WriteString(If(aReader.IsDBNull(i), Nothing, Convert.ToString(aReader.GetValue(i), Globalization.CultureInfo.InvariantCulture)))
                Next
                count += 1
            Loop
            FWriter.Write(CByte(0))
        End Sub

        Private Sub WriteString(ByVal aValue As String)
            BinMessage.WriteString(FWriter, aValue)
        End Sub

        Public Sub FinalizeStreamer()
            FWriter.Flush()
        End Sub
    End Class
End Namespace

Namespace RemObjects.DataAbstract.Schema
    Public Class SchemaDataTable
        Public ReadOnly Property FieldNames As New List(Of String)
        Public ReadOnly Property FieldTypes As New List(Of Type)
    End Class

    ''' <summary>The named statements of a .daSchema file.</summary>
    Public Class Schema
        Private ReadOnly FCommands As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

        Public Sub New(ByVal strFileName As String)
            For Each command As XElement In XElement.Load(strFileName).Elements("Command")
                FCommands(command.@Name) = command.Value.Trim()
            Next
        End Sub

        Public Shared Function DeriveDataReaderSchema(ByVal aReader As IDataReader, ByVal aName As String) As SchemaDataTable
            Dim table As New SchemaDataTable
            For i As Integer = 0 To aReader.FieldCount - 1
                table.FieldNames.Add(aReader.GetName(i))
                table.FieldTypes.Add(aReader.GetFieldType(i))
            Next
            Return table
        End Function

        Public Function NewCommand(ByVal aConnection As IAbstractConnection, ByVal aName As String, ByVal aParamNames As String(), ByVal aParamValues As Object()) As IDbCommand
            If Not FCommands.ContainsKey(aName) Then Throw New DAException(String.Format("Command {0} is not in the schema", aName))
            Dim command As IDbCommand = aConnection.NewCommand(FCommands(aName), CommandType.Text)
            For i As Integer = 0 To aParamNames.Length - 1
                Dim param As IDbDataParameter = command.CreateParameter()
                param.ParameterName = "@" & aParamNames(i)
                param.Value = If(aParamValues(i), DBNull.Value)
                command.Parameters.Add(param)
            Next
            Return command
        End Function

        Public Function NewDataReader(ByVal aConnection As IAbstractConnection, ByVal aName As String, ByVal aParamNames As String(), ByVal aParamValues As Object()) As IDataReader
            Return NewCommand(aConnection, aName, aParamNames, aParamValues).ExecuteReader()
        End Function
    End Class
End Namespace

Namespace RemObjects.DataAbstract.Server
    Public Class ConnectionDefinition
        Public Property Name As String
        Public Property ConnectionString As String
        Public Property [Default] As String
        Public Property ConnectionType As String
    End Class

    Public Class ConnectionDefinitionCollection
        Inherits List(Of ConnectionDefinition)
        Public Function GetNames() As String()
            Return Me.Select(Function(d) d.Name).ToArray()
        End Function
        Public ReadOnly Property DefaultItem As ConnectionDefinition
            Get
                Return Me.FirstOrDefault(Function(d) String.Equals(d.Default, "True", StringComparison.OrdinalIgnoreCase))
            End Get
        End Property
        Public Function FindItem(ByVal aName As String) As ConnectionDefinition
            Return Me.FirstOrDefault(Function(d) String.Equals(d.Name, aName, StringComparison.OrdinalIgnoreCase))
        End Function
    End Class

    ''' <summary>The connection definitions of the program's .daConnections file.</summary>
    Public Class ConnectionManager
        Inherits Component
        Public ReadOnly Property ConnectionDefinitions As New ConnectionDefinitionCollection

        Public Sub New()
            Engine.ConnectionManager = Me
        End Sub

        ''' <summary>Reads the .daConnections file named after the calling program, beside it.</summary>
        <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
        Public Sub Load()
            Dim program As Reflection.Assembly = Reflection.Assembly.GetCallingAssembly()
            Load(Path.Combine(Path.GetDirectoryName(program.Location), program.GetName().Name & ".daConnections"))
        End Sub

        Public Sub Load(ByVal strFileName As String)
            ConnectionDefinitions.Clear()
            For Each definition As XElement In XDocument.Load(strFileName).Descendants("Definition")
                ConnectionDefinitions.Add(New ConnectionDefinition With {.Name = definition.<Name>.Value, .ConnectionString = definition.<ConnectionString>.Value,
                    .Default = definition.<Default>.Value, .ConnectionType = definition.<ConnectionType>.Value})
            Next
            Engine.ConnectionManager = Me
        End Sub

        Public Function AcquireConnection(ByVal aName As String, ByVal aOpen As Boolean) As IAbstractConnection
            Dim definition As ConnectionDefinition = ConnectionDefinitions.FindItem(aName)
            If definition Is Nothing Then Throw New DAException(String.Format("Connection {0} is not defined", aName))
            Dim provider As String = If(String.Equals(definition.ConnectionType, "SQLite", StringComparison.OrdinalIgnoreCase), "Mono.Data.Sqlite", "System.Data.SqlClient")
            Dim connection As DbConnection = DbProviderFactories.GetFactory(provider).CreateConnection()
            connection.ConnectionString = definition.ConnectionString
            If aOpen Then connection.Open()
            Return New AbstractConnection(connection)
        End Function
    End Class

    Public NotInheritable Class Engine
        Public Shared Property ConnectionManager As ConnectionManager
    End Class

    Public NotInheritable Class Configuration
        ''' <summary>The drivers are the ADO.NET providers of DbProviderFactories; nothing to load.</summary>
        Public Shared Sub Load()
        End Sub
    End Class

    Public Class BeforeAcquireConnectionEventArgs
        Inherits EventArgs
        Public Property ConnectionName As String
    End Class

    Public Class DataAbstractServiceSQLValidationEventArgs
        Inherits EventArgs
        Public Sub New(ByVal aService As DataAbstractService, ByVal aConnection As IAbstractConnection, ByVal aSQL As String, ByVal aParamNames As String(), ByVal aParamValues As Object(), ByVal aIsSelect As Boolean)
        End Sub
    End Class

    Public Class DataAbstractServiceGetDataEventArgs
        Inherits EventArgs
        Public Sub New(ByVal aService As DataAbstractService, ByVal aTableNames As String(), ByVal aRequestInfo As Object)
        End Sub
    End Class

    Public Class DataAbstractServiceExecuteCommandEventArgs
        Inherits EventArgs
        Public Sub New(ByVal aService As DataAbstractService, ByVal aCommandName As String, ByVal aParams As Object, ByVal aResult As Object)
        End Sub
    End Class

    ''' <summary>A service over a connection of the connection manager.</summary>
    Public Class DataAbstractService
        Inherits Service

        Public Property AcquireConnection As Boolean
        Public Property RequireSession As Boolean
        Public Property AllowDataAccess As Boolean = True
        Public Property AllowExecuteCommands As Boolean
        Public Property AllowExecuteSQL As Boolean
        Public Property AllowDynamicSelect As Boolean
        Public Property AllowDynamicWhere As Boolean
        Public Property AllowHttpSchemaAccess As Boolean
        Public Property AllowSchemaAccess As Boolean
        Public Property AllowUpdates As Boolean
        Public Property ServiceDataStreamer As Bin2DataStreamer
        Public Property ServiceSchemaName As String
        Public Property Connection As IAbstractConnection
        Private FServiceSchema As Schema.Schema

        Public Event BeforeAcquireConnection(ByVal aSender As DataAbstractService, ByVal aEA As BeforeAcquireConnectionEventArgs)

        Public ReadOnly Property ServiceSchema As Schema.Schema
            Get
                If FServiceSchema Is Nothing Then FServiceSchema = New Schema.Schema(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, ServiceSchemaName & ".daSchema"))
                Return FServiceSchema
            End Get
        End Property

        ''' <summary>Refuses a client without a session, then acquires the connection.</summary>
        Protected Friend Overrides Sub Activate(ByVal aClientID As Guid)
            MyBase.Activate(aClientID)
            If RequireSession AndAlso SessionManager.GetExistingSession(aClientID) Is Nothing Then Throw New SessionNotFoundException(aClientID)
            If AcquireConnection Then
                Dim args As New BeforeAcquireConnectionEventArgs
                RaiseEvent BeforeAcquireConnection(Me, args)
                If String.IsNullOrEmpty(args.ConnectionName) AndAlso Engine.ConnectionManager.ConnectionDefinitions.DefaultItem IsNot Nothing Then args.ConnectionName = Engine.ConnectionManager.ConnectionDefinitions.DefaultItem.Name
                Connection = Engine.ConnectionManager.AcquireConnection(args.ConnectionName, True)
            End If
        End Sub

        Protected Friend Overrides Sub Deactivate()
            If Connection IsNot Nothing Then Connection.DbConnection.Dispose()
            Connection = Nothing
            MyBase.Deactivate()
        End Sub

        Protected Sub BeginTransaction(ByVal aConnection As IAbstractConnection)
            aConnection.CurrentTransaction = aConnection.DbConnection.BeginTransaction()
        End Sub

        Protected Sub CommitTransaction(ByVal aConnection As IAbstractConnection)
            aConnection.CurrentTransaction.Commit()
            aConnection.CurrentTransaction = Nothing
        End Sub

        Protected Sub RollbackTransaction(ByVal aConnection As IAbstractConnection)
            If aConnection.CurrentTransaction IsNot Nothing Then aConnection.CurrentTransaction.Rollback()
            aConnection.CurrentTransaction = Nothing
        End Sub

        ''' <summary>
        ''' These validation and data hooks have empty bodies in this stub, so an override is the
        ''' only code that runs here, whereas in Data Abstract the service's base implementations
        ''' raise its matching validation and data events.
        ''' </summary>
        Protected Overridable Sub TriggerValidateDirectSQLAccess(ByVal e As DataAbstractServiceSQLValidationEventArgs)
        End Sub
        Protected Overridable Sub TriggerBeforeGetData(ByVal e As DataAbstractServiceGetDataEventArgs)
        End Sub
        Protected Overridable Sub TriggerAfterGetData(ByVal e As DataAbstractServiceGetDataEventArgs)
        End Sub
        Protected Overridable Sub TriggerBeforeExecuteCommand(ByVal e As DataAbstractServiceExecuteCommandEventArgs)
        End Sub
        Protected Overridable Sub TriggerAfterExecuteCommand(ByVal e As DataAbstractServiceExecuteCommandEventArgs)
        End Sub
    End Class

    Public Class SessionNotFoundException
        Inherits Exception
        Public Sub New(ByVal aClientID As Guid)
            MyBase.New(String.Format("Session {0} could not be found", aClientID))
        End Sub
    End Class

    Public Class DataAbstractService_Invoker
        Inherits Invoker
    End Class

    Public MustInherit Class DataAbstractService_Activator
        Inherits ServiceActivator
    End Class

    ''' <summary>The user of a login: UserID, then SessionID.</summary>
    Public Class UserInfo
        Inherits SDK.Types.ComplexType
        Public Property UserID As String
        Public Property SessionID As String
        Public Overrides Sub ReadComplex(ByVal aSerializer As Serializer)
            UserID = aSerializer.ReadUtf8String("UserID")
            SessionID = aSerializer.ReadUtf8String("SessionID")
        End Sub
        Public Overrides Sub WriteComplex(ByVal aSerializer As Serializer)
            aSerializer.WriteUtf8String("UserID", UserID)
            aSerializer.WriteUtf8String("SessionID", SessionID)
        End Sub
    End Class

    Public Class MultiDbLoginEventArgs
        Inherits EventArgs
        Public Property UserID As String
        Public Property Password As String
        Public Property Connection As String
        Public Property LoginSuccessful As Boolean
        Public Property UserInfo As UserInfo
    End Class

    Public Class LogoutEventArgs
        Inherits EventArgs
    End Class

    Public Class BaseLoginService
        Inherits DataAbstractService
    End Class

    ''' <summary>A login to one of the connection manager's databases.</summary>
    Public Class MultiDbLoginServiceV5
        Inherits BaseLoginService
        Public Event ExecuteLogin(ByVal aSender As BaseLoginService, ByVal e As MultiDbLoginEventArgs)
        Public Event ExecuteLogout(ByVal aSender As BaseLoginService, ByVal e As LogoutEventArgs)

        Public Function Login(ByVal aUserID As String, ByVal aPassword As String, ByVal aConnectionName As String, ByRef aUserInfo As UserInfo) As Boolean
            Dim args As New MultiDbLoginEventArgs With {.UserID = aUserID, .Password = aPassword, .Connection = aConnectionName}
            RaiseEvent ExecuteLogin(Me, args)
            aUserInfo = args.UserInfo
            Return args.LoginSuccessful
        End Function

        Public Sub Logout()
            RaiseEvent ExecuteLogout(Me, New LogoutEventArgs)
        End Sub
    End Class

    Public Class MultiDbLoginServiceV5_Invoker
        Inherits DataAbstractService_Invoker

        Public Shared Sub Invoke_Login(ByVal __Instance As IROService, ByVal __Message As IMessage, ByVal __ServerChannelInfo As IServerChannelInfo, ByRef __oResponseOptions As ResponseOptions)
            Dim aUserID As String = __Message.ReadUtf8String("aUserID")
            Dim aPassword As String = __Message.ReadUtf8String("aPassword")
            Dim aConnectionName As String = __Message.ReadUtf8String("aConnectionName")
            Dim aUserInfo As UserInfo = Nothing
            Dim Result As Boolean = CType(__Instance, MultiDbLoginServiceV5).Login(aUserID, aPassword, aConnectionName, aUserInfo)
            __Message.InitializeResponseMessage(__ServerChannelInfo, "DataAbstract", __Message.InterfaceName, "LoginResponse")
            __Message.WriteBoolean("Result", Result)
            __Message.Write("aUserInfo", aUserInfo, GetType(UserInfo), StreamingFormat.Default)
            __Message.FinalizeMessage()
            __oResponseOptions = ResponseOptions.roDefault
        End Sub

        Public Shared Sub Invoke_GetConnectionNames(ByVal __Instance As IROService, ByVal __Message As IMessage, ByVal __ServerChannelInfo As IServerChannelInfo, ByRef __oResponseOptions As ResponseOptions)
            Dim Result As String() = CType(__Instance, Object).GetConnectionNames()
            __Message.InitializeResponseMessage(__ServerChannelInfo, "DataAbstract", __Message.InterfaceName, "GetConnectionNamesResponse")
            __Message.Write("Result", Result, GetType(String()), StreamingFormat.Default)
            __Message.FinalizeMessage()
            __oResponseOptions = ResponseOptions.roDefault
        End Sub

        Public Shared Sub Invoke_GetDefaultConnectionName(ByVal __Instance As IROService, ByVal __Message As IMessage, ByVal __ServerChannelInfo As IServerChannelInfo, ByRef __oResponseOptions As ResponseOptions)
            Dim Result As String = CType(__Instance, Object).GetDefaultConnectionName()
            __Message.InitializeResponseMessage(__ServerChannelInfo, "DataAbstract", __Message.InterfaceName, "GetDefaultConnectionNameResponse")
            __Message.WriteUtf8String("Result", Result)
            __Message.FinalizeMessage()
            __oResponseOptions = ResponseOptions.roDefault
        End Sub

        Public Shared Sub Invoke_Logout(ByVal __Instance As IROService, ByVal __Message As IMessage, ByVal __ServerChannelInfo As IServerChannelInfo, ByRef __oResponseOptions As ResponseOptions)
            CType(__Instance, MultiDbLoginServiceV5).Logout()
            __Message.InitializeResponseMessage(__ServerChannelInfo, "DataAbstract", __Message.InterfaceName, "LogoutResponse")
            __Message.FinalizeMessage()
            __oResponseOptions = ResponseOptions.roNoResponse
        End Sub
    End Class

    Public MustInherit Class MultiDbLoginServiceV5_Activator
        Inherits DataAbstractService_Activator
    End Class
End Namespace
