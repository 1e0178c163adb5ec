' Lays out the screen as nested sections, columns, rows and cells, placing controls already built
' in the Fields instance reached through the configuration. CreateScreen builds a fixed-height
' header and a content section, and calls GetMainPanel while building the content row, so the
' details panel is nested inside the outer layout. Rows and cells are looked up by position
' straight after they are added, so the add order fixes every index used. Inserting a row or
' section earlier would shift those indexes onto the wrong element.
Imports RalnoRo

Namespace StockLocation_Complete.Editor
''' <summary>
''' Set the view for the screen, only add sections for header and main data as the layout will be done as a view for a separate object elsewhere
''' </summary>
Public Class View
    ''' <summary>
    ''' Source of every placed control. Fields must already be populated when CreateScreen runs,
    ''' since each cell reads its control from it at build time.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Create view screen via builder, set properties and return the resultant view
    ''' </summary>
    Public Function CreateScreen() As WinForms.Layout.Panels.LayoutPanel
        ' The header height of 88 holds two 32-high rows plus the column's 10 top and 10 bottom
        ' padding: 32 + 32 + 20 = 84, leaving 4 spare.
        Dim sections As New List(Of WinForms.Layout.Views.ViewSection) From {
            New WinForms.Layout.Views.ViewSection() With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 88
            }
        }
        ' Background and fore colours come from MAINFORMSV, while the title label still sets its
        ' own white fore colour in Fields.
        sections(0).AddViewColumn(
            New WinForms.Layout.Views.ViewColumn() With {
                .Id = WinForms.Constants.View.HEADER_PANEL,
                .BackColor = MAINFORMSV.ApplicationColor,
                .ForeColor = MAINFORMSV.ForeColor,
                .Padding = New Padding(10, 10, 10, 10)
            }
        )

        sections(0).ViewColumns(0).AddViewRow(
            New WinForms.Layout.Views.ViewRow() With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 32
            }
        )
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
            New WinForms.Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.HeaderPanelTitleLabel,
                .WidthSizeType = SizeType.Percent,
                .Width = 100
            }
        )
        sections(0).ViewColumns(0).AddViewRow(
            New WinForms.Layout.Views.ViewRow() With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 32
            }
        )
        sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(
            New WinForms.Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                .WidthSizeType = SizeType.Percent,
                .Width = 100
            }
        )

        ' No height is set on this content section, unlike the 88-high header above it.
        sections.Add(New WinForms.Layout.Views.ViewSection())
        ' The content column gets a single row whose one cell holds the panel from GetMainPanel,
        ' padded 5 on the left and right.
        sections(1).AddViewColumn(
            New WinForms.Layout.Views.ViewColumn() With {
                .Id = WinForms.Constants.View.CONTENT_PANEL
            }
        )

        ' Add the main panel to the content column
        sections(1).ViewColumns(0).AddViewRow(
            New WinForms.Layout.Views.ViewRow() With {
                .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
                    New WinForms.Layout.Views.ViewCell() With {
                        .Control = Me.GetMainPanel(),
                        .Padding = New Padding(5, 0, 5, 0)
                    }
                }
            }
        )


        ' Add the view created above to the surrounding wrapper layout control
        Return New WinForms.Layout.Panels.LayoutPanel(sections, Nothing) With {.Id = WinForms.Constants.View.SCREEN_PANEL}
    End Function

    ''' <summary>
    ''' Create the view for the 'Details' panel.
    ''' </summary>
    Private Function GetMainPanel() As WinForms.Layout.Panels.Panel
        ' The field section height of 78 equals two 29-high rows plus 10 top and 10 bottom column
        ' padding: 29 + 29 + 20 = 78. That leaves no slack, so adding a third field row needs this
        ' height raised.
        Dim sections As New List(Of WinForms.Layout.Views.ViewSection) From {
            New WinForms.Layout.Views.ViewSection() With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 78
            }
        }
        ' Fixed width of 500. In each row the 120-wide label cell comes first, and the text box
        ' cell, sized at 100 percent, takes the rest of the column.
        sections(0).AddViewColumn(
           New WinForms.Layout.Views.ViewColumn() With {
               .WidthSizeType = SizeType.Absolute,
               .Width = 500,
               .Padding = New Padding(10, 10, 10, 10)
           }
       )

        sections(0).ViewColumns(0).AddViewRow(
            New WinForms.Layout.Views.ViewRow() With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29
            }
        )
        ' The bottom padding of 6 on every field cell leaves 29 - 6 = 23, the text box height set
        ' in Fields.
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
            New WinForms.Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.StockCageStockLocationNameTextBox_Label,
                .WidthSizeType = SizeType.Absolute,
                .Width = 120,
                .Padding = New Padding(0, 0, 0, 6)
            }
        )
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
            New WinForms.Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.StockCageStockLocationNameTextBox,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            }
        )
        sections(0).ViewColumns(0).AddViewRow(
            New WinForms.Layout.Views.ViewRow() With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29
            }
        )
        sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(
            New WinForms.Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.StockLayerStockLocationNameTextBox_Label,
                .WidthSizeType = SizeType.Absolute,
                .Width = 120,
                .Padding = New Padding(0, 0, 0, 6)
            }
        )
        sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(
            New WinForms.Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.StockLayerStockLocationNameTextBox,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            }
        )

        ' The button section height of 55 equals the 5-high separator row, the 40-high button row
        ' and the column's bottom padding of 10: 5 + 40 + 10 = 55.
        sections.Add(
            New WinForms.Layout.Views.ViewSection() With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 55
            }
        )

        sections(1).AddViewColumn(
            New WinForms.Layout.Views.ViewColumn() With {
                .Padding = New Padding(5, 0, 5, 10)
            }
        )
        sections(1).ViewColumns(0).AddViewRow(
            New WinForms.Layout.Views.ViewRow() With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 5
            }
        )
        ' A new Separator is created on each call, whereas the field controls are the shared
        ' instances from Fields.
        sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(
            New WinForms.Layout.Views.ViewCell() With {
                .Control = New WinForms.Controls.Separators.Separator()
            }
        )

        sections(1).ViewColumns(0).AddViewRow(
            New WinForms.Layout.Views.ViewRow() With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 40
            }
        )
        ' An empty cell with no control or size set, placed ahead of the two buttons in the same
        ' row.
        sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(
            New WinForms.Layout.Views.ViewCell()
        )
        ' Top padding of 10 in the 40-high row leaves 30 for the 29-high button. The right padding
        ' of 10 on Close is the gap before Save, which has no right padding.
        sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(
            New WinForms.Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.MainCancelButton,
                .WidthSizeType = SizeType.Absolute,
                .Width = 100,
                .Padding = New Padding(0, 10, 10, 0)
            }
        )
        sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(
            New WinForms.Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.MainSaveButton,
                .WidthSizeType = SizeType.Absolute,
                .Width = 100,
                .Padding = New Padding(0, 10, 0, 0)
            }
        )


        ' Returns a plain Panel, which CreateScreen places in the single cell of its content row.
        Return New WinForms.Layout.Panels.Panel(sections, Nothing, Nothing)
    End Function

End Class
End Namespace
