' Builds the asset pre-check-in details screen as nested sections, columns, rows and cells that
' place controls taken from the configuration's Fields. CreateScreen assembles a fixed-height
' header above a main area of three columns: an expanded filter column, a collapsed filter column
' and a content column holding the tab dock. GetFilterPanel and GetAssetPreCheckInPanel build the
' inner panels that CreateScreen places. Initialise selects a tab by the same key that
' CreateScreen registers the pre-check-in panel under, so the two strings must stay identical.
Imports RalnoRo

Namespace AssetPreCheckIn.Details
	Public Class View

		''' <summary>
		''' Source of every control placed on this screen, read through its Fields.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		Sub New(config As Configuration)
			_cfg = config
		End Sub

		''' <summary>
		''' "AssetPreCheckIn" must match the key passed to AddTabToTabDock in CreateScreen, or a
		''' different tab, or none, is selected.
		''' </summary>
		Public Sub Initialise()
			_cfg.Fields.Tabs.SelectTab("AssetPreCheckIn")
		End Sub

		Public Function CreateScreen() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
			Dim sections As New List(Of WinForms.Layout.Views.ViewSection)
			' 118 fits the header content: 10 + 10 vertical padding plus rows of 32, 32 and 29
			' gives 113, leaving 5 spare.
			sections.Add(New WinForms.Layout.Views.ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 118}) '--- Header

			sections(0).AddViewColumn(New WinForms.Layout.Views.ViewColumn With {.Id = WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
			' Rows are reached later by index (ViewRows(0), (1), (2)) in the order they are added,
			' so inserting a row earlier shifts every index after it.
			sections(0).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
			' The title takes 100 percent of whatever width is left after the 300-wide user info
			' cell beside it.
			sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
			sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})
			sections(0).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
			sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
			sections(0).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			' The add button gets a fixed 160 width with 10 right padding.
			sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.AddAssetPreCheckInButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
			' An empty cell after the button takes up the rest of the row, so the button keeps its
			' fixed size at the left.
			sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New WinForms.Layout.Views.ViewCell())

			' ---------------------- Main Content --------------------------------------- '
			sections.Add(New WinForms.Layout.Views.ViewSection())

			' The expanded filter column starts 215 wide, while the collapsed column added below
			' starts at width 0, so at first only the expanded filter column takes space.
			sections(1).AddViewColumn(New WinForms.Layout.Views.ViewColumn With {.Id = WinForms.Constants.View.EXPANDED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .WidthSizeType = SizeType.Absolute, .Width = 215, .Padding = New Padding(5, 0, 0, 10)}) '--- Filter Panel
			sections(1).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow With {.Padding = New Padding(0, 0, 2, 0), .HeightSizeType = SizeType.Absolute, .Height = 41,
								.ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
								New WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.FilterPanelExpandedFilterLabel},
								New WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.FilterPanelCollapseButton, .WidthSizeType = SizeType.Absolute, .Width = 30}}})
			' This row sets no height, unlike the fixed rows around it (41 above, 22 and 39
			' below), so the filter panel gets the height those rows leave over.
			sections(1).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow With {.Id = WinForms.Constants.View.FILTER_PANEL, .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {New WinForms.Layout.Views.ViewCell With {.Control = GetFilterPanel()}}})

			sections(1).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 22, .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {New WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.Filter_ValidationLabel}}})
			' The Clear and Filter buttons set no width and sit on either side of a fixed 10-wide
			' spacer cell.
			sections(1).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow With {.Padding = New Padding(5, 0, 10, 0), .HeightSizeType = SizeType.Absolute, .Height = 39,
																	.ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
																	New WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.FilterPanelClearButton},
																	New WinForms.Layout.Views.ViewCell With {.WidthSizeType = SizeType.Absolute, .Width = 10},
																	New WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.FilterPanelFilterButton}
																}})
			' A width of 0 means this column takes no space when the screen is first built.
			sections(1).AddViewColumn(New WinForms.Layout.Views.ViewColumn With {.Id = WinForms.Constants.View.COLLAPSED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(5, 0, 2, 10), .WidthSizeType = SizeType.Absolute, .Width = 0}) ' --- Collapsed Filter Panel
			sections(1).ViewColumns(1).AddViewRow(New WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 41,
								.ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
								New WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.FilterPanelExpandButton, .WidthSizeType = SizeType.Absolute, .Width = 30},
								New WinForms.Layout.Views.ViewCell()}})
			' The collapsed label sits in a fixed 100-high, 36-wide cell below the 30-wide expand
			' button row.
			sections(1).ViewColumns(1).AddViewRow(New WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 100,
								.ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
								New WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.FilterPanelCollapsedFilterLabel, .WidthSizeType = SizeType.Absolute, .Width = 36}}})

			' The content column sets no width, so it fills what remains after the 215-wide and
			' 0-wide filter columns.
			sections(1).AddViewColumn(New WinForms.Layout.Views.ViewColumn With {.Id = WinForms.Constants.View.CONTENT_PANEL})
			' Registers the grid panel on the tab dock under the key Initialise selects; the dock
			' itself is then placed as the content column's only cell.
			_cfg.Fields.Tabs.AddTabToTabDock("AssetPreCheckIn", GetAssetPreCheckInPanel())
			sections(1).ViewColumns(2).AddViewRow(New WinForms.Layout.Views.ViewRow With {.ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {New WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}}})

			'Return
			Return New WinForms.Layout.Panels.LayoutPanel(sections) With {.Id = WinForms.Constants.View.SCREEN_PANEL}

		End Function

		''' <summary>
		''' Two sections: a 100 percent section holding the grid, and a fixed 35-high section with a
		''' 30-high button row beneath it.
		''' </summary>
		Private Function GetAssetPreCheckInPanel() As WinForms.Layout.Panels.Panel
			Dim sections As New List(Of WinForms.Layout.Views.ViewSection)
			sections.Add(New WinForms.Layout.Views.ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100})
			sections(0).AddViewColumn(New WinForms.Layout.Views.ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
			sections(0).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
			' The grid's 6 bottom padding keeps it off the button bar below.
			sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.AssetPreCheckInGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

			sections.Add(New WinForms.Layout.Views.ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 35})
			sections(1).AddViewColumn(New WinForms.Layout.Views.ViewColumn)
			sections(1).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 30})
			' An empty leading cell fills the free width, pushing Cancel and Save, each 100 wide,
			' to the right end of the row.
			sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New WinForms.Layout.Views.ViewCell())
			sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.AssetPreCheckInCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
			sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.AssetPreCheckInSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})

			' With AutoScroll on, scroll bars appear once the panel is smaller than 935 by 240, so
			' the grid and buttons are never squeezed below that.
			Return New WinForms.Layout.Panels.Panel(sections) With {.AutoScrollMinSize = New Size(935, 240), .AutoScroll = True}

		End Function

		''' <summary>
		''' A single section with 20 top padding stacks the client filter label (23 high), its combo
		''' box (29 high) and a 12-high spacer row, then adds one more row with AddRow.
		''' </summary>
		Private Function GetFilterPanel() As WinForms.Layout.Panels.Panel
			Dim sections As New List(Of WinForms.Layout.Views.ViewSection)
			sections.Add(New WinForms.Layout.Views.ViewSection() With {.Padding = New Padding(0, 20, 0, 0)})

			sections(0).AddViewColumn(New WinForms.Layout.Views.ViewColumn With {.Padding = New Padding(0, 0, 5, 0)})
			sections(0).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {New WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ConsignmentClientIDFilterComboBox_Label}}})
			sections(0).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {New WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ConsignmentClientIDFilterComboBox}}})
			sections(0).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
			sections(0).ViewColumns(0).AddRow()

			Return New WinForms.Layout.Panels.Panel(sections, 69)
		End Function
	End Class

End Namespace
