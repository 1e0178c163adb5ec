' Builds the layout of the sales order line tab as one scrollable Panel made of three sections,
' each given a height. The first has a fixed height and holds two button columns, a spacer and a
' filter column of label and combo box pairs. The second takes a percent height and holds the line
' grid, and the third is a fixed strip with the Cancel and Save buttons. Every control comes
' ready-made from _cfg.Fields, so this code only places and sizes them. All nesting is reached by
' position, so the order of the Add calls fixes every index used later.
Imports RalnoRo.WinForms.Layout.Controls
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views
Imports GALROREN.Main.Screens.SalesOrder.Details

Namespace SalesOrder.Details
Partial Public Class View

    ''' <summary>
    ''' Returns a new Panel on each call; nothing is cached here. The local named columns actually
    ''' holds sections: sections carry heights, while ViewColumns inside them carry widths, and
    ''' ViewRows inside those hold the ViewCells.
    ''' </summary>
    Private Function GetSalesOrderLinePanel() As Panel

        'columns 
        Dim columns As New List(Of ViewSection)

        ' First section, at a fixed 97 high. Its content is three rows of 29, which makes 87, with
        ' column padding of 10 at top and bottom.
        columns.Add(New ViewSection() With {
                        .HeightSizeType = SizeType.Absolute,
                        .Height = 97
                    })
        ' Second section, for the grid. With 97 and 35 fixed for the other two sections and a
        ' scroll minimum height of 447, this section keeps at least 447 - 132 = 315.
        columns.Add(New ViewSection() With {
                        .HeightSizeType = SizeType.Percent,
                        .Height = 100
                    })

        ' First button column: 220 wide, less 10 padding on each side, leaves 200 inside for the
        ' full-width buttons below.
        columns(0).AddViewColumn(New ViewColumn() With {
                                    .WidthSizeType = SizeType.Absolute,
                                    .Width = 220,
                                 .Padding = New Padding(10, 10, 10, 10)})

        ' Each button row is a fixed 29 high, and the cell's 6 bottom padding leaves a gap between
        ' stacked buttons. The row is reached as ViewRows(0) right after it is added, so rows must
        ' keep this add-then-fill order.
        columns(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                 .HeightSizeType = SizeType.Absolute,
                                                 .Height = 29})
        columns(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                                .Control = _cfg.Fields.SalesOrderLine_AddSalesOrderLineButton,
                                                                .WidthSizeType = SizeType.Percent,
                                                                .Width = 100,
                                                                .Padding = New Padding(0, 0, 0, 6)})

        columns(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                 .HeightSizeType = SizeType.Absolute,
                                                 .Height = 29})
        columns(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {
                                                                .Control = _cfg.Fields.SalesOrderLine_EditExcelImport_SalesOrderLineButton,
                                                                .WidthSizeType = SizeType.Percent,
                                                                .Width = 100,
                                                                .Padding = New Padding(0, 0, 0, 6)})

        columns(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                 .HeightSizeType = SizeType.Absolute,
                                                 .Height = 29})
        columns(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {
                                                                .Control = _cfg.Fields.SalesOrderLine_EditSalesOrderLineImportButton,
                                                                .WidthSizeType = SizeType.Percent,
                                                                .Width = 100,
                                                                .Padding = New Padding(0, 0, 0, 6)})

        ' Second button column, at index 1 because it is the second AddViewColumn on this section.
        ' Inserting a column before it would shift the ViewColumns(1), (2) and (3) lookups below.
        columns(0).AddViewColumn(New ViewColumn() With {
                                                        .WidthSizeType = SizeType.Absolute,
                                                        .Width = 220,
                                                     .Padding = New Padding(10, 10, 10, 10)})

        columns(0).ViewColumns(1).AddViewRow(New ViewRow() With {
                                                 .HeightSizeType = SizeType.Absolute,
                                                 .Height = 29})
        ' These buttons use an absolute 198 instead of 100 percent, which fits within the 200 left
        ' inside the 220 column after padding.
        columns(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                                .Control = _cfg.Fields.SalesOrderLine_ViewSalesOrderLine_OriginalServiceContractButton,
                                                                .WidthSizeType = SizeType.Absolute,
                                                                .Width = 198,
                                                                .Padding = New Padding(0, 0, 0, 6)})

        columns(0).ViewColumns(1).AddViewRow(New ViewRow() With {
                                                 .HeightSizeType = SizeType.Absolute,
                                                 .Height = 29})
        columns(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell() With {
                                                                .Control = _cfg.Fields.SalesOrderLine_ExportSalesOrder_ConfirmationButton,
                                                                .WidthSizeType = SizeType.Absolute,
                                                                .Width = 198,
                                                             .Padding = New Padding(0, 0, 0, 6)})

        'spacer
        columns(0).AddViewColumn(New ViewColumn() With {
                                                        .WidthSizeType = SizeType.Percent,
                                                        .Width = 100,
                                                     .Padding = New Padding(10, 10, 10, 10)})

        ' The spacer column gets one 29-high row holding an empty percent cell with no control.
        ' The fixed columns add up to 220 + 220 + 500 = 940, so at the 1150 scroll minimum width,
        ' 210 remains for this percent column.
        columns(0).ViewColumns(2).AddViewRow(New ViewRow() With {
                                                 .HeightSizeType = SizeType.Absolute,
                                                 .Height = 29})
        columns(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                                .WidthSizeType = SizeType.Percent,
                                                                .Width = 100})

        ' Filter column, at index 3, 500 wide with 480 left inside after padding. Each of its rows
        ' pairs a fixed label with a combo box.
        columns(0).AddViewColumn(New ViewColumn() With {
                                 .WidthSizeType = SizeType.Absolute,
                                 .Width = 500,
                                 .Padding = New Padding(10, 10, 10, 10)})

        'filters column
        columns(0).ViewColumns(3).AddViewRow(New ViewRow() With {
                                             .HeightSizeType = SizeType.Absolute,
                                             .Height = 29})
        ' Label cells are an absolute 170 wide, so the labels line up in all three filter rows.
        ' The combo box added next to it in the same row is sized by percent instead.
        columns(0).ViewColumns(3).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                            .Control = _cfg.Fields.SalesOrderLine_FilterAssetMatchTypeIDFilterComboBox_Label,
                                                            .WidthSizeType = SizeType.Absolute,
                                                            .Width = 170,
                                                            .Padding = New Padding(0, 0, 0, 6)})
        ' Sized at 100 percent, this combo box is given the row width left after its 170-wide
        ' label rather than a fixed size.
        columns(0).ViewColumns(3).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                            .Control = _cfg.Fields.SalesOrderLine_FilterAssetMatchTypeIDFilterComboBox,
                                                            .WidthSizeType = SizeType.Percent,
                                                            .Width = 100,
                                                            .Padding = New Padding(0, 0, 0, 6)})


        ' Second filter row, reached as ViewRows(1), so it must be added after the first row.
        columns(0).ViewColumns(3).AddViewRow(New ViewRow() With {
                                             .HeightSizeType = SizeType.Absolute,
                                             .Height = 29})
        columns(0).ViewColumns(3).ViewRows(1).ViewCells.Add(New ViewCell() With {
                                                            .Control = _cfg.Fields.SalesOrderLine_AssetStatusIDFilterComboBox_Label,
                                                            .WidthSizeType = SizeType.Absolute,
                                                            .Width = 170,
                                                            .Padding = New Padding(0, 0, 0, 6)})
        columns(0).ViewColumns(3).ViewRows(1).ViewCells.Add(New ViewCell() With {
                                                            .Control = _cfg.Fields.SalesOrderLine_AssetStatusIDFilterComboBox,
                                                            .WidthSizeType = SizeType.Percent,
                                                            .Width = 100,
                                                            .Padding = New Padding(0, 0, 0, 6)})

        ' Third filter row, at index 2, follows the same label and combo box pattern as the two
        ' rows above.
        columns(0).ViewColumns(3).AddViewRow(New ViewRow() With {
                                             .HeightSizeType = SizeType.Absolute,
                                             .Height = 29})
        columns(0).ViewColumns(3).ViewRows(2).ViewCells.Add(New ViewCell() With {
                                                            .Control = _cfg.Fields.SalesOrderLine_OriginalServiceContractIDFilterComboBox_Label,
                                                            .WidthSizeType = SizeType.Absolute,
                                                            .Width = 170,
                                                            .Padding = New Padding(0, 0, 0, 6)})
        columns(0).ViewColumns(3).ViewRows(2).ViewCells.Add(New ViewCell() With {
                                                            .Control = _cfg.Fields.SalesOrderLine_OriginalServiceContractIDFilterComboBox,
                                                            .WidthSizeType = SizeType.Percent,
                                                            .Width = 100,
                                                            .Padding = New Padding(0, 0, 0, 6)})

        ' The grid section has a single full-width column, and its one row is 100 percent high, so
        ' the grid fills the section.
        columns(1).AddViewColumn(New ViewColumn() With {
                           .WidthSizeType = SizeType.Percent,
                           .Width = 100,
                        .Padding = New Padding(10, 10, 10, 10)})

        columns(1).ViewColumns(0).AddViewRow(New ViewRow() With {
                                             .HeightSizeType = SizeType.Percent,
                                             .Height = 100})
        ' The grid keeps the same 6 bottom padding as the other cells, which leaves a small gap
        ' above the button strip.
        columns(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                .Control = _cfg.Fields.SalesOrderLineGrid,
                                                .WidthSizeType = SizeType.Percent,
                                                .Width = 100,
                                             .Padding = New Padding(0, 0, 0, 6)})

        ' The third section is added only after the first two are filled. It must exist before
        ' columns(2) is used on the next lines, or that index would be out of range.
        columns.Add(New ViewSection() With {
                        .HeightSizeType = SizeType.Absolute,
                        .Height = 35})
        ' This column has no size or padding set, so it relies on the defaults of ViewColumn.
        columns(2).AddViewColumn(New ViewColumn)
        columns(2).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                 .HeightSizeType = SizeType.Absolute,
                                                 .Height = 30})
        ' An empty cell with no control or size comes first in the row, ahead of the two buttons.
        ' Removing it changes where they sit in the strip.
        columns(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell())
        ' Cancel and Save are each a fixed 100 wide with 10 right padding, which spaces them apart
        ' and away from the right edge.
        columns(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                                .Control = _cfg.Fields.SalesOrderLineCancelButton,
                                                                .WidthSizeType = SizeType.Absolute,
                                                                .Width = 100,
                                                                .Padding = New Padding(0, 0, 10, 0)})
        ' Save is added after Cancel, so it comes last in the row.
        columns(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                                .Control = _cfg.Fields.SalesOrderLineSaveButton,
                                                                .WidthSizeType = SizeType.Absolute,
                                                                .Width = 100,
                                                                .Padding = New Padding(0, 0, 10, 0)})

        'Create panel
        Dim salesOrderLineViewSectionsPanel As New Panel(columns) With {
            .AutoScrollMinSize = New Size(1150, 447),
            .AutoScroll = True
        }
        ' AutoScroll together with the 1150 by 447 minimum size makes the panel scroll instead of
        ' squeezing the fixed 940 of columns and 132 of section height when the tab is smaller.
        Return salesOrderLineViewSectionsPanel
    End Function

End Class
End Namespace
