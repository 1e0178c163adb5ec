' Defines two dock commands that move the selected tab of a TabStrip forward or back, each bound
' to a keyboard shortcut whose modifiers and key come from WFSV. Both are enabled only while the
' dock's active window is a DocumentWindow. The tab strip is optional: the parameterless
' constructors register under a different Name, and their Execute only runs the base command.
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Settings
Imports Telerik.WinControls
Imports Telerik.WinControls.UI.Docking
Imports Telerik.WinControls.Elements
Imports Telerik.WinControls.Primitives

Namespace Layout.Tabs
Public Class TabStripBehaviourNext
    Inherits RadDockCommand

    Private _tabStrip As TabStrip

    Public Sub New(tabstrip As TabStrip)
        Name = "NextCommand"
        Shortcuts.Add(New RadShortcut(WFSV.NextTabModifiers, New Keys() {WFSV.NextTabKeys}))
        _tabStrip = tabstrip
    End Sub

    Public Sub New()
        Name = "NavigatorNext"
        Shortcuts.Add(New RadShortcut(WFSV.NextTabModifiers, New Keys() {WFSV.NextTabKeys}))
    End Sub
    Public Overrides Function CanExecute(parameter As Object) As Boolean
        Dim dock = TryCast(parameter, RadDock)
        ' A parameter that is not a RadDock, including Nothing, disables the command, as does any
        ' active window that is not a document.
        Return If(dock Is Nothing, False, TypeOf dock.ActiveWindow Is DocumentWindow)
    End Function

    Public Overrides Function Execute(ParamArray settings As Object()) As Object
        If _tabStrip IsNot Nothing Then
            _tabStrip.SelectNext()
        End If
        ' Selection moves first, and the base command then still runs whether or not a tab strip
        ' was given.
        Return MyBase.Execute(settings)
    End Function
End Class


Public Class TabStripBehaviourPrevious
    Inherits RadDockCommand

    Private _tabStrip As TabStrip

    Public Sub New(tabstrip As TabStrip)
        Name = "PreviousCommand"
        Shortcuts.Add(New RadShortcut(WFSV.PrevTabModifiers, New Keys() {WFSV.PrevTabKeys}))
        _tabStrip = tabstrip
    End Sub

    Public Sub New()
        Name = "NavigatorPrevious"
        Shortcuts.Add(New RadShortcut(WFSV.PrevTabModifiers, New Keys() {WFSV.PrevTabKeys}))
    End Sub

    Public Overrides Function CanExecute(parameter As Object) As Boolean
        Dim dock = TryCast(parameter, RadDock)
        Return If(dock Is Nothing, False, TypeOf dock.ActiveWindow Is DocumentWindow)
    End Function

    Public Overrides Function Execute(ParamArray settings As Object()) As Object
        If _tabStrip IsNot Nothing Then
            _tabStrip.SelectPrevious()
        End If
        Return MyBase.Execute(settings)
    End Function
End Class
End Namespace
