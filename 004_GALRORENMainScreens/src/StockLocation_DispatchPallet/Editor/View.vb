Imports RalnoRo.WinForms.Controls.Separators
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views

Namespace StockLocation_DispatchPallet.Editor
    ''' <summary>
    ''' Lays out the dispatch pallet editor from the fields held in the Configuration: a header with title
    ''' and subtitle, then the editor panel. Written after StockLocation_MoveHandlingUnit.Editor.
    ''' </summary>
    Public Class View
        ''' <summary>
        ''' The Configuration whose Fields supply every control on this editor. It is set once in
        ''' the constructor, and a Nothing value only fails when _cfg.Fields is first read.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Builds an 88 px header section and, below it, a content section holding the panel from
        ''' GetMainPanel.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel
            ' 88 = 10 px top padding + 32 + 32 + 10 px bottom padding, which exactly fits the two
            ' header rows.
            Dim s As New List(Of ViewSection) From {
                New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 88}}
            s(0).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
            s(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            s(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            ' The subtitle goes into ViewRows(1), which exists only after this second AddViewRow,
            ' so the order of these calls matters.
            s(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            s(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

            ' The content section is added without a height or size type, unlike the fixed 88 px
            ' header.
            s.Add(New ViewSection())
            s(1).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
            ' The editor panel fills one cell with 5 px padding on its left and right.
            s(1).ViewColumns(0).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {
                New ViewCell() With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}}})

            Return New LayoutPanel(s) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
        End Function

        ''' <summary>
        ''' Editor panel: one label and control row per field (29 high each, plus 10 top and 10
        ''' bottom padding) in a 450-wide column, then a separator and the buttons.
        ''' </summary>
        Private Function GetMainPanel() As Panel
            ' 107 = 10 px top padding + 3 rows × 29 px + 10 px bottom padding. Each field row
            ' added here needs this height raised by 29 to keep that sum.
            Dim s As New List(Of ViewSection) From {
                New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 107}}
            ' A fixed 450 px column. In each row below, the label cell is fixed at 200 px and the
            ' control cell is sized by percent; both have 6 px bottom padding.
            s(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Absolute, .Width = 450, .Padding = New Padding(10, 10, 10, 10)})
            s(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            s(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.LayerCountTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 200, .Padding = New Padding(0, 0, 0, 6)})
            s(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.LayerCountTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            s(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            s(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.LocationIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 200, .Padding = New Padding(0, 0, 0, 6)})
            s(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.LocationIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            ' Third field row. Its index 2 depends on the two AddViewRow calls above coming first.
            s(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            s(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ParentStockLocationNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 200, .Padding = New Padding(0, 0, 0, 6)})
            s(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ParentStockLocationNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' 55 = 5 px separator row + 40 px button row + the column's 10 px bottom padding.
            s.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 55})
            s(1).AddViewColumn(New ViewColumn() With {.Padding = New Padding(5, 0, 5, 10)})
            s(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 5})
            ' The separator sits alone in a 5 px row above the buttons.
            s(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = New Separator})
            s(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 40})
            ' An empty first cell comes before the buttons. Cancel and Save follow it, each fixed
            ' at 100 px with 10 px top and right padding.
            s(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell())
            s(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
            s(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})

            Return New Panel(s)
        End Function
    End Class
End Namespace
