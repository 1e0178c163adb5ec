' Builds the layout panels for two foreign-asset tabs: one lists model groups, the other lists
' model group items. Each method returns a new scrollable panel made of three stacked sections: a
' header strip with filter controls on the right, a grid that takes the remaining height, and a
' fixed bottom bar holding Cancel and Save buttons. The controls themselves are not created here.
' They are read from the shared _cfg.Fields, so each call only positions controls that must
' already exist on that object.
Namespace Client.Details

	Partial Public Class View

#Region "Methods"

		''' <summary>
		''' Lays out the model-group tab. Its header holds one filter row (an active-only checkbox
		''' and its label) above the model-group grid.
		''' </summary>
		Private Function GetModelGroup_ForeignAssetPanel() As RalnoRo.WinForms.Layout.Panels.Panel

			' Absolute sizes are fixed pixels and Percent sizes share the leftover space. Here the
			' header is pinned at 39 pixels and the grid section gets all remaining height.
			Dim productSet As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {
			 New RalnoRo.WinForms.Layout.Views.ViewSection With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 39} _
			 , New RalnoRo.WinForms.Layout.Views.ViewSection With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100}
			}

			'Top
			productSet(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
			' The sections, columns and rows are reached by position, so the order of the Add
			' calls fixes which index each item has.
			productSet(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
			' This full-width cell has no control. As a Percent column beside the fixed 500-pixel
			' column, it takes the spare width and leaves the filter controls at the right edge.
			productSet(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})

			productSet(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 500, .Padding = New Padding(10, 10, 10, 10)})
			productSet(0).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
			' The label cell is fixed at 150 pixels. The checkbox cell beside it takes whatever
			' width the column has left.
			productSet(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Control = _cfg.Fields.ModelGroup_ForeignAsset_IsActiveFilterCheckBox_Label, .Padding = New Padding(0, 0, 0, 6)})
			productSet(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Control = _cfg.Fields.ModelGroup_ForeignAsset_IsActiveFilterCheckBox, .Padding = New Padding(0, 0, 0, 6)})

			productSet(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
			productSet(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
			' The grid fills the second section. This section's Percent height of 100 lets the
			' grid grow and shrink with the panel.
			productSet(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Control = _cfg.Fields.ModelGroup_ForeignAssetGrid, .Padding = New Padding(0, 0, 0, 6)})

			'Bottom Buttons
			productSet.Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 35})
			' productSet(2) is only valid after the Add call just above. Running this line before
			' that Add would index past the end of the list.
			productSet(2).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn())
			productSet(2).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 30})
			' This first cell has no control and no explicit width. It sits ahead of the two
			' button cells in the row.
			productSet(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell)
			' Cancel is added before Save, so within the row Cancel's cell comes first and Save's
			' second.
			productSet(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Control = _cfg.Fields.ModelGroup_ForeignAssetCancelButton, .Padding = New Padding(0, 0, 10, 0)})
			productSet(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Control = _cfg.Fields.ModelGroup_ForeignAssetSaveButton, .Padding = New Padding(0, 0, 10, 0)})

			Dim pnl As New RalnoRo.WinForms.Layout.Panels.Panel(productSet)
			' With AutoScroll on, scroll bars appear once the panel is smaller than 1150 by 298.
			' Subtracting the 39-pixel header and the 35-pixel button bar from 298 leaves a
			' minimum of 224 pixels for the grid.
			pnl.AutoScrollMinSize = New Size(1150, 298)
			pnl.AutoScroll = True

			Return pnl

		End Function

		''' <summary>
		''' Lays out the model-group-item tab. It follows the same three-section pattern as the
		''' model-group panel, but its header carries three filter rows: asset type, model group,
		''' and a not-default checkbox.
		''' </summary>
		Private Function GetModelGroupItem_ForeignAssetPanel() As RalnoRo.WinForms.Layout.Panels.Panel

			' The header height tracks its rows plus 10 pixels. Three 29-pixel rows make 87, and
			' 87 + 10 gives 97, matching the one-row case where 29 + 10 gives 39.
			Dim productSet As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {
			 New RalnoRo.WinForms.Layout.Views.ViewSection With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 97} _
			 , New RalnoRo.WinForms.Layout.Views.ViewSection With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100}
			}

			'Top
			productSet(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
			productSet(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
			productSet(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})

			productSet(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 500, .Padding = New Padding(10, 10, 10, 10)})
			productSet(0).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
			productSet(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Control = _cfg.Fields.ModelGroupItem_ForeignAsset_AssetTypeIDFilterComboBox_Label, .Padding = New Padding(0, 0, 0, 6)})
			productSet(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Control = _cfg.Fields.ModelGroupItem_ForeignAsset_AssetTypeIDFilterComboBox, .Padding = New Padding(0, 0, 0, 6)})
			' Each new row in column 1 gets the next index, so this row becomes ViewRows(1) in the
			' lines below.
			productSet(0).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
			productSet(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Control = _cfg.Fields.ModelGroupItem_ForeignAsset_ModelGroupIDFilterComboBox_Label, .Padding = New Padding(0, 0, 0, 6)})
			productSet(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Control = _cfg.Fields.ModelGroupItem_ForeignAsset_ModelGroupIDFilterComboBox, .Padding = New Padding(0, 0, 0, 6)})
			'IsNotDefault
			productSet(0).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
			' This row is ViewRows(2) because it is the third row added to column 1. Reordering
			' the AddViewRow calls would misplace these cells.
			productSet(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Control = _cfg.Fields.ModelGroupItem_ForeignAsset_IsNotDefaultFilterCheckBox_Label, .Padding = New Padding(0, 0, 0, 6)})
			productSet(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Control = _cfg.Fields.ModelGroupItem_ForeignAsset_IsNotDefaultFilterCheckBox, .Padding = New Padding(0, 0, 0, 6)})

			productSet(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
			productSet(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
			' The grid sits in the stretching section, as in the model-group panel.
			productSet(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Control = _cfg.Fields.ModelGroupItem_ForeignAssetGrid, .Padding = New Padding(0, 0, 0, 6)})

			'Bottom Buttons
			productSet.Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 35})
			' As in the other panel, this line depends on the bottom section having been added
			' just before it.
			productSet(2).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn())
			productSet(2).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 30})
			productSet(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell)
			productSet(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Control = _cfg.Fields.ModelGroupItem_ForeignAssetCancelButton, .Padding = New Padding(0, 0, 10, 0)})
			productSet(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Control = _cfg.Fields.ModelGroupItem_ForeignAssetSaveButton, .Padding = New Padding(0, 0, 10, 0)})

			Dim pnl As New RalnoRo.WinForms.Layout.Panels.Panel(productSet)
			' The minimum scroll height is 58 pixels more than the model-group panel's (356
			' against 298). That is exactly the two extra 29-pixel header rows. 356 - 97 - 35
			' still leaves 224 pixels for the grid, the same minimum as the other tab.
			pnl.AutoScrollMinSize = New Size(1150, 356)
			pnl.AutoScroll = True

			Return pnl

		End Function

#End Region

	End Class

End Namespace
