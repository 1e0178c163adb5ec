' Builds the layout for the stock-location move editor: an 88-pixel header holding a title and
' subtitle, above a content area that holds a main panel. The constructor stores a Configuration,
' and both methods read controls from its Fields, so those controls must exist before CreateScreen
' runs. CreateScreen calls GetMainPanel while it assembles the content section, so each call
' builds a new main panel. The main panel stacks six label and text box rows above a separator and
' a Cancel and Save button row. The only controls this code creates itself are the separator and
' one empty cell.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls.Separators
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views
Namespace StockLocation_Move.Editor
Public Class View
    ''' <summary>
    ''' Holds the configuration given to the constructor; both methods read it through its Fields.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    Public Sub New(config As Configuration)
        _cfg = config
    End Sub
    Public Function CreateScreen() As LayoutPanel
        Dim sectionList As New List(Of ViewSection)
        ' Two 32-pixel rows plus 10 pixels of padding at the top and at the bottom take 84 of the
        ' 88 pixels in this header.
        sectionList.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 88})
        sectionList(0).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
        ' Rows are later reached by index, so ViewRows(0) and ViewRows(1) depend on the order in
        ' which AddViewRow is called.
        sectionList(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        sectionList(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
        sectionList(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        sectionList(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
        ' Unlike the header, this content section sets no height type or height.
        sectionList.Add(New ViewSection)
        sectionList(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
        ' The main panel is built here, inside a single cell that has 5 pixels of padding on the
        ' left and the right.
        sectionList(1).ViewColumns(0).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}}})
        ' The outer panel gets the screen id; the header and content columns carry their own ids.
        Return New LayoutPanel(sectionList) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
    End Function
    ''' <summary>
    ''' Builds six label and text box rows in a fixed-size section, then a section with a separator
    ''' and the Cancel and Save buttons, and returns them as one Panel.
    ''' </summary>
    Private Function GetMainPanel() As Panel
        Dim sectionList As New List(Of ViewSection)
        ' 194 equals six 29-pixel rows (174) plus 10 pixels of padding at the top and at the
        ' bottom.
        sectionList.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 194})
        ' After 10 pixels of padding on each side, a 240-pixel label leaves 190 pixels of the 450
        ' for the text box in each row.
        sectionList(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 450, .Padding = New Padding(10, 10, 10, 10)})
        sectionList(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        ' Each row gets its label first and then its text box, and each cell has 6 pixels of
        ' bottom padding inside the 29-pixel row; the row index in each ViewRows call must match
        ' the order of the AddViewRow calls above it.
        sectionList(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.StockLocationNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 240, .Padding = New Padding(0, 0, 0, 6)})
        sectionList(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.StockLocationNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        sectionList(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        sectionList(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.StockLocationTypeNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 240, .Padding = New Padding(0, 0, 0, 6)})
        sectionList(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.StockLocationTypeNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        sectionList(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        sectionList(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CurrentLocationNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 240, .Padding = New Padding(0, 0, 0, 6)})
        sectionList(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CurrentLocationNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        sectionList(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        sectionList(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CurrentStockLocationStockLocationNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 240, .Padding = New Padding(0, 0, 0, 6)})
        sectionList(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CurrentStockLocationStockLocationNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        sectionList(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        sectionList(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CurrentHandlingUnitStockLocationNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 240, .Padding = New Padding(0, 0, 0, 6)})
        sectionList(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CurrentHandlingUnitStockLocationNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        sectionList(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        sectionList(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ParentStockLocationNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 240, .Padding = New Padding(0, 0, 0, 6)})
        sectionList(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ParentStockLocationNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        ' 55 equals the 5-pixel separator row, the 40-pixel button row and the column's 10-pixel
        ' bottom padding.
        sectionList.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 55})
        sectionList(1).AddViewColumn(New ViewColumn With {.Padding = New Padding(5, 0, 5, 10)})
        sectionList(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 5})
        sectionList(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = New Separator})
        sectionList(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 40})
        ' This cell has no control and no width set, and it comes before the two 100-pixel button
        ' cells.
        sectionList(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell)
        ' The 10-pixel right padding leaves a gap between Cancel and Save, and the 10-pixel top
        ' padding sets both buttons lower in the 40-pixel row.
        sectionList(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
        sectionList(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})
        Return New Panel(sectionList)
    End Function
End Class
End Namespace
