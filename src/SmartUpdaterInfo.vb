''' <summary>
''' Describes this program to an external updater and launches that updater with the description as
''' its command-line argument. One shared instance, created through Instance, sets ProgramPath to
''' the running executable. getProgramCommand joins the name, version, build, path and cover-year
''' values into one quoted key=value string. OpenSmartUpdater first ends any running updater, then
''' tries the fixed install path, then the path stored by SmartServerEmbeddedDB, and at last asks
''' the user to pick the file, saving that choice for later runs.
''' </summary>
Public Class SmartUpdaterInfo
#Region " Singleton "
  Private Shared FInstance As SmartUpdaterInfo
#End Region

#Region " Properties "
  Public ReadOnly Property ProgramName() As String
    Get
      Return "iBankServerSocket"
    End Get
  End Property
  Public Const ParamProgramName As String = "ProgramName"

  Public ReadOnly Property ProgramVersion() As String
    Get
      Return SmartUpdaterInfo.ProductVersion
    End Get
  End Property
  Public Const ParamProgramVersion As String = "ProgramVersion"

  Public ReadOnly Property ProgramBuildNo() As String
    Get
      Return SmartUpdaterInfo.ProductBuild
    End Get
  End Property
  Public Const ParamProgramBuildNo As String = "ProgramBuild"

  Public Property ProgramPath() As String
    Get
      Return FProgramPath
    End Get
    Set(ByVal value As String)
      FProgramPath = value
    End Set
  End Property
  Private FProgramPath As String
  Public Const ParamProgramPath As String = "ProgramPath"
  Public Const ParamCoverYearVersion As String = "CoverYearVersion"
#End Region

#Region " Command Line Parameters "
  Public Const SmartUpdaterPath As String = "C:\EldeNix\SmartUpdater\SmartUpdater.exe"

  Public Const DEBUG_SmartUpdaterPath As String = "E:\Working Directory\SmartUpdater\SmartUpdater\bin\Debug\SmartUpdater.exe"

  Public Const ProductName As String = "Smart i-Bank Server Socket"

  Public Const ProductVersion As String = "2015.1"

  Public Const ProductBuild As String = "0001"
#End Region

#Region " Constructor "
  Protected Sub New()
    ' getProgramCommand reads this property each time it is called, so an assigned value replaces
    ' the executable path in the argument.
    ProgramPath = Application.ExecutablePath
  End Sub

  ''' <summary>
  ''' Return a single instance
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Shared Function Instance() As SmartUpdaterInfo
    If FInstance Is Nothing Then
      FInstance = New SmartUpdaterInfo
    End If
    Return FInstance
  End Function
#End Region

#Region " Functions "
  Function getProgramCommand() As String
    ' Produces e.g.
    ' "ProgramName=iBankServerSocket;ProgramVersion=2015.1;ProgramBuild=0001;ProgramPath=...;CoverYearVersion=..."
    ' in quotes, so a program path with spaces stays one argument.
    Return String.Format("""{0}={1};{2}={3};{4}={5};{6}={7};{8}={9}""", SmartUpdaterInfo.ParamProgramName, ProgramName, SmartUpdaterInfo.ParamProgramVersion, ProgramVersion, SmartUpdaterInfo.ParamProgramBuildNo, ProgramBuildNo, SmartUpdaterInfo.ParamProgramPath, ProgramPath, SmartUpdaterInfo.ParamCoverYearVersion, SmartCover.Instance().CoverYearVersion)
  End Function

  Shared Sub KillSmartUpdater()
    ' GetProcessesByName takes the name without ".exe", so every running SmartUpdater is matched,
    ' whatever folder it was started from.
    Dim smartUpdaterProcess() As System.Diagnostics.Process = System.Diagnostics.Process.GetProcessesByName("SmartUpdater")
    For Each Process As System.Diagnostics.Process In smartUpdaterProcess
      Try
        Process.Kill()
        ' Waiting for each one to exit before returning keeps the old updater from running next to
        ' the one OpenSmartUpdater starts.
        Process.WaitForExit()
      Catch ex As InvalidOperationException
        ' It ended on its own before Kill.
      Catch ex As System.ComponentModel.Win32Exception
        ' It cannot be ended from here; the new instance is started all the same.
      Finally
        Process.Dispose()
      End Try
    Next
  End Sub

  Shared Sub OpenSmartUpdater()
    ' Killing comes first so that only the newly started updater runs.
    KillSmartUpdater()
    Try
      ' Any failure here, such as a missing file at the fixed path, moves on to the stored path.
      System.Diagnostics.Process.Start(SmartUpdaterInfo.SmartUpdaterPath, Instance().getProgramCommand)
    Catch ex As Exception
      Try
        ' retrieveSmartUpdaterPath returns String.Empty both when nothing is stored and when
        ' reading the data file fails, so either case goes to the file dialog.
        If SmartServerEmbeddedDB.Instance().retrieveSmartUpdaterPath() = String.Empty Then
          UpdateSmartUpdaterPath()
        Else
          System.Diagnostics.Process.Start(SmartServerEmbeddedDB.Instance().retrieveSmartUpdaterPath(), Instance().getProgramCommand)
        End If
      Catch exc As Exception
        Try
          ' Reached when the stored path exists but cannot be started, so the user picks the file
          ' again.
          UpdateSmartUpdaterPath()
        Catch exx As Exception
          MessageBox.Show(exx.Message, "SmartUpdater.exe Not Found", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
      End Try
    End Try
  End Sub

  Private Shared Sub UpdateSmartUpdaterPath()
    Using openFileDialog = New OpenFileDialog()
      openFileDialog.CheckFileExists = True
      openFileDialog.CheckPathExists = True
      openFileDialog.Multiselect = False
      openFileDialog.Filter = "exe (*.exe)|*.exe"
      openFileDialog.Title = "Select Smart Updater"
      If openFileDialog.ShowDialog() = DialogResult.OK Then
        ' SafeFileName has no folder part, so any folder is accepted, but the file itself must be
        ' named SmartUpdater.exe. Cancelling the dialog does nothing and shows no message.
        If openFileDialog.SafeFileName = "SmartUpdater.exe" Then
          ' The path is saved before starting, so the next OpenSmartUpdater finds it at the
          ' stored-path step.
          SmartServerEmbeddedDB.Instance().UpdateSmartUpdaterPath(openFileDialog.FileName)
          System.Diagnostics.Process.Start(openFileDialog.FileName, Instance().getProgramCommand())
        Else
          MessageBox.Show("Please select Smart Updater program only.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
      End If
    End Using
  End Sub

  Shared Sub RegisterScript()

  End Sub
#End Region

End Class
