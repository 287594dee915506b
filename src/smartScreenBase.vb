''' <summary>
''' The base form of the program's screens; SmartObjectID names the screen.
''' </summary>
Public Class smartScreenBase
    Inherits DevExpress.XtraEditors.XtraForm

    Public Property SmartObjectID As String

End Class
