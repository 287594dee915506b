#Region " Imports "
Imports System.IO
#End Region

''' <summary>
''' Single shared instance over one DataSet. Every accessor reloads the whole file first, so each
''' call sees the file as it is now, not a cached copy.
''' </summary>
Public Class SmartServerEmbeddedDB
#Region " Singleton "
  Private Shared FInstance As SmartServerEmbeddedDB
#End Region

#Region " Properties "
  ''' <summary>
  ''' The default is SmartIBankServer.dat in the application folder. The accessors read the path
  ''' through Instance(), so a change made here applies to all of them.
  ''' </summary>
  Private FDatasetFile As String = String.Format("{0}\{1}{2}", My.Application.Info.DirectoryPath, "SmartIBankServer", ".dat")
  ''' <summary>
  ''' Accounting XML data file's property
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Property DatasetFile() As String
    Get
      Return FDatasetFile
    End Get
    Set(ByVal value As String)
      FDatasetFile = value
    End Set
  End Property
#End Region

#Region " Attributes "
  Private FEmbeddedDataset As DataSet = New DataSet
#End Region

#Region " Constructor "
  Protected Sub New()

  End Sub

  ''' <summary>
  ''' Return a single instance
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Shared Function Instance() As SmartServerEmbeddedDB
    If FInstance Is Nothing Then
      FInstance = New SmartServerEmbeddedDB
    End If
    Return FInstance
  End Function
#End Region

#Region " Functions "
  Function ServerPort() As String
    Dim strServerPort As String = String.Empty
    Try
      ' ReadXml adds rows to the tables already loaded. Clearing first keeps Rows(0) the freshly
      ' read row instead of the one from an earlier call.
      FEmbeddedDataset.Clear()
      'Define an Dataset Object and load any array of data from file path
      FEmbeddedDataset.ReadXml(SmartServerEmbeddedDB.Instance().DatasetFile)
      'Executing a command to retrieve data from a Dataset
      strServerPort = FEmbeddedDataset.Tables("AcServerApplication").Rows(0).Item("ServerPort").ToString()
    Catch ex As Exception
      ' On any failure, including a missing file, table or column, the caller gets an empty
      ' string after the message box. Only row 0 of AcServerApplication is ever used.
      MessageBox.Show(ex.ToString(), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try
    Return strServerPort
  End Function

  Sub UpdatePort(ByVal strPort As String)
    Try
      FEmbeddedDataset.Clear()
      'Define an Dataset Object and load any array of data from file path
      FEmbeddedDataset.ReadXml(SmartServerEmbeddedDB.Instance().DatasetFile)
      FEmbeddedDataset.Tables("AcServerApplication").Rows(0).Item("ServerPort") = strPort

      ' WriteXml rewrites the whole file from everything loaded, all tables included, not just
      ' the changed field.
      FEmbeddedDataset.AcceptChanges()

      'Writes data down the XML file
      FEmbeddedDataset.WriteXml(SmartServerEmbeddedDB.Instance().DatasetFile)
    Catch ex As Exception
      MessageBox.Show(ex.ToString(), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try
  End Sub

  Sub UpdateLicenseExpiryDate(ByVal dtLicenseExpiryDate As Date)
    Try
      FEmbeddedDataset.Clear()
      'Define an Dataset Object and load any array of data from file path
      FEmbeddedDataset.ReadXml(SmartServerEmbeddedDB.Instance().DatasetFile)
      ' Stored as yyyy-MM-dd text, e.g. 31 Dec 2025 becomes "2025-12-31". LicenseExpiryDate
      ' reads it back with CDate.
      FEmbeddedDataset.Tables("AcServerApplication").Rows(0).Item("LicenseExpiryDate") = dtLicenseExpiryDate.ToString("yyyy-MM-dd").ToString()

      FEmbeddedDataset.AcceptChanges()

      'Writes data down the XML file
      FEmbeddedDataset.WriteXml(SmartServerEmbeddedDB.Instance().DatasetFile)
    Catch ex As Exception
      MessageBox.Show(ex.ToString(), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try
  End Sub

  Function LicenseExpiryDate() As Date
    ' This value is returned whenever the file or field cannot be read or converted, so a failed
    ' read yields 1 Jan 3000.
    Dim dtLicenseExpiryDate As DateTime = New DateTime(3000, 1, 1)
    Try
      FEmbeddedDataset.Clear()
      'Define an Dataset Object and load any array of data from file path
      FEmbeddedDataset.ReadXml(SmartServerEmbeddedDB.Instance().DatasetFile)
      dtLicenseExpiryDate = CDate(FEmbeddedDataset.Tables("AcServerApplication").Rows(0).Item("LicenseExpiryDate"))

    Catch ex As Exception
      MessageBox.Show(ex.ToString(), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try
    Return dtLicenseExpiryDate
  End Function

  Sub UpdateSmartUpdaterPath(ByVal strSmartUpdaterPath As String)
    Try
      FEmbeddedDataset.Clear()
      'Define an Dataset Object and load any array of data from file path
      FEmbeddedDataset.ReadXml(SmartServerEmbeddedDB.Instance().DatasetFile)
      ' Files written before this setting existed lack the column. Adding it here lets the
      ' assignment succeed and the write save it. Clear keeps the schema, so it stays for later
      ' reads.
      If (Not FEmbeddedDataset.Tables("AcServerApplication").Columns.Contains("SmartUpdaterPath")) Then
        FEmbeddedDataset.Tables("AcServerApplication").Columns.Add("SmartUpdaterPath")
      End If
      FEmbeddedDataset.Tables("AcServerApplication").Rows(0).Item("SmartUpdaterPath") = strSmartUpdaterPath

      FEmbeddedDataset.AcceptChanges()

      'Writes data down the XML file
      FEmbeddedDataset.WriteXml(SmartServerEmbeddedDB.Instance().DatasetFile)
    Catch ex As Exception
      MessageBox.Show(ex.ToString(), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try
  End Sub

  Function retrieveSmartUpdaterPath() As String
    Dim strSmartUpdaterPath As String = String.Empty
    Try
      FEmbeddedDataset.Clear()
      'Define an Dataset Object and load any array of data from file path
      FEmbeddedDataset.ReadXml(SmartServerEmbeddedDB.Instance().DatasetFile)
      'Executing a command to retrieve data from a Dataset
      strSmartUpdaterPath = FEmbeddedDataset.Tables("AcServerApplication").Rows(0).Item("SmartUpdaterPath").ToString()

    Catch ex As Exception
      ' Unlike the other accessors, no message is shown. Empty means "not set", and
      ' OpenSmartUpdater then asks the user for the file.
      Return String.Empty
    End Try
    Return strSmartUpdaterPath
  End Function
#End Region

End Class
