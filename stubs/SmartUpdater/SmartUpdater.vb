' Stand-in for the product's updater, SmartUpdater.exe, which is not part of this program: a plain
' program that records the command line it was given in SmartUpdater.args beside itself.

Imports System.IO

Module SmartUpdater
    Sub Main(ByVal args As String())
        File.WriteAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SmartUpdater.args"), String.Join(" ", args))
    End Sub
End Module
