' Builds the move-handling-unit editor screen as nested sections, columns, rows and cells, each
' cell holding a control taken from the Configuration's Fields. CreateScreen stacks a fixed-height
' header with title and subtitle over a content section whose single cell holds the panel from
' GetMainPanel. GetMainPanel lays out four label and text box rows above a footer with a separator
' and the Cancel and Save buttons. No controls are created here apart from the separator, so the
' Fields controls must already exist when CreateScreen runs.
Imports RalnoRo.WinForms.Controls.Separators
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views

Namespace StockLocation_MoveHandlingUnit.Editor
	Public Class View
        ''' <summary>
        ''' Source of every control placed on the screen; it is set once in the constructor.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
		Public Sub New(config As Configuration)
			_cfg = config
		End Sub

		Public Function CreateScreen() As LayoutPanel
			Dim s As New List(Of ViewSection) From {
				New ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 88}}
			' The header column carries the Id and colours; its two 32-high rows follow, and
			' ViewRows(0) and ViewRows(1) below assume each AddViewRow appends in call order.
			s(0).AddViewColumn(New ViewColumn() With {.Id = Global.RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
			s(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 32})
			s(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})
			s(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 32})
			s(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})

			' Unlike the header, the content section is given no height here, so its size is left
			' to the ViewSection defaults.
			s.Add(New ViewSection())
			s(1).AddViewColumn(New ViewColumn() With {.Id = Global.RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
			s(1).ViewColumns(0).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {
				New ViewCell() With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}}})

			' Both sections are wrapped in one LayoutPanel tagged with the screen panel Id.
			Return New LayoutPanel(s) With {.Id = Global.RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
		End Function

		Private Function GetMainPanel() As Panel
			Dim s As New List(Of ViewSection) From {
				New ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 136}}
			' Width 400 holds a 150-wide label plus a text box; with TableLayoutPanel-style
			' sizing, the Percent cell gets what is left, 400 - 20 padding - 150 = 230.
			s(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 400, .Padding = New Padding(10, 10, 10, 10)})
			' Four 29-high rows plus 10 top and 10 bottom padding give 4 * 29 + 20 = 136, the
			' section height set above, and the 6 bottom padding in each cell leaves 23 for the
			' control.
			s(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
			s(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.StockLocationNameTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
			s(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.StockLocationNameTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
			s(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
			s(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.CurrentLocationNameTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
			s(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.CurrentLocationNameTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
			s(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
			s(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.CurrentParentStockLocationNameTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
			s(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.CurrentParentStockLocationNameTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
			s(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
			s(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ParentStockLocationNameTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
			s(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ParentStockLocationNameTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

			' 55 covers the 5-high separator row, the 40-high button row and the column's 10
			' bottom padding, 5 + 40 + 10 = 55.
			s.Add(New ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 55})
			s(1).AddViewColumn(New ViewColumn() With {.Padding = New Padding(5, 0, 5, 10)})
			s(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 5})
			s(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = New Separator})
			s(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 40})
			' An empty cell with no control takes the first slot of the row, ahead of the two
			' 100-wide button cells.
			s(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell())
			' Cancel has 10 right padding so it sits apart from Save, which follows it with none.
			s(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
			s(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})

			Return New Panel(s)
		End Function
	End Class
End Namespace
