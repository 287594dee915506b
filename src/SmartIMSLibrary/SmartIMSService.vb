Imports System.IO
Imports System.Text
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports RemObjects
Imports RemObjects.DataAbstract
Imports RemObjects.DataAbstract.Server
Imports RemObjects.DataAbstract.Schema
Imports RemObjects.DataAbstract.Utils
Imports RemObjects.SDK.Helpers
Imports System.Data.SqlClient
Imports System.Xml

Namespace SmartIMSLibrary
''' <summary>
''' Registers the class with the remoting framework under the name SmartIMSService. Incoming calls
''' are dispatched through SmartIMSService_Invoker, and the class factory attribute lets the server
''' create instances of this class for those calls.
''' </summary>
<RemObjects.SDK.Server.ServiceAttribute(Name:="SmartIMSService", InvokerClass:=GetType(SmartIMSService_Invoker)), RemObjects.SDK.Server.ClassFactories.StandardClassFactoryAttribute()> 
Public Class SmartIMSService
  Inherits DataAbstract.Server.DataAbstractService
  Implements ISmartIMSService
 

  ''' <summary>
  ''' Owns the components made in InitializeComponent, so disposing it in Dispose also releases the
  ''' data streamer.
  ''' </summary>
  Private components As IContainer

  ''' <summary>
  ''' Binary data streamer that the base service uses for schema data requests and that
  ''' CustomSQLGetData uses directly to encode its result.
  ''' </summary>
  Private WithEvents binDataStreamer As DataAbstract.Bin2DataStreamer
  ''' <summary>
  ''' All service settings are applied here, before any call runs. AcquireConnection makes the base
  ''' class get a connection before each call, named by the BeforeAcquireConnection handler below.
  ''' RequireSession refuses calls without a login session, and this class reads that session's
  ''' DAConnectionName and UserID values. AllowExecuteSQL is checked again by the custom SQL and
  ''' compress calls.
  ''' </summary>
  Public Sub New()
    InitializeComponent()
  End Sub
  Private Sub InitializeComponent()
    components = New Container
    Me.binDataStreamer = New DataAbstract.Bin2DataStreamer(components)
    Me.binDataStreamer.SendReducedDelta = False
    Me.AcquireConnection = True
    Me.AllowExecuteCommands = True
    Me.AllowExecuteSQL = True
    Me.RequireSession = True
    Me.ServiceDataStreamer = Me.binDataStreamer
    Me.ServiceSchemaName = "SmartIMSService"
  End Sub

  Protected Overrides Sub Dispose(ByVal aDisposing As Boolean)
    ' Owned components are released only when aDisposing is True; the base cleanup at the end runs
    ' in both cases.
    If aDisposing Then
      If components IsNot Nothing Then

        components.Dispose()
      End If
    End If
    MyBase.Dispose(aDisposing)
  End Sub

  Private Sub SmartIMSService_BeforeAcquireConnection(ByVal aSender As DataAbstractService, ByVal aEA As BeforeAcquireConnectionEventArgs) Handles Me.BeforeAcquireConnection
    ' Each session chooses its own database: the connection the base class acquires is the one
    ' whose name is stored in the session under DAConnectionName, so every data call in this class
    ' runs against that session's database.
    aEA.ConnectionName = CStr(Session("DAConnectionName"))
  End Sub

#Region " Public Declaration "
  ''' <summary>
  ''' Shared by every instance, and it ends with a backslash, which GetDataSyncFilePath relies on so
  ''' that its prefix check covers the folder name plus separator. All data sync file calls read and
  ''' write only below this folder.
  ''' </summary>
  Private Shared FDataSyncFolder As String = My.Application.Info.DirectoryPath & "\DataSync\"

#End Region


  ''' <summary>
  ''' This and the following Check functions only forward a property of SmartLicenseInfo.Instance(),
  ''' read again on each call. Nothing is cached in this class, so a changed license value shows on
  ''' the next call.
  ''' </summary>
  Public Function CheckLicense() As Integer Implements ISmartIMSService.CheckLicense
    ' CType on a Boolean gives -1 for True and 0 for False, so an activated product returns -1,
    ' not 1.
    CheckLicense = CType(SmartLicenseInfo.Instance().ProductIsActivate, Integer)
  End Function

  Public Function CheckLicenseUserCount() As Integer Implements ISmartIMSService.CheckLicenseUserCount
    ' Returns the same value as CheckProductLicenseUserCount.
    CheckLicenseUserCount = SmartLicenseInfo.Instance().ProductLicenseUserCount
  End Function

  Public Function CheckLicenseExpiryDate() As Date Implements ISmartIMSService.CheckLicenseExpiryDate
    ' Returns the same value as CheckProductExpiryDate.
    CheckLicenseExpiryDate = SmartLicenseInfo.Instance().ProductExpiryDate
  End Function

  Public Function CheckProductIsActivate() As Boolean Implements ISmartIMSService.CheckProductIsActivate
    CheckProductIsActivate = SmartLicenseInfo.Instance().ProductIsActivate
  End Function

  Public Function CheckProductRegisteredToCompanyName() As String Implements ISmartIMSService.CheckProductRegisteredToCompanyName
    CheckProductRegisteredToCompanyName = SmartLicenseInfo.Instance().ProductRegisteredToCompanyName
  End Function

  Public Function CheckProductRegisteredToCompanyROC() As String Implements ISmartIMSService.CheckProductRegisteredToCompanyROC
    CheckProductRegisteredToCompanyROC = SmartLicenseInfo.Instance().ProductRegisteredToCompanyROC
  End Function

  Public Function CheckProductSerialKey() As String Implements ISmartIMSService.CheckProductSerialKey
    CheckProductSerialKey = SmartLicenseInfo.Instance().ProductSerialKey
  End Function

  Public Function CheckProductActivationDate() As Date Implements ISmartIMSService.CheckProductActivationDate
    CheckProductActivationDate = SmartLicenseInfo.Instance().ProductActivationDate
  End Function

  Public Function CheckProductExpiryDate() As Date Implements ISmartIMSService.CheckProductExpiryDate
    CheckProductExpiryDate = SmartLicenseInfo.Instance().ProductExpiryDate
  End Function

  Public Function CheckProductIsExpired() As Boolean Implements ISmartIMSService.CheckProductIsExpired
    CheckProductIsExpired = SmartLicenseInfo.Instance().ProductIsExpired
  End Function

  Public Function CheckProductLicenseType() As String Implements ISmartIMSService.CheckProductLicenseType
    CheckProductLicenseType = SmartLicenseInfo.Instance().ProductLicenseType
  End Function

  Public Function CheckProductLicenseUserCount() As Integer Implements ISmartIMSService.CheckProductLicenseUserCount
    CheckProductLicenseUserCount = SmartLicenseInfo.Instance().ProductLicenseUserCount
  End Function

  Public Function CheckProductIsBlock() As Boolean Implements ISmartIMSService.CheckProductIsBlock
    CheckProductIsBlock = SmartLicenseInfo.Instance().ProductIsBlock
  End Function

  Public Function CheckProductBlockFromDate() As Date Implements ISmartIMSService.CheckProductBlockFromDate
    CheckProductBlockFromDate = SmartLicenseInfo.Instance().ProductBlockFromDate
  End Function

  Public Function CheckProductBlockMessage() As String Implements ISmartIMSService.CheckProductBlockMessage
    CheckProductBlockMessage = SmartLicenseInfo.Instance().ProductBlockMessage
  End Function

  Public Function CheckProductAllow_Business_Intelligence() As Boolean Implements ISmartIMSService.CheckProductAllow_Business_Intelligence
    ' The two feature flags come from the ICenter_ properties, not from a Product property.
    CheckProductAllow_Business_Intelligence = SmartLicenseInfo.Instance().ICenter_Allow_Business_Intelligence
  End Function

  Public Function CheckProductAllow_Promotion() As Boolean Implements ISmartIMSService.CheckProductAllow_Promotion
    CheckProductAllow_Promotion = SmartLicenseInfo.Instance().ICenter_Allow_Promotion
  End Function

  ''' <summary>
  ''' The Cover functions read a second set of values, separate from the product license values
  ''' above.
  ''' </summary>
  Public Function CheckCoverIsSubscribe() As Boolean Implements ISmartIMSService.CheckCoverIsSubscribe
    CheckCoverIsSubscribe = SmartLicenseInfo.Instance().CoverIsSubscribe
  End Function

  Public Function CheckCoverSerialKey() As String Implements ISmartIMSService.CheckCoverSerialKey
    CheckCoverSerialKey = SmartLicenseInfo.Instance().CoverProductSerialKey
  End Function

  Public Function CheckCoverActivateDate() As Date Implements ISmartIMSService.CheckCoverActivateDate
    CheckCoverActivateDate = SmartLicenseInfo.Instance().CoverActivationDate
  End Function

  Public Function CheckCoverExpiryDate() As Date Implements ISmartIMSService.CheckCoverExpiryDate
    CheckCoverExpiryDate = SmartLicenseInfo.Instance().CoverExpiryDate
  End Function

  Public Function CheckCoverDaysToExpire() As Integer Implements ISmartIMSService.CheckCoverDaysToExpire
    CheckCoverDaysToExpire = SmartLicenseInfo.Instance().CoverDaysToExpire
  End Function

  Public Function CheckCoverYearVersion() As Integer Implements ISmartIMSService.CheckCoverYearVersion
    CheckCoverYearVersion = SmartLicenseInfo.Instance().CoverYearVersion
  End Function

  Public Function CheckCoverDateIsValid() As Boolean Implements ISmartIMSService.CheckCoverDateIsValid
    CheckCoverDateIsValid = SmartLicenseInfo.Instance().CoverDateIsValid
  End Function
  

  Public Function CheckServiceProviderName() As String Implements ISmartIMSService.CheckServiceProviderName
    CheckServiceProviderName = SmartLicenseInfo.Instance().ServiceProviderName
  End Function

  Public Function CheckServiceProviderContactPerson() As String Implements ISmartIMSService.CheckServiceProviderContactPerson
    CheckServiceProviderContactPerson = SmartLicenseInfo.Instance().ServiceProviderContactPerson
  End Function

  Public Function CheckServiceProviderTelephone() As String Implements ISmartIMSService.CheckServiceProviderTelephone
    CheckServiceProviderTelephone = SmartLicenseInfo.Instance().ServiceProviderTelephone
  End Function

  Public Function CheckServiceProviderFax() As String Implements ISmartIMSService.CheckServiceProviderFax
    CheckServiceProviderFax = SmartLicenseInfo.Instance().ServiceProviderFax
  End Function

  Public Function CheckServiceProviderEmail() As String Implements ISmartIMSService.CheckServiceProviderEmail
    CheckServiceProviderEmail = SmartLicenseInfo.Instance().ServiceProviderEmail
  End Function

  Public Function CheckServiceProviderWebSite() As String Implements ISmartIMSService.CheckServiceProviderWebSite
    CheckServiceProviderWebSite = SmartLicenseInfo.Instance().ServiceProviderWebSite
  End Function

  ''' <summary>
  ''' Returns the SmartAccWebSite property; the function name differs from the property it reads.
  ''' </summary>
  Public Function CheckEldeNixWebSite() As String Implements ISmartIMSService.CheckEldeNixWebSite
    CheckEldeNixWebSite = SmartLicenseInfo.Instance().SmartAccWebSite
  End Function
  

#Region "CustomSQL"

  ''' <summary>
  ''' Runs client-supplied SQL text as a query and returns the rows encoded by the service data
  ''' streamer as a binary block. The order is fixed: permission checks, the validation event,
  ''' BeforeGetData, an optional own transaction, streaming, AfterGetData, then commit. aMaxRecords
  ''' and aIncludeSchema are handed to the streamer unchanged.
  ''' </summary>
  Function CustomSQLGetData(ByVal aSQLText As String, ByVal aIncludeSchema As System.Boolean, ByVal aMaxRecords As System.Int32) As RemObjects.SDK.Types.Binary Implements ISmartIMSService.CustomSQLGetData 
    
    ' Gives the function a value before any check can throw; it is replaced by the fresh buffer
    ' made once the reader is open.
    CustomSQLGetData = New RemObjects.SDK.Types.Binary

    ' These three guards throw before any event fires or any SQL reaches the database.
    If Not AllowDataAccess Then
      Throw New DAException("Data access has been disabled (SQLGetData)")
    End If
    If Not AllowExecuteSQL Then
      Throw New DAException("Execution of SQL has been disabled (SQLGetData)")
    End If
    If Connection Is Nothing Then
      Throw New DAException("No connection was acquired by " & Me.GetType.Name)
    End If
    ' A handler of the validation event can reject the SQL text by throwing. No parameter names or
    ' values are passed, so the text is checked as a whole.
    TriggerValidateDirectSQLAccess(New DataAbstractServiceSQLValidationEventArgs(Me, Connection, aSQLText, New String() {}, New Object() {}, True))
    TriggerBeforeGetData(New DataAbstractServiceGetDataEventArgs(Me, Nothing, Nothing))

    ' A transaction is begun, committed or rolled back here only when none is open on the
    ' connection. If one is already open, this call joins it and leaves its outcome to whoever
    ' began it.
    Dim startedTransaction As Boolean = Not Connection.InTransaction
    Try
      If startedTransaction Then
        BeginTransaction(Connection)
      End If
      Using dbCommand As IDbCommand = Connection.NewCommand(aSQLText, CommandType.Text)
        ' CommandTimeout is in seconds, so 6000 lets one statement run up to 100 minutes before
        ' the provider cancels it.
        dbCommand.CommandTimeout = 6000

        Using dr As Object = dbCommand.ExecuteReader()
          CustomSQLGetData = New RemObjects.SDK.Types.Binary
          ' The streamer is bound to the new buffer for writing; every write until
          ' FinalizeStreamer goes into it.
          ServiceDataStreamer.InitializeStreamer(CustomSQLGetData, StreamerInitialization.Write)
          Try
            ' The schema is derived from the reader's own columns and named SQLResult, so any
            ' select list can be returned without a schema table being defined for it.
            ServiceDataStreamer.WriteDataReader(dr, RemObjects.DataAbstract.Schema.Schema.DeriveDataReaderSchema(dr, "SQLResult"), aMaxRecords, aIncludeSchema)
          Finally
            ' Finalizing in Finally leaves the shared streamer finalized even when writing a row
            ' fails, so later calls on this service can use it again.
            ServiceDataStreamer.FinalizeStreamer()
          End Try
          ' AfterGetData fires only after the whole result has been written.
          TriggerAfterGetData(New DataAbstractServiceGetDataEventArgs(Me, Nothing, Nothing))
        End Using
      End Using

      If startedTransaction Then
        CommitTransaction(Connection) 'commit all the work we actually did (also serves as a way to detect exceptions that occur while committing a transaction)
      End If
    Catch ex As Exception
      ' Only a transaction begun by this call is rolled back. The Finally always rethrows, so the
      ' caller gets a plain Exception holding only the original message. If the rollback itself
      ' throws, that error is replaced by this one.
      Try
        If startedTransaction Then
          RollbackTransaction(Connection)
        End If
      Finally
        Throw New Exception(ex.Message)
      End Try
    End Try
  End Function

  ''' <summary>
  ''' Runs client-supplied SQL as a non-query with the same guards, validation event and transaction
  ''' handling as CustomSQLGetData. It returns the count from ExecuteNonQuery, which ADO.NET gives
  ''' as -1 for statements that report no affected rows.
  ''' </summary>
  Function CustomSQLExecuteCommand(ByVal aSQLText As String) As Int32 Implements ISmartIMSService.CustomSQLExecuteCommand
    If Not AllowDataAccess Then
      Throw New DAException("Data access has been disabled (SQLExecuteCommand)")
    End If
    If Not AllowExecuteSQL Then
      Throw New DAException("Execution of SQL has been disabled (SQLExecuteCommand)")
    End If
    If Connection Is Nothing Then
      Throw New DAException("No connection was acquired by " & Me.GetType.Name)
    End If
    TriggerValidateDirectSQLAccess(New DataAbstractServiceSQLValidationEventArgs(Me, Connection, aSQLText, New String() {}, New Object() {}, True))
    TriggerBeforeExecuteCommand(New DataAbstractServiceExecuteCommandEventArgs(Me, Nothing, Nothing, Nothing))

    Dim startedTransaction As Boolean = Not Connection.InTransaction
    Try
      If startedTransaction Then
        BeginTransaction(Connection)
      End If
      Using dbCommand As IDbCommand = Connection.NewCommand(aSQLText, CommandType.Text)
        dbCommand.CommandTimeout = 6000
        CustomSQLExecuteCommand = dbCommand.ExecuteNonQuery()
        ' AfterExecuteCommand fires before the commit, so a failing commit still leads to rollback
        ' and a thrown error even though the event has already fired.
        TriggerAfterExecuteCommand(New DataAbstractServiceExecuteCommandEventArgs(Me, Nothing, Nothing, Nothing))
      End Using

      If startedTransaction Then
        CommitTransaction(Connection) 'commit all the work we actually did (also serves as a way to detect exceptions that occur while committing a transaction)
      End If

    Catch ex As Exception
      Try
        If startedTransaction Then
          RollbackTransaction(Connection)
        End If
      Finally
        ' As in CustomSQLGetData, any failure is rethrown as a plain Exception with only the
        ' message.
        Throw New Exception(ex.Message)
      End Try
    End Try
  End Function

#End Region

  ''' <summary>
  ''' Runs SQL on the given connection string and saves the rows as an XML file with its schema in
  ''' the data sync folder. It then zips that file and deletes the XML. For FileName Sales this
  ''' writes Sales.xml, then Sales.zip, and leaves only Sales.zip. It returns True on success; there
  ''' is no Catch, so any error reaches the caller as an exception.
  ''' </summary>
  Function CompressDataToFile(ByVal SQL As String, ByVal FileName As String, ByVal ConnectionString As String) As Boolean Implements ISmartIMSService.CompressDataToFile
    ' Checked before any connection is made; an unknown connection string or rejected SQL throws
    ' here.
    ValidateCompressSQL(SQL, ConnectionString)
    Dim myConnection As New SqlConnection()
    myConnection.ConnectionString = ConnectionString
    Dim myAdapter As New SqlDataAdapter(SQL, myConnection)
    Dim RemoteDataset As New DataSet("RemoteData")
    CompressDataToFile = False
    Try
      RemoteDataset.Tables.Add("UserData")
      ' Fill opens the closed connection itself and closes it again when done.
      myAdapter.Fill(RemoteDataset, "UserData")
      ' Creates the folder on first use; GetFileList treats a missing folder as having no files.
      If Not IO.Directory.Exists(FDataSyncFolder) Then
        IO.Directory.CreateDirectory(FDataSyncFolder)
      End If
      ' The name goes through the path check, so a FileName that resolves outside the data sync
      ' folder throws before anything is written.
      Dim xmlFileName As String = GetDataSyncFilePath(String.Format("{0}{1}", FileName, ".xml"))
      RemoteDataset.WriteXml(xmlFileName, XmlWriteMode.WriteSchema)

      Using z As New ComponentSoft.Compression.Zip()
        z.Create(GetDataSyncFilePath(String.Format("{0}{1}", FileName, ".zip")))
        z.AddFile(xmlFileName)
        z.Close()
      End Using
      ' Once zipped, the XML copy is removed, so the folder keeps only the archive.
      If IO.File.Exists(xmlFileName) = True Then
        IO.File.Delete(xmlFileName)
      End If
      CompressDataToFile = True
    Finally
      If RemoteDataset IsNot Nothing Then RemoteDataset.Dispose()
    End Try
  End Function

  ''' <summary>
  ''' Runs the same query as CompressDataToFile, but wraps the DataSet in a SerializeFileForm and
  ''' serializes it to XML. The XML is encoded as UTF-8, compressed by SmartLib.Compress and stored
  ''' as one new AcFileCompressed row on the same connection. Errors inside the Try give False
  ''' instead of an exception. The validation on the next line still throws, because it runs before
  ''' the Try.
  ''' </summary>
  Function CompressDataToRecord(ByVal SQL As String, ByVal FileName As String, ByVal FileSource As String, ByVal ConnectionString As String) As Boolean Implements ISmartIMSService.CompressDataToRecord
    ValidateCompressSQL(SQL, ConnectionString)
    Dim myConnection As New SqlConnection()
    myConnection.ConnectionString = ConnectionString
    Dim myAdapter As New SqlDataAdapter(SQL, myConnection)
    CompressDataToRecord = False
    Try
      Using RemoteDataset As New DataSet("RemoteData")
        RemoteDataset.Tables.Add("UserData")
        myAdapter.Fill(RemoteDataset, "UserData")
        Dim SerializerFileForm As New SerializeFileForm()
        SerializerFileForm.RemoteDataset = RemoteDataset

        Dim mCmd As New SqlCommand("INSERT INTO AcFileCompressed (AcFileCompressedID, FileName, FileSource, FileCompressed, CreateDate) Values(@AcFileCompressedID, @FileName, @FileSource, @FileCompressed, @CreateDate)", myConnection)
        ' Each row gets a new GUID as text; its 36 characters fit the 40-character parameter.
        mCmd.Parameters.Add("@AcFileCompressedID", SqlDbType.NVarChar, 40).Value = System.Guid.NewGuid.ToString
        mCmd.Parameters.Add("@FileName", SqlDbType.NVarChar, 512).Value = FileName
        mCmd.Parameters.Add("@FileSource", SqlDbType.NVarChar, 100).Value = FileSource
        mCmd.Parameters.Add("@FileCompressed", SqlDbType.Binary).Value = SmartLib.Compress(Encoding.UTF8.GetBytes(GenericXmlSerializer.SerializeObject(Of SerializeFileForm)(SerializerFileForm)))
        mCmd.Parameters.Add("@CreateDate", SqlDbType.DateTime).Value = Now()
        ' Fill closed the connection after reading, so it has to be opened again for the insert.
        ' The Finally closes it whether or not the insert worked.
        myConnection.Open()
        mCmd.ExecuteNonQuery()
      End Using
      CompressDataToRecord = True
    Catch ex As Exception
      CompressDataToRecord = False
    Finally
      myConnection.Close()
    End Try
  End Function

  ''' <summary>
  ''' The compress calls run the client's SQL only as the custom SQL calls do, and only on a
  ''' connection string of one of the server's own connection definitions.
  ''' </summary>
  Private Sub ValidateCompressSQL(ByVal SQL As String, ByVal ConnectionString As String)
    If Not AllowDataAccess Then
      Throw New DAException("Data access has been disabled (CompressData)")
    End If
    If Not AllowExecuteSQL Then
      Throw New DAException("Execution of SQL has been disabled (CompressData)")
    End If
    ' Compares whole strings exactly, so a connection string that differs from a defined one only
    ' in spacing, case or key order is refused.
    If Not Engine.ConnectionManager.ConnectionDefinitions.Exists(Function(d) d.ConnectionString = ConnectionString) Then
      Throw New DAException("The connection string is not one of the server's connections")
    End If
    ' Passes the service's acquired Connection to the validation event, not a connection built
    ' from ConnectionString.
    TriggerValidateDirectSQLAccess(New DataAbstractServiceSQLValidationEventArgs(Me, Connection, SQL, New String() {}, New Object() {}, True))
  End Sub

#Region "Document Approval"
  ''' <summary>
  ''' Notifies approvers of a transaction. The schema command FindApproverRecordByTransactionID
  ''' returns user IDs in its first column. Every live session whose UserID matches one of them,
  ''' ignoring case, gets OnRequestApproval through its event sink. A user logged in twice gets one
  ''' event per session, a user listed in two rows is notified twice, and a user with no session
  ''' gets nothing.
  ''' </summary>
  Public Overridable Sub SendRequestForApproval(ByVal strTransactionID As String) Implements ISmartIMSService.SendRequestForApproval
    Dim readerFindApprover As IDataReader
    readerFindApprover = ServiceSchema.NewDataReader(Connection, "FindApproverRecordByTransactionID", New String() {"AcCusApprovalID"}, New Object() {strTransactionID})
    With readerFindApprover
      Try
        Do While .Read()
          Dim aUserID As String
          aUserID = .GetValue(0).ToString
          ' The session list is fetched again for each row read.
          Dim arrSessList As New List(Of System.Guid)
          SessionManager.GetAllSessions(arrSessList)
          For i As Integer = 0 To arrSessList.Count - 1
            Dim logUserID As String = CType(SessionManager.GetExistingSession(arrSessList(i))("UserID"), String)
            If String.Equals(logUserID, aUserID, StringComparison.OrdinalIgnoreCase) Then
              Dim sink As ISmartIMSApprovalEvents = CType(GetEventSink(GetType(ISmartIMSApprovalEvents), arrSessList(i)), ISmartIMSApprovalEvents)
              sink.OnRequestApproval(strTransactionID, aUserID)
            End If
          Next i
        Loop
      Finally
        ' The reader is closed in Finally, so a failing event sink does not leave it open.
        .Close()
      End Try
    End With
  End Sub

  ''' <summary>
  ''' Same loop as SendRequestForApproval, but users come from FindRequestorRecordByTransactionID
  ''' and matching sessions get OnRespondApproval through the respond events sink.
  ''' </summary>
  Public Overridable Sub SendRespondForApproval(ByVal strTransactionID As String) Implements ISmartIMSService.SendRespondForApproval
    Dim readerFindApprover As IDataReader
    readerFindApprover = ServiceSchema.NewDataReader(Connection, "FindRequestorRecordByTransactionID", New String() {"AcCusApprovalID"}, New Object() {strTransactionID})
    With readerFindApprover
      Try
        Do While .Read()
          Dim aUserID As String
          aUserID = .GetValue(0).ToString
          Dim arrSessList As New List(Of System.Guid)
          SessionManager.GetAllSessions(arrSessList)
          For i As Integer = 0 To arrSessList.Count - 1
            Dim logUserID As String = CType(SessionManager.GetExistingSession(arrSessList(i))("UserID"), String)
            If String.Equals(logUserID, aUserID, StringComparison.OrdinalIgnoreCase) Then
              Dim sink As ISmartIMSApprovalRespondEvents = CType(GetEventSink(GetType(ISmartIMSApprovalRespondEvents), arrSessList(i)), ISmartIMSApprovalRespondEvents)
              sink.OnRespondApproval(strTransactionID, aUserID)
            End If
          Next i
        Loop
      Finally
        .Close()
      End Try
    End With
  End Sub
#End Region

#Region "Data Sync"
  ''' <summary>
  ''' Turns a client-given name into a full path and throws unless it stays inside the data sync
  ''' folder. For example, Sales.zip resolves to the folder plus Sales.zip and passes, while
  ''' ..\Sales.zip resolves to the application folder and fails the prefix check. Every file call
  ''' below uses this except GetFileList, which takes no name.
  ''' </summary>
  Private Shared Function GetDataSyncFilePath(ByVal FileName As String) As String
    Dim baseFolder As String = IO.Path.GetFullPath(FDataSyncFolder)
    Dim fullPath As String = IO.Path.GetFullPath(FDataSyncFolder & FileName)
    If Not fullPath.StartsWith(baseFolder, StringComparison.OrdinalIgnoreCase) Then
      Throw New UnauthorizedAccessException("File name must refer to a file in the data sync folder.")
    End If
    Return fullPath
  End Function

  ''' <summary>
  ''' Returns one entry per current session, with its session ID and UserID value. With no sessions,
  ''' userList(-1) makes an empty array rather than Nothing.
  ''' </summary>
  Public Overridable Function GetSessionUserList() As TUserInfo() Implements ISmartIMSService.GetSessionUserList
    Dim arrSessList As New List(Of System.Guid)
    SessionManager.GetAllSessions(arrSessList)
    Dim userList(arrSessList.Count - 1) As TUserInfo
    For i As Integer = 0 To arrSessList.Count - 1
      userList(i) = New TUserInfo
      userList(i).SessionID = arrSessList(i).ToString
      userList(i).UserID = CType(SessionManager.GetExistingSession(arrSessList(i))("UserID"), String)
    Next i
    Return userList
  End Function

  Public Overridable Function GetFileList() As TFileInfo() Implements ISmartIMSService.GetFileList
    ' The folder is made by the first compress to file; until then there are no files.
    If Not IO.Directory.Exists(FDataSyncFolder) Then Return New TFileInfo() {}
    ' Lists every file in the folder, whatever its extension.
    Dim files As IO.FileInfo() = New IO.DirectoryInfo(FDataSyncFolder).GetFiles("*.*")
    Dim m_FileInfo(files.Length - 1) As TFileInfo
    For i As Integer = 0 To files.Length - 1
      m_FileInfo(i) = New TFileInfo
      ' Extension includes the leading dot, for example .zip.
      m_FileInfo(i).TypeName = files(i).Extension
      m_FileInfo(i).FileName = files(i).Name
      m_FileInfo(i).Size = CInt(files(i).Length)
    Next i
    Return m_FileInfo
  End Function

  ''' <summary>
  ''' Returns one chunk of a data sync file, with PartNo starting at 1. For a 2500-byte file and
  ''' PartSize 1000, parts 1 and 2 give 1000 bytes each from offsets 0 and 1000. Part 3 starts at
  ''' offset 2000 and gives the last 500 bytes.
  ''' </summary>
  Public Overridable Function DownloadFilePart(ByVal FileName As String, ByVal PartNo As Integer, ByVal PartSize As Integer) As RemObjects.SDK.Types.Binary Implements ISmartIMSService.DownloadFilePart
    Dim m_Buffer As RemObjects.SDK.Types.Binary = New RemObjects.SDK.Types.Binary()
    Using fs As IO.FileStream = New FileStream(GetDataSyncFilePath(FileName), FileMode.Open, FileAccess.Read, FileShare.Read)
      Dim m_Offset As Integer = PartSize * (PartNo - 1)
      Dim m_Size As Integer = CInt(fs.Length) - m_Offset
      ' The chunk is PartSize bytes, or whatever remains when less is left at the end of the file.
      Dim m_PartSize As Integer = CInt(IIf(m_Size > PartSize, PartSize, m_Size))
      ' The buffer is sized to the chunk, so the last part is never padded.
      Dim m_Data(m_PartSize - 1) As Byte
      fs.Position = m_Offset
      fs.Read(m_Data, 0, m_Data.Length)
      m_Buffer.Write(m_Data, m_Data.Length)
    End Using
    Return m_Buffer
  End Function

  Public Overridable Function DownloadFile(ByVal FileName As String) As RemObjects.SDK.Types.Binary Implements ISmartIMSService.DownloadFile
    Dim m_Buffer As RemObjects.SDK.Types.Binary = New RemObjects.SDK.Types.Binary()
    ' Copies the whole file into the buffer in one call; FileShare.Read lets other readers open
    ' the file at the same time.
    Using fs As IO.FileStream = New FileStream(GetDataSyncFilePath(FileName), FileMode.Open, FileAccess.Read, FileShare.Read)
      StreamHelpers.CopyFromStreamToStream(fs, m_Buffer)
    End Using
    Return m_Buffer
  End Function

  ''' <summary>
  ''' A name that does not exist is ignored, but a name outside the data sync folder still throws
  ''' from the path check.
  ''' </summary>
  Public Overridable Sub RemoveFile(ByVal FileName As String) Implements ISmartIMSService.RemoveFile
    Dim filePath As String = GetDataSyncFilePath(FileName)
    If IO.File.Exists(filePath) Then
      IO.File.Delete(filePath)
    End If
  End Sub
#End Region

  Public Function GetSystemVersion() As String Implements ISmartIMSService.GetSystemVersion
    ' Joins the product version and build from SmartUpdaterInfo as version, the word Build, then
    ' build.
    Return String.Format("{0} Build {1}", SmartUpdaterInfo.ProductVersion, SmartUpdaterInfo.ProductBuild)
  End Function

End Class
End Namespace
