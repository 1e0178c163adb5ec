' Builds the layout of the sales order file tab as a scrollable panel with two stacked sections.
' The upper section stacks the file grid, a spacer, a label and the file list box. The lower
' section is a fixed strip holding the cancel and save buttons. The controls come from
' _cfg.Fields, so they must exist before GetSalesOrderFilePanel is called, and each call places
' those same instances into a newly built panel.
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Layout.Panels

Namespace SalesOrder.Details
Partial Public Class View

    Private Function GetSalesOrderFilePanel() As RalnoRo.WinForms.Layout.Panels.Panel

        ' Section 0 is sized by percent, so it takes the height not claimed by the 35-pixel button
        ' section added further down.
        Dim sections As New List(Of Views.ViewSection) From {
        New Views.ViewSection With {
                    .HeightSizeType = System.Windows.Forms.SizeType.Percent,
                    .Height = 100
                    }
                    }

        sections(0).AddViewColumn(
                New Views.ViewColumn With {
                .WidthSizeType = System.Windows.Forms.SizeType.Percent,
                .Width = 100,
                .Padding = New System.Windows.Forms.Padding(10, 10, 10, 10)
                                    })
        ' Later code reaches rows by index, ViewRows(0) to ViewRows(3). Each AddViewRow must
        ' therefore run before the cell that targets it, and the order of these calls fixes the
        ' top-to-bottom order on screen.
        sections(0).ViewColumns(0).AddViewRow(
            New Views.ViewRow With {
                .HeightSizeType = System.Windows.Forms.SizeType.Percent,
                .Height = 100
            })
        sections(0).ViewColumns(0).
                ViewRows(0).ViewCells.Add(
                New Views.ViewCell With {
                    .Control = _cfg.Fields.SalesOrderFileGrid,
                    .WidthSizeType = System.Windows.Forms.SizeType.Percent,
                    .Width = 100,
                    .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)
                })
        ' This 29-pixel row gets only an empty cell, so it serves purely as vertical space between
        ' the grid and the label.
        sections(0).ViewColumns(0).AddViewRow(
            New Views.ViewRow With {
                .HeightSizeType = System.Windows.Forms.SizeType.Absolute,
                .Height = 29
            })
        sections(0).ViewColumns(0).
                ViewRows(1).ViewCells.Add(
                New Views.ViewCell With {
                    .WidthSizeType = System.Windows.Forms.SizeType.Percent,
                    .Width = 100
                })

        'label adds some padding on the bottom
        sections(0).ViewColumns(0).AddViewRow(
            New Views.ViewRow With {
                .HeightSizeType = System.Windows.Forms.SizeType.Absolute,
                .Height = 29
            })
        sections(0).ViewColumns(0).
                ViewRows(2).ViewCells.Add(
                New Views.ViewCell With {
                    .Control = _cfg.Fields.FileListBox_Label,
                    .WidthSizeType = System.Windows.Forms.SizeType.Absolute,
                    .Width = 300,
                    .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)
                })

        ' The list box row is fixed at 250 pixels, which leaves the percent-sized grid row as the
        ' only row in this column that stretches.
        sections(0).ViewColumns(0).AddViewRow(
            New Views.ViewRow With {
                .HeightSizeType = System.Windows.Forms.SizeType.Absolute,
                .Height = 250
            })
        sections(0).ViewColumns(0).
                ViewRows(3).ViewCells.Add(
                New Views.ViewCell With {
                    .Control = _cfg.Fields.FileListBox,
                    .WidthSizeType = System.Windows.Forms.SizeType.Percent,
                    .Width = 100,
                    .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)
                })

        sections.Add(
            New Views.ViewSection With {
                .HeightSizeType = System.Windows.Forms.SizeType.Absolute,
                .Height = 35
            })
        sections(1).AddViewColumn(New Views.ViewColumn)
        sections(1).ViewColumns(0).AddViewRow(
            New Views.ViewRow With {
                .HeightSizeType = System.Windows.Forms.SizeType.Absolute,
                .Height = 30
            })
        ' The empty first cell puts cancel and save in the second and third cells of the row. Each
        ' button cell is 100 pixels wide with 10 pixels of right padding.
        sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New Views.ViewCell)
        sections(1).ViewColumns(0).
                ViewRows(0).ViewCells.Add(
                New Views.ViewCell With {
                    .Control = _cfg.Fields.SalesOrderFileCancelButton,
                    .WidthSizeType = System.Windows.Forms.SizeType.Absolute,
                    .Width = 100,
                    .Padding = New System.Windows.Forms.Padding(0, 0, 10, 0)
                })
        sections(1).ViewColumns(0).
                ViewRows(0).ViewCells.Add(
                New Views.ViewCell With {
                    .Control = _cfg.Fields.SalesOrderFileSaveButton,
                    .WidthSizeType = System.Windows.Forms.SizeType.Absolute,
                    .Width = 100,
                    .Padding = New System.Windows.Forms.Padding(0, 0, 10, 0)
                })

        Dim ret As New RalnoRo.WinForms.Layout.Panels.Panel(sections, Nothing, Nothing)
        ' At the minimum height of 447, the 35-pixel button section leaves 412. The column's
        ' 10-pixel top and bottom padding leaves 392, and the fixed rows take 29 + 29 + 250 = 308,
        ' so the grid keeps about 84 pixels. Below 447, or below 1150 in width, the panel scrolls
        ' instead of shrinking further.
        ret.AutoScrollMinSize = New Size(1150, 447)
        ret.AutoScroll = True
        Return ret
    End Function
End Class
End Namespace
