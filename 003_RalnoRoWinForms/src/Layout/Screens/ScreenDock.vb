Imports RalnoRo.WinForms.Layout.Panels
Imports Telerik.WinControls.UI.Docking

Namespace Layout.Screens

    ''' <summary>
    ''' The main form's dock: hosts every open screen as a tab and finds the layout panels of the
    ''' active screen by their Id.
    ''' </summary>
    Public Class ScreenDock
        Inherits RadDock

        ''' <summary>Set while the main form changes tabs itself.</summary>
        Public Property IgnoreChangedEvent As Boolean
        ''' <summary>Name of the window that was active before the last screen opened.</summary>
        Public Property LastScreen As String

        Public Sub New()
            Dock = DockStyle.Fill
        End Sub

        ''' <summary>The layout panel with the Id on the active screen, or Nothing.</summary>
        Public Function GetLayoutPanel(id As String) As LayoutPanel
            Dim window = TryCast(ActiveWindow, ScreenWindow)
            If window Is Nothing OrElse window.ScreenPanel Is Nothing Then Return Nothing
            Return window.ScreenPanel.FindPanelById(id)
        End Function

        ''' <summary>The column style of the table column that holds the panel with the Id.</summary>
        Public Function GetColumnByLayoutPanel(id As String) As ColumnStyle
            Dim panel = GetLayoutPanel(id)
            If panel Is Nothing Then Return Nothing
            Dim table = TryCast(panel.Parent, TableLayoutPanel)
            If table Is Nothing Then Return Nothing
            Dim column = table.GetColumn(panel)
            If column < 0 OrElse column >= table.ColumnStyles.Count Then Return Nothing
            Return table.ColumnStyles(column)
        End Function

    End Class

End Namespace
