Imports RemObjects.SDK.Server
Imports System.Reflection


Namespace SmartIMSLibrary

  ''' <summary>
  ''' Server-side dispatcher for the ISmartIMSService operations. Each shared Invoke_ method follows
  ''' the same fixed path: read the request parameters by name from the incoming message, cast the
  ''' service instance to ISmartIMSService, call the matching method, turn the same message object
  ''' into the response, write "Result" if there is one, finalize, and set the response options. The
  ''' methods keep no state between calls. Every input and output travels through the message passed
  ''' in.
  ''' </summary>
  <InvokerAttribute()>  _
  <Obfuscation(Exclude:=True)> _
  Public Class SmartIMSService_Invoker
    Inherits RemObjects.DataAbstract.Server.DataAbstractService_Invoker
    
    ''' <summary>
    ''' Runs a caller-supplied SQL text and returns the data as binary. The three request parameters
    ''' are read by name, then passed straight to the implementation. The binary result is kept in a
    ''' disposer, so it is released after it has been written to the response.
    ''' </summary>
    Public Shared Sub Invoke_CustomSQLGetData(ByVal __Instance As RemObjects.SDK.IROService, ByVal __Message As RemObjects.SDK.IMessage, ByVal __ServerChannelInfo As RemObjects.SDK.Server.IServerChannelInfo, ByRef __oResponseOptions As RemObjects.SDK.Server.ResponseOptions)
      ' The disposer is sized for one object because this method adds exactly one: the result.
      ' Disposing it in Finally releases the binary even if writing or finalizing the response
      ' throws.
      Dim __Disposables As New RemObjects.SDK.ObjectDisposer(1)
      Try
        ' Parameter names and read methods must match what the client writes. The SQL text is read
        ' as UTF-8, so a client that sent it in another string encoding would be decoded wrongly.
        ' The reads must all happen before InitializeResponseMessage, because that call reuses
        ' this same message object for the reply.
        Dim aSQLText As String = __Message.ReadUtf8String("aSQLText")
        Dim aIncludeSchema As Boolean = __Message.ReadBoolean("aIncludeSchema")
        ' aMaxRecords is passed on unchanged. Any meaning of zero or negative values is decided by
        ' the implementation, not here.
        Dim aMaxRecords As Int32 = __Message.ReadInt32("aMaxRecords")
    
        ' DirectCast raises InvalidCastException if the instance does not implement
        ' ISmartIMSService. That exception, or any exception from the implementation, leaves this
        ' method before a response is initialized, but the Finally block still runs.
        Dim __Result As RemObjects.SDK.Types.Binary = DirectCast(__Instance, ISmartIMSService).CustomSQLGetData(aSQLText, aIncludeSchema, aMaxRecords)
        ' The result is registered only after the call returns. If the call throws, there is
        ' nothing to add, and the Finally block disposes an empty disposer.
        __Disposables.Add(__Result)  
        ' The library name, service name and "<Operation>Response" name are what the client
        ' matches the reply against. For example, CustomSQLGetData answers with
        ' "CustomSQLGetDataResponse", so renaming the operation means changing this string as
        ' well.
        __Message.InitializeResponseMessage(__ServerChannelInfo, "SmartIMSLibrary", "SmartIMSService", "CustomSQLGetDataResponse")
        ' The binary is written with its declared type and the flag value 0. It must be written
        ' before FinalizeMessage closes the response body.
        __Message.Write("Result", __Result, GetType(RemObjects.SDK.Types.Binary), 0)
        __Message.FinalizeMessage()
      ' roDefault lets the channel send the finalized response back to the caller. It is set only
      ' on the success path, after FinalizeMessage.
      __oResponseOptions = ResponseOptions.roDefault
      Finally
        ' Disposal happens after serialization, so the response already holds the written bytes
        ' and does not depend on the disposed object.
        __Disposables.Dispose()
      End Try
    End Sub
    
    ''' <summary>
    ''' Forwards a SQL text, a file name and a connection string to CompressDataToFile and returns
    ''' its Boolean outcome. There is no disposer and no Try/Finally here, because the result is a
    ''' plain value.
    ''' </summary>
    Public Shared Sub Invoke_CompressDataToFile(ByVal __Instance As RemObjects.SDK.IROService, ByVal __Message As RemObjects.SDK.IMessage, ByVal __ServerChannelInfo As RemObjects.SDK.Server.IServerChannelInfo, ByRef __oResponseOptions As RemObjects.SDK.Server.ResponseOptions)
        
        Dim __Result As Boolean
        Dim aSQLText As String = __Message.ReadUtf8String("aSQLText")
        ' The file name and connection string are read as ANSI strings while the SQL text is read
        ' as UTF-8. Each read method must stay in step with the encoding the client uses for that
        ' parameter.
        Dim aFileName As String = __Message.ReadAnsiString("aFileName")
        Dim aConnectionString As String = __Message.ReadAnsiString("aConnectionString")
        ' All three values are read before the call and before the message switches to response
        ' mode. The order of reads follows the parameter order but is matched by name.
        __Result = DirectCast(__Instance, ISmartIMSService).CompressDataToFile(aSQLText, aFileName, aConnectionString)
        __Message.InitializeResponseMessage(__ServerChannelInfo, "SmartIMSLibrary", "SmartIMSService", "CompressDataToFileResponse")
        __Message.WriteBoolean("Result", __Result)
        __Message.FinalizeMessage()
      __oResponseOptions = ResponseOptions.roDefault
        
    End Sub
    
    ''' <summary>
    ''' Same shape as Invoke_CompressDataToFile, with one more parameter, aFileSource, passed
    ''' between the file name and the connection string.
    ''' </summary>
    Public Shared Sub Invoke_CompressDataToRecord(ByVal __Instance As RemObjects.SDK.IROService, ByVal __Message As RemObjects.SDK.IMessage, ByVal __ServerChannelInfo As RemObjects.SDK.Server.IServerChannelInfo, ByRef __oResponseOptions As RemObjects.SDK.Server.ResponseOptions)
        
        Dim __Result As Boolean
        Dim aSQLText As String = __Message.ReadUtf8String("aSQLText")
        Dim aFileName As String = __Message.ReadAnsiString("aFileName")
        Dim aFileSource As String = __Message.ReadAnsiString("aFileSource")
        Dim aConnectionString As String = __Message.ReadAnsiString("aConnectionString")
        ' Arguments are passed positionally in the order the interface declares them. Swapping two
        ' ANSI string reads here would compile but hand the wrong values to the implementation.
        __Result = DirectCast(__Instance, ISmartIMSService).CompressDataToRecord(aSQLText, aFileName, aFileSource, aConnectionString)
        __Message.InitializeResponseMessage(__ServerChannelInfo, "SmartIMSLibrary", "SmartIMSService", "CompressDataToRecordResponse")
        __Message.WriteBoolean("Result", __Result)
        __Message.FinalizeMessage()
      __oResponseOptions = ResponseOptions.roDefault
        
    End Sub
    
    ''' <summary>
    ''' Executes a SQL command text and returns the Int32 the implementation produces, written with
    ''' WriteInt32 so the client reads a 32-bit integer.
    ''' </summary>
    Public Shared Sub Invoke_CustomSQLExecuteCommand(ByVal __Instance As RemObjects.SDK.IROService, ByVal __Message As RemObjects.SDK.IMessage, ByVal __ServerChannelInfo As RemObjects.SDK.Server.IServerChannelInfo, ByRef __oResponseOptions As RemObjects.SDK.Server.ResponseOptions)
        
        Dim __Result As Integer
        Dim aSQLText As String = __Message.ReadUtf8String("aSQLText")
        ' The SQL text is the only parameter and is forwarded unchanged. Any exception from the
        ' command escapes before the response is initialized.
        __Result = DirectCast(__Instance, ISmartIMSService).CustomSQLExecuteCommand(aSQLText)
        __Message.InitializeResponseMessage(__ServerChannelInfo, "SmartIMSLibrary", "SmartIMSService", "CustomSQLExecuteCommandResponse")
        __Message.WriteInt32("Result", __Result)
        __Message.FinalizeMessage()
      __oResponseOptions = ResponseOptions.roDefault
        
    End Sub
    
    ''' <summary>
    ''' Returns the implementation's TFileInfo array. No parameters are read, so the message is only
    ''' used for the reply.
    ''' </summary>
    Public Shared Sub Invoke_GetFileList(ByVal __Instance As RemObjects.SDK.IROService, ByVal __Message As RemObjects.SDK.IMessage, ByVal __ServerChannelInfo As RemObjects.SDK.Server.IServerChannelInfo, ByRef __oResponseOptions As RemObjects.SDK.Server.ResponseOptions)
      Dim __Disposables As New RemObjects.SDK.ObjectDisposer(1)
      Try
    
        ' The array is handed to the disposer, which then handles disposing it after the response
        ' is written.
        Dim __Result As TFileInfo() = DirectCast(__Instance, ISmartIMSService).GetFileList()
        __Disposables.Add(__Result)  
        __Message.InitializeResponseMessage(__ServerChannelInfo, "SmartIMSLibrary", "SmartIMSService", "GetFileListResponse")
        ' The element type is given as GetType(TFileInfo()), so the serializer writes it as an
        ' array of that structure. The client must expect the same array type under "Result".
        __Message.Write("Result", __Result, GetType(TFileInfo()), 0)
        __Message.FinalizeMessage()
      __oResponseOptions = ResponseOptions.roDefault
      Finally
        __Disposables.Dispose()
      End Try
    End Sub
    
    ''' <summary>
    ''' Returns one part of a named file as binary, using the part number and part size sent by the
    ''' client. The binary is released through the disposer after it is written.
    ''' </summary>
    Public Shared Sub Invoke_DownloadFilePart(ByVal __Instance As RemObjects.SDK.IROService, ByVal __Message As RemObjects.SDK.IMessage, ByVal __ServerChannelInfo As RemObjects.SDK.Server.IServerChannelInfo, ByRef __oResponseOptions As RemObjects.SDK.Server.ResponseOptions)
      Dim __Disposables As New RemObjects.SDK.ObjectDisposer(1)
      Try
        Dim FileName As String = __Message.ReadAnsiString("FileName")
        ' PartNo and PartSize are read as Int32 and passed through unchanged. How they map to an
        ' offset in the file is decided by the implementation.
        Dim PartNo As Integer = __Message.ReadInt32("PartNo")
        Dim PartSize As Integer = __Message.ReadInt32("PartSize")
    
        ' The disposer is filled only once the call succeeds. A failing read of the part leaves
        ' nothing to dispose.
        Dim __Result As RemObjects.SDK.Types.Binary = DirectCast(__Instance, ISmartIMSService).DownloadFilePart(FileName, PartNo, PartSize)
        __Disposables.Add(__Result)  
        __Message.InitializeResponseMessage(__ServerChannelInfo, "SmartIMSLibrary", "SmartIMSService", "DownloadFilePartResponse")
        __Message.Write("Result", __Result, GetType(RemObjects.SDK.Types.Binary), 0)
        __Message.FinalizeMessage()
      __oResponseOptions = ResponseOptions.roDefault
      Finally
        __Disposables.Dispose()
      End Try
    End Sub
    
    ''' <summary>
    ''' Returns a whole named file as binary, following the same read–call–write–dispose sequence as
    ''' Invoke_DownloadFilePart, with only the file name as input.
    ''' </summary>
    Public Shared Sub Invoke_DownloadFile(ByVal __Instance As RemObjects.SDK.IROService, ByVal __Message As RemObjects.SDK.IMessage, ByVal __ServerChannelInfo As RemObjects.SDK.Server.IServerChannelInfo, ByRef __oResponseOptions As RemObjects.SDK.Server.ResponseOptions)
      Dim __Disposables As New RemObjects.SDK.ObjectDisposer(1)
      Try
        Dim FileName As String = __Message.ReadAnsiString("FileName")
    
        ' The result is disposed in Finally after FinalizeMessage, so the bytes are written out
        ' before the binary is released.
        Dim __Result As RemObjects.SDK.Types.Binary = DirectCast(__Instance, ISmartIMSService).DownloadFile(FileName)
        __Disposables.Add(__Result)  
        __Message.InitializeResponseMessage(__ServerChannelInfo, "SmartIMSLibrary", "SmartIMSService", "DownloadFileResponse")
        __Message.Write("Result", __Result, GetType(RemObjects.SDK.Types.Binary), 0)
        __Message.FinalizeMessage()
      __oResponseOptions = ResponseOptions.roDefault
      Finally
        __Disposables.Dispose()
      End Try
    End Sub
    
    ''' <summary>
    ''' Passes a file name to RemoveFile, which returns nothing. The response is still initialized
    ''' and finalized, but it carries no "Result" field.
    ''' </summary>
    Public Shared Sub Invoke_RemoveFile(ByVal __Instance As RemObjects.SDK.IROService, ByVal __Message As RemObjects.SDK.IMessage, ByVal __ServerChannelInfo As RemObjects.SDK.Server.IServerChannelInfo, ByRef __oResponseOptions As RemObjects.SDK.Server.ResponseOptions)
        
        Dim FileName As String = __Message.ReadAnsiString("FileName")
        DirectCast(__Instance, ISmartIMSService).RemoveFile(FileName)
        __Message.InitializeResponseMessage(__ServerChannelInfo, "SmartIMSLibrary", "SmartIMSService", "RemoveFileResponse")
        __Message.FinalizeMessage()
      ' roNoResponse tells the channel not to send the prepared reply. The caller therefore gets
      ' no confirmation that the removal happened.
      __oResponseOptions = ResponseOptions.roNoResponse
        
    End Sub
    
    ''' <summary>
    ''' Returns the implementation's version string, written as a wide string.
    ''' </summary>
    Public Shared Sub Invoke_GetSystemVersion(ByVal __Instance As RemObjects.SDK.IROService, ByVal __Message As RemObjects.SDK.IMessage, ByVal __ServerChannelInfo As RemObjects.SDK.Server.IServerChannelInfo, ByRef __oResponseOptions As RemObjects.SDK.Server.ResponseOptions)
        
        Dim __Result As String = DirectCast(__Instance, ISmartIMSService).GetSystemVersion()
        __Message.InitializeResponseMessage(__ServerChannelInfo, "SmartIMSLibrary", "SmartIMSService", "GetSystemVersionResponse")
        ' This result uses WriteWideString, while the other string results in this class use
        ' WriteAnsiString. The client must read it with the matching wide-string reader.
        __Message.WriteWideString("Result", __Result)
        __Message.FinalizeMessage()
      __oResponseOptions = ResponseOptions.roDefault
        
    End Sub
    
    ''' <summary>
    ''' Returns the Boolean activation check with no input. This parameterless, single-value pattern
    ''' repeats through the Check methods that follow, and each one differs only in its call,
    ''' response name and write method.
    ''' </summary>
    Public Shared Sub Invoke_CheckProductIsActivate(ByVal __Instance As RemObjects.SDK.IROService, ByVal __Message As RemObjects.SDK.IMessage, ByVal __ServerChannelInfo As RemObjects.SDK.Server.IServerChannelInfo, ByRef __oResponseOptions As RemObjects.SDK.Server.ResponseOptions)
        
        Dim __Result As Boolean = DirectCast(__Instance, ISmartIMSService).CheckProductIsActivate()
        __Message.InitializeResponseMessage(__ServerChannelInfo, "SmartIMSLibrary", "SmartIMSService", "CheckProductIsActivateResponse")
        __Message.WriteBoolean("Result", __Result)
        __Message.FinalizeMessage()
      __oResponseOptions = ResponseOptions.roDefault
        
    End Sub
    
    ''' <summary>
    ''' Returns a string result, written as an ANSI string under "Result".
    ''' </summary>
    Public Shared Sub Invoke_CheckProductRegisteredToCompanyName(ByVal __Instance As RemObjects.SDK.IROService, ByVal __Message As RemObjects.SDK.IMessage, ByVal __ServerChannelInfo As RemObjects.SDK.Server.IServerChannelInfo, ByRef __oResponseOptions As RemObjects.SDK.Server.ResponseOptions)
        
        Dim __Result As String = DirectCast(__Instance, ISmartIMSService).CheckProductRegisteredToCompanyName()
        __Message.InitializeResponseMessage(__ServerChannelInfo, "SmartIMSLibrary", "SmartIMSService", "CheckProductRegisteredToCompanyNameResponse")
        ' WriteAnsiString is used for this string, so characters outside the ANSI code page may
        ' not survive the trip to the client.
        __Message.WriteAnsiString("Result", __Result)
        __Message.FinalizeMessage()
      __oResponseOptions = ResponseOptions.roDefault
        
    End Sub
    
    ''' <summary>
    ''' Same string-returning pattern as the method above, with its own response name.
    ''' </summary>
    Public Shared Sub Invoke_CheckProductRegisteredToCompanyROC(ByVal __Instance As RemObjects.SDK.IROService, ByVal __Message As RemObjects.SDK.IMessage, ByVal __ServerChannelInfo As RemObjects.SDK.Server.IServerChannelInfo, ByRef __oResponseOptions As RemObjects.SDK.Server.ResponseOptions)
        
        Dim __Result As String = DirectCast(__Instance, ISmartIMSService).CheckProductRegisteredToCompanyROC()
        __Message.InitializeResponseMessage(__ServerChannelInfo, "SmartIMSLibrary", "SmartIMSService", "CheckProductRegisteredToCompanyROCResponse")
        __Message.WriteAnsiString("Result", __Result)
        __Message.FinalizeMessage()
      __oResponseOptions = ResponseOptions.roDefault
        
    End Sub
    
    ''' <summary>
    ''' Returns a string from the implementation, written as an ANSI string. Nothing is read from
    ''' the request.
    ''' </summary>
    Public Shared Sub Invoke_CheckProductSerialKey(ByVal __Instance As RemObjects.SDK.IROService, ByVal __Message As RemObjects.SDK.IMessage, ByVal __ServerChannelInfo As RemObjects.SDK.Server.IServerChannelInfo, ByRef __oResponseOptions As RemObjects.SDK.Server.ResponseOptions)
        
        Dim __Result As String = DirectCast(__Instance, ISmartIMSService).CheckProductSerialKey()
        __Message.InitializeResponseMessage(__ServerChannelInfo, "SmartIMSLibrary", "SmartIMSService", "CheckProductSerialKeyResponse")
        __Message.WriteAnsiString("Result", __Result)
        __Message.FinalizeMessage()
      __oResponseOptions = ResponseOptions.roDefault
        
    End Sub
    
    ''' <summary>
    ''' Returns a DateTime from the implementation, written with WriteDateTime so the client reads a
    ''' date value rather than text.
    ''' </summary>
    Public Shared Sub Invoke_CheckProductActivationDate(ByVal __Instance As RemObjects.SDK.IROService, ByVal __Message As RemObjects.SDK.IMessage, ByVal __ServerChannelInfo As RemObjects.SDK.Server.IServerChannelInfo, ByRef __oResponseOptions As RemObjects.SDK.Server.ResponseOptions)
        
        Dim __Result As DateTime = DirectCast(__Instance, ISmartIMSService).CheckProductActivationDate()
        __Message.InitializeResponseMessage(__ServerChannelInfo, "SmartIMSLibrary", "SmartIMSService", "CheckProductActivationDateResponse")
        ' The DateTime is written as returned, so any conversion or default value comes from the
        ' implementation.
        __Message.WriteDateTime("Result", __Result)
        __Message.FinalizeMessage()
      __oResponseOptions = ResponseOptions.roDefault
        
    End Sub
    
    ''' <summary>
    ''' Same DateTime-returning pattern as Invoke_CheckProductActivationDate, with its own operation
    ''' and response name.
    ''' </summary>
    Public Shared Sub Invoke_CheckProductExpiryDate(ByVal __Instance As RemObjects.SDK.IROService, ByVal __Message As RemObjects.SDK.IMessage, ByVal __ServerChannelInfo As RemObjects.SDK.Server.IServerChannelInfo, ByRef __oResponseOptions As RemObjects.SDK.Server.ResponseOptions)
        
        Dim __Result As DateTime = DirectCast(__Instance, ISmartIMSService).CheckProductExpiryDate()
        __Message.InitializeResponseMessage(__ServerChannelInfo, "SmartIMSLibrary", "SmartIMSService", "CheckProductExpiryDateResponse")
        __Message.WriteDateTime("Result", __Result)
        __Message.FinalizeMessage()
      __oResponseOptions = ResponseOptions.roDefault
        
    End Sub
    
    ''' <summary>
    ''' Returns a Boolean from the implementation with no request parameters.
    ''' </summary>
    Public Shared Sub Invoke_CheckProductIsExpired(ByVal __Instance As RemObjects.SDK.IROService, ByVal __Message As RemObjects.SDK.IMessage, ByVal __ServerChannelInfo As RemObjects.SDK.Server.IServerChannelInfo, ByRef __oResponseOptions As RemObjects.SDK.Server.ResponseOptions)
        
        Dim __Result As Boolean = DirectCast(__Instance, ISmartIMSService).CheckProductIsExpired()
        __Message.InitializeResponseMessage(__ServerChannelInfo, "SmartIMSLibrary", "SmartIMSService", "CheckProductIsExpiredResponse")
        __Message.WriteBoolean("Result", __Result)
        __Message.FinalizeMessage()
      __oResponseOptions = ResponseOptions.roDefault
        
    End Sub
    
    ''' <summary>
    ''' Returns a string, written as ANSI, following the parameterless pattern.
    ''' </summary>
    Public Shared Sub Invoke_CheckProductLicenseType(ByVal __Instance As RemObjects.SDK.IROService, ByVal __Message As RemObjects.SDK.IMessage, ByVal __ServerChannelInfo As RemObjects.SDK.Server.IServerChannelInfo, ByRef __oResponseOptions As RemObjects.SDK.Server.ResponseOptions)
        
        Dim __Result As String = DirectCast(__Instance, ISmartIMSService).CheckProductLicenseType()
        __Message.InitializeResponseMessage(__ServerChannelInfo, "SmartIMSLibrary", "SmartIMSService", "CheckProductLicenseTypeResponse")
        __Message.WriteAnsiString("Result", __Result)
        __Message.FinalizeMessage()
      __oResponseOptions = ResponseOptions.roDefault
        
    End Sub
    
    ''' <summary>
    ''' Returns an Integer, written with WriteInt32, so the value must fit in 32 bits. Integer is
    ''' Int32 in Visual Basic, so nothing is narrowed.
    ''' </summary>
    Public Shared Sub Invoke_CheckProductLicenseUserCount(ByVal __Instance As RemObjects.SDK.IROService, ByVal __Message As RemObjects.SDK.IMessage, ByVal __ServerChannelInfo As RemObjects.SDK.Server.IServerChannelInfo, ByRef __oResponseOptions As RemObjects.SDK.Server.ResponseOptions)
        
        Dim __Result As Integer = DirectCast(__Instance, ISmartIMSService).CheckProductLicenseUserCount()
        __Message.InitializeResponseMessage(__ServerChannelInfo, "SmartIMSLibrary", "SmartIMSService", "CheckProductLicenseUserCountResponse")
        __Message.WriteInt32("Result", __Result)
        __Message.FinalizeMessage()
      __oResponseOptions = ResponseOptions.roDefault
        
    End Sub
    
    ''' <summary>
    ''' Returns a Boolean from the implementation. The response name keeps the underscores of the
    ''' operation name, because the client matches the reply by this exact string.
    ''' </summary>
    Public Shared Sub Invoke_CheckProductAllow_Business_Intelligence(ByVal __Instance As RemObjects.SDK.IROService, ByVal __Message As RemObjects.SDK.IMessage, ByVal __ServerChannelInfo As RemObjects.SDK.Server.IServerChannelInfo, ByRef __oResponseOptions As RemObjects.SDK.Server.ResponseOptions)
        
        Dim __Result As Boolean = DirectCast(__Instance, ISmartIMSService).CheckProductAllow_Business_Intelligence()
        __Message.InitializeResponseMessage(__ServerChannelInfo, "SmartIMSLibrary", "SmartIMSService", "CheckProductAllow_Business_IntelligenceResponse")
        __Message.WriteBoolean("Result", __Result)
        __Message.FinalizeMessage()
      __oResponseOptions = ResponseOptions.roDefault
        
    End Sub
    
    ''' <summary>
    ''' Boolean result, same shape as the method above, with its own response name.
    ''' </summary>
    Public Shared Sub Invoke_CheckProductAllow_Promotion(ByVal __Instance As RemObjects.SDK.IROService, ByVal __Message As RemObjects.SDK.IMessage, ByVal __ServerChannelInfo As RemObjects.SDK.Server.IServerChannelInfo, ByRef __oResponseOptions As RemObjects.SDK.Server.ResponseOptions)
        
        Dim __Result As Boolean = DirectCast(__Instance, ISmartIMSService).CheckProductAllow_Promotion()
        __Message.InitializeResponseMessage(__ServerChannelInfo, "SmartIMSLibrary", "SmartIMSService", "CheckProductAllow_PromotionResponse")
        __Message.WriteBoolean("Result", __Result)
        __Message.FinalizeMessage()
      __oResponseOptions = ResponseOptions.roDefault
        
    End Sub
    
    ''' <summary>
    ''' Returns a Boolean from the implementation, written under "Result".
    ''' </summary>
    Public Shared Sub Invoke_CheckProductIsBlock(ByVal __Instance As RemObjects.SDK.IROService, ByVal __Message As RemObjects.SDK.IMessage, ByVal __ServerChannelInfo As RemObjects.SDK.Server.IServerChannelInfo, ByRef __oResponseOptions As RemObjects.SDK.Server.ResponseOptions)
        
        Dim __Result As Boolean = DirectCast(__Instance, ISmartIMSService).CheckProductIsBlock()
        __Message.InitializeResponseMessage(__ServerChannelInfo, "SmartIMSLibrary", "SmartIMSService", "CheckProductIsBlockResponse")
        __Message.WriteBoolean("Result", __Result)
        __Message.FinalizeMessage()
      __oResponseOptions = ResponseOptions.roDefault
        
    End Sub
    
    ''' <summary>
    ''' Returns a DateTime from the implementation, written with WriteDateTime.
    ''' </summary>
    Public Shared Sub Invoke_CheckProductBlockFromDate(ByVal __Instance As RemObjects.SDK.IROService, ByVal __Message As RemObjects.SDK.IMessage, ByVal __ServerChannelInfo As RemObjects.SDK.Server.IServerChannelInfo, ByRef __oResponseOptions As RemObjects.SDK.Server.ResponseOptions)
        
        Dim __Result As DateTime = DirectCast(__Instance, ISmartIMSService).CheckProductBlockFromDate()
        __Message.InitializeResponseMessage(__ServerChannelInfo, "SmartIMSLibrary", "SmartIMSService", "CheckProductBlockFromDateResponse")
        __Message.WriteDateTime("Result", __Result)
        __Message.FinalizeMessage()
      __oResponseOptions = ResponseOptions.roDefault
        
    End Sub
    
    ''' <summary>
    ''' Returns a string, written as ANSI, with no input read.
    ''' </summary>
    Public Shared Sub Invoke_CheckProductBlockMessage(ByVal __Instance As RemObjects.SDK.IROService, ByVal __Message As RemObjects.SDK.IMessage, ByVal __ServerChannelInfo As RemObjects.SDK.Server.IServerChannelInfo, ByRef __oResponseOptions As RemObjects.SDK.Server.ResponseOptions)
        
        Dim __Result As String = DirectCast(__Instance, ISmartIMSService).CheckProductBlockMessage()
        __Message.InitializeResponseMessage(__ServerChannelInfo, "SmartIMSLibrary", "SmartIMSService", "CheckProductBlockMessageResponse")
        __Message.WriteAnsiString("Result", __Result)
        __Message.FinalizeMessage()
      __oResponseOptions = ResponseOptions.roDefault
        
    End Sub
    
    ''' <summary>
    ''' Boolean result with no request parameters.
    ''' </summary>
    Public Shared Sub Invoke_CheckCoverIsSubscribe(ByVal __Instance As RemObjects.SDK.IROService, ByVal __Message As RemObjects.SDK.IMessage, ByVal __ServerChannelInfo As RemObjects.SDK.Server.IServerChannelInfo, ByRef __oResponseOptions As RemObjects.SDK.Server.ResponseOptions)
        
        Dim __Result As Boolean = DirectCast(__Instance, ISmartIMSService).CheckCoverIsSubscribe()
        __Message.InitializeResponseMessage(__ServerChannelInfo, "SmartIMSLibrary", "SmartIMSService", "CheckCoverIsSubscribeResponse")
        __Message.WriteBoolean("Result", __Result)
        __Message.FinalizeMessage()
      __oResponseOptions = ResponseOptions.roDefault
        
    End Sub
    
    ''' <summary>
    ''' String result, written as ANSI.
    ''' </summary>
    Public Shared Sub Invoke_CheckCoverSerialKey(ByVal __Instance As RemObjects.SDK.IROService, ByVal __Message As RemObjects.SDK.IMessage, ByVal __ServerChannelInfo As RemObjects.SDK.Server.IServerChannelInfo, ByRef __oResponseOptions As RemObjects.SDK.Server.ResponseOptions)
        
        Dim __Result As String = DirectCast(__Instance, ISmartIMSService).CheckCoverSerialKey()
        __Message.InitializeResponseMessage(__ServerChannelInfo, "SmartIMSLibrary", "SmartIMSService", "CheckCoverSerialKeyResponse")
        __Message.WriteAnsiString("Result", __Result)
        __Message.FinalizeMessage()
      __oResponseOptions = ResponseOptions.roDefault
        
    End Sub
    
    ''' <summary>
    ''' DateTime result, written with WriteDateTime.
    ''' </summary>
    Public Shared Sub Invoke_CheckCoverActivateDate(ByVal __Instance As RemObjects.SDK.IROService, ByVal __Message As RemObjects.SDK.IMessage, ByVal __ServerChannelInfo As RemObjects.SDK.Server.IServerChannelInfo, ByRef __oResponseOptions As RemObjects.SDK.Server.ResponseOptions)
        
        Dim __Result As DateTime = DirectCast(__Instance, ISmartIMSService).CheckCoverActivateDate()
        __Message.InitializeResponseMessage(__ServerChannelInfo, "SmartIMSLibrary", "SmartIMSService", "CheckCoverActivateDateResponse")
        __Message.WriteDateTime("Result", __Result)
        __Message.FinalizeMessage()
      __oResponseOptions = ResponseOptions.roDefault
        
    End Sub
    
    ''' <summary>
    ''' DateTime result, following the same pattern as Invoke_CheckCoverActivateDate.
    ''' </summary>
    Public Shared Sub Invoke_CheckCoverExpiryDate(ByVal __Instance As RemObjects.SDK.IROService, ByVal __Message As RemObjects.SDK.IMessage, ByVal __ServerChannelInfo As RemObjects.SDK.Server.IServerChannelInfo, ByRef __oResponseOptions As RemObjects.SDK.Server.ResponseOptions)
        
        Dim __Result As DateTime = DirectCast(__Instance, ISmartIMSService).CheckCoverExpiryDate()
        __Message.InitializeResponseMessage(__ServerChannelInfo, "SmartIMSLibrary", "SmartIMSService", "CheckCoverExpiryDateResponse")
        __Message.WriteDateTime("Result", __Result)
        __Message.FinalizeMessage()
      __oResponseOptions = ResponseOptions.roDefault
        
    End Sub
    
    ''' <summary>
    ''' Returns an Integer computed by the implementation, written as Int32. Any negative value is
    ''' passed through unchanged.
    ''' </summary>
    Public Shared Sub Invoke_CheckCoverDaysToExpire(ByVal __Instance As RemObjects.SDK.IROService, ByVal __Message As RemObjects.SDK.IMessage, ByVal __ServerChannelInfo As RemObjects.SDK.Server.IServerChannelInfo, ByRef __oResponseOptions As RemObjects.SDK.Server.ResponseOptions)
        
        Dim __Result As Integer = DirectCast(__Instance, ISmartIMSService).CheckCoverDaysToExpire()
        __Message.InitializeResponseMessage(__ServerChannelInfo, "SmartIMSLibrary", "SmartIMSService", "CheckCoverDaysToExpireResponse")
        __Message.WriteInt32("Result", __Result)
        __Message.FinalizeMessage()
      __oResponseOptions = ResponseOptions.roDefault
        
    End Sub
    
    ''' <summary>
    ''' Integer result, written as Int32.
    ''' </summary>
    Public Shared Sub Invoke_CheckCoverYearVersion(ByVal __Instance As RemObjects.SDK.IROService, ByVal __Message As RemObjects.SDK.IMessage, ByVal __ServerChannelInfo As RemObjects.SDK.Server.IServerChannelInfo, ByRef __oResponseOptions As RemObjects.SDK.Server.ResponseOptions)
        
        Dim __Result As Integer = DirectCast(__Instance, ISmartIMSService).CheckCoverYearVersion()
        __Message.InitializeResponseMessage(__ServerChannelInfo, "SmartIMSLibrary", "SmartIMSService", "CheckCoverYearVersionResponse")
        __Message.WriteInt32("Result", __Result)
        __Message.FinalizeMessage()
      __oResponseOptions = ResponseOptions.roDefault
        
    End Sub
    
    ''' <summary>
    ''' This and the following string-returning methods each forward a parameterless call and write
    ''' the string as ANSI under "Result", each under its own response name.
    ''' </summary>
    Public Shared Sub Invoke_CheckServiceProviderName(ByVal __Instance As RemObjects.SDK.IROService, ByVal __Message As RemObjects.SDK.IMessage, ByVal __ServerChannelInfo As RemObjects.SDK.Server.IServerChannelInfo, ByRef __oResponseOptions As RemObjects.SDK.Server.ResponseOptions)
        
        Dim __Result As String = DirectCast(__Instance, ISmartIMSService).CheckServiceProviderName()
        __Message.InitializeResponseMessage(__ServerChannelInfo, "SmartIMSLibrary", "SmartIMSService", "CheckServiceProviderNameResponse")
        __Message.WriteAnsiString("Result", __Result)
        __Message.FinalizeMessage()
      __oResponseOptions = ResponseOptions.roDefault
        
    End Sub
    
    ''' <summary>
    ''' String result, written as ANSI.
    ''' </summary>
    Public Shared Sub Invoke_CheckServiceProviderContactPerson(ByVal __Instance As RemObjects.SDK.IROService, ByVal __Message As RemObjects.SDK.IMessage, ByVal __ServerChannelInfo As RemObjects.SDK.Server.IServerChannelInfo, ByRef __oResponseOptions As RemObjects.SDK.Server.ResponseOptions)
        
        Dim __Result As String = DirectCast(__Instance, ISmartIMSService).CheckServiceProviderContactPerson()
        __Message.InitializeResponseMessage(__ServerChannelInfo, "SmartIMSLibrary", "SmartIMSService", "CheckServiceProviderContactPersonResponse")
        __Message.WriteAnsiString("Result", __Result)
        __Message.FinalizeMessage()
      __oResponseOptions = ResponseOptions.roDefault
        
    End Sub
    
    ''' <summary>
    ''' String result, written as ANSI.
    ''' </summary>
    Public Shared Sub Invoke_CheckServiceProviderTelephone(ByVal __Instance As RemObjects.SDK.IROService, ByVal __Message As RemObjects.SDK.IMessage, ByVal __ServerChannelInfo As RemObjects.SDK.Server.IServerChannelInfo, ByRef __oResponseOptions As RemObjects.SDK.Server.ResponseOptions)
        
        Dim __Result As String = DirectCast(__Instance, ISmartIMSService).CheckServiceProviderTelephone()
        __Message.InitializeResponseMessage(__ServerChannelInfo, "SmartIMSLibrary", "SmartIMSService", "CheckServiceProviderTelephoneResponse")
        __Message.WriteAnsiString("Result", __Result)
        __Message.FinalizeMessage()
      __oResponseOptions = ResponseOptions.roDefault
        
    End Sub
    
    ''' <summary>
    ''' String result, written as ANSI.
    ''' </summary>
    Public Shared Sub Invoke_CheckServiceProviderFax(ByVal __Instance As RemObjects.SDK.IROService, ByVal __Message As RemObjects.SDK.IMessage, ByVal __ServerChannelInfo As RemObjects.SDK.Server.IServerChannelInfo, ByRef __oResponseOptions As RemObjects.SDK.Server.ResponseOptions)
        
        Dim __Result As String = DirectCast(__Instance, ISmartIMSService).CheckServiceProviderFax()
        __Message.InitializeResponseMessage(__ServerChannelInfo, "SmartIMSLibrary", "SmartIMSService", "CheckServiceProviderFaxResponse")
        __Message.WriteAnsiString("Result", __Result)
        __Message.FinalizeMessage()
      __oResponseOptions = ResponseOptions.roDefault
        
    End Sub
    
    ''' <summary>
    ''' String result, written as ANSI.
    ''' </summary>
    Public Shared Sub Invoke_CheckServiceProviderEmail(ByVal __Instance As RemObjects.SDK.IROService, ByVal __Message As RemObjects.SDK.IMessage, ByVal __ServerChannelInfo As RemObjects.SDK.Server.IServerChannelInfo, ByRef __oResponseOptions As RemObjects.SDK.Server.ResponseOptions)
        
        Dim __Result As String = DirectCast(__Instance, ISmartIMSService).CheckServiceProviderEmail()
        __Message.InitializeResponseMessage(__ServerChannelInfo, "SmartIMSLibrary", "SmartIMSService", "CheckServiceProviderEmailResponse")
        __Message.WriteAnsiString("Result", __Result)
        __Message.FinalizeMessage()
      __oResponseOptions = ResponseOptions.roDefault
        
    End Sub
    
    ''' <summary>
    ''' String result, written as ANSI.
    ''' </summary>
    Public Shared Sub Invoke_CheckServiceProviderWebSite(ByVal __Instance As RemObjects.SDK.IROService, ByVal __Message As RemObjects.SDK.IMessage, ByVal __ServerChannelInfo As RemObjects.SDK.Server.IServerChannelInfo, ByRef __oResponseOptions As RemObjects.SDK.Server.ResponseOptions)
        
        Dim __Result As String = DirectCast(__Instance, ISmartIMSService).CheckServiceProviderWebSite()
        __Message.InitializeResponseMessage(__ServerChannelInfo, "SmartIMSLibrary", "SmartIMSService", "CheckServiceProviderWebSiteResponse")
        __Message.WriteAnsiString("Result", __Result)
        __Message.FinalizeMessage()
      __oResponseOptions = ResponseOptions.roDefault
        
    End Sub
    
    ''' <summary>
    ''' String result, written as ANSI, under its own response name.
    ''' </summary>
    Public Shared Sub Invoke_CheckEldeNixWebSite(ByVal __Instance As RemObjects.SDK.IROService, ByVal __Message As RemObjects.SDK.IMessage, ByVal __ServerChannelInfo As RemObjects.SDK.Server.IServerChannelInfo, ByRef __oResponseOptions As RemObjects.SDK.Server.ResponseOptions)
        
        Dim __Result As String = DirectCast(__Instance, ISmartIMSService).CheckEldeNixWebSite()
        __Message.InitializeResponseMessage(__ServerChannelInfo, "SmartIMSLibrary", "SmartIMSService", "CheckEldeNixWebSiteResponse")
        __Message.WriteAnsiString("Result", __Result)
        __Message.FinalizeMessage()
      __oResponseOptions = ResponseOptions.roDefault
        
    End Sub
    
    ''' <summary>
    ''' Boolean result from the implementation, with no request parameters.
    ''' </summary>
    Public Shared Sub Invoke_CheckCoverDateIsValid(ByVal __Instance As RemObjects.SDK.IROService, ByVal __Message As RemObjects.SDK.IMessage, ByVal __ServerChannelInfo As RemObjects.SDK.Server.IServerChannelInfo, ByRef __oResponseOptions As RemObjects.SDK.Server.ResponseOptions)
        
        Dim __Result As Boolean = DirectCast(__Instance, ISmartIMSService).CheckCoverDateIsValid()
        __Message.InitializeResponseMessage(__ServerChannelInfo, "SmartIMSLibrary", "SmartIMSService", "CheckCoverDateIsValidResponse")
        __Message.WriteBoolean("Result", __Result)
        __Message.FinalizeMessage()
      __oResponseOptions = ResponseOptions.roDefault
        
    End Sub
    
    ''' <summary>
    ''' Returns an Integer from the implementation as Int32. Any meaning of particular values is
    ''' defined by the implementation, not here.
    ''' </summary>
    Public Shared Sub Invoke_CheckLicense(ByVal __Instance As RemObjects.SDK.IROService, ByVal __Message As RemObjects.SDK.IMessage, ByVal __ServerChannelInfo As RemObjects.SDK.Server.IServerChannelInfo, ByRef __oResponseOptions As RemObjects.SDK.Server.ResponseOptions)
        
        Dim __Result As Integer = DirectCast(__Instance, ISmartIMSService).CheckLicense()
        __Message.InitializeResponseMessage(__ServerChannelInfo, "SmartIMSLibrary", "SmartIMSService", "CheckLicenseResponse")
        __Message.WriteInt32("Result", __Result)
        __Message.FinalizeMessage()
      __oResponseOptions = ResponseOptions.roDefault
        
    End Sub
    
    ''' <summary>
    ''' Integer result, written as Int32.
    ''' </summary>
    Public Shared Sub Invoke_CheckLicenseUserCount(ByVal __Instance As RemObjects.SDK.IROService, ByVal __Message As RemObjects.SDK.IMessage, ByVal __ServerChannelInfo As RemObjects.SDK.Server.IServerChannelInfo, ByRef __oResponseOptions As RemObjects.SDK.Server.ResponseOptions)
        
        Dim __Result As Integer = DirectCast(__Instance, ISmartIMSService).CheckLicenseUserCount()
        __Message.InitializeResponseMessage(__ServerChannelInfo, "SmartIMSLibrary", "SmartIMSService", "CheckLicenseUserCountResponse")
        __Message.WriteInt32("Result", __Result)
        __Message.FinalizeMessage()
      __oResponseOptions = ResponseOptions.roDefault
        
    End Sub
    
    ''' <summary>
    ''' DateTime result, written with WriteDateTime.
    ''' </summary>
    Public Shared Sub Invoke_CheckLicenseExpiryDate(ByVal __Instance As RemObjects.SDK.IROService, ByVal __Message As RemObjects.SDK.IMessage, ByVal __ServerChannelInfo As RemObjects.SDK.Server.IServerChannelInfo, ByRef __oResponseOptions As RemObjects.SDK.Server.ResponseOptions)
        
        Dim __Result As DateTime = DirectCast(__Instance, ISmartIMSService).CheckLicenseExpiryDate()
        __Message.InitializeResponseMessage(__ServerChannelInfo, "SmartIMSLibrary", "SmartIMSService", "CheckLicenseExpiryDateResponse")
        __Message.WriteDateTime("Result", __Result)
        __Message.FinalizeMessage()
      __oResponseOptions = ResponseOptions.roDefault
        
    End Sub
    
    ''' <summary>
    ''' Returns the implementation's TUserInfo array, serialized under "Result" and then disposed
    ''' through the one-slot disposer in Finally.
    ''' </summary>
    Public Shared Sub Invoke_GetSessionUserList(ByVal __Instance As RemObjects.SDK.IROService, ByVal __Message As RemObjects.SDK.IMessage, ByVal __ServerChannelInfo As RemObjects.SDK.Server.IServerChannelInfo, ByRef __oResponseOptions As RemObjects.SDK.Server.ResponseOptions)
      Dim __Disposables As New RemObjects.SDK.ObjectDisposer(1)
      Try
    
        Dim __Result As TUserInfo() = DirectCast(__Instance, ISmartIMSService).GetSessionUserList()
        __Disposables.Add(__Result)  
        __Message.InitializeResponseMessage(__ServerChannelInfo, "SmartIMSLibrary", "SmartIMSService", "GetSessionUserListResponse")
        ' The array type passed here must match the type the client expects for this response.
        ' Changing either side alone breaks deserialization.
        __Message.Write("Result", __Result, GetType(TUserInfo()), 0)
        __Message.FinalizeMessage()
      __oResponseOptions = ResponseOptions.roDefault
      Finally
        __Disposables.Dispose()
      End Try
    End Sub
    
    ''' <summary>
    ''' Forwards a transaction ID, read as a wide string, to SendRequestForApproval. No result is
    ''' written.
    ''' </summary>
    Public Shared Sub Invoke_SendRequestForApproval(ByVal __Instance As RemObjects.SDK.IROService, ByVal __Message As RemObjects.SDK.IMessage, ByVal __ServerChannelInfo As RemObjects.SDK.Server.IServerChannelInfo, ByRef __oResponseOptions As RemObjects.SDK.Server.ResponseOptions)
        
        ' This parameter uses ReadWideString, unlike the ANSI and UTF-8 reads elsewhere, so the
        ' client must send it as a wide string.
        Dim aTransactionID As String = __Message.ReadWideString("aTransactionID")
        DirectCast(__Instance, ISmartIMSService).SendRequestForApproval(aTransactionID)
        __Message.InitializeResponseMessage(__ServerChannelInfo, "SmartIMSLibrary", "SmartIMSService", "SendRequestForApprovalResponse")
        __Message.FinalizeMessage()
      ' roNoResponse suppresses the reply, so the caller is not told whether the request went
      ' through or failed after the call returned.
      __oResponseOptions = ResponseOptions.roNoResponse
        
    End Sub
    
    ''' <summary>
    ''' Same shape as Invoke_SendRequestForApproval: one wide-string transaction ID in, no result
    ''' out.
    ''' </summary>
    Public Shared Sub Invoke_SendRespondForApproval(ByVal __Instance As RemObjects.SDK.IROService, ByVal __Message As RemObjects.SDK.IMessage, ByVal __ServerChannelInfo As RemObjects.SDK.Server.IServerChannelInfo, ByRef __oResponseOptions As RemObjects.SDK.Server.ResponseOptions)
        
        Dim aTransactionID As String = __Message.ReadWideString("aTransactionID")
        DirectCast(__Instance, ISmartIMSService).SendRespondForApproval(aTransactionID)
        __Message.InitializeResponseMessage(__ServerChannelInfo, "SmartIMSLibrary", "SmartIMSService", "SendRespondForApprovalResponse")
        __Message.FinalizeMessage()
      ' As in the request variant, the response is prepared but not sent, because of roNoResponse.
      __oResponseOptions = ResponseOptions.roNoResponse
        
    End Sub
    
  End Class
  
End Namespace
