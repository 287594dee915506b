' Stand-in for DevExpress XtraGrid and XtraLayout, which no registry here serves.
' The grid control is a DataGridView that shows the bound rows in the columns of its main view;
' the layout control places its controls where its layout items say, with their captions.

Namespace DevExpress.XtraGrid.Views.Base
    Public Enum ShowButtonModeEnum
        [Default]
        ShowForFocusedCell
        ShowAlways
    End Enum

    Public Class ColumnViewOptionsView
        Public Property ShowButtonMode As ShowButtonModeEnum
        ''' <summary>
        ''' ShowGroupPanel and ShowButtonMode are only kept here, and the grid has no group panel,
        ''' unlike DevExpress, which shows one by default.
        ''' </summary>
        Public Property ShowGroupPanel As Boolean = True
    End Class

    Public Class ColumnViewOptionsBehavior
        Public Property AllowIncrementalSearch As Boolean
        Public Property Editable As Boolean = True
        Public Property AllowAddRows As Utils.DefaultBoolean = Utils.DefaultBoolean.Default
        Public Property AllowDeleteRows As Utils.DefaultBoolean = Utils.DefaultBoolean.Default
    End Class

    Public Class OptionsColumnLayout
        Public Property StoreAllOptions As Boolean
    End Class

    Public Class OptionsLayoutGrid
        Public Property StoreAllOptions As Boolean
        Public ReadOnly Property Columns As New OptionsColumnLayout
    End Class

    ''' <summary>A view of a grid control: its columns, and the focused row of the bound list.</summary>
    Public Class BaseView
        Inherits Component
        Implements ISupportInitialize
        Public Property Name As String
        Public Property GridControl As GridControl
        Public ReadOnly Property Columns As New Columns.GridColumnCollection
        Public ReadOnly Property OptionsView As New ColumnViewOptionsView
        Public ReadOnly Property OptionsBehavior As New ColumnViewOptionsBehavior
        Public ReadOnly Property OptionsLayout As New OptionsLayoutGrid

        Private ReadOnly Property BoundList As CurrencyManager
            Get
                Return CType(GridControl.BindingContext(GridControl.DataSource, GridControl.DataMember), CurrencyManager)
            End Get
        End Property

        Public ReadOnly Property DataRowCount As Integer
            Get
                Return BoundList.Count
            End Get
        End Property

        Public Function GetFocusedRowCellValue(ByVal strFieldName As String) As Object
            Dim cm As CurrencyManager = BoundList
            If cm.Position < 0 Then Return Nothing
            Return cm.GetItemProperties()(strFieldName).GetValue(cm.Current)
        End Function

        Public Sub SetFocusedRowCellValue(ByVal strFieldName As String, ByVal value As Object)
            Dim cm As CurrencyManager = BoundList
            If cm.Position < 0 Then Return
            cm.GetItemProperties()(strFieldName).SetValue(cm.Current, value)
            GridControl.Refresh()
        End Sub

        ''' <summary>Writes the captions, widths and order of the columns as XML.</summary>
        Public Sub SaveLayoutToStream(ByVal aStream As IO.Stream)
            ' Only each column's field name, caption, width and visibility are written, and
            ' OptionsLayout is ignored, unlike DevExpress, which also saves settings such as
            ' sorting, grouping and column order.
            Dim layout As New XElement("Layout", Columns.Select(Function(c) New XElement("Column", New XAttribute("Name", c.FieldName), New XAttribute("Caption", If(c.Caption, String.Empty)), New XAttribute("Width", c.Width), New XAttribute("Visible", c.Visible))))
            layout.Save(aStream)
        End Sub

        Public Sub RestoreLayoutFromStream(ByVal aStream As IO.Stream)
            ' Restoring changes only the GridColumn objects; the DataGridView columns made in
            ' EndInit stay as they were until EndInit runs again, unlike DevExpress, which updates
            ' the grid at once.
            For Each element As XElement In XElement.Load(aStream).Elements("Column")
                Dim column As Columns.GridColumn = Columns.FirstOrDefault(Function(c) c.FieldName = CStr(element.@Name))
                If column IsNot Nothing Then
                    column.Caption = element.@Caption
                    column.Width = CInt(element.@Width)
                    column.Visible = CBool(element.@Visible)
                End If
            Next
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class
End Namespace

Namespace DevExpress.XtraGrid.Columns
    Public Class GridColumn
        Inherits Component
        Public Property Name As String
        Public Property Caption As String
        Public Property FieldName As String
        Public Property ColumnEdit As XtraEditors.Repository.RepositoryItem
        Public Property Visible As Boolean = True
        Public Property Width As Integer = 100
    End Class

    Public Class GridColumnCollection
        Inherits List(Of GridColumn)
        Default Public Overloads ReadOnly Property Item(ByVal strFieldName As String) As GridColumn
            Get
                Return Me.FirstOrDefault(Function(c) c.FieldName = strFieldName)
            End Get
        End Property
    End Class
End Namespace

Namespace DevExpress.XtraGrid.Views.Grid
    Public Class InitNewRowEventArgs
        Inherits EventArgs
    End Class

    Public Delegate Sub InitNewRowEventHandler(ByVal sender As Object, ByVal e As InitNewRowEventArgs)

    Public Class GridView
        Inherits Base.BaseView
        ''' <summary>
        ''' InitNewRow is raised only when the embedded navigator's add button is clicked, unlike
        ''' DevExpress, which raises it for each new row however it is added.
        ''' </summary>
        Public Event InitNewRow As InitNewRowEventHandler
        Friend Sub RaiseInitNewRow()
            RaiseEvent InitNewRow(Me, New InitNewRowEventArgs())
        End Sub
    End Class
End Namespace

Namespace DevExpress.XtraGrid.Views.Card
    ''' <summary>
    ''' This stub shows a card view, like a layout view, as ordinary DataGridView rows, not as cards
    ''' as DevExpress does.
    ''' </summary>
    Public Class CardView
        Inherits Base.BaseView
    End Class
End Namespace

Namespace DevExpress.XtraGrid.Views.Layout
    Public Class LayoutView
        Inherits Base.BaseView
    End Class
End Namespace

Namespace DevExpress.XtraGrid
    Public Class NavigatorButton
        Public Property Visible As Boolean = True
    End Class

    Public Class NavigatorButtons
        Public ReadOnly Property Append As New NavigatorButton
        Public ReadOnly Property Remove As New NavigatorButton
        Public ReadOnly Property Edit As New NavigatorButton
        Public ReadOnly Property EndEdit As New NavigatorButton
        Public ReadOnly Property CancelEdit As New NavigatorButton
    End Class

    Public Class ControlNavigator
        Public Property AllowHtmlTextInToolTip As Utils.DefaultBoolean
        Public Property TextLocation As XtraEditors.NavigatorButtonsTextLocation
        Public Property ToolTipIconType As Utils.ToolTipIconType
        Public ReadOnly Property Buttons As New NavigatorButtons
    End Class

    ''' <summary>A DataGridView showing the bound rows in the columns of its MainView.</summary>
    Public Class GridControl
        Inherits DataGridView
        Implements ISupportInitialize

        Public Sub New()
            AutoGenerateColumns = False
            AllowUserToAddRows = False
            AllowUserToDeleteRows = False
        End Sub

        Public Property MainView As Views.Base.BaseView
        Public ReadOnly Property EmbeddedNavigator As New ControlNavigator
        Public Property UseEmbeddedNavigator As Boolean
        Public ReadOnly Property RepositoryItems As New XtraEditors.Repository.RepositoryItemCollection
        Public ReadOnly Property ViewCollection As New List(Of Views.Base.BaseView)

        Public ReadOnly Property FocusedView As Views.Base.BaseView
            Get
                ' Always the main view here; DevExpress gives the detail view that has focus when
                ' there is one, and no view in ViewCollection is ever shown.
                Return MainView
            End Get
        End Property

        Public Overloads Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        ''' <summary>Makes a grid column for each visible column of the main view.</summary>
        Public Overloads Sub EndInit() Implements ISupportInitialize.EndInit
            Dim view As Views.Base.BaseView = MainView
            If view Is Nothing Then Return
            Columns.Clear()
            ' Grid columns are made only here, from the columns visible at this moment, so a
            ' column whose Visible changes later does not appear or vanish, unlike DevExpress.
            For Each column As Columns.GridColumn In view.Columns.Where(Function(c) c.Visible)
                Dim gridColumn As DataGridViewColumn
                Dim checkEdit = TryCast(column.ColumnEdit, XtraEditors.Repository.RepositoryItemCheckEdit)
                If checkEdit IsNot Nothing Then
                    gridColumn = New DataGridViewCheckBoxColumn() With {.TrueValue = checkEdit.ValueChecked, .FalseValue = checkEdit.ValueUnchecked}
                ElseIf TypeOf column.ColumnEdit Is XtraEditors.Repository.RepositoryItemButtonEdit Then
                    gridColumn = New DataGridViewButtonColumn() With {.Tag = column.ColumnEdit}
                Else
                    gridColumn = New DataGridViewTextBoxColumn()
                End If
                gridColumn.Name = column.FieldName
                gridColumn.DataPropertyName = column.FieldName
                gridColumn.HeaderText = If(column.Caption, column.FieldName)
                gridColumn.Width = column.Width
                Columns.Add(gridColumn)
            Next
            Me.ReadOnly = Not view.OptionsBehavior.Editable
            AllowUserToDeleteRows = UseEmbeddedNavigator AndAlso view.OptionsBehavior.Editable AndAlso EmbeddedNavigator.Buttons.Remove.Visible
        End Sub

        ''' <summary>A button cell raises its repository item's ButtonClick for the focused row.</summary>
        Protected Overrides Sub OnCellContentClick(ByVal e As DataGridViewCellEventArgs)
            MyBase.OnCellContentClick(e)
            Dim buttonEdit = If(e.RowIndex >= 0 AndAlso e.ColumnIndex >= 0, TryCast(Columns(e.ColumnIndex).Tag, XtraEditors.Repository.RepositoryItemButtonEdit), Nothing)
            If buttonEdit Is Nothing Then Return
            CurrentCell = Rows(e.RowIndex).Cells(e.ColumnIndex)
            buttonEdit.PerformClick(Me)
        End Sub

        ''' <summary>Draws a check cell checked when its value is the column's ValueChecked.</summary>
        Protected Overrides Sub OnCellPainting(ByVal e As DataGridViewCellPaintingEventArgs)
            MyBase.OnCellPainting(e)
            Dim checkColumn = If(e.RowIndex >= 0 AndAlso e.ColumnIndex >= 0, TryCast(Columns(e.ColumnIndex), DataGridViewCheckBoxColumn), Nothing)
            If checkColumn Is Nothing OrElse e.Handled Then Return
            e.PaintBackground(e.ClipBounds, True)
            Dim bChecked As Boolean = String.Equals(Convert.ToString(e.Value), Convert.ToString(checkColumn.TrueValue), StringComparison.OrdinalIgnoreCase)
            ControlPaint.DrawCheckBox(e.Graphics, e.CellBounds.X + (e.CellBounds.Width - 13) \ 2, e.CellBounds.Y + (e.CellBounds.Height - 13) \ 2, 13, 13, If(bChecked, ButtonState.Checked, ButtonState.Normal))
            e.Handled = True
        End Sub

        ''' <summary>The embedded navigator: a bar of add, delete and move buttons under the rows.</summary>
        Protected Overrides Sub OnHandleCreated(ByVal e As EventArgs)
            MyBase.OnHandleCreated(e)
            Dim source = TryCast(DataSource, BindingSource)
            If Not UseEmbeddedNavigator OrElse source Is Nothing Then Return
            ' A standard BindingNavigator takes the navigator's place, so the Edit, EndEdit and
            ' CancelEdit buttons and the text and tooltip settings have no effect.
            Dim navigator As New BindingNavigator(source) With {.Dock = DockStyle.Bottom}
            Dim view As Views.Base.BaseView = MainView
            Dim bAppend As Boolean = EmbeddedNavigator.Buttons.Append.Visible AndAlso view.OptionsBehavior.Editable AndAlso view.OptionsBehavior.AllowAddRows <> Utils.DefaultBoolean.[False]
            navigator.AddNewItem.Visible = bAppend
            navigator.DeleteItem.Visible = EmbeddedNavigator.Buttons.Remove.Visible AndAlso Not [ReadOnly]
            If bAppend Then AddHandler navigator.AddNewItem.Click, Sub() RaiseInitNewRow()
            Controls.Add(navigator)
        End Sub

        ''' <summary>Focuses the row that the navigator appended, then lets the view fill it.</summary>
        Private Sub RaiseInitNewRow()
            Dim list = CType(BindingContext(DataSource, DataMember), CurrencyManager)
            list.Position = list.Count - 1
            Dim gridView = TryCast(MainView, Views.Grid.GridView)
            If gridView IsNot Nothing Then gridView.RaiseInitNewRow()
        End Sub
    End Class
End Namespace

Namespace DevExpress.XtraLayout.Utils
    Public Enum LayoutVisibility
        Always
        Never
        OnlyInCustomization
        OnlyInRuntime
    End Enum
End Namespace

Namespace DevExpress.XtraLayout
    Public Class BaseLayoutItem
        Inherits Component
        Implements ISupportInitialize
        Public Property Name As String
        Public Property Text As String
        Public Property CustomizationFormText As String
        Public Property Location As Point
        Public Property Size As Size
        Public Property TextVisible As Boolean = True
        Public Property Visibility As Utils.LayoutVisibility = Utils.LayoutVisibility.Always
        Public Property CaptionImage As Image
        Public ReadOnly Property OptionsToolTip As New DevExpress.Utils.OptionsToolTip
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
        Public ReadOnly Property IsShown As Boolean
            Get
                Return Visibility = Utils.LayoutVisibility.Always OrElse Visibility = Utils.LayoutVisibility.OnlyInRuntime
            End Get
        End Property
    End Class

    Public Class LayoutControlItem
        Inherits BaseLayoutItem
        Public Property Control As Control
        Public Property TextSize As Size
        Public Property TextToControlDistance As Integer = 5
    End Class

    Public Class LayoutControlGroup
        Inherits BaseLayoutItem
        Public ReadOnly Property Items As New List(Of BaseLayoutItem)
        Public Property GroupBordersVisible As Boolean = True
        Public Property ExpandButtonLocation As DevExpress.Utils.GroupElementLocation
        Public Property ExpandButtonVisible As Boolean
        Public Property ExpandOnDoubleClick As Boolean
        Public Property EnableIndentsWithoutBorders As DevExpress.Utils.DefaultBoolean
    End Class

    Public Class OptionsView
        ''' <summary>
        ''' IsReadOnly is only kept here; in DevExpress it makes every editor in the layout
        ''' read-only.
        ''' </summary>
        Public Property IsReadOnly As DevExpress.Utils.DefaultBoolean
    End Class

    ''' <summary>A panel that places each control at its layout item, with the item's caption.</summary>
    Public Class LayoutControl
        Inherits Panel
        Implements ISupportInitialize
        Public Property Root As LayoutControlGroup
        Public ReadOnly Property OptionsView As New OptionsView
        Private ReadOnly FCaptions As New List(Of Control)

        Public Sub New()
            AutoScroll = True
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            For Each caption As Control In FCaptions
                Controls.Remove(caption)
            Next
            FCaptions.Clear()
            ' Controls are placed once, at the Location and Size of each item, and not laid out
            ' again on resize, unlike DevExpress, which arranges and stretches its items itself.
            If Root IsNot Nothing Then PlaceGroup(Root, Point.Empty, True)
        End Sub

        Private Sub PlaceGroup(ByVal aGroup As LayoutControlGroup, ByVal aOrigin As Point, ByVal bShown As Boolean)
            Dim inner As Point = aOrigin
            If aGroup.GroupBordersVisible Then
                If bShown AndAlso aGroup.TextVisible Then AddCaption(aGroup.Text, New Rectangle(aOrigin.X + 4, aOrigin.Y + 4, aGroup.Size.Width, 16), True)
                inner = New Point(aOrigin.X + 10, aOrigin.Y + 24)
            End If
            For Each item As BaseLayoutItem In aGroup.Items
                Dim itemOrigin As New Point(inner.X + item.Location.X, inner.Y + item.Location.Y)
                Dim itemShown As Boolean = bShown AndAlso item.IsShown
                If TypeOf item Is LayoutControlGroup Then
                    PlaceGroup(CType(item, LayoutControlGroup), itemOrigin, itemShown)
                Else
                    PlaceItem(CType(item, LayoutControlItem), itemOrigin, itemShown)
                End If
            Next
        End Sub

        Private Sub PlaceItem(ByVal aItem As LayoutControlItem, ByVal aOrigin As Point, ByVal bShown As Boolean)
            If aItem.Control Is Nothing Then Return
            aItem.Control.Visible = bShown
            Dim textWidth As Integer = 0
            If aItem.TextVisible AndAlso Not String.IsNullOrEmpty(aItem.Text) Then
                textWidth = Math.Max(aItem.TextSize.Width, 100) + aItem.TextToControlDistance
                If bShown Then AddCaption(aItem.Text, New Rectangle(aOrigin.X + 2, aOrigin.Y + 4, textWidth - 2, 16), False)
            End If
            aItem.Control.Location = New Point(aOrigin.X + 2 + textWidth, aOrigin.Y + 2)
            aItem.Control.Size = New Size(Math.Max(aItem.Size.Width - textWidth - 4, 20), Math.Max(aItem.Size.Height - 4, 16))
        End Sub

        Private Sub AddCaption(ByVal strText As String, ByVal rcBounds As Rectangle, ByVal bBold As Boolean)
            Dim caption As New Label() With {.Text = strText, .Bounds = rcBounds, .AutoEllipsis = True}
            If bBold Then caption.Font = New Font(Font, FontStyle.Bold)
            FCaptions.Add(caption)
            Controls.Add(caption)
        End Sub
    End Class
End Namespace
