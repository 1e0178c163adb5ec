' Builds the WinForms layout for the import details screen from nested sections, columns, rows and
' cells taken from the shared Configuration. The top section is a header with the title and user
' info, a subtitle, and a row of action buttons. The content section holds a tab dock with two
' tabs, one wrapping the valid-rows grid and one the invalid-rows grid, each built by its own
' panel method. CreateScreen registers the tabs by key, and Initialise later selects one of them
' by the same key.
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Constants
Imports System.Windows.Forms

Namespace SalesOrderTransferLineImport.Details
Public Class View


    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Keeps the configuration whose Fields supply every control placed in the layout.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' The key must match the one passed to AddTabToTabDock in CreateScreen. The valid-rows tab is
    ''' therefore the one shown first.
    ''' </summary>
    Public Sub Initialise()
        _cfg.Fields.Tabs.SelectTab("SalesOrderTransferLine_ValidImport")
    End Sub

    ''' <summary>
    ''' Sections are filled by index. Section 0 is the header and section 1 is the content. Each
    ''' ViewColumns(0).ViewRows(n) call refers to the row added just before it, so adding or
    ''' removing a row shifts the later indexes.
    ''' </summary>
    Public Function CreateScreen() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
        Dim sections As New List(Of ViewSection)

        sections.Add(New ViewSection With {.HeightSizeType = SizeType.AutoSize, .Height = 118})
        ' The header colours come from MAINFORMSV, so this panel follows the application colour
        ' scheme rather than the content area's.
        sections(0).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 32})
        ' The title takes the percentage width. The user-info label sizes to its content, which
        ' pushes it to the right-hand edge of the first header row.
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.AutoSize, .Width = 300})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 32})
        sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 29})
        ' The action row sizes each button to its content. The 10-pixel right padding separates it
        ' from the next button. Width values act as size hints here.
        sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.CommitImportButton, .WidthSizeType = SizeType.AutoSize, .Width = 179, .Padding = New Padding(0, 0, 10, 0)})
        sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.CancelImportButton, .WidthSizeType = SizeType.AutoSize, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
        sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.DiscardInvalidRowsButton, .WidthSizeType = SizeType.AutoSize, .Width = 165, .Padding = New Padding(0, 0, 10, 0)})
        sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ExportSalesOrderTransferLine_InvalidImportButton, .WidthSizeType = SizeType.AutoSize, .Width = 220, .Padding = New Padding(0, 0, 10, 0)})
        sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.EditSalesOrderButton, .WidthSizeType = SizeType.AutoSize, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
        ' A cell with no control ends the button row after the last button.
        sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell())

        sections.Add(New ViewSection())
        sections(1).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

        ' Both tabs must be registered before TabDock is placed in the content row below. The
        ' string keys are the handles Initialise uses to select a tab.
        _cfg.Fields.Tabs.AddTabToTabDock("SalesOrderTransferLine_ValidImport", GetSalesOrderTransferLine_ValidImportPanel())
        _cfg.Fields.Tabs.AddTabToTabDock("SalesOrderTransferLine_InvalidImport", GetSalesOrderTransferLine_InvalidImportPanel())

        ' The content row contains only the tab dock, so the grids sit inside the tabs rather than
        ' directly in the layout.
        sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {
                                                           New ViewCell() With {
                                                            .Control = _cfg.Fields.Tabs.TabDock
                                                            }
                                                        }
                                                   })

        Return New RalnoRo.WinForms.Layout.Panels.LayoutPanel(sections, Nothing) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
    End Function

    ''' <summary>
    ''' Wraps the valid-rows grid in a single full-size cell. With AutoScroll on, the minimum size
    ''' of 1150 by 200 makes the panel scroll rather than shrink the grid. For example, a tab area
    ''' 900 pixels wide shows a horizontal scroll bar.
    ''' </summary>
    Private Function GetSalesOrderTransferLine_ValidImportPanel() As RalnoRo.WinForms.Layout.Panels.Panel
        Dim sections As New List(Of ViewSection)

        sections.Add(New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100})
        sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
        ' The 6-pixel bottom padding keeps the grid's lower edge clear of the panel border.
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.SalesOrderTransferLine_ValidImportGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        Return New RalnoRo.WinForms.Layout.Panels.Panel(sections, Nothing, Nothing) With {
            .AutoScrollMinSize = New System.Drawing.Size(1150, 200),
            .AutoScroll = True
        }
    End Function

    ''' <summary>
    ''' Mirrors the valid-rows panel for the invalid-rows grid, with the same sizing and scrolling
    ''' rules.
    ''' </summary>
    Private Function GetSalesOrderTransferLine_InvalidImportPanel() As RalnoRo.WinForms.Layout.Panels.Panel
        Dim sections As New List(Of ViewSection)

        sections.Add(New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100})
        sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.SalesOrderTransferLine_InvalidImportGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        Return New RalnoRo.WinForms.Layout.Panels.Panel(sections, Nothing, Nothing) With {
    .AutoScrollMinSize = New System.Drawing.Size(1150, 200),
    .AutoScroll = True
}
    End Function

End Class
End Namespace
