' Stand-in for DevExpress WinForms (XtraEditors, XtraBars and Ribbon, XtraGrid, XtraLayout,
' XtraTabbedMdi, Utils, LookAndFeel, Skins, UserSkins), which no registry here serves.
' Only the types and members that SmartIBank uses; each control is a thin subclass or wrapper of
' the closest Windows Forms control. Skins and look-and-feel only keep what they are given.

Namespace DevExpress.Utils
    Public Enum DefaultBoolean
        [True]
        [False]
        [Default]
    End Enum

    Public Enum ToolTipIconType
        None
        Information
    End Enum

    Public Enum ToolTipIconSize
        Large
        Small
    End Enum

    Public Enum GroupElementLocation
        [Default]
        BeforeText
        AfterText
    End Enum

    ''' <summary>
    ''' In this stub the controller only keeps its settings: SetAllowHtmlText and SetToolTipIconType
    ''' do nothing, unlike DevExpress, which applies them to the tooltips of the given control.
    ''' </summary>
    Public Class ToolTipController
        Inherits Component
        Public Property Rounded As Boolean
        Public Property IconSize As ToolTipIconSize
        Public Sub SetAllowHtmlText(ByVal aControl As Control, ByVal aValue As DefaultBoolean)
        End Sub
        Public Sub SetToolTipIconType(ByVal aControl As Control, ByVal aValue As ToolTipIconType)
        End Sub
    End Class

    Public Class DefaultToolTipController
        Inherits Component
        Public ReadOnly Property DefaultController As New ToolTipController
        Public Sub SetAllowHtmlText(ByVal aControl As Control, ByVal aValue As DefaultBoolean)
        End Sub
    End Class

    Public Class OptionsToolTip
        Public Property ToolTipIconType As ToolTipIconType
    End Class

    Public Class AppearanceOptions
        Public Property UseFont As Boolean
    End Class

    Public Class AppearanceObject
        Private FOwner As Control
        Public Sub New(ByVal aOwner As Control)
            FOwner = aOwner
        End Sub
        Public ReadOnly Property Options As New AppearanceOptions
        Public Property Font As Font
            Get
                Return FOwner.Font
            End Get
            Set(ByVal value As Font)
                If value IsNot Nothing Then FOwner.Font = value
            End Set
        End Property
    End Class
End Namespace

Namespace DevExpress.LookAndFeel
    Public Class UserLookAndFeel
        ''' <summary>
        ''' Setting SkinName here only stores the name and nothing is redrawn, unlike DevExpress,
        ''' where the default look and feel's skin restyles the application's forms and controls.
        ''' </summary>
        Public Property SkinName As String
    End Class

    Public Class DefaultLookAndFeel
        Inherits Component
        Private Shared ReadOnly FDefault As New UserLookAndFeel
        Public ReadOnly Property LookAndFeel As UserLookAndFeel
            Get
                Return FDefault
            End Get
        End Property
    End Class

    Public NotInheritable Class LookAndFeelHelper
        Public Shared Sub ForceDefaultLookAndFeelChanged()
        End Sub
    End Class
End Namespace

Namespace DevExpress.Skins
    Public NotInheritable Class SkinManager
        ''' <summary>Forms keep the Windows Forms look; there are no skins to draw.</summary>
        Public Shared Sub EnableFormSkins()
        End Sub
    End Class
End Namespace

Namespace DevExpress.UserSkins
    Public NotInheritable Class BonusSkins
        ''' <summary>Skins are only names kept by the look-and-feel; there is nothing to register.</summary>
        Public Shared Sub Register()
        End Sub
    End Class
End Namespace

Namespace DevExpress.XtraEditors.Mask
    Public Enum MaskType
        None
        Numeric
        DateTime
    End Enum

    Public Class MaskProperties
        ''' <summary>
        ''' MaskType is only kept, so editors accept any text, unlike DevExpress, where a numeric or
        ''' date-time mask limits input.
        ''' </summary>
        Public Property MaskType As MaskType
    End Class
End Namespace

Namespace DevExpress.XtraEditors.Controls
    Public Enum ButtonPredefines
        Combo
    End Enum

    Public Class EditorButton
        Public Sub New()
        End Sub
        ''' <summary>
        ''' The kind is ignored and no button is drawn on any editor, unlike DevExpress, where an
        ''' editor button shows in the edit box.
        ''' </summary>
        Public Sub New(ByVal aKind As ButtonPredefines)
        End Sub
    End Class

    Public Class EditorButtonCollection
        Inherits List(Of EditorButton)
    End Class

    Public Class ButtonPressedEventArgs
        Inherits EventArgs
    End Class

    Public Delegate Sub ButtonPressedEventHandler(ByVal sender As Object, ByVal e As ButtonPressedEventArgs)
End Namespace

Namespace DevExpress.XtraEditors.Repository
    ''' <summary>The settings of an editor; a grid column or ribbon item shares one with its cells.</summary>
    Public Class RepositoryItem
        Inherits Component
        Implements ISupportInitialize
        Public Property Name As String
        ''' <summary>
        ''' Appearance belongs to a private control, so fonts set here reach no editor, unlike
        ''' DevExpress, where a repository item's appearance styles the editors that use it.
        ''' </summary>
        Public ReadOnly Property Appearance As New Utils.AppearanceObject(New Control)
        Public Event PropertiesChanged As EventHandler
        Private FReadOnly As Boolean
        Public Property [ReadOnly] As Boolean
            Get
                Return FReadOnly
            End Get
            Set(ByVal value As Boolean)
                FReadOnly = value
                RaiseEvent PropertiesChanged(Me, EventArgs.Empty)
            End Set
        End Property
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class RepositoryItemTextEdit
        Inherits RepositoryItem
        Public ReadOnly Property Mask As New Mask.MaskProperties
    End Class

    Public Class RepositoryItemButtonEdit
        Inherits RepositoryItemTextEdit
        Public ReadOnly Property Buttons As New Controls.EditorButtonCollection
        Public Event ButtonClick As Controls.ButtonPressedEventHandler
        Public Sub PerformClick(ByVal sender As Object)
            RaiseEvent ButtonClick(sender, New Controls.ButtonPressedEventArgs())
        End Sub
    End Class

    Public Class RepositoryItemComboBox
        Inherits RepositoryItemButtonEdit
        Public ReadOnly Property Items As New List(Of Object)
    End Class

    Public Class RepositoryItemSpinEdit
        Inherits RepositoryItemButtonEdit
        ''' <summary>
        ''' MinValue and MaxValue are only kept; values are not clamped, and the spin edit has no
        ''' spin buttons.
        ''' </summary>
        Public Property MinValue As Decimal
        Public Property MaxValue As Decimal
    End Class

    Public Class RepositoryItemDateEdit
        Inherits RepositoryItemButtonEdit
        Public ReadOnly Property CalendarTimeProperties As New RepositoryItemButtonEdit
    End Class

    Public Class RepositoryItemMemoExEdit
        Inherits RepositoryItemButtonEdit
    End Class

    Public Class RepositoryItemHyperLinkEdit
        Inherits RepositoryItemButtonEdit
    End Class

    Public Class RepositoryItemCheckEdit
        Inherits RepositoryItem
        Public Property Caption As String
        Public Property ValueChecked As Object = True
        Public Property ValueUnchecked As Object = False
        Public Property DisplayValueChecked As String
        Public Property DisplayValueUnchecked As String
    End Class

    Public Class RepositoryItemCollection
        Inherits List(Of RepositoryItem)
    End Class
End Namespace

Namespace DevExpress.XtraEditors
    Public Enum NavigatorButtonsTextLocation
        None
        Center
    End Enum

    Public Class XtraForm
        Inherits Form
    End Class

    Public Class StyleController
        Inherits Component
        Implements ISupportInitialize
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>A text box whose EditValue can be bound and raises EditValueChanged.</summary>
    Public Class TextEdit
        Inherits TextBox
        Private FEditValue As Object
        Private FSetting As Boolean
        Private FProperties As Repository.RepositoryItemTextEdit

        Public Sub New()
            FProperties = CreateProperties()
            AddHandler FProperties.PropertiesChanged, Sub() MyBase.ReadOnly = FProperties.ReadOnly
        End Sub

        Protected Overridable Function CreateProperties() As Repository.RepositoryItemTextEdit
            Return New Repository.RepositoryItemTextEdit
        End Function

        Public ReadOnly Property Properties As Repository.RepositoryItemTextEdit
            Get
                Return FProperties
            End Get
        End Property

        Public Property StyleController As Object
        Public Property ToolTipController As Utils.ToolTipController
        Public Event EditValueChanged As EventHandler

        Public Property EditValue As Object
            Get
                Return FEditValue
            End Get
            Set(ByVal value As Object)
                FEditValue = value
                FSetting = True
                Try
                    Text = FormatEditValue(value)
                Finally
                    FSetting = False
                End Try
                RaiseEvent EditValueChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Protected Overridable Function FormatEditValue(ByVal value As Object) As String
            If value Is Nothing OrElse IsDBNull(value) Then Return String.Empty
            Return value.ToString()
        End Function

        Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
            MyBase.OnTextChanged(e)
            If Not FSetting Then
                FEditValue = Text
                RaiseEvent EditValueChanged(Me, e)
            End If
        End Sub
    End Class

    ''' <summary>A text edit whose Properties are of the given kind.</summary>
    Public Class TextEdit(Of TProperties As {Repository.RepositoryItemTextEdit, New})
        Inherits TextEdit
        Protected Overrides Function CreateProperties() As Repository.RepositoryItemTextEdit
            Return New TProperties
        End Function
        Public Shadows ReadOnly Property Properties As TProperties
            Get
                Return CType(MyBase.Properties, TProperties)
            End Get
        End Property
    End Class

    Public Class SpinEdit
        Inherits TextEdit(Of Repository.RepositoryItemSpinEdit)
    End Class

    Public Class DateEdit
        Inherits TextEdit(Of Repository.RepositoryItemDateEdit)
        Protected Overrides Function FormatEditValue(ByVal value As Object) As String
            If TypeOf value Is Date Then Return CDate(value).ToShortDateString()
            Return MyBase.FormatEditValue(value)
        End Function
        Public Property DateTime As Date
            Get
                If TypeOf EditValue Is Date Then Return CDate(EditValue)
                ' Text typed by the user makes EditValue a string rather than a Date, so Text is
                ' parsed here; the DevExpress date edit also has a calendar drop-down, which this
                ' one lacks.
                Dim dtValue As Date
                If Date.TryParse(Text, dtValue) Then Return dtValue
                Return Date.MinValue
            End Get
            Set(ByVal value As Date)
                EditValue = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' A single-line text box here, without the popup memo window that DevExpress shows.
    ''' </summary>
    Public Class MemoExEdit
        Inherits TextEdit(Of Repository.RepositoryItemMemoExEdit)
    End Class

    Public Class HyperLinkEdit
        Inherits TextEdit(Of Repository.RepositoryItemHyperLinkEdit)
    End Class

    ''' <summary>A check box whose EditValue is the ValueChecked or ValueUnchecked of its Properties.</summary>
    Public Class CheckEdit
        Inherits CheckBox
        Public ReadOnly Property Properties As New Repository.RepositoryItemCheckEdit
        Public Property StyleController As Object
        Public Property ToolTipController As Utils.ToolTipController
        Public Event EditValueChanged As EventHandler

        Public Sub New()
            AddHandler Properties.PropertiesChanged, Sub() AutoCheck = Not Properties.ReadOnly
        End Sub

        Public Property EditValue As Object
            Get
                Return If(Checked, Properties.ValueChecked, Properties.ValueUnchecked)
            End Get
            Set(ByVal value As Object)
                Checked = value IsNot Nothing AndAlso Not IsDBNull(value) AndAlso String.Equals(value.ToString(), Convert.ToString(Properties.ValueChecked), StringComparison.OrdinalIgnoreCase)
            End Set
        End Property

        Protected Overrides Sub OnCreateControl()
            If Not String.IsNullOrEmpty(Properties.Caption) Then Text = Properties.Caption
            MyBase.OnCreateControl()
        End Sub

        Protected Overrides Sub OnCheckedChanged(ByVal e As EventArgs)
            MyBase.OnCheckedChanged(e)
            RaiseEvent EditValueChanged(Me, e)
        End Sub
    End Class

    Public Class LabelControl
        Inherits Label
        Public Sub New()
            Appearance = New Utils.AppearanceObject(Me)
            AutoSize = True
        End Sub
        Public ReadOnly Property Appearance As Utils.AppearanceObject
        Public Property StyleController As Object
    End Class

    Public Class SimpleButton
        Inherits Button
        Public Property StyleController As Object
    End Class

    Public Class ListBoxControl
        Inherits ListBox
        Implements ISupportInitialize
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class
End Namespace

Namespace DevExpress.XtraTabbedMdi
    ''' <summary>Shows the MDI children of its parent again once the parent is shown.</summary>
    Public Class XtraTabbedMdiManager
        Inherits Component
        Implements ISupportInitialize
        ''' <summary>
        ''' Children stay ordinary MDI windows in this stub, unlike DevExpress, which shows each one
        ''' as a tab; hiding and showing each child again is all this manager does.
        ''' </summary>
        Private FMdiParent As Form

        Public Property MdiParent As Form
            Get
                Return FMdiParent
            End Get
            Set(ByVal value As Form)
                If FMdiParent IsNot Nothing Then RemoveHandler FMdiParent.VisibleChanged, AddressOf OnParentVisibleChanged
                FMdiParent = value
                If FMdiParent Is Nothing Then Return
                AddHandler FMdiParent.VisibleChanged, AddressOf OnParentVisibleChanged
                If FMdiParent.IsHandleCreated Then FMdiParent.BeginInvoke(New MethodInvoker(AddressOf ShowChildren))
            End Set
        End Property

        Private Sub OnParentVisibleChanged(ByVal sender As Object, ByVal e As EventArgs)
            If FMdiParent.Visible AndAlso Not FMdiParent.Disposing AndAlso Not FMdiParent.IsDisposed Then FMdiParent.BeginInvoke(New MethodInvoker(AddressOf ShowChildren))
        End Sub

        Private Sub ShowChildren()
            If FMdiParent.IsDisposed Then Return
            For Each child As Form In FMdiParent.MdiChildren
                child.Hide()
                child.Show()
            Next
        End Sub
        Public Property ToolTipController As Utils.ToolTipController
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class
End Namespace
