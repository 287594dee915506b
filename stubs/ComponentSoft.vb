' Stand-in for ComponentSoft's zip component, which no registry here serves; it hands on to
' System.IO.Compression.

Imports System.IO
Imports System.IO.Compression

Namespace ComponentSoft.Compression
    Public Class Zip
        Implements IDisposable
        Private FArchive As ZipArchive

        ''' <summary>Starts a new zip file, replacing any file of that name.</summary>
        Public Sub Create(ByVal strFileName As String)
            File.Delete(strFileName)
            FArchive = ZipFile.Open(strFileName, ZipArchiveMode.Create)
        End Sub

        Public Sub AddFile(ByVal strFileName As String)
            FArchive.CreateEntryFromFile(strFileName, Path.GetFileName(strFileName))
        End Sub

        Public Sub Close()
            If FArchive IsNot Nothing Then FArchive.Dispose()
            FArchive = Nothing
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub
    End Class
End Namespace
