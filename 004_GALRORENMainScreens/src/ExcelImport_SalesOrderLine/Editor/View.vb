' Builds the editor's layout as nested sections, columns, rows and cells. A fixed-height header
' band holds the title and subtitle labels, and a content section below it holds a panel with the
' progress box, a separator and the Close and Save buttons. Every control comes from the
' configuration's Fields, so the instances the import code updates are the ones placed on screen.
' CreateScreen is the entry point and calls GetMainPanel to build the content.
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Controls.Separators

Namespace ExcelImport_SalesOrderLine.Editor
Public Class View
    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Sections, rows and cells are reached by index right after they are added, so the order of
    ''' adds fixes the index where each control lands.
    ''' </summary>
    Public Function CreateScreen() As LayoutPanel
        Dim mainLayoutSections As New List(Of ViewSection) From {
            New ViewSection With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 88
            }
        }

        ' The header column takes its colours from the main form and uses the header panel id,
        ' with 10 units of padding on every side.
        mainLayoutSections(0).AddViewColumn(
            New ViewColumn With {
                .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                .BackColor = MainFormSV.ApplicationColor,
                .ForeColor = MainFormSV.ForeColor,
                .Padding = New Padding(10, 10, 10, 10)
            }
        )

        ' Two 32-high rows stack the title above the subtitle, and each cell spans the full width
        ' at 100 percent.
        mainLayoutSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})

        mainLayoutSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
            New ViewCell() With {
                .Control = _cfg.Fields.HeaderPanelTitleLabel,
                .WidthSizeType = SizeType.Percent,
                .Width = 100
            }
        )

        mainLayoutSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})

        mainLayoutSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(
            New ViewCell() With {
                .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                .WidthSizeType = SizeType.Percent,
                .Width = 100
            }
        )

        ' Unlike the 88-high header, the second section sets no height type, so its sizing is left
        ' to the layout defaults.
        mainLayoutSections.Add(
            New ViewSection()
        )

        mainLayoutSections(1).AddViewColumn(
            New ViewColumn With {
                .Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL
            }
        )

        ' The content row wraps the panel from GetMainPanel with 5 units of padding on the left
        ' and right.
        mainLayoutSections(1).ViewColumns(0).AddViewRow(New ViewRow() With {
            .ViewCells = New List(Of ViewCell) From {
                New ViewCell With {
                    .Control = GetMainPanel(),
                    .Padding = New Padding(5, 0, 5, 0)
                }
            }
        })

        ' The screen panel id marks this panel as the root handed back to the caller.
        Return New LayoutPanel(mainLayoutSections, Nothing) With {
            .Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL
        }
    End Function

    Private Function GetMainPanel() As Panel
        ' The first section is 49 high to fit the 29-high progress row plus 10 units of top and
        ' bottom column padding: 29 + 10 + 10 = 49.
        Dim mainSections As New List(Of ViewSection) From {
            New ViewSection With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 49
            }
        }
        'Progress
        mainSections(0).AddViewColumn(
            New ViewColumn() With {
                .WidthSizeType = SizeType.Absolute,
                .Width = 300,
                .Padding = New Padding(10, 10, 10, 10)
            }
        )

        mainSections(0).ViewColumns(0).AddViewRow(
            New ViewRow() With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29
            }
        )
        ' The progress box fills its 300-wide column, and its 6 units of bottom padding sit inside
        ' the 29-high row.
        mainSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
            New ViewCell() With {
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Control = _cfg.Fields.ImportProgressTextBox,
                .Padding = New Padding(0, 0, 0, 6)
            }
        )

        ' This section is 55 high to fit the 5-high separator row, the 40-high button row and the
        ' column's 10 units of bottom padding: 5 + 40 + 10 = 55.
        mainSections.Add(
            New ViewSection() With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 55
            }
        )

        'Separator
        mainSections(1).AddViewColumn(
            New ViewColumn() With {
                .Padding = New Padding(5, 0, 5, 10)
            }
        )

        mainSections(1).ViewColumns(0).AddViewRow(
            New ViewRow() With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 5
            }
        )
        mainSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(
            New ViewCell() With {
                .Control = New Separator()
            }
        )

        mainSections(1).ViewColumns(0).AddViewRow(
            New ViewRow() With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 40
            }
        )
        ' An empty cell comes first in the button row, so the two 100-wide buttons follow it, with
        ' Close on the left of Save.
        mainSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(
            New ViewCell()
        )

        mainSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(
            New ViewCell() With {
                .WidthSizeType = SizeType.Absolute,
                .Width = 100,
                .Control = _cfg.Fields.MainCancelButton,
                .Padding = New Padding(0, 10, 10, 0)
            }
        )

        ' Save has no right padding; the 10 units of right padding on Close form the gap between
        ' the two buttons.
        mainSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(
            New ViewCell() With {
                .WidthSizeType = SizeType.Absolute,
                .Width = 100,
                .Control = _cfg.Fields.MainSaveButton,
                .Padding = New Padding(0, 10, 0, 0)
            }
        )

        Return New Panel(mainSections, Nothing, Nothing)
    End Function
End Class
End Namespace
