' Stand-in for DevExpress XtraBars, Ribbon and Docking, which no registry here serves.
' The ribbon is a tool strip: the items of its visible page groups show as buttons with their
' captions, and edit items as combo or text boxes.

Namespace DevExpress.XtraBars
    Public Enum BarItemVisibility
        Always
        Never
        OnlyInCustomizing
        OnlyInRuntime
    End Enum

    Public Class ItemClickEventArgs
        Inherits EventArgs
    End Class

    Public Delegate Sub ItemClickEventHandler(ByVal sender As Object, ByVal e As ItemClickEventArgs)

    ''' <summary>An item of a ribbon; each tool strip that shows it keeps a link in ToolItems.</summary>
    Public Class BarItem
        Inherits Component
        Private FCaption As String
        Private FEnabled As Boolean = True
        Private FVisibility As BarItemVisibility = BarItemVisibility.Always
        Friend ReadOnly ToolItems As New List(Of ToolStripItem)

        Public Property Id As Integer
        Public Property Name As String
        Public Property LargeGlyph As Image
        Public Event ItemClick As ItemClickEventHandler

        Public Property Caption As String
            Get
                Return FCaption
            End Get
            Set(ByVal value As String)
                FCaption = value
                UpdateToolItems()
            End Set
        End Property

        Public Property Enabled As Boolean
            Get
                Return FEnabled
            End Get
            Set(ByVal value As Boolean)
                FEnabled = value
                UpdateToolItems()
            End Set
        End Property

        Public Property Visibility As BarItemVisibility
            Get
                Return FVisibility
            End Get
            Set(ByVal value As BarItemVisibility)
                FVisibility = value
                UpdateToolItems()
            End Set
        End Property

        Public Sub PerformClick()
            If FEnabled Then RaiseEvent ItemClick(Me, New ItemClickEventArgs())
        End Sub

        Protected Overridable Sub UpdateToolItems()
            For Each toolItem As ToolStripItem In ToolItems
                If Not TypeOf toolItem Is ToolStripControlHost Then toolItem.Text = FCaption
                toolItem.Enabled = FEnabled
                toolItem.Visible = (FVisibility = BarItemVisibility.Always OrElse FVisibility = BarItemVisibility.OnlyInRuntime)
            Next
        End Sub

        Friend Overridable Function CreateToolItems() As ToolStripItem()
            Dim button As New ToolStripButton(FCaption, LargeGlyph, Sub() PerformClick())
            button.TextImageRelation = TextImageRelation.ImageAboveText
            Return New ToolStripItem() {button}
        End Function
    End Class

    Public Class BarButtonItem
        Inherits BarItem
    End Class

    Public Class RibbonGalleryBarItem
        Inherits BarItem
    End Class

    ''' <summary>An editor in a ribbon: a caption and a combo box or text box for its Edit.</summary>
    Public Class BarEditItem
        Inherits BarItem
        Private FEditValue As Object
        Private FSetting As Boolean
        Public Property Edit As XtraEditors.Repository.RepositoryItem
        Public Event EditValueChanged As EventHandler

        Public Property EditValue As Object
            Get
                Return FEditValue
            End Get
            Set(ByVal value As Object)
                FEditValue = value
                FSetting = True
                Try
                    For Each toolItem As ToolStripItem In ToolItems
                        If TypeOf toolItem Is ToolStripControlHost Then toolItem.Text = If(value Is Nothing, String.Empty, value.ToString())
                    Next
                Finally
                    FSetting = False
                End Try
                RaiseEvent EditValueChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Friend Overrides Function CreateToolItems() As ToolStripItem()
            Dim editor As ToolStripControlHost
            Dim comboEdit = TryCast(Edit, XtraEditors.Repository.RepositoryItemComboBox)
            If comboEdit IsNot Nothing Then
                Dim combo As New ToolStripComboBox()
                combo.Items.AddRange(comboEdit.Items.Where(Function(o) o IsNot Nothing).ToArray())
                AddHandler combo.SelectedIndexChanged, Sub() OnEditorChanged(combo.Text)
                editor = combo
            Else
                Dim text As New ToolStripTextBox()
                text.ReadOnly = Edit IsNot Nothing AndAlso Edit.ReadOnly
                AddHandler text.TextChanged, Sub() OnEditorChanged(text.Text)
                editor = text
            End If
            editor.Text = If(FEditValue Is Nothing, String.Empty, FEditValue.ToString())
            Return New ToolStripItem() {New ToolStripLabel(Caption), editor}
        End Function

        Private Sub OnEditorChanged(ByVal strValue As String)
            If Not FSetting Then EditValue = strValue
        End Sub
    End Class

    Public Class BarItemLinkCollection
        Inherits List(Of BarItem)
    End Class

    Public Class BarItemCollection
        Inherits List(Of BarItem)
    End Class
End Namespace

Namespace DevExpress.XtraBars.Docking
    ''' <summary>
    ''' Docking does nothing in this stub: Form and TopZIndexControls are only kept, and BeginInit
    ''' and EndInit are empty, unlike DevExpress, whose dock manager hosts dock panels on its form.
    ''' </summary>
    Public Class DockManager
        Inherits Component
        Implements ISupportInitialize
        Public Property Form As ContainerControl
        Public ReadOnly Property TopZIndexControls As New List(Of String)
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class
End Namespace

Namespace DevExpress.XtraBars.Ribbon
    Public Class RibbonPageGroup
        Inherits Component
        Public Property Name As String
        Public Property Text As String
        Public Property Visible As Boolean = True
        Public ReadOnly Property ItemLinks As New BarItemLinkCollection
    End Class

    Public Class RibbonPage
        Inherits Component
        Public Property Name As String
        Public Property Text As String
        Public Property Visible As Boolean = True
        Public ReadOnly Property Groups As New List(Of RibbonPageGroup)
    End Class

    ''' <summary>A tool strip that shows its linked items once its handle is made.</summary>
    Public MustInherit Class RibbonToolStrip
        Inherits ToolStrip
        Implements ISupportInitialize
        Private FBuilt As Boolean

        Protected Sub New()
            MyBase.New(New ToolStripItem() {})
        End Sub

        Protected MustOverride Sub BuildItems()

        Protected Sub AddBarItem(ByVal aItem As BarItem)
            For Each toolItem As ToolStripItem In aItem.CreateToolItems()
                aItem.ToolItems.Add(toolItem)
                Items.Add(toolItem)
            Next
            aItem.Enabled = aItem.Enabled
        End Sub

        Protected Overrides Sub OnHandleCreated(ByVal e As EventArgs)
            MyBase.OnHandleCreated(e)
            ' Items are built only once, when the handle is first made, so items or links added
            ' later never appear, unlike DevExpress, where the ribbon follows changes to its
            ' links.
            If Not FBuilt Then
                FBuilt = True
                BuildItems()
            End If
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class RibbonControl
        Inherits RibbonToolStrip
        Public Sub New()
            Dock = DockStyle.Top
            LayoutStyle = ToolStripLayoutStyle.Flow
        End Sub
        Public ReadOnly Property ExpandCollapseItem As New BarButtonItem
        Public Shadows ReadOnly Property Items As New BarItemCollection
        Public ReadOnly Property Pages As New List(Of RibbonPage)
        Public ReadOnly Property RepositoryItems As New XtraEditors.Repository.RepositoryItemCollection
        Public Property MaxItemId As Integer
        Public Property StatusBar As RibbonStatusBar

        ''' <summary>
        ''' Each visible page's visible groups go into one flat strip, each group as a bold label
        ''' after a separator, unlike the DevExpress ribbon, which shows one selected page at a time
        ''' under its page tabs.
        ''' </summary>
        Protected Overrides Sub BuildItems()
            For Each page As RibbonPage In Pages.Where(Function(p) p.Visible)
                For Each group As RibbonPageGroup In page.Groups.Where(Function(g) g.Visible)
                    If MyBase.Items.Count > 0 Then MyBase.Items.Add(New ToolStripSeparator())
                    MyBase.Items.Add(New ToolStripLabel(group.Text) With {.Font = New Font(Font, FontStyle.Bold)})
                    For Each item As BarItem In group.ItemLinks
                        AddBarItem(item)
                    Next
                Next
            Next
        End Sub
    End Class

    Public Class RibbonStatusBar
        Inherits RibbonToolStrip
        Public Sub New()
            Dock = DockStyle.Bottom
        End Sub
        Public ReadOnly Property ItemLinks As New BarItemLinkCollection
        Public Property Ribbon As RibbonControl

        Protected Overrides Sub BuildItems()
            For Each item As BarItem In ItemLinks
                AddBarItem(item)
            Next
        End Sub
    End Class
End Namespace
