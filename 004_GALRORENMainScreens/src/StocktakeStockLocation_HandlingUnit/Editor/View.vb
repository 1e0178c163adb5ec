Imports RalnoRo.WinForms.Constants.View
Imports RalnoRo.WinForms.Helpers.PrintHelper
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views

Namespace StocktakeStockLocation_HandlingUnit.Editor
Public Class View
    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

    Public Function CreateScreen() As LayoutPanel

        Dim views As New List(Of ViewSection)

#Region " HEADER PANEL "

#Region " SECTION 0 "

        ' add the header section
        views.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 88})

        ' add the column to the header section
        views(0).AddViewColumn(New ViewColumn With {.Id = HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})

        ' add a row to the header column
        views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})

        ' add cells to the rows we just created
        views(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

        ' add another row to the header columns
        views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})

        ' add cells to the rows we just created
        views(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
#End Region

#End Region

#Region " CONTENT PANEL "

        ' This becomes views(1); the header must stay first, because all the views(0) calls above
        ' address it by index.
        views.Add(New ViewSection)                'CONTENT PANEL

        views(1).AddViewColumn(New ViewColumn With {.Id = CONTENT_PANEL})
        ' A new main panel is built on each CreateScreen call, inset 5 pixels on each side.
        views(1).ViewColumns(0).AddViewRow(New ViewRow With {.ViewCells = {New ViewCell With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}}.ToList})

#End Region

        Return New LayoutPanel(views) With {.Id = SCREEN_PANEL}

    End Function

#Region " MAIN PANEL "

    Private Function GetMainPanel() As Panel
        Dim views As New List(Of ViewSection)

#Region " SECTION 0 "

        ' 107 = three 29-pixel rows plus 10 top and 10 bottom padding.
        views.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 107})

        ' add first column to the section
        views(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 400, .Padding = New Padding(10, 10, 10, 10)})

        ' add rows to the one column in the main fields panel
        views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})

        ' add cells to the rows we just created
        views(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HandlingUnitStockLocationNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 105, .Padding = New Padding(0, 0, 0, 6)})
        views(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HandlingUnitStockLocationNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        views(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.StockCageCountTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 105, .Padding = New Padding(0, 0, 0, 6)})
        views(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.StockCageCountTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        ' add another row to the main fields panel
        views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        views(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.StocktakeIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 105, .Padding = New Padding(0, 0, 0, 6)})
        views(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.StocktakeIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

#End Region

        ' the buttons section
        views.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 55})

        ' add a column and row to the buttons section
        views(1).AddViewColumn(New ViewColumn With {.Padding = New Padding(5, 0, 5, 10)})
        ' A 5-pixel row holding only the separator line above the buttons.
        views(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 5})
        views(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = New RalnoRo.WinForms.Controls.Separators.Separator()})

        ' The section height 55 = this 40 row, the 5-pixel separator row and the 10-pixel bottom
        ' padding.
        views(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 40})
        ' This cell holds no control and is placed before the two fixed 100-pixel buttons, so they
        ' sit after it at the end of the row.
        views(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell)
        ' The 10-pixel right padding is the gap between Close and Save; Save has none and sits at
        ' the row edge.
        views(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})           ' add the cancel button
        views(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})                                              ' add the save button

        Return New Panel(views)
    End Function

#End Region
End Class
End Namespace
