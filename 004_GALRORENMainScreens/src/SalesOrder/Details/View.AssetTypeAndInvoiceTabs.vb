' Builds two scrollable layout panels for the sales order details view. One holds select-all and
' deselect-all buttons above an asset type grid; the other holds two labelled invoice group combo
' boxes. Each method starts a list of view sections, adds columns to a section, rows to a column
' and cells to a row, then wraps the list in a Panel. Every control placed comes from _cfg.Fields,
' so those controls must already exist when either method runs. Both panels end with a
' fixed-height footer row: an empty cell, then Cancel, then Save.
Namespace SalesOrder.Details
Partial Public Class View

#Region "AssetType"
    Private Function GetSalesOrderAssetTypePanel() As RalnoRo.WinForms.Layout.Panels.Panel

        ' The header section is fixed at 68 high. The grid section takes 100 percent of whatever
        ' height is left.
        Dim srvs As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {
            New RalnoRo.WinForms.Layout.Views.ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 68},
            New RalnoRo.WinForms.Layout.Views.ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100}}
        With srvs
            ' Later lines reach columns and rows by index in the order these Add calls create
            ' them. Moving or removing a call changes what ViewColumns(n) and ViewRows(n) refer
            ' to.
            .Item(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 200, .Padding = New Padding(10, 10, 10, 10)})
            .Item(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' Each button is 160 wide inside the 200-wide column. The bottom padding of 6
            ' separates the two stacked 29-high rows.
            .Item(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SalesOrderAssetType_SelectAllButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 0, 6)})

            .Item(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            .Item(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SalesOrderAssetType_DeselectAllButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 0, 6)})

            ' This second header column spans the remaining width with one control-less cell,
            ' leaving empty space beside the buttons.
            .Item(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            .Item(0).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            .Item(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.WidthSizeType = SizeType.Percent, .Width = 100})

            .Item(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            .Item(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
            ' The grid is the only control in the percent-sized section, so it stretches to fill
            ' the height between the header and the footer.
            .Item(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SalesOrderAssetTypeGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' The footer is appended after the initial two-item list, so it becomes Item(2), which
            ' is why the next lines index 2.
            .Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 35})
            .Item(2).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn)
            .Item(2).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 30})
            ' This cell has no control and no explicit size, so it takes the default sizing ahead
            ' of the two 100-wide buttons.
            .Item(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell)
            ' Cancel is added before Save, so within the row it comes first, to Save's left.
            .Item(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SalesOrderAssetTypeCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
            .Item(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.SalesOrderAssetTypeSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})

        End With

        ' AutoScroll with a minimum size of 1150 by 298 gives the content at least that area. A
        ' smaller panel scrolls instead of shrinking the layout further.
        Return New RalnoRo.WinForms.Layout.Panels.Panel(srvs) With {
            .AutoScrollMinSize = New Size(1150, 298),
            .AutoScroll = True}

    End Function
#End Region

#Region "Invoice Settings Panel"
    ''' <summary>
    ''' Unlike the asset type panel, this one starts with a single 100-percent section. Its footer
    ''' is appended later as Item(1).
    ''' </summary>
    Private Function GetInvoiceSettingsPanel() As RalnoRo.WinForms.Layout.Panels.Panel

        Dim srvs As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {
            New RalnoRo.WinForms.Layout.Views.ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100}}
        With srvs
            ' The 350-wide column puts each 135-wide label and its combo box on one 29-high row.
            ' The combo box takes the rest of the column width.
            .Item(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 350, .Padding = New Padding(10, 10, 10, 10)})
            .Item(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            .Item(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ClientInvoiceGroupTypeIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 135, .Padding = New Padding(0, 0, 0, 6)})
            .Item(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ClientInvoiceGroupTypeIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            .Item(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            .Item(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ClientInvoiceGroupIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 135, .Padding = New Padding(0, 0, 0, 6)})
            .Item(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ClientInvoiceGroupIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' This second column has one empty percent-sized cell. It fills the width to the right
            ' of the combo boxes.
            .Item(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            .Item(0).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
            .Item(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.WidthSizeType = SizeType.Percent, .Width = 100})

            ' This footer has the same 35-high structure as the asset type footer but sits at
            ' index 1, because only one section preceded it.
            .Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 35})
            .Item(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn)
            .Item(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 30})
            .Item(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell)
            .Item(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.InvoiceSettingsCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
            .Item(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.InvoiceSettingsSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})

        End With

        ' The minimum scroll height is 447 here, against 298 for the asset type panel. The width
        ' of 1150 is the same.
        Return New RalnoRo.WinForms.Layout.Panels.Panel(srvs) With {
            .AutoScrollMinSize = New Size(1150, 447),
            .AutoScroll = True}

    End Function
#End Region

End Class
End Namespace
