' Shared helpers for a Windows Forms application built on DevExpress controls. They manage MDI
' child forms, open forms by type name through reflection, and set column captions. They also save
' and restore grid, card and layout view layouts as byte arrays and GZip-compress bytes. Each Get
' and Set layout pair is a round trip: bytes returned by a Get method are fed back to the matching
' Set method through a MemoryStream.
Imports System.IO
Imports System.IO.Compression
Imports System.Windows.Forms
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Card
Imports DevExpress.XtraGrid.Views.Layout

Public Class SmartLib
#Region "General"
    Public Shared Sub CallMDI(ByVal fParentForm As XtraForm, ByVal fChildForm As XtraForm)
        fChildForm.MdiParent = fParentForm
        fChildForm.Show()
    End Sub

    Public Shared Sub CallMDI(ByVal fParentForm As XtraForm, ByVal strFormName As String)
        Try
            ' A child already open under this exact Name is focused instead of opening a second
            ' copy. This Name comparison is case-sensitive.
            For Each Item As XtraForm In fParentForm.MdiChildren
                If Item.Name.Equals(strFormName) Then
                    Item.Focus()
                    Exit Sub
                End If
            Next

            ' The SmartIBank namespace is prefixed and the type is looked up in this assembly
            ' ignoring case. When no type matches, CreateInstance returns Nothing, so the next
            ' line throws NullReferenceException, which the first Catch turns into a message.
            Dim aForm As XtraForm = CType(Reflection.Assembly.GetExecutingAssembly().CreateInstance("SmartIBank." & strFormName, True), XtraForm)

            aForm.MdiParent = fParentForm
            aForm.Show()
        Catch ex As NullReferenceException
            MessageBox.Show("Invalid Form name. Please note that Form names are case sensitive.", _
           "Form not found")
        Catch e As Exception
            MessageBox.Show(e.ToString)
        End Try
    End Sub

    Public Shared Sub CloseAllMDI(ByVal fParentForm As XtraForm)
        For Each Item As XtraForm In fParentForm.MdiChildren
            Item.Close()
        Next
    End Sub

    Public Shared Sub MinimizeAllMDI(ByVal fParentForm As XtraForm)
        For Each Item As XtraForm In fParentForm.MdiChildren
            Item.WindowState = FormWindowState.Minimized
        Next
    End Sub

    Public Shared Sub MaximizeAllMDI(ByVal fParentForm As XtraForm)
        For Each Item As XtraForm In fParentForm.MdiChildren
            Item.WindowState = FormWindowState.Maximized
        Next
    End Sub

    Public Shared Sub RestoreAllMDI(ByVal fParentForm As XtraForm)
        For Each Item As XtraForm In fParentForm.MdiChildren
            Item.WindowState = FormWindowState.Normal
        Next
    End Sub

    Public Shared Sub CallFormAsDialog(ByVal strFormName As String)
        Try
            ' No namespace is added here, so strFormName must be the full type name. The form
            ' opens modally, and this call blocks until it closes.
            Dim aForm As XtraForm = CType(Reflection.Assembly.GetExecutingAssembly().CreateInstance(strFormName, True), XtraForm)

            aForm.ShowDialog()
        Catch ex As NullReferenceException
            MessageBox.Show("Invalid Form name. Please note that Form names are case sensitive.", _
           "Form not found")
        Catch e As Exception
            MessageBox.Show(e.ToString)
        End Try
    End Sub
#End Region

#Region "Database"
    Public Shared Sub DBMakeDataTableCaptionAsColumn(ByRef dt As DataTable)
        For Each dc As DataColumn In dt.Columns
            ' Each caption is overwritten with the column name, replacing any caption set earlier.
            dt.Columns(dc.ColumnName).Caption = dc.ColumnName
        Next
    End Sub

    Public Shared Sub DBMakeGridViewCaptionAsColumnName(ByRef gv As GridView, ByRef dt As DataTable)
        For Each dc As DataColumn In dt.Columns
            ' The view column is looked up by each DataTable column name, so the view needs
            ' columns whose names match the table's.
            gv.Columns(dc.ColumnName).Caption = dc.ColumnName
        Next
    End Sub

    Public Shared Function GetGridViewLayoutData(ByVal grdView As GridView) As Byte()
        Using stream As MemoryStream = New MemoryStream()
            grdView.SaveLayoutToStream(stream)
            Return stream.ToArray()
        End Using
    End Function

    Public Shared Sub SetGridViewLayoutData(ByVal grdView As GridView, ByVal data As Byte())
        ' Null or empty data leaves the current layout unchanged, so a layout that was never saved
        ' can be passed straight in.
        If data Is Nothing OrElse data.Length = 0 Then
            Return
        End If
        Using ms As MemoryStream = New MemoryStream(data)
            Try
                grdView.RestoreLayoutFromStream(ms)
            Catch exp As Exception
                ' Any restore failure is rethrown with this message, keeping the original
                ' exception as InnerException.
                Throw New Exception("Wrong data format", exp)
            End Try
        End Using
    End Sub

    Public Shared Function GetCardViewLayoutData(ByVal crdView As CardView) As Byte()
        Using stream As MemoryStream = New MemoryStream()
            crdView.SaveLayoutToStream(stream)
            Return stream.ToArray()
        End Using
    End Function

    Public Shared Sub SetCardViewLayoutData(ByVal crdView As CardView, ByVal data As Byte())
        If data Is Nothing OrElse data.Length = 0 Then
            Return
        End If
        Using ms As MemoryStream = New MemoryStream(data)
            Try
                crdView.RestoreLayoutFromStream(ms)
            Catch exp As Exception
                Throw New Exception("Wrong data format", exp)
            End Try
        End Using
    End Sub

    Public Shared Function GetLayoutViewLayoutData(ByVal lyView As LayoutView) As Byte()
        Using stream As MemoryStream = New MemoryStream()
            lyView.SaveLayoutToStream(stream)
            Return stream.ToArray()
        End Using
    End Function

    Public Shared Sub SetLayoutViewLayoutData(ByVal lyView As LayoutView, ByVal data As Byte())
        If data Is Nothing OrElse data.Length = 0 Then
            Return
        End If
        Using ms As MemoryStream = New MemoryStream(data)
            Try
                lyView.RestoreLayoutFromStream(ms)
            Catch exp As Exception
                Throw New Exception("Wrong data format", exp)
            End Try
        End Using
    End Sub

    Public Shared Function Compress(ByVal data As Byte()) As Byte()
        Using ms As MemoryStream = New MemoryStream()
            Using gzs As GZipStream = New GZipStream(ms, CompressionMode.Compress)
                gzs.Write(data, 0, data.Length)
                ' Closing the GZip stream writes its final block and trailer into ms, so reading
                ' ms before this would return incomplete data. ToArray still works on a
                ' MemoryStream after it has been closed.
                gzs.Close()
                Return ms.ToArray()
            End Using
        End Using
    End Function
#End Region
End Class
