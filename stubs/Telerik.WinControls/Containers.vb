' Stand-in for Telerik WinControls (not to be had here): form, button, separator, panels, split
' container, status strip, page view, tree view, menus and desktop alert, built on
' System.Windows.Forms.
Imports System.ComponentModel
Imports Telerik.WinControls
Imports Telerik.WinControls.Primitives
Imports Telerik.WinControls.UI.Docking

Namespace Telerik.WinControls.UI

    ''' <summary>A named collection: items can be read by index or by Name.</summary>
    Public Class RadNamedCollection(Of T)
        Inherits System.Collections.ObjectModel.Collection(Of T)

        Private ReadOnly _nameOf As Func(Of T, String)

        Public Sub New(nameSelector As Func(Of T, String))
            _nameOf = nameSelector
        End Sub

        Default Public Overloads ReadOnly Property Item(name As String) As T
            Get
                For Each entry In Me
                    If _nameOf(entry) = name Then Return entry
                Next
                Return Nothing
            End Get
        End Property

        Public Sub AddRange(items As IEnumerable(Of T))
            For Each entry In items
                Add(entry)
            Next
        End Sub

        Public Event ItemInserted As Action(Of T)
        Public Event ItemRemoved As Action(Of T)

        Protected Overrides Sub InsertItem(index As Integer, entry As T)
            MyBase.InsertItem(index, entry)
            RaiseEvent ItemInserted(entry)
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            Dim entry = Me(index)
            MyBase.RemoveItem(index)
            RaiseEvent ItemRemoved(entry)
        End Sub
    End Class

    Public Class RadItemCollection
        Inherits RadNamedCollection(Of RadItem)

        Public Sub New()
            MyBase.New(Function(i) i.Name)
        End Sub
    End Class

    Public Class FormTitleBarElement
        Inherits RadElement

        Public Sub New(form As Form)
            CloseButton = New TitleBarButtonElement(form)
        End Sub

        Public ReadOnly Property CloseButton As TitleBarButtonElement
    End Class

    Public Class TitleBarButtonElement
        Inherits RadElement

        Private ReadOnly _form As Form

        Public Sub New(form As Form)
            _form = form
        End Sub

        ' A hidden close button removes the window's control box.
        Protected Overrides Sub OnVisibilityChanged()
            ' Telerik hides only the close button, but setting ControlBox to False here also
            ' removes the minimize and maximize buttons.
            _form.ControlBox = (Visibility = ElementVisibility.Visible)
        End Sub
    End Class

    Public Class RadFormElement
        Inherits RadElement

        Public Sub New(form As Form)
            TitleBar = New FormTitleBarElement(form)
            AddChild(TitleBar)
        End Sub

        Public ReadOnly Property TitleBar As FormTitleBarElement
    End Class

    Public Class RadForm
        Inherits Form

        Public Sub New()
            FormElement = New RadFormElement(Me)
        End Sub

        Public ReadOnly Property FormElement As RadFormElement
        ''' <summary>
        ''' ThemeName is only stored, and unlike Telerik no theme is applied to the form.
        ''' </summary>
        Public Property ThemeName As String

        ' A modal form closes once the handler that gave it its result has returned, as on Windows (Mono closes it
        ' at once, before the rest of that handler has run: an editor's PostSave came after its ScreenClosed).
        Public Shadows Property DialogResult As DialogResult
            Get
                Return MyBase.DialogResult
            End Get
            Set(value As DialogResult)
                If Modal AndAlso value <> DialogResult.None AndAlso IsHandleCreated Then
                    BeginInvoke(New Action(Of DialogResult)(AddressOf SetDialogResult), value)
                Else
                    SetDialogResult(value)
                End If
            End Set
        End Property

        Private Sub SetDialogResult(value As DialogResult)
            MyBase.DialogResult = value
        End Sub
    End Class

    Public Class RadButton
        Inherits RadControl
        Implements IButtonControl

        Private ReadOnly _button As New Button With {.Dock = DockStyle.Fill, .UseVisualStyleBackColor = True}

        ' A button given no size (a selector's ">>", docked at the top of its cell) is a usual button's height, not 0.
        Protected Overrides ReadOnly Property DefaultSize As Size
            Get
                Return New Size(110, 24)
            End Get
        End Property

        Public Sub New()
            Controls.Add(_button)
            ButtonElement = New RadButtonElement With {.HostControl = _button}
            RootElement.AddChild(ButtonElement)
            AddHandler _button.Click, Sub(s, e) OnClick(e)
            AddHandler _button.KeyDown, Sub(s, e) OnKeyDown(e)
            AddHandler _button.PreviewKeyDown, Sub(s, e) OnPreviewKeyDown(e)
            AddHandler _button.GotFocus, Sub(s, e) OnGotFocus(e)
            AddHandler _button.LostFocus, Sub(s, e) OnLostFocus(e)
            AddHandler _button.MouseEnter, Sub(s, e) OnMouseEnter(e)
            AddHandler _button.MouseLeave, Sub(s, e) OnMouseLeave(e)
        End Sub

        Public ReadOnly Property ButtonElement As RadButtonElement
        Public Property Image As Image
            Get
                Return _button.Image
            End Get
            Set(value As Image)
                _button.Image = value
            End Set
        End Property

        Public Property TextAlignment As ContentAlignment
            Get
                Return _button.TextAlign
            End Get
            Set(value As ContentAlignment)
                _button.TextAlign = value
            End Set
        End Property

        Public Overrides Property Text As String
            Get
                Return _button?.Text
            End Get
            Set(value As String)
                _button.Text = value
            End Set
        End Property

        Public Overrides Property BackColor As Color
            Get
                Return MyBase.BackColor
            End Get
            Set(value As Color)
                If value = Color.Transparent OrElse value = Color.Empty Then Exit Property
                _button.BackColor = value
                MyBase.BackColor = value
            End Set
        End Property

        Public Overrides Property ForeColor As Color
            Get
                Return MyBase.ForeColor
            End Get
            Set(value As Color)
                _button.ForeColor = value
                MyBase.ForeColor = value
            End Set
        End Property

        Public Sub PerformClick() Implements IButtonControl.PerformClick
            _button.PerformClick()
        End Sub

        ''' <summary>As a form's accept or cancel button, the inner button does the work.</summary>
        Public Property DialogResult As DialogResult Implements IButtonControl.DialogResult
            Get
                Return _button.DialogResult
            End Get
            Set(value As DialogResult)
                _button.DialogResult = value
            End Set
        End Property

        Public Sub NotifyDefault(value As Boolean) Implements IButtonControl.NotifyDefault
            _button.NotifyDefault(value)
        End Sub

        Protected Overrides Sub OnGotFocus(e As EventArgs)
            MyBase.OnGotFocus(e)
            If Not _button.Focused Then _button.Focus()
        End Sub
    End Class

    Public Class SeparatorElement
        Inherits RadElement
    End Class

    ''' <summary>A horizontal line across the control, in the separator's colour.</summary>
    Public Class RadSeparator
        Inherits RadControl

        Public Sub New()
            SeparatorElement = New SeparatorElement With {.ForeColor = SystemColors.ControlDark}
            RootElement.AddChild(SeparatorElement)
            SetStyle(ControlStyles.ResizeRedraw, True)
            Height = 4
        End Sub

        Public ReadOnly Property SeparatorElement As SeparatorElement

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Using pen As New Pen(If(SeparatorElement.ForeColor = Color.Empty, SystemColors.ControlDark, SeparatorElement.ForeColor))
                Dim y = ClientSize.Height \ 2
                e.Graphics.DrawLine(pen, Padding.Left, y, ClientSize.Width - Padding.Right, y)
            End Using
        End Sub
    End Class

    Public Class RadScrollablePanelElement
        Inherits RadElement

        Public ReadOnly Property Border As New BorderPrimitive
    End Class

    Public Class ScrollBarElement
        Inherits RadElement
    End Class

    Public Class VerticalScrollbar
        Public ReadOnly Property ScrollBarElement As New ScrollBarElement
        ''' <summary>
        ''' Width is only stored: the panel's real scroll bar keeps the system width whatever is set
        ''' here, unlike Telerik, where this sizes the bar.
        ''' </summary>
        Public Property Width As Integer = SystemInformation.VerticalScrollBarWidth
    End Class

    ''' <summary>A panel that scrolls its content.</summary>
    Public Class RadScrollablePanel
        Inherits System.Windows.Forms.Panel

        Public ReadOnly Property PanelElement As New RadScrollablePanelElement
        Public ReadOnly Property VerticalScrollbar As New VerticalScrollbar
        ''' <summary>
        ''' ThemeName is only stored and changes nothing in how the panel is drawn.
        ''' </summary>
        Public Property ThemeName As String
        Private _width As Integer

        ''' <summary>
        ''' Mono's X11 driver hides a window sized to width 0 until it is sized again; a late resize event
        ''' from before can give the control its old size back first, so growing again sizes nothing and the
        ''' window stays hidden (a filter panel opened collapsed, then expanded, drawn empty). When this panel
        ''' scrolls and grows from width 0, the windows left hidden so in the panel around it (a filter panel's
        ''' title, fields and buttons) are given their size again, which shows them. Such an event can also come
        ''' after the panel was collapsed again (the first screen of a newly started program opened collapsed): the
        ''' layout around the panel first gives the sizes it holds now, so a collapsed panel keeps no width and stays hidden.
        ''' </summary>
        Protected Overrides Sub OnSizeChanged(e As EventArgs)
            MyBase.OnSizeChanged(e)
            If AutoScroll AndAlso _width = 0 AndAlso Width > 0 AndAlso IsHandleCreated Then BeginInvoke(New Action(AddressOf ShowAgain))
            _width = Width
        End Sub

        Private Sub ShowAgain()
            Dim setWindowPos = GetType(Control).Assembly.GetType("System.Windows.Forms.XplatUI")?.GetMethod("SetWindowPos", Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public)
            Dim area = If(Parent?.Parent, Parent)
            area?.Parent?.PerformLayout()
            For Each control In {area}.Concat(Descendants(area)).Where(AddressOf IsLeftHidden).ToList()
                setWindowPos?.Invoke(Nothing, {control.Handle, control.Left, control.Top, control.Width, control.Height})
            Next
        End Sub

        ''' <summary>The control has a size, but Mono's window of it is still marked as sized to 0 (Hwnd.zero_sized).</summary>
        Private Shared Function IsLeftHidden(control As Control) As Boolean
            If control Is Nothing OrElse Not control.IsHandleCreated OrElse control.Width = 0 OrElse control.Height = 0 Then Return False
            Dim hwndType = GetType(Control).Assembly.GetType("System.Windows.Forms.Hwnd")
            Dim flags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public
            Dim hwnd = hwndType?.GetMethod("ObjectFromHandle", flags Or Reflection.BindingFlags.Static)?.Invoke(Nothing, {control.Handle})
            Dim zeroSized = hwndType?.GetField("zero_sized", flags Or Reflection.BindingFlags.Instance)
            Return hwnd IsNot Nothing AndAlso zeroSized IsNot Nothing AndAlso CBool(zeroSized.GetValue(hwnd))
        End Function

        Private Shared Iterator Function Descendants(control As Control) As IEnumerable(Of Control)
            For Each child As Control In control.Controls
                Yield child
                For Each grandChild In Descendants(child)
                    Yield grandChild
                Next
            Next
        End Function

        Protected Overrides Sub OnScroll(se As ScrollEventArgs)
            MyBase.OnScroll(se)
            SynchronizeScrollbars(AutoScrollPosition)
        End Sub

        ''' <summary>Brings the scroll position within the scrollable range.</summary>
        Protected Overridable Sub SynchronizeScrollbars(scrollPoint As Point)
            If Not AutoScroll Then Exit Sub
            Dim maxY = Math.Max(0, DisplayRectangle.Height - ClientSize.Height)
            Dim maxX = Math.Max(0, DisplayRectangle.Width - ClientSize.Width)
            Dim y = Math.Min(Math.Abs(scrollPoint.Y), maxY)
            Dim x = Math.Min(Math.Abs(scrollPoint.X), maxX)
            If AutoScrollPosition <> New Point(-x, -y) Then AutoScrollPosition = New Point(x, y)
        End Sub
    End Class

    Public Class SplitPanelSizeInfo
        Private ReadOnly _owner As SplitPanel
        Private _absoluteSize As Size
        Private _sizeMode As SplitPanelSizeMode = SplitPanelSizeMode.Auto

        Public Sub New(owner As SplitPanel)
            _owner = owner
        End Sub

        ''' <summary>
        ''' AutoSizeScale is only stored: RadSplitContainer.OnLayout splits the free width equally
        ''' among Auto panels, whereas Telerik weights them by this scale.
        ''' </summary>
        Public Property AutoSizeScale As SizeF

        Public Property AbsoluteSize As Size
            Get
                Return _absoluteSize
            End Get
            Set(value As Size)
                _absoluteSize = value
                _owner.Parent?.PerformLayout()
            End Set
        End Property

        Public Property SizeMode As SplitPanelSizeMode
            Get
                Return _sizeMode
            End Get
            Set(value As SplitPanelSizeMode)
                _sizeMode = value
                _owner.Parent?.PerformLayout()
            End Set
        End Property
    End Class

    Public Class SplitPanel
        Inherits RadControl

        Public Sub New()
            SizeInfo = New SplitPanelSizeInfo(Me)
        End Sub

        Public ReadOnly Property SizeInfo As SplitPanelSizeInfo
    End Class

    ''' <summary>
    ''' Lays its split panels side by side: Absolute panels take their absolute width, the others
    ''' share what is left.
    ''' </summary>
    Public Class RadSplitContainer
        Inherits RadControl

        Public Sub New()
            SplitPanels = New RadNamedCollection(Of SplitPanel)(Function(p) p.Name)
            AddHandler SplitPanels.ItemInserted, Sub(p)
                                                      If Not Controls.Contains(p) Then Controls.Add(p)
                                                      PerformLayout()
                                                  End Sub
            AddHandler SplitPanels.ItemRemoved, Sub(p) Controls.Remove(p)
        End Sub

        Public ReadOnly Property SplitPanels As RadNamedCollection(Of SplitPanel)
        ''' <summary>
        ''' No splitter is drawn and nothing can be dragged. SplitterWidth only leaves a gap between
        ''' panels, unlike Telerik, where the user can move the splitters to resize panels.
        ''' </summary>
        Public Property SplitterWidth As Integer = 4
        ''' <summary>
        ''' Orientation is only stored: OnLayout always lays panels side by side and uses only
        ''' AbsoluteSize.Width, whereas Telerik stacks them top to bottom when Orientation is
        ''' Horizontal.
        ''' </summary>
        Public Property Orientation As Orientation = Orientation.Vertical

        Protected Overrides Sub OnLayout(levent As LayoutEventArgs)
            ' Before the form shows, every panel reads as hidden; all are laid out then.
            Dim visiblePanels = SplitPanels.Where(Function(p) p.Visible OrElse Not Visible).ToList()
            If visiblePanels.Count = 0 Then Exit Sub
            Dim client = DisplayRectangle
            Dim fixedTotal = 0
            Dim fillCount = 0
            For Each p In visiblePanels
                If p.SizeInfo.SizeMode = SplitPanelSizeMode.Absolute Then fixedTotal += p.SizeInfo.AbsoluteSize.Width Else fillCount += 1
            Next
            Dim available = Math.Max(0, client.Width - fixedTotal - SplitterWidth * (visiblePanels.Count - 1))
            Dim x = client.Left
            For Each p In visiblePanels
                Dim width = If(p.SizeInfo.SizeMode = SplitPanelSizeMode.Absolute, p.SizeInfo.AbsoluteSize.Width, If(fillCount = 0, 0, available \ fillCount))
                p.Dock = DockStyle.None
                p.SetBounds(x, client.Top, width, client.Height)
                x += width + SplitterWidth
            Next
        End Sub
    End Class

    Public Class RadLabelElement
        Inherits RadItem

        Friend ReadOnly Label As New ToolStripStatusLabel With {.TextAlign = ContentAlignment.MiddleLeft}

        ''' <summary>
        ''' TextWrap is only stored, and the ToolStripStatusLabel never wraps its text.
        ''' </summary>
        Public Property TextWrap As Boolean
        Public Property TextAlignment As ContentAlignment
            Get
                Return Label.TextAlign
            End Get
            Set(value As ContentAlignment)
                Label.TextAlign = value
            End Set
        End Property

        Public Overrides Property Text As String
            Get
                Return Label.Text
            End Get
            Set(value As String)
                Label.Text = value
            End Set
        End Property
    End Class

    ''' <summary>A status strip docked at the bottom of its form, showing its label elements.</summary>
    Public Class RadStatusStrip
        Inherits RadControl

        Private ReadOnly _strip As New StatusStrip With {.Dock = DockStyle.Fill, .SizingGrip = False}

        Public Sub New()
            Dock = DockStyle.Bottom
            Height = 24
            Controls.Add(_strip)
            ' Only RadLabelElement items reach the strip, and other item kinds, which Telerik
            ' shows, stay in Items unseen. With no ItemRemoved handler, removing an item from
            ' Items leaves its label on the strip, unlike Telerik, which removes it.
            AddHandler Items.ItemInserted, Sub(item)
                                               Dim label = TryCast(item, RadLabelElement)
                                               If label IsNot Nothing Then _strip.Items.Add(label.Label)
                                           End Sub
        End Sub

        Public ReadOnly Property Items As New RadItemCollection

        Public Sub SetSpring(item As RadItem, spring As Boolean)
            Dim label = TryCast(item, RadLabelElement)
            If label IsNot Nothing Then label.Label.Spring = spring
        End Sub
    End Class

    Public Enum PageViewMode
        Strip
        Stack
        Outlook
        ExplorerBar
        Backstage
    End Enum

    Public Class RadPageViewContentAreaElement
        Inherits RadElement
    End Class

    Public Class RadPageViewElement
        Inherits RadElement

        Public ReadOnly Property ContentArea As New RadPageViewContentAreaElement
        Public Property BorderBoxStyle As BorderBoxStyle
    End Class

    Public Class RadPageViewPage
        Inherits System.Windows.Forms.Panel

        Public Property Title As String
        Public Property Description As String
        Public Property PageView As RadPageView

        Public Overrides Property Text As String
            Get
                Return MyBase.Text
            End Get
            Set(value As String)
                MyBase.Text = value
                PageView?.UpdateHeaders()
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Pages stacked one above the other: each page has a header button; the selected page fills
    ''' the space under the headers.
    ''' </summary>
    Public Class RadPageView
        Inherits RadControl

        Private ReadOnly _headers As New Dictionary(Of RadPageViewPage, Button)
        Private _selectedPage As RadPageViewPage

        Public Sub New()
            Pages = New RadNamedCollection(Of RadPageViewPage)(Function(p) p.Name)
        End Sub

        ''' <summary>
        ''' A page added only through Pages.Add gets no header and does not become a child control,
        ''' unlike Telerik, where Pages.Add is how pages join the view. Here a page joins only
        ''' through Controls.Add. A page put in Pages first and added to Controls later still gets
        ''' no header, since OnControlAdded skips pages that Pages already holds.
        ''' </summary>
        Public ReadOnly Property Pages As RadNamedCollection(Of RadPageViewPage)
        Public ReadOnly Property ViewElement As New RadPageViewElement
        ''' <summary>
        ''' ViewMode is only stored: OnLayout always stacks header buttons above and below the
        ''' selected page, while Telerik's Strip mode shows tabs and its other modes differ.
        ''' </summary>
        Public Property ViewMode As PageViewMode

        Public Property SelectedPage As RadPageViewPage
            Get
                Return _selectedPage
            End Get
            Set(value As RadPageViewPage)
                _selectedPage = value
                For Each page In Pages
                    page.Visible = (page Is value)
                Next
                PerformLayout()
            End Set
        End Property

        Protected Overrides Sub OnControlAdded(e As ControlEventArgs)
            MyBase.OnControlAdded(e)
            Dim page = TryCast(e.Control, RadPageViewPage)
            If page Is Nothing OrElse Pages.Contains(page) Then Exit Sub
            page.PageView = Me
            Pages.Add(page)
            Dim header As New Button With {.Text = page.Text, .UseMnemonic = False, .FlatStyle = FlatStyle.Flat, .TextAlign = ContentAlignment.MiddleLeft, .Height = 26, .TabStop = False}
            AddHandler header.Click, Sub(s, ev) SelectedPage = page
            _headers(page) = header
            Controls.Add(header)
            If _selectedPage Is Nothing Then SelectedPage = page Else page.Visible = False
        End Sub

        Friend Sub UpdateHeaders()
            For Each pair In _headers
                pair.Value.Text = pair.Key.Text
            Next
        End Sub

        Protected Overrides Sub OnLayout(levent As LayoutEventArgs)
            Dim client = DisplayRectangle
            Dim y = client.Top
            Dim pagesBelow = False
            Dim bottom = client.Bottom
            ' Headers up to the selected page sit at the top, the rest at the bottom.
            Dim index = Pages.IndexOf(_selectedPage)
            For i = Pages.Count - 1 To index + 1 Step -1
                Dim header = _headers(Pages(i))
                bottom -= header.Height
                header.SetBounds(client.Left, bottom, client.Width, header.Height)
            Next
            For i = 0 To index
                Dim header = _headers(Pages(i))
                header.SetBounds(client.Left, y, client.Width, header.Height)
                y += header.Height
            Next
            If _selectedPage IsNot Nothing Then _selectedPage.SetBounds(client.Left, y, client.Width, Math.Max(0, bottom - y))
        End Sub
    End Class

    Public Class RadTreeNodeCollection
        Inherits System.Collections.ObjectModel.Collection(Of RadTreeNode)

        Private ReadOnly _owner As Object

        Public Sub New(owner As Object)
            _owner = owner
        End Sub

        Default Public Overloads ReadOnly Property Item(name As String) As RadTreeNode
            Get
                For Each node In Me
                    If node.Name = name Then Return node
                Next
                Return Nothing
            End Get
        End Property

        Private ReadOnly Property NativeNodes As TreeNodeCollection
            Get
                If TypeOf _owner Is RadTreeNode Then Return DirectCast(_owner, RadTreeNode).NativeNode.Nodes
                Return DirectCast(_owner, RadTreeView).NativeTree.Nodes
            End Get
        End Property

        Protected Overrides Sub InsertItem(index As Integer, node As RadTreeNode)
            MyBase.InsertItem(index, node)
            NativeNodes.Insert(index, node.NativeNode)
            If node.Expanded Then node.NativeNode.Expand()
            If TypeOf _owner Is RadTreeNode AndAlso DirectCast(_owner, RadTreeNode).Expanded Then DirectCast(_owner, RadTreeNode).NativeNode.Expand()
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            NativeNodes.Remove(Me(index).NativeNode)
            MyBase.RemoveItem(index)
        End Sub
    End Class

    Public Class RadTreeNode
        Friend ReadOnly NativeNode As New TreeNode
        Private _expanded As Boolean

        Public Sub New()
            NativeNode.Tag = Me
            Nodes = New RadTreeNodeCollection(Me)
        End Sub

        Public ReadOnly Property Nodes As RadTreeNodeCollection
        Public Property Tag As Object

        Public Property Name As String
            Get
                Return NativeNode.Name
            End Get
            Set(value As String)
                NativeNode.Name = value
            End Set
        End Property

        Public Property Text As String
            Get
                Return NativeNode.Text
            End Get
            Set(value As String)
                NativeNode.Text = value
            End Set
        End Property

        Public Property Font As Font
            Get
                Return NativeNode.NodeFont
            End Get
            Set(value As Font)
                NativeNode.NodeFont = value
            End Set
        End Property

        Public Property ForeColor As Color
            Get
                Return NativeNode.ForeColor
            End Get
            Set(value As Color)
                NativeNode.ForeColor = value
            End Set
        End Property

        Public Property BackColor As Color
            Get
                Return NativeNode.BackColor
            End Get
            Set(value As Color)
                NativeNode.BackColor = value
            End Set
        End Property

        Public Property Expanded As Boolean
            Get
                Return _expanded
            End Get
            Set(value As Boolean)
                _expanded = value
                If value Then NativeNode.Expand() Else NativeNode.Collapse()
            End Set
        End Property

        Public ReadOnly Property Level As Integer
            Get
                Return NativeNode.Level
            End Get
        End Property

        Public Property Selected As Boolean
            Get
                Return NativeNode.IsSelected
            End Get
            Set(value As Boolean)
                If NativeNode.TreeView Is Nothing Then Exit Property
                If value Then
                    NativeNode.TreeView.SelectedNode = NativeNode
                ElseIf NativeNode.IsSelected Then
                    NativeNode.TreeView.SelectedNode = Nothing
                End If
            End Set
        End Property
    End Class

    Public Class RadTreeViewEventArgs
        Inherits EventArgs

        Public Sub New(node As RadTreeNode)
            Me.Node = node
        End Sub

        Public ReadOnly Property Node As RadTreeNode
    End Class

    Public Class RadTreeView
        Inherits RadControl

        Friend ReadOnly NativeTree As New TreeView With {.Dock = DockStyle.Fill, .BorderStyle = BorderStyle.None, .HideSelection = False, .FullRowSelect = True}

        Public Event SelectedNodeChanged As EventHandler(Of RadTreeViewEventArgs)

        Public Sub New()
            Nodes = New RadTreeNodeCollection(Me)
            Controls.Add(NativeTree)
            AddHandler NativeTree.AfterSelect, Sub(s, e) RaiseEvent SelectedNodeChanged(Me, New RadTreeViewEventArgs(TryCast(e.Node?.Tag, RadTreeNode)))
            ' Clicking the selected node again chooses it again.
            AddHandler NativeTree.NodeMouseClick, Sub(s, e)
                                                      If e.Node IsNot Nothing AndAlso e.Node Is NativeTree.SelectedNode Then
                                                          RaiseEvent SelectedNodeChanged(Me, New RadTreeViewEventArgs(TryCast(e.Node.Tag, RadTreeNode)))
                                                      End If
                                                  End Sub
        End Sub

        Public ReadOnly Property Nodes As RadTreeNodeCollection

        Public Property HotTracking As Boolean
            Get
                Return NativeTree.HotTracking
            End Get
            Set(value As Boolean)
                NativeTree.HotTracking = value
            End Set
        End Property

        Public Property ShowExpandCollapse As Boolean
            Get
                Return NativeTree.ShowPlusMinus
            End Get
            Set(value As Boolean)
                NativeTree.ShowPlusMinus = value
            End Set
        End Property

        Public Property ShowRootLines As Boolean
            Get
                Return NativeTree.ShowRootLines
            End Get
            Set(value As Boolean)
                ' Telerik keeps the lines between nodes in a separate ShowLines property, whereas
                ' here ShowRootLines also switches those lines on or off.
                NativeTree.ShowRootLines = value
                NativeTree.ShowLines = value
            End Set
        End Property

        Public Property TreeIndent As Integer
            Get
                Return NativeTree.Indent
            End Get
            Set(value As Integer)
                NativeTree.Indent = value
            End Set
        End Property

        Public Overrides Property BackColor As Color
            Get
                Return MyBase.BackColor
            End Get
            Set(value As Color)
                NativeTree.BackColor = value
                MyBase.BackColor = value
            End Set
        End Property

        Public Overrides Property ForeColor As Color
            Get
                Return MyBase.ForeColor
            End Get
            Set(value As Color)
                NativeTree.ForeColor = value
                MyBase.ForeColor = value
            End Set
        End Property
    End Class

    Public Class RadMenuItemBase
        Inherits RadItem

        Friend ReadOnly MenuItem As New ToolStripMenuItem

        Public Sub New()
            MenuItem.Tag = Me
            AddHandler MenuItem.Click, Sub(s, e) OnClick(e)
        End Sub

        Public Overrides Property Text As String
            Get
                Return MyBase.Text
            End Get
            Set(value As String)
                MyBase.Text = value
                ' Html markup in captions is shown as plain text. An '&' marks the shortcut letter after it;
                ' before a space it is shown as itself ("Assets & Stock Cages", "Asset Codes & Failu&res").
                MenuItem.Text = System.Text.RegularExpressions.Regex.Replace(If(value, ""), "<[^>]+>", "").Replace("& ", "&& ")
            End Set
        End Property

        Protected Overrides Sub OnVisibilityChanged()
            MenuItem.Visible = (Visibility = ElementVisibility.Visible)
        End Sub

        Protected Overrides Sub OnEnabledChanged()
            MenuItem.Enabled = Enabled
        End Sub
    End Class

    Public Class RadMenuSeparatorItem
        Inherits RadMenuItemBase
    End Class

    Public Class RadMenuItemLayout
        Inherits RadElement

        Public Sub New()
            AddChild(New TextPrimitive)
        End Sub
    End Class

    Public Class RadMenuItem
        Inherits RadMenuItemBase

        Public Sub New()
            Items = New RadItemCollection
            AddHandler Items.ItemInserted, Sub(item)
                                               Dim child = TryCast(item, RadMenuItemBase)
                                               If child IsNot Nothing Then MenuItem.DropDownItems.Add(child.MenuItem)
                                           End Sub
            AddHandler Items.ItemRemoved, Sub(item)
                                              Dim child = TryCast(item, RadMenuItemBase)
                                              If child IsNot Nothing Then MenuItem.DropDownItems.Remove(child.MenuItem)
                                          End Sub
        End Sub

        Protected Friend Overrides Sub OnShortcutAdded()
            ApplyShortcut()
        End Sub

        Public ReadOnly Property Items As RadItemCollection
        Public ReadOnly Property Layout As New RadMenuItemLayout

        Public ReadOnly Property HasChildren As Boolean
            Get
                Return Items.Count > 0
            End Get
        End Property

        Public ReadOnly Property IsPopupShown As Boolean
            Get
                Return MenuItem.DropDown.Visible
            End Get
        End Property

        Public Sub ShowChildItems()
            If HasChildren Then MenuItem.ShowDropDown()
        End Sub

        Public Sub HideChildItems()
            If HasChildren Then MenuItem.HideDropDown()
        End Sub

        ''' <summary>The first shortcut becomes the menu item's shortcut keys.</summary>
        Friend Sub ApplyShortcut()
            If Shortcuts.Count = 0 Then Exit Sub
            Dim shortcut = Shortcuts(0)
            If shortcut.KeyMappings Is Nothing OrElse shortcut.KeyMappings.Length = 0 Then Exit Sub
            Try
                ' Only the first key of KeyMappings is combined with the modifiers. A shortcut of
                ' several keys pressed in sequence, which Telerik supports, is reduced to its
                ' first key.
                MenuItem.ShortcutKeys = shortcut.Modifiers Or shortcut.KeyMappings(0)
            Catch ex As System.ComponentModel.InvalidEnumArgumentException
                ' Not a combination Windows Forms accepts as a shortcut.
            End Try
        End Sub
    End Class

    ''' <summary>A menu bar: its items are shown as a MenuStrip; a click on an item raises Click.</summary>
    Public Class RadMenu
        Inherits RadControl

        Private ReadOnly _strip As New MenuStrip With {.Dock = DockStyle.Fill}

        Public Sub New()
            Controls.Add(_strip)
            ' No ItemRemoved handler is attached, so removing an item from Items leaves its
            ' ToolStripMenuItem on the strip, unlike Telerik, which takes it off the menu.
            AddHandler Items.ItemInserted, Sub(item)
                                               Dim menuItem = TryCast(item, RadMenuItemBase)
                                               If menuItem IsNot Nothing Then _strip.Items.Add(menuItem.MenuItem)
                                           End Sub
            AddHandler _strip.Leave, Sub(s, e) OnLostFocus(e)
        End Sub

        Public ReadOnly Property Items As New RadItemCollection

        Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
            Return MyBase.ProcessCmdKey(msg, keyData)
        End Function

        ''' <summary>Applies the shortcuts of every item (called after items are added).</summary>
        Public Overrides Sub Refresh()
            For Each item In Items
                ApplyShortcuts(TryCast(item, RadMenuItem))
            Next
            MyBase.Refresh()
        End Sub

        Private Sub ApplyShortcuts(item As RadMenuItem)
            If item Is Nothing Then Exit Sub
            item.ApplyShortcut()
            For Each child In item.Items
                ApplyShortcuts(TryCast(child, RadMenuItem))
            Next
        End Sub

        Public Overrides Property BackColor As Color
            Get
                Return MyBase.BackColor
            End Get
            Set(value As Color)
                _strip.BackColor = value
                MyBase.BackColor = value
            End Set
        End Property

        Public Overrides Property ForeColor As Color
            Get
                Return MyBase.ForeColor
            End Get
            Set(value As Color)
                _strip.ForeColor = value
                MyBase.ForeColor = value
            End Set
        End Property
    End Class

    ''' <summary>A pop-up menu: its items are shown as a ContextMenuStrip at the place given; a click on an item raises its Click.</summary>
    Public Class RadContextMenu
        Inherits Component

        Private ReadOnly _strip As New ContextMenuStrip

        Public Sub New()
            ' As with RadMenu, removing an item from Items here leaves it shown in the
            ' ContextMenuStrip.
            AddHandler Items.ItemInserted, Sub(item)
                                               Dim menuItem = TryCast(item, RadMenuItemBase)
                                               If menuItem IsNot Nothing Then _strip.Items.Add(menuItem.MenuItem)
                                           End Sub
        End Sub

        Public ReadOnly Property Items As New RadItemCollection

        Public Sub Show(control As Control, location As Point)
            _strip.Show(control, location)
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then _strip.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

    Public Enum AlertScreenPosition
        TopLeft
        TopCenter
        TopRight
        BottomLeft
        BottomCenter
        BottomRight
        Manual
    End Enum

    ''' <summary>A small borderless window in a screen corner that closes itself after a while.</summary>
    Public Class RadDesktopAlert
        Inherits Component

        Public Event Closed As EventHandler
        Public Property AutoClose As Boolean = True
        Public Property AutoCloseDelay As Integer = 10
        Public Property CaptionText As String
        Public Property ContentText As String
        Public Property AutoSize As Boolean
        ''' <summary>
        ''' AutoSize, ShowPinButton, ShowOptionsButton and ThemeName are only stored: the popup is
        ''' always 320 by 140 and has no pin or options button, unlike Telerik's alert.
        ''' </summary>
        Public Property ShowPinButton As Boolean
        Public Property ShowOptionsButton As Boolean
        Public Property ScreenPosition As AlertScreenPosition = AlertScreenPosition.BottomRight
        Public Property ThemeName As String

        Public Sub Show()
            Dim popup As New Form With {.FormBorderStyle = FormBorderStyle.FixedToolWindow, .ShowInTaskbar = False, .TopMost = True,
                                        .StartPosition = FormStartPosition.Manual, .Text = CaptionText, .Size = New Size(320, 140)}
            popup.Controls.Add(New Label With {.Dock = DockStyle.Fill, .Text = ContentText, .Padding = New Padding(8)})
            Dim area = Screen.PrimaryScreen.WorkingArea
            ' Only the left-hand positions use the left edge, so TopCenter, BottomCenter and
            ' Manual all land at the right edge, and Manual also at the bottom. Telerik instead
            ' centres the first two and uses a caller-given place for Manual.
            Dim left = If(ScreenPosition = AlertScreenPosition.BottomLeft OrElse ScreenPosition = AlertScreenPosition.TopLeft, area.Left, area.Right - popup.Width)
            Dim top = If(ScreenPosition = AlertScreenPosition.TopLeft OrElse ScreenPosition = AlertScreenPosition.TopRight OrElse ScreenPosition = AlertScreenPosition.TopCenter, area.Top, area.Bottom - popup.Height)
            popup.Location = New Point(left, top)
            AddHandler popup.FormClosed, Sub() RaiseEvent Closed(Me, EventArgs.Empty)
            If AutoClose Then
                Dim timer As New Timer With {.Interval = AutoCloseDelay * 1000}
                AddHandler timer.Tick, Sub()
                                           timer.Stop()
                                           timer.Dispose()
                                           popup.Close()
                                       End Sub
                timer.Start()
            End If
            popup.Show()
        End Sub
    End Class

End Namespace
