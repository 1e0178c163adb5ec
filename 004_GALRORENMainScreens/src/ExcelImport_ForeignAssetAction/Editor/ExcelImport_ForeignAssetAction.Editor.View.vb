' Builds the screen's layout as nested sections, columns, rows and cells, placing the controls
' held by the configuration's Fields. CreateScreen makes a fixed-height header with the title and
' sub-title above a content section. That content section holds the panel from GetMainPanel: the
' progress box, then a separator, then a row with Close and Save. Heights are absolute pixel
' values chosen so each control's own height fits inside its row after padding.
Imports RalnoRo.WinForms.Controls.Separators
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views

Namespace ExcelImport_ForeignAssetAction.Editor
    Public Class View

        Private ReadOnly _cfg As Configuration
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        Public Function CreateScreen() As LayoutPanel
            Dim sections As New List(Of ViewSection)
            ' 88 high: 10 top and 10 bottom padding plus two 32-high label rows use 84, leaving 4
            ' spare.
            sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 88})
            sections(0).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            ' Rows are reached by index right after each AddViewRow, so they must be added in this
            ' order.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

            ' No height is set, so the content section is sized by whatever ViewSection uses by
            ' default.
            sections.Add(New ViewSection())
            sections(1).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {
                New ViewCell() With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}
            }})

            Return New LayoutPanel(sections, Nothing) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
        End Function

        Private Function GetMainPanel() As RalnoRo.WinForms.Layout.Panels.Panel
            Dim sections As New List(Of ViewSection)
            ' 49 = 10 top padding + 29-high row + 10 bottom padding.
            sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 49})
            sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Absolute, .Width = 400, .Padding = New Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' The 6-pixel bottom padding leaves 23 for the text box, matching the height set in
            ' Fields.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ImportProgressTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' 55 = 5-high separator row + 40-high button row + 10 bottom padding.
            sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 55})
            sections(1).AddViewColumn(New ViewColumn() With {.Padding = New Padding(5, 0, 5, 10)})
            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 5})
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = New Separator()})
            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 40})
            ' The blank first cell has no width of its own, so Close and Save, each 100 wide, come
            ' after it in the row.
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell())
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainCancelButton, .Padding = New Padding(0, 10, 10, 0), .WidthSizeType = SizeType.Absolute, .Width = 100})
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainSaveButton, .Padding = New Padding(0, 10, 0, 0), .WidthSizeType = SizeType.Absolute, .Width = 100})

            Return New RalnoRo.WinForms.Layout.Panels.Panel(sections, Nothing, Nothing)
        End Function

    End Class
End Namespace
