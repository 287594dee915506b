''' <summary>Answers the modal dialogs that a command opens on the test's thread, in order, and
''' keeps their captions. An answer is a DialogResult, a string to type into the dialog before OK,
''' or an Action(Of Form) that works the dialog itself.</summary>
Public Class Dialogs
    Implements IDisposable

    Private ReadOnly FTimer As New Timer With {.Interval = 50}
    Private ReadOnly FAnswers As New Queue(Of Object)
    Public ReadOnly Captions As New List(Of String)
    Private ReadOnly FKnown As HashSet(Of Form)

    Public Sub New(ParamArray aAnswers As Object())
        Array.ForEach(aAnswers, AddressOf FAnswers.Enqueue)
        FKnown = New HashSet(Of Form)(Application.OpenForms.Cast(Of Form)())
        AddHandler FTimer.Tick, AddressOf Answer
        FTimer.Start()
    End Sub

    Private Sub Answer(ByVal sender As Object, ByVal e As EventArgs)
        Dim dialog As Form = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Modal AndAlso f.Visible AndAlso Not FKnown.Contains(f))
        If dialog Is Nothing Then Return
        FKnown.Add(dialog)
        Captions.Add(dialog.Text)
        Dim answer As Object = If(FAnswers.Count > 0, FAnswers.Dequeue(), DialogResult.Cancel)
        If TypeOf answer Is Action(Of Form) Then
            CType(answer, Action(Of Form))(dialog)
            Return
        ElseIf TypeOf answer Is String Then
            Dim input As Control = AllControls(dialog).FirstOrDefault(Function(c) TypeOf c Is TextBox OrElse TypeOf c Is ComboBox)
            input.Text = CStr(answer)
            answer = DialogResult.OK
        End If
        Dim button As Button = AllControls(dialog).OfType(Of Button)().FirstOrDefault(Function(b) b.DialogResult = CType(answer, DialogResult))
        If button IsNot Nothing Then button.PerformClick() Else dialog.DialogResult = CType(answer, DialogResult)
    End Sub

    Private Shared Function AllControls(ByVal aParent As Control) As IEnumerable(Of Control)
        Return aParent.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(AllControls(c)))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        FTimer.Dispose()
    End Sub
End Class
