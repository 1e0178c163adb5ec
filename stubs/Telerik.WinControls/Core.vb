' Stand-in for Telerik WinControls (not to be had here): the element model, themes, shortcuts and
' drag-and-drop service that RalnoRo.WinForms uses, built on System.Windows.Forms.
Imports System.ComponentModel

Namespace Telerik.WinControls

    Public Enum ElementVisibility
        Visible
        Hidden
        Collapsed
    End Enum

    Public Enum BorderBoxStyle
        SingleBorder
        FourBorders
        OuterInnerBorders
    End Enum

    Public Enum RadAutoSizeMode
        [Auto]
        FitToAvailableSize
        WrapAroundChildren
    End Enum

    ''' <summary>
    ''' A visual element: holds the look (colours, margins, visibility) that the callers set and
    ''' hands it to the control it stands for, when there is one.
    ''' </summary>
    Public Class RadElement
        Private _backColor As Color = Color.Empty
        Private _foreColor As Color = Color.Empty
        Private _visibility As ElementVisibility = ElementVisibility.Visible
        Private _enabled As Boolean = True
        Private _text As String = ""
        Friend ReadOnly Children As New List(Of RadElement)

        ''' <summary>The Windows Forms control this element draws on, if any.</summary>
        Public Property HostControl As Control

        Public Property Name As String
        Public Property Tag As Object
        Public Property Margin As Padding
        Public Property Padding As Padding
        Public Property MinSize As Size
        Public Property MaxSize As Size
        Public Property AutoSize As Boolean = True
        Public Property AutoSizeMode As RadAutoSizeMode
        Public Property ToolTipText As String
        Public Property DoubleClickEnabled As Boolean = True
        Public Property Font As Font

        Public Overridable Property Text As String
            Get
                Return _text
            End Get
            Set(value As String)
                _text = value
                If HostControl IsNot Nothing Then HostControl.Text = value
            End Set
        End Property

        Public Overridable Property BackColor As Color
            Get
                Return _backColor
            End Get
            Set(value As Color)
                _backColor = value
                If HostControl IsNot Nothing AndAlso value <> Color.Empty AndAlso value <> Color.Transparent Then HostControl.BackColor = value
            End Set
        End Property

        Public Overridable Property ForeColor As Color
            Get
                Return _foreColor
            End Get
            Set(value As Color)
                _foreColor = value
                If HostControl IsNot Nothing AndAlso value <> Color.Empty Then HostControl.ForeColor = value
            End Set
        End Property

        Public Overridable Property Visibility As ElementVisibility
            Get
                Return _visibility
            End Get
            Set(value As ElementVisibility)
                _visibility = value
                ' Both Hidden and Collapsed hide the host control here. In Telerik, Hidden keeps
                ' the element's layout space, while Collapsed gives it up.
                If HostControl IsNot Nothing Then HostControl.Visible = (value = ElementVisibility.Visible)
                OnVisibilityChanged()
            End Set
        End Property

        Protected Overridable Sub OnVisibilityChanged()
        End Sub

        Public Overridable Property Enabled As Boolean
            Get
                Return _enabled
            End Get
            Set(value As Boolean)
                _enabled = value
                If HostControl IsNot Nothing Then HostControl.Enabled = value
                OnEnabledChanged()
            End Set
        End Property

        Protected Overridable Sub OnEnabledChanged()
        End Sub

        ''' <summary>The first descendant element of type T, depth first.</summary>
        Public Function FindDescendant(Of T As RadElement)() As T
            For Each child In Children
                If TypeOf child Is T Then Return DirectCast(child, T)
                Dim found = child.FindDescendant(Of T)()
                If found IsNot Nothing Then Return found
            Next
            Return Nothing
        End Function

        ' Every descendant element, depth first (not the element itself).
        Public ReadOnly Property ChildrenHierarchy As List(Of RadElement)
            Get
                Dim all As New List(Of RadElement)
                For Each child In Children
                    all.Add(child)
                    all.AddRange(child.ChildrenHierarchy)
                Next
                Return all
            End Get
        End Property

        Public Property Parent As RadElement

        Friend Sub AddChild(child As RadElement)
            Children.Add(child)
            child.Parent = Me
        End Sub

        Public Sub Focus()
            If HostControl IsNot Nothing Then HostControl.Focus()
        End Sub

        Public Event Click As EventHandler
        Public Event MouseWheel As MouseEventHandler

        Public Sub PerformClick()
            OnClick(EventArgs.Empty)
        End Sub

        Protected Overridable Sub OnClick(e As EventArgs)
            RaiseEvent Click(Me, e)
        End Sub

        Friend Sub RaiseMouseWheel(e As MouseEventArgs)
            RaiseEvent MouseWheel(Me, e)
        End Sub
    End Class

    ''' <summary>The root element of a RadControl.</summary>
    Public Class RootRadElement
        Inherits RadElement
    End Class

    ''' <summary>An item element: has text, keyboard shortcuts and a click.</summary>
    Public Class RadItem
        Inherits RadElement

        Public ReadOnly Property Shortcuts As New RadShortcutCollection(Me)
        Public Property HintText As String

        Protected Friend Overridable Sub OnShortcutAdded()
        End Sub
    End Class

    Public Class RadShortcutCollection
        Inherits List(Of RadShortcut)

        Private ReadOnly _owner As Object

        Public Sub New(owner As Object)
            _owner = owner
        End Sub

        Public Overloads Sub Add(shortcut As RadShortcut)
            MyBase.Add(shortcut)
            shortcut.Owner = _owner
            If TypeOf _owner Is RadItem Then DirectCast(_owner, RadItem).OnShortcutAdded()
        End Sub
    End Class

    ''' <summary>A keyboard shortcut: modifier keys plus one or more keys.</summary>
    Public Class RadShortcut
        Public Property Modifiers As Keys
        Public Property KeyMappings As Keys()
        Public Property Owner As Object

        Public Sub New(modifiers As Keys, ParamArray mappings As Keys())
            Me.Modifiers = modifiers
            KeyMappings = mappings
        End Sub

        ''' <summary>True when the key data (key plus modifiers) is this shortcut.</summary>
        Public Function IsMatch(keyData As Keys) As Boolean
            If KeyMappings Is Nothing OrElse KeyMappings.Length = 0 Then Return False
            ' Only the first key in KeyMappings is compared, so a shortcut of several keys in
            ' sequence matches on its first key alone. Telerik shortcuts can require the whole key
            ' sequence.
            Return (keyData And Keys.Modifiers) = Modifiers AndAlso (keyData And Keys.KeyCode) = KeyMappings(0)
        End Function
    End Class

    ''' <summary>
    ''' Base of the stand-in controls: a Windows Forms control with a root element.
    ''' </summary>
    Public Class RadControl
        Inherits Control
        Implements ISupportInitialize

        Private ReadOnly _rootElement As New RootRadElement

        Public Sub New()
            ' The root element gets no host control. Text, colours, visibility and enabled state
            ' set on RootElement therefore leave this control unchanged, whereas a Telerik control
            ' paints its element tree itself.
            _rootElement.HostControl = Nothing
        End Sub

        Public ReadOnly Property RootElement As RootRadElement
            Get
                Return _rootElement
            End Get
        End Property

        Public Property ThemeName As String
        Public Property EnableTheming As Boolean = True
        Public Property Focusable As Boolean = True

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>
    ''' Themes: the stand-in draws with the Windows Forms look, so themes are recorded, not drawn.
    ''' </summary>
    Public NotInheritable Class ThemeResolutionService
        Private Sub New()
        End Sub

        Public Shared Property ApplicationThemeName As String

        Private Shared ReadOnly _loadedPackages As New List(Of String)

        ''' <summary>
        ''' The path is only recorded and the result is always True. Telerik reads the theme package
        ''' from the resource and registers the themes in it.
        ''' </summary>
        Public Shared Function LoadPackageResource(resourcePath As String) As Boolean
            If Not _loadedPackages.Contains(resourcePath) Then _loadedPackages.Add(resourcePath)
            Return True
        End Function

        Public Shared Sub ApplyThemeToControlTree(control As Control, themeName As String)
            If TypeOf control Is RadControl Then DirectCast(control, RadControl).ThemeName = themeName
            For Each child As Control In control.Controls
                ApplyThemeToControlTree(child, themeName)
            Next
        End Sub
    End Class

    ''' <summary>Message box form type (the stand-in shows messages with MessageBox).</summary>
    Public Class RadMessageBoxForm
        Inherits Form
    End Class

    Public Class RadDragOverEventArgs
        Inherits EventArgs

        Public Sub New(dragInstance As Object, hitTarget As Object)
            Me.DragInstance = dragInstance
            Me.HitTarget = hitTarget
        End Sub

        Public ReadOnly Property DragInstance As Object
        Public ReadOnly Property HitTarget As Object
        Public Property CanDrop As Boolean
    End Class

    Public Class RadDropEventArgs
        Inherits CancelEventArgs

        Public Sub New(dragInstance As Object, hitTarget As Object, dropLocation As Point)
            Me.DragInstance = dragInstance
            Me.HitTarget = hitTarget
            Me.DropLocation = dropLocation
        End Sub

        Public ReadOnly Property DragInstance As Object
        Public ReadOnly Property HitTarget As Object
        Public ReadOnly Property DropLocation As Point
        Public Property Handled As Boolean
    End Class

    ''' <summary>
    ''' Drag and drop between elements: Start begins a drag of an element; the drop target is
    ''' found under the mouse when the button is released, PreviewDragOver decides whether it can
    ''' take the drop and PreviewDragDrop performs it.
    ''' </summary>
    Public Class RadDragDropService
        Public Event PreviewDragOver As EventHandler(Of RadDragOverEventArgs)
        Public Event PreviewDragDrop As EventHandler(Of RadDropEventArgs)

        Private _dragInstance As Object
        Private _sourceControl As Control
        Private _startPoint As Point

        ''' <summary>Finds the element at a screen point; set by the controls that host elements.</summary>
        Public Shared Property HitTester As Func(Of Point, Object)

        Public ReadOnly Property IsDragging As Boolean
            Get
                Return _dragInstance IsNot Nothing
            End Get
        End Property

        Public Sub Start(dragInstance As Object)
            _dragInstance = dragInstance
            _startPoint = Control.MousePosition
            _sourceControl = Nothing
            Dim element = TryCast(dragInstance, RadElement)
            If element IsNot Nothing Then _sourceControl = element.HostControl
            If _sourceControl Is Nothing Then _sourceControl = Form.ActiveForm
            If _sourceControl Is Nothing Then
                _dragInstance = Nothing
                Exit Sub
            End If
            _sourceControl.Capture = True
            AddHandler _sourceControl.MouseUp, AddressOf Source_MouseUp
        End Sub

        Private Sub Source_MouseUp(sender As Object, e As MouseEventArgs)
            RemoveHandler _sourceControl.MouseUp, AddressOf Source_MouseUp
            _sourceControl.Capture = False
            Dim screenPoint = _sourceControl.PointToScreen(e.Location)
            Dim hitTarget As Object = Nothing
            If HitTester IsNot Nothing Then hitTarget = HitTester(screenPoint)
            Dim instance = _dragInstance
            _dragInstance = Nothing
            If hitTarget Is Nothing Then Exit Sub
            ' A release without moving past the drag size is a click, not a drop.
            Dim dragSize = SystemInformation.DragSize
            If Math.Abs(screenPoint.X - _startPoint.X) <= dragSize.Width \ 2 AndAlso Math.Abs(screenPoint.Y - _startPoint.Y) <= dragSize.Height \ 2 Then Exit Sub
            ' PreviewDragOver is raised once, when the button is released, not repeatedly while
            ' the mouse moves as in Telerik. A handler therefore sees only the final target.
            Dim overArgs As New RadDragOverEventArgs(instance, hitTarget)
            RaiseEvent PreviewDragOver(Me, overArgs)
            If Not overArgs.CanDrop Then Exit Sub
            RaiseEvent PreviewDragDrop(Me, New RadDropEventArgs(instance, hitTarget, screenPoint))
        End Sub

        ''' <summary>
        ''' The commit argument is ignored, and the stub clears the drag instance whatever its
        ''' value. Telerik completes the drop when Stop is called with commit set to True.
        ''' </summary>
        Public Sub [Stop](Optional commit As Boolean = False)
            _dragInstance = Nothing
        End Sub
    End Class

End Namespace

Namespace Telerik.WinControls.Primitives

    Public Class TextPrimitive
        Inherits RadElement
    End Class

    Public Class BorderPrimitive
        Inherits RadElement

        Public Property Width As Single = 1
        Public Property BoxStyle As BorderBoxStyle
    End Class

    Public Class FillPrimitive
        Inherits RadElement
    End Class

End Namespace

Namespace Telerik.WinControls.Elements
    ''' <summary>Namespace kept for the callers' Imports.</summary>
    Friend Class ElementsNamespace
    End Class
End Namespace

Namespace Telerik.WinControls.Enumerations
    Public Enum ToggleState
        Off
        [On]
        Indeterminate
    End Enum
End Namespace

Namespace Telerik.Charting

    Public Enum AxisLabelFitMode
        None
        MultiLine
        Rotate
    End Enum

    Public Enum AxisLastLabelVisibility
        Visible
        Hidden
        Clip
    End Enum

    Public Enum AxisPlotMode
        BetweenTicks
        OnTicks
        OnTicksPadded
    End Enum

    Public Enum DateTimeComponent
        None
        Ticks
        Year
        Quarter
        Month
        Week
        Hour
        Minute
        Second
        Millisecond
        [Date]
        TimeOfDay
        Day
        DayOfWeek
        DayOfYear
    End Enum

    Public Enum TimeInterval
        None
        Year
        Quarter
        Month
        Week
        Day
        Hour
        Minute
        Second
        Millisecond
    End Enum

    Public Enum ChartSeriesCombineMode
        None
        Cluster
        Stack
        Stack100
    End Enum

End Namespace
