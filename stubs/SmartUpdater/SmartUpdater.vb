' Stand-in for the product's updater, SmartUpdater.exe, which is not part of this program: a plain
' program that records the arguments it was given, one per line, in SmartUpdater.args beside itself.

Imports System.IO

Module SmartUpdater
    Sub Main(ByVal args As String())
        File.WriteAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SmartUpdater.args"), String.Join(vbLf, args))
    End Sub
End Module
