' Builds the sales order line editor screen as a nested layout description of sections, columns,
' rows and cells, which LayoutPanel and Panel turn into the visible screen. CreateScreen makes a
' fixed-height header holding a title and a subtitle label, above a content section whose single
' cell holds the panel from GetMainPanel. GetMainPanel stacks eight label-and-input pairs in a
' 500-pixel column, followed by a separator and a Cancel and a Save button. Every label, input and
' button comes from the Fields of the Configuration given to the constructor, so those controls
' must exist before CreateScreen runs.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Separators
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views

Namespace SalesOrderLine.Editor

Public Class View
    ''' <summary>
    ''' Both methods read their controls from this configuration; the view creates none of them
    ''' except the panels and the separator.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Returns the whole screen; each call builds a new layout and a new inner panel but places the
    ''' same configured control instances.
    ''' </summary>
    Public Function CreateScreen() As LayoutPanel

        Dim viewStructure As New List(Of ViewSection)
        ' The two 32-pixel rows plus the column's 10-pixel top and bottom padding add up to 84 of
        ' these 88 pixels.
        viewStructure.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 88})
        ' The code reaches sections, columns and rows by position (0, 1, ...), so each index is
        ' valid only because the matching Add call came just before it.
        viewStructure(0).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = ApplicationColor, .ForeColor = ForeColor, .Padding = New Padding(10, 10, 10, 10)})
        viewStructure(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        viewStructure(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
        ' This second AddViewRow must run before ViewRows(1) is used on the next line; reordering
        ' these calls shifts the indexes.
        viewStructure(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        viewStructure(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
        ' The content section sets no size type or height, unlike the fixed header above it.
        viewStructure.Add(New ViewSection)
        viewStructure(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
        ' The main panel sits in a single cell with 5 pixels of padding on the left and right
        ' only.
        viewStructure(1).ViewColumns(0).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = GetMainPanel, .Padding = New Padding(5, 0, 5, 0)}}})
        Return New LayoutPanel(viewStructure) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

    End Function

    Private Function GetMainPanel() As Panel
        Dim mainPanelStructure As New List(Of ViewSection)
        ' 252 is eight rows of 29 pixels (232) plus the column's 10-pixel padding above and below.
        mainPanelStructure.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 252})
        ' With 10 pixels of padding on each side, 480 pixels remain; each 130-pixel label cell
        ' leaves 350 for its 100-percent input cell, if percent widths share what the absolute
        ' widths leave.
        mainPanelStructure(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 500, .Padding = New Padding(10, 10, 10, 10)})

        ' Each of the eight rows follows the same pattern: an absolute 29-pixel row, a 130-pixel
        ' label cell, then an input cell at 100 percent. The 6-pixel bottom padding on both cells
        ' is the gap between rows.
        mainPanelStructure(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        mainPanelStructure(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AssetSerialNoTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 130, .Padding = New Padding(0, 0, 0, 6)})
        mainPanelStructure(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AssetSerialNoTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        mainPanelStructure(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        mainPanelStructure(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.OriginalAssetTypeIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 130, .Padding = New Padding(0, 0, 0, 6)})
        mainPanelStructure(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.OriginalAssetTypeIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        mainPanelStructure(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        mainPanelStructure(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.OriginalAssetModelIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 130, .Padding = New Padding(0, 0, 0, 6)})
        mainPanelStructure(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.OriginalAssetModelIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        mainPanelStructure(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        mainPanelStructure(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.OriginalManufacturerIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 130, .Padding = New Padding(0, 0, 0, 6)})
        mainPanelStructure(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.OriginalManufacturerIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        mainPanelStructure(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        mainPanelStructure(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.OriginalManufactureYearComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 130, .Padding = New Padding(0, 0, 0, 6)})
        mainPanelStructure(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.OriginalManufactureYearComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        mainPanelStructure(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        mainPanelStructure(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.OriginalServiceContractIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 130, .Padding = New Padding(0, 0, 0, 6)})
        mainPanelStructure(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.OriginalServiceContractIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        mainPanelStructure(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        mainPanelStructure(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SuggestedOwnerClientIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 130, .Padding = New Padding(0, 0, 0, 6)})
        mainPanelStructure(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SuggestedOwnerClientIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        mainPanelStructure(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        mainPanelStructure(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientPalletRefTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 130, .Padding = New Padding(0, 0, 0, 6)})
        mainPanelStructure(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientPalletRefTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        ' 55 pixels is the 5-pixel separator row plus the 40-pixel button row plus the column's
        ' 10-pixel bottom padding.
        mainPanelStructure.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 55})
        mainPanelStructure(1).AddViewColumn(New ViewColumn With {.Padding = New Padding(5, 0, 5, 10)})
        mainPanelStructure(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 5})
        ' A new Separator is created on each call, unlike the configured controls, which are
        ' reused.
        mainPanelStructure(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = New Separator})

        mainPanelStructure(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 40})
        ' The empty cell holds no control and sets no width, so it sits before the two fixed
        ' 100-pixel button cells that follow.
        mainPanelStructure(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell)
        ' Cancel comes before Save, and its 10-pixel right padding is the gap between the two
        ' buttons; both use 10-pixel top padding within the 40-pixel row.
        mainPanelStructure(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
        mainPanelStructure(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})

        ' This panel becomes the single cell of the content section built in CreateScreen.
        Return New Panel(mainPanelStructure)
    End Function

End Class

End Namespace
