' Builds the template file list screen as a layout tree of sections, columns, rows and cells that
' wrap controls held in the shared Configuration fields. CreateScreen stacks a coloured header
' section above a content section. The content section holds a tab dock, and the grid is placed in
' it as a tab named "Grid". Initialise then selects that tab, so it must run after CreateScreen
' has registered it.
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views

Namespace TemplateFile.List
Public Class View

    ' .......................................................................................

    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Keeps the configuration so that the controls it places come from the same Fields instance
    ''' the rest of the screen uses.
    ''' </summary>
    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

    ' .......................................................................................

    Public Sub Initialise()
        ' Selecting by name depends on CreateScreen having added a tab under exactly "Grid".
        _cfg.Fields.Tabs.SelectTab("Grid")
    End Sub

    ' .......................................................................................

    Public Function CreateScreen() As LayoutPanel
        ' Section 0 is the header; its single column gets three rows at percent heights 32, 32 and
        ' 29.
        Dim list = New List(Of ViewSection) From {New ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 118}}

        list(0).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})
        list(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 32})
        list(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = Windows.Forms.SizeType.AutoSize, .Width = 100})
        list(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 300})

        list(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 32})
        list(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = Windows.Forms.SizeType.AutoSize, .Width = 100})


        list(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 29})
        list(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.AddTemplateFileButton, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 160, .Padding = New Windows.Forms.Padding(0, 0, 10, 0)})
        ' This empty cell gives the button row a second cell, matching the title row's two cells.
        list(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell())


        list.Add(New ViewSection())
        list(1).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

        ' The tab is registered before TabDock is placed in the content row, so the dock already
        ' holds the grid when it is laid out.
        _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel())

        list(1).ViewColumns(0).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.Tabs.TabDock}}})
        Return New LayoutPanel(list) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
    End Function

    ''' <summary>
    ''' Wraps the grid in its own autosized section with 10 pixels of padding on each side and 6
    ''' pixels below the grid.
    ''' </summary>
    Private Function GetGridPanel() As Panel
        Dim list = New List(Of ViewSection) From {New ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.AutoSize, .Height = 100}}


        list(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.AutoSize, .Width = 100, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})

        'Grid
        list(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.AutoSize, .Height = 100})
        list(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Grid, .WidthSizeType = Windows.Forms.SizeType.AutoSize, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})


        ' AutoScroll is enabled with a 1150 by 200 minimum scroll size for the grid panel.
        Return New Panel(list) With {.AutoScrollMinSize = New Size(1150, 200), .AutoScroll = True}
    End Function

End Class
End Namespace
