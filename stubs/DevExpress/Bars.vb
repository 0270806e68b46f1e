Imports System.ComponentModel
' Stand-in for DevExpress WinForms (see README): the ribbon, its bar items and the status bar,
' drawn with plain Windows Forms controls. Every link of an item is a control that shows the
' item's caption and state.

Namespace XtraBars

    Public Class ItemClickEventArgs
        Inherits EventArgs

        Public Sub New(item As BarItem)
            Me.Item = item
        End Sub

        Public ReadOnly Property Item As BarItem
    End Class

    Public Delegate Sub ItemClickEventHandler(sender As Object, e As ItemClickEventArgs)

    Public Class BarItemImageOptions
        Public Property SvgImage As Utils.Svg.SvgImage
        Public Property LargeImage As Image
    End Class

    Public MustInherit Class BarItem
        Inherits Component

        Private Shared ReadOnly LinkToolTip As New ToolTip
        Private ReadOnly _links As New List(Of Control)
        Private _caption As String = String.Empty
        Private _enabled As Boolean = True

        Public Property Id As Integer
        Public Property Name As String
        Public Property SuperTip As Utils.SuperToolTip
        Public ReadOnly Property ImageOptions As New BarItemImageOptions

        Public Property Caption As String
            Get
                Return _caption
            End Get
            Set(value As String)
                _caption = value
                ForEachLink(Sub(link) link.Text = value)
            End Set
        End Property

        Public Property Enabled As Boolean
            Get
                Return _enabled
            End Get
            Set(value As Boolean)
                _enabled = value
                ForEachLink(Sub(link) link.Enabled = value)
            End Set
        End Property

        ''' <summary>
        ''' What a click on one of the item's links does.
        ''' </summary>
        Public MustOverride Sub PerformClick()

        Protected MustOverride Function CreateLinkControl() As Control

        Friend Function CreateLink() As Control
            Dim link As Control = CreateLinkControl()
            link.Text = _caption
            link.Enabled = _enabled
            ' The tooltip is set only when a link is created, so a SuperTip assigned after the
            ' item is linked never shows in this stub, unlike DevExpress, which shows the current
            ' SuperTip.
            If SuperTip IsNot Nothing Then LinkToolTip.SetToolTip(link, SuperTip.Text)
            _links.Add(link)
            Return link
        End Function

        Protected Sub ForEachLink(action As Action(Of Control))
            For Each link As Control In _links
                If link.InvokeRequired Then
                    link.Invoke(action, link)
                Else
                    action(link)
                End If
            Next
        End Sub
    End Class

    Public Class BarButtonItem
        Inherits BarItem

        Public Event ItemClick As ItemClickEventHandler

        Public Overrides Sub PerformClick()
            If Enabled Then RaiseEvent ItemClick(Me, New ItemClickEventArgs(Me))
        End Sub

        Protected Overrides Function CreateLinkControl() As Control
            Dim button As New Button With {.AutoSize = True, .Image = ImageOptions.LargeImage,
                                           .TextImageRelation = TextImageRelation.ImageAboveText}
            AddHandler button.Click, Sub() PerformClick()
            Return button
        End Function
    End Class

    ''' <summary>
    ''' A toggle: a click flips Checked, and every change of Checked raises CheckedChanged.
    ''' </summary>
    Public Class BarCheckItem
        Inherits BarItem

        Private _checked As Boolean
        Public Event CheckedChanged As ItemClickEventHandler

        Public Property Checked As Boolean
            Get
                Return _checked
            End Get
            Set(value As Boolean)
                If value = _checked Then Return
                _checked = value
                ForEachLink(Sub(link) DirectCast(link, CheckBox).Checked = value)
                RaiseEvent CheckedChanged(Me, New ItemClickEventArgs(Me))
            End Set
        End Property

        Public Overrides Sub PerformClick()
            If Enabled Then Checked = Not Checked
        End Sub

        Protected Overrides Function CreateLinkControl() As Control
            Dim box As New CheckBox With {.AutoSize = True, .AutoCheck = False, .Checked = _checked}
            AddHandler box.Click, Sub() PerformClick()
            Return box
        End Function
    End Class

    Public Class BarStaticItem
        Inherits BarItem

        ''' <summary>
        ''' A click on a static item does nothing in this stub, and it has no ItemClick event; in
        ''' DevExpress every BarItem, static items included, has ItemClick and raises it on
        ''' PerformClick.
        ''' </summary>
        Public Overrides Sub PerformClick()
        End Sub

        Protected Overrides Function CreateLinkControl() As Control
            Return New Label With {.AutoSize = True, .TextAlign = ContentAlignment.MiddleLeft}
        End Function
    End Class

    ''' <summary>
    ''' The links shown in one container control: each Add puts a new link of the item into it.
    ''' </summary>
    Public Class BarItemLinkCollection
        Private ReadOnly _container As Control

        Friend Sub New(container As Control)
            _container = container
        End Sub

        Public Sub Add(item As BarItem)
            _container.Controls.Add(item.CreateLink())
        End Sub
    End Class

End Namespace

Namespace XtraBars.Ribbon

    ''' <summary>
    ''' The ribbon: a tab a page; each page shows its groups side by side.
    ''' </summary>
    Public Class RibbonControl
        Inherits UserControl
        Implements ISupportInitialize

        Private ReadOnly _tabs As New TabControl With {.Dock = DockStyle.Fill}

        Public Sub New()
            Dock = DockStyle.Top
            Controls.Add(_tabs)
            Pages = New RibbonPageCollection(_tabs)
        End Sub

        ''' <summary>
        ''' A plain button item here, not the ribbon's own expand and collapse item as in
        ''' DevExpress.
        ''' </summary>
        Public ReadOnly Property ExpandCollapseItem As BarItem = New BarButtonItem
        ''' <summary>
        ''' A bare list: adding to it creates no links and assigns no Id, unlike the DevExpress item
        ''' collection.
        ''' </summary>
        Public ReadOnly Property Items As New List(Of BarItem)
        Public ReadOnly Property Pages As RibbonPageCollection
        Public Property MaxItemId As Integer
        Public Property StatusBar As RibbonStatusBar

        ''' <summary>
        ''' BeginInit and EndInit do nothing in this stub, whereas DevExpress defers the ribbon's
        ''' initialization until EndInit.
        ''' </summary>
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class RibbonPageCollection
        Private ReadOnly _tabs As TabControl

        Friend Sub New(tabs As TabControl)
            _tabs = tabs
        End Sub

        Public Sub AddRange(pages As RibbonPage())
            For Each page As RibbonPage In pages
                _tabs.TabPages.Add(page.Tab)
            Next
        End Sub
    End Class

    Public Class RibbonPage
        Inherits Component

        Friend ReadOnly Tab As New TabPage
        Private ReadOnly _panel As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .WrapContents = False}

        Public Sub New()
            Tab.Controls.Add(_panel)
            Groups = New RibbonPageGroupCollection(_panel)
        End Sub

        Public Property Name As String
        Public ReadOnly Property Groups As RibbonPageGroupCollection

        Public Property Text As String
            Get
                Return Tab.Text
            End Get
            Set(value As String)
                Tab.Text = value
            End Set
        End Property
    End Class

    Public Class RibbonPageGroupCollection
        Private ReadOnly _panel As FlowLayoutPanel

        Friend Sub New(panel As FlowLayoutPanel)
            _panel = panel
        End Sub

        Public Sub AddRange(groups As RibbonPageGroup())
            For Each group As RibbonPageGroup In groups
                _panel.Controls.Add(group.Box)
            Next
        End Sub
    End Class

    Public Class RibbonPageGroup
        Inherits Component

        Friend ReadOnly Box As New GroupBox With {.AutoSize = True, .AutoSizeMode = AutoSizeMode.GrowAndShrink}
        Private ReadOnly _panel As New FlowLayoutPanel With {.Location = New Point(3, 16), .AutoSize = True, .WrapContents = False}

        Public Sub New()
            Box.Controls.Add(_panel)
            ItemLinks = New BarItemLinkCollection(_panel)
        End Sub

        Public Property Name As String
        Public ReadOnly Property ItemLinks As BarItemLinkCollection

        Public Property Text As String
            Get
                Return Box.Text
            End Get
            Set(value As String)
                Box.Text = value
            End Set
        End Property
    End Class

    Public Class RibbonStatusBar
        Inherits FlowLayoutPanel

        Public Sub New()
            Dock = DockStyle.Bottom
            ItemLinks = New BarItemLinkCollection(Me)
        End Sub

        Public ReadOnly Property ItemLinks As BarItemLinkCollection
        Public Property Ribbon As RibbonControl
    End Class

End Namespace
