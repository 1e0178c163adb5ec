' Builds two scrollable layout panels for the details view: one for model groups and one for model
' group items. Each panel stacks three sections: a fixed-height filter header, a grid section that
' fills the remaining height, and a 35-pixel row holding the cancel and save buttons. Both methods
' place controls they read from the shared _cfg.Fields rather than creating them, so those
' controls are configured elsewhere. The two methods differ only in which controls they place, the
' header height and the scroll minimum height.
Namespace Client.Details
Partial Public Class View

    ''' <summary>
    ''' Lays out the model group panel, whose header holds a single filter: a labelled active
    ''' checkbox.
    ''' </summary>
    Private Function GetModelGroup_RepatAssetPanel() As RalnoRo.WinForms.Layout.Panels.Panel
        Dim sections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)

        'GRID
        sections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 39})
        ' Sections 0 and 1 must both be added before the indexed calls below, since sections(0)
        ' and sections(1) are looked up by position. The 100 percent height gives the grid
        ' whatever is left after the absolute 39-pixel header and the 35-pixel button section.
        sections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100})
        ' The header's first column takes percentage width and holds only an empty cell, so the
        ' filter column added next keeps its fixed width to its right.
        sections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
        sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.WidthSizeType = SizeType.Percent, .Width = 100})

        ' The filter column is fixed at 500 pixels. Inside it, the 150-pixel label cell leaves the
        ' rest of the width to the 100 percent control cell. The header height of 39 equals this
        ' column's single 29-pixel row plus 10.
        sections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = SizeType.Absolute, .Width = 500, .Padding = New Padding(10, 10, 10, 10)})
        sections(0).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        ' Label and control share one row, and each has 6 pixels of bottom padding so the filter
        ' sits slightly above the row's bottom edge.
        sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ModelGroup_RepatAsset_IsActiveFilterCheckBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ModelGroup_RepatAsset_IsActiveFilterCheckBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        sections(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
        sections(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100})
        ' The grid fills its single column and row, both set to 100 percent.
        sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ModelGroup_RepatAssetGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        'ACTION BUTTONS
        sections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 35})
        ' The button column is created with default sizing, unlike the other columns, which all
        ' set their width explicitly.
        sections(2).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn())
        sections(2).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 30})
        ' This empty cell has no control and no size set, and it comes before the two 100-pixel
        ' buttons in the row. The buttons therefore follow it in cancel-then-save order, each with
        ' 10 pixels of right padding.
        sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell())
        sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ModelGroup_RepatAssetCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
        sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ModelGroup_RepatAssetSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})

        ' AutoScroll with a 1150 by 298 minimum makes the panel show scrollbars instead of
        ' squeezing the layout when the host is smaller than that.
        Return New RalnoRo.WinForms.Layout.Panels.Panel(sections) With {.AutoScrollMinSize = New System.Drawing.Size(1150, 298), .AutoScroll = True}

    End Function

    ''' <summary>
    ''' Lays out the model group item panel. It uses the same three-section structure as the model
    ''' group panel, but its header holds three stacked filters: asset type, model group and a
    ''' not-default checkbox.
    ''' </summary>
    Private Function GetModelGroupItem_RepatAssetPanel() As RalnoRo.WinForms.Layout.Panels.Panel
        Dim sections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)


        'GRID
        sections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 97})
        ' Section 0 is declared just above with an absolute height of 97, which equals the three
        ' 29-pixel filter rows (87) plus 10, following the same row-plus-10 sizing as the 39-pixel
        ' header of the other panel.
        sections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100})
        sections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
        sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.WidthSizeType = SizeType.Percent, .Width = 100})

        sections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = SizeType.Absolute, .Width = 500, .Padding = New Padding(10, 10, 10, 10)})
        sections(0).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ModelGroupItem_RepatAsset_AssetTypeIDFilterComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ModelGroupItem_RepatAsset_AssetTypeIDFilterComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        ' Each AddViewRow call appends a new row, so ViewRows(1) and ViewRows(2) only exist after
        ' the matching call. These calls must stay in this order before their cells are added.
        sections(0).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        sections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ModelGroupItem_RepatAsset_ModelGroupIDFilterComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ModelGroupItem_RepatAsset_ModelGroupIDFilterComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        sections(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ModelGroupItem_RepatAsset_IsNotDefaultFilterCheckBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ModelGroupItem_RepatAsset_IsNotDefaultFilterCheckBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        sections(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
        sections(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100})
        ' As in the other panel, the grid takes all height left after the 97-pixel header and the
        ' 35-pixel button section.
        sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ModelGroupItem_RepatAssetGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        'ACTION BUTTONS
        sections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 35})
        sections(2).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn())
        sections(2).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 30})
        ' An empty leading cell comes before the cancel and save buttons, matching the button row
        ' of the model group panel.
        sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell())
        sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ModelGroupItem_RepatAssetCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
        sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ModelGroupItem_RepatAssetSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})

        ' The minimum scroll height of 356 is 58 more than the other panel's 298, and 58 is
        ' exactly the header difference of 97 minus 39. If the header rows change, this minimum
        ' needs the same adjustment.
        Return New RalnoRo.WinForms.Layout.Panels.Panel(sections) With {.AutoScrollMinSize = New System.Drawing.Size(1150, 356), .AutoScroll = True}

    End Function
End Class
End Namespace
