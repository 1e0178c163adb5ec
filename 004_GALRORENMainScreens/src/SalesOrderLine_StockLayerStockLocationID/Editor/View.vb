' Builds the editor screen for a sales order line's stock layer and stock location as a nested
' grid of sections, columns, rows and cells, and places in it controls that already exist on the
' configuration's Fields object. CreateScreen makes a coloured header with a title and subtitle,
' then a content area that holds the panel from GetMainPanel. GetMainPanel lays out two
' fixed-width columns of label and text box pairs, then a footer with a separator and the Cancel
' and Save buttons. Rows and cells are reached by position right after they are added, so the
' order of the Add calls must match the indexes used.
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Forms
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Views

Namespace SalesOrderLine_StockLayerStockLocationID.Editor
	Public Class View
		''' <summary>
		''' Supplies every control placed on the screen except the separator; the view only arranges
		''' these controls and never creates them.
		''' </summary>
		Private ReadOnly _cfg As Configuration
		Public Sub New(config As Configuration)
			_cfg = config
		End Sub
		''' <summary>
		''' Returns the whole screen. The header is a fixed section, and the content section holds
		''' one cell whose control is the panel built by GetMainPanel, so this method calls that one
		''' once.
		''' </summary>
		Public Function CreateScreen() As Panels.LayoutPanel
			' Header height is 88: two 32-pixel rows plus 10 pixels of padding above and below
			' make 84, leaving a few pixels spare.
			Dim rows As New List(Of ViewSection) From {
				New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 88}
			}

			' The header column takes its colours from MAINFORMSV, so the header matches the
			' application colour rather than a value fixed here.
			rows(0).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
			' Each row is added before cells go into it, because ViewRows(0) on the next line only
			' exists after this call.
			rows(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
			rows(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
			' The second header row is index 1 on the next line; adding rows in another order
			' would put the subtitle in the wrong row or fail on a missing index.
			rows(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
			rows(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

			' This section sets no height size type, so its height comes from ViewSection's
			' defaults rather than a fixed value like the header's.
			rows.Add(New ViewSection())
			rows(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
			' The content cell has 5 pixels of padding on the left and right only, so the main
			' panel meets the header with no top gap.
			rows(1).ViewColumns(0).AddViewRow(New ViewRow With {
				  .ViewCells = New List(Of ViewCell) From {
					New ViewCell With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}
				  }
			  })


			' The outer panel gets the screen id; the header and content columns carry their own
			' ids from the same constants class.
			Return New Panels.LayoutPanel(rows) With {
				.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL
			}
		End Function
		''' <summary>
		''' Builds the body as two sections: a 339-pixel field area with two side-by-side columns,
		''' then a 55-pixel footer with the buttons.
		''' </summary>
		Private Function GetMainPanel() As Panels.Panel
			' 339 fits the left column exactly: 11 rows of 29 pixels make 319, plus 10 pixels of
			' padding at the top and bottom gives 339.
			Dim rows As New List(Of ViewSection) From {
				New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 339}
			}

			' Both columns are 500 pixels wide with 10 pixels of padding on each side, which
			' leaves 480 pixels for each row's cells.
			rows(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 500, .Padding = New Padding(10, 10, 10, 10)})
			rows(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			' Left column labels are 165 pixels wide and text boxes take a 100 percent share of
			' what is left, 315 pixels of the 480. The 6-pixel bottom padding on each cell keeps
			' the 29-pixel rows apart visually.
			rows(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.AssetSerialNoTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 165, .Padding = New Padding(0, 0, 0, 6)})
			rows(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.AssetSerialNoTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
			rows(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			rows(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.WorkFlowTypeNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 165, .Padding = New Padding(0, 0, 0, 6)})
			rows(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.WorkFlowTypeNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
			rows(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			rows(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ConsignmentClientNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 165, .Padding = New Padding(0, 0, 0, 6)})
			rows(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ConsignmentClientNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
			rows(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			rows(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.CompositeOwnerClientNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 165, .Padding = New Padding(0, 0, 0, 6)})
			rows(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.CompositeOwnerClientNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
			rows(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			rows(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.AssetTypeNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 165, .Padding = New Padding(0, 0, 0, 6)})
			rows(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.AssetTypeNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
			rows(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			rows(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.AssetModelNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 165, .Padding = New Padding(0, 0, 0, 6)})
			rows(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.AssetModelNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
			rows(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			rows(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ModelGroupNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 165, .Padding = New Padding(0, 0, 0, 6)})
			rows(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ModelGroupNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
			rows(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			rows(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ServiceContractFullNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 165, .Padding = New Padding(0, 0, 0, 6)})
			rows(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ServiceContractFullNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
			rows(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			rows(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.AssetStatusNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 165, .Padding = New Padding(0, 0, 0, 6)})
			rows(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.AssetStatusNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
			rows(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			rows(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.CriticalFailureCategoryNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 165, .Padding = New Padding(0, 0, 0, 6)})
			rows(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.CriticalFailureCategoryNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
			rows(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			rows(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ReturnReasonNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 165, .Padding = New Padding(0, 0, 0, 6)})
			rows(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ReturnReasonNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
			' The right column repeats the left column's pattern but with 185-pixel labels, and it
			' has only six rows, 174 pixels plus padding, so it sits shorter than the 339-pixel
			' section.
			rows(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Absolute, .Width = 500, .Padding = New Padding(10, 10, 10, 10)})
			rows(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			rows(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.StockLocationFullNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 185, .Padding = New Padding(0, 0, 0, 6)})
			rows(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.StockLocationFullNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
			rows(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			rows(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ParentStockLocationFullNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 185, .Padding = New Padding(0, 0, 0, 6)})
			rows(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ParentStockLocationFullNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
			rows(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			rows(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.SuggestedStockCageStockLocationNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 185, .Padding = New Padding(0, 0, 0, 6)})
			rows(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.SuggestedStockCageStockLocationNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
			rows(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			rows(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.SuggestedParentStockLocationFullNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 185, .Padding = New Padding(0, 0, 0, 6)})
			rows(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.SuggestedParentStockLocationFullNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
			rows(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			' This row holds three cells. The 185-pixel label and the 180-pixel button use 365 of
			' the 480 pixels, so the layer count text box gets at most 115 pixels.
			rows(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.LayerCountTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 185, .Padding = New Padding(0, 0, 0, 6)})
			rows(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.LayerCountTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
			' The button's 6 pixels of left padding separate it from the text box; its bottom
			' padding matches the other cells so the row lines up.
			rows(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Main_AddStockCageButton, .WidthSizeType = SizeType.Absolute, .Width = 180, .Padding = New Padding(6, 0, 0, 6)})
			rows(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			' This row packs two label and text box pairs side by side.
			rows(0).ViewColumns(1).ViewRows(5).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.StockCageStockLocationNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 185, .Padding = New Padding(0, 0, 0, 6)})
			rows(0).ViewColumns(1).ViewRows(5).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.StockCageStockLocationNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
			' The second pair is absolute: a 65-pixel label with 15 pixels of left padding, then a
			' 50-pixel box. With the 185-pixel first label, 300 of the 480 pixels are fixed,
			' leaving 180 for the first text box.
			rows(0).ViewColumns(1).ViewRows(5).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.StockLayerStockLocationNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 65, .Padding = New Padding(15, 0, 0, 6)})
			rows(0).ViewColumns(1).ViewRows(5).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.StockLayerStockLocationNameTextBox, .WidthSizeType = SizeType.Absolute, .Width = 50, .Padding = New Padding(0, 0, 0, 6)})

			' Footer height 55 matches its contents: a 5-pixel separator row, a 40-pixel button
			' row and 10 pixels of bottom padding on the column.
			rows.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 55})
			' rows(1) here is the footer just added to this method's own list, not the content
			' section of CreateScreen.
			rows(1).AddViewColumn(New ViewColumn() With {.Padding = New Padding(5, 0, 5, 10)})
			rows(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 5})
			' A new separator is created on each call, unlike every other control, which comes
			' from the configuration.
			rows(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = New Separators.Separator()})
			rows(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 40})
			' This empty cell has no width settings and sits first in the row, before the two
			' 100-pixel button cells.
			rows(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell())
			' Cancel has 10 pixels of right padding to keep it apart from Save; both buttons have
			' 10 pixels of top padding so they sit below the separator.
			rows(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
			rows(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})

			' Returns a plain Panel rather than a LayoutPanel with an id, because CreateScreen
			' puts it inside its content cell.
			Return New Panels.Panel(rows)
		End Function
	End Class
End Namespace
