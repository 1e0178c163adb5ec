' Builds the test harness screen as a tree of layout objects (sections, then columns, then rows,
' then cells) and returns it for display. CreateScreen is the entry point. It lays out a
' fixed-height header and then calls the four private panel builders. Each built panel is
' registered as a named tab, and the tab dock that holds them fills the content section. Every
' control comes from the shared configuration's Fields, so this class only positions controls it
' is given. Initialise selects the "Login" tab, which only CreateScreen adds, so it belongs after
' CreateScreen.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views

Namespace ConveyorTestHarness.Details
	Public Class View
		''' <summary>
		''' Shared configuration whose Fields supplies every control placed here, plus the Tabs
		''' object that owns the tab dock.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		''' <summary>
		''' Keeps the configuration so that each builder reads the same control instances from its
		''' Fields.
		''' </summary>
		Public Sub New(config As Configuration)
			_cfg = config
		End Sub

		''' <summary>
		''' Selects by the same "Login" key that CreateScreen passes to AddTabToTabDock, so the two
		''' strings must stay in step.
		''' </summary>
		Public Sub Initialise()
			_cfg.Fields.Tabs.SelectTab("Login")
		End Sub

#Region "●Create Screen"

		''' <summary>
		''' Builds two sections: a 118 px header, then a content section holding the tab dock. The
		''' four tab panels are created and registered here too, so each call also adds tabs to the
		''' shared Tabs object.
		''' </summary>
		Public Function CreateScreen() As LayoutPanel
			Dim sections As New List(Of ViewSection) From {
			   New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 118}
		   }
			' The header column carries the HEADER_PANEL id and the application colours, with 10
			' px padding all round. Its three rows add up to 32 + 32 + 29 = 93 px, which is 113 px
			' with the top and bottom padding, inside the 118 px section.
			sections(0).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
			' ViewRows(n) indexes rows in the order AddViewRow added them, so each row must be
			' added before cells are put into it by index.
			sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
			' The title takes the width that is left, while the user info label to its right keeps
			' a fixed 300 px.
			sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
			sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})
			sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
			sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
			' The third header row is 29 px, the same height as the form rows on the tab panels,
			' and holds the two navigation buttons.
			sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})

			' Each button is 160 px wide with 10 px right padding, which spaces it from the next
			' cell.
			sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {
				.Control = _cfg.Fields.ViewAssetCheckInButton,
				.WidthSizeType = SizeType.Absolute,
				.Width = 160,
				.Padding = New Padding(0, 0, 10, 0)
			})

			sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {
				.Control = _cfg.Fields.ViewConveyorAssetButton,
				.WidthSizeType = SizeType.Absolute,
				.Width = 160,
				.Padding = New Padding(0, 0, 10, 0)
			})

			' A trailing cell with no control or size set, so its width comes from ViewCell
			' defaults after the two fixed buttons.
			sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell())

			' The content section has no size set, so it is sized by ViewSection defaults below
			' the fixed header.
			sections.Add(New ViewSection())
			' Tagged with CONTENT_PANEL, the same way the header column is tagged with
			' HEADER_PANEL.
			sections(1).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
			' The tab name strings are the keys used to select tabs later, as Initialise does with
			' "Login".
			_cfg.Fields.Tabs.AddTabToTabDock("Login", GetLoginPanel())
			_cfg.Fields.Tabs.AddTabToTabDock("ConveyorMode", GetConveyorModePanel())
			_cfg.Fields.Tabs.AddTabToTabDock("AssetCheckIn", GetAssetCheckInPanel())
			_cfg.Fields.Tabs.AddTabToTabDock("ConveyorLane_ByAssetSerialNo", GetConveyorLane_ByAssetSerialNoPanel())
			' A single row with a single cell holds the tab dock, so the four tab panels share the
			' whole content area.
			sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.Tabs.TabDock}}})

			' The outer panel is tagged SCREEN_PANEL. The second constructor argument is passed as
			' Nothing.
			Return New LayoutPanel(sections, Nothing) With {
				.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL
			}
		End Function


		''' <summary>
		''' Builds a two-column login tab. A fixed 500 px form column sits on the left, and a
		''' response box fills the rest of the width to its right.
		''' </summary>
		Private Function GetLoginPanel() As Panel
			Dim sections As New List(Of ViewSection)

			sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100})
			' 500 px wide less 10 px padding on each side leaves 480 px for the label and text box
			' cells.
			sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Absolute, .Width = 500, .Padding = New Padding(10, 10, 10, 10)})
			sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			' Labels are a fixed 70 px. The text box beside each is sized at 100 percent, so it
			' takes the remaining row width.
			sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.UsernameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 70, .Padding = New Padding(0, 0, 0, 6)})
			sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.UsernameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

			sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.PasswordTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 70, .Padding = New Padding(0, 0, 0, 6)})
			sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.PasswordTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
			sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			' This empty 100 percent cell comes first and absorbs the spare width, which pushes
			' the Clear and Post buttons (100 px each) to the right edge of the form column.
			sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.WidthSizeType = SizeType.Percent, .Width = 100})
			' The 6 px left padding separates the two buttons. The 6 px bottom padding matches the
			' text box rows above.
			sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Login_ClearButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(6, 0, 0, 6)})
			sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Login_PostButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(6, 0, 0, 6)})

			' The second column is sized at 100 percent, so it takes whatever width the fixed 500
			' px form column leaves.
			sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})

			' One 100 percent row lets the response text box stretch to the full panel height.
			sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100})
			sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.LoginResponseTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})


			' AutoScroll with a 1150 by 447 minimum size lets the panel scroll when it gets
			' smaller than that, rather than shrinking the percent-sized cells further. All four
			' tab panels use the same minimum.
			Return New Panel(sections) With {.AutoScrollMinSize = New Size(1150, 447), .AutoScroll = True}
		End Function

		''' <summary>
		''' Builds the conveyor mode tab as one full-width column. A row of buttons sits above a
		''' response box that fills the remaining height.
		''' </summary>
		Private Function GetConveyorModePanel() As Panel
			Dim sections As New List(Of ViewSection)

			sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100})
			sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
			sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			' The Clear button has no left padding because it is the first cell in the row. The
			' Get button after it gets 6 px for spacing.
			sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ConveyorMode_ClearButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
			sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ConveyorMode_GetButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(6, 0, 0, 6)})
			' Here the spacer cell comes last, so the two buttons stay left-aligned. The login and
			' asset panels put the spacer first instead.
			sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.WidthSizeType = SizeType.Percent, .Width = 100})
			' A 100 percent row below the fixed 29 px button row gives the response box all the
			' remaining height.
			sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100})
			sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ConveyorModeResponseTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

			Return New Panel(sections) With {.AutoScrollMinSize = New Size(1150, 447), .AutoScroll = True}
		End Function

		''' <summary>
		''' Builds the asset check-in tab in the same two-column pattern as the login tab. The form
		''' column holds ten label and field rows and a button row, and the response box fills the
		''' right column.
		''' </summary>
		Private Function GetAssetCheckInPanel() As Panel
			Dim sections As New List(Of ViewSection)

			sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100})
			' Rows 0 to 10 are each 29 px, which is 319 px. With 20 px of padding that makes 339
			' px, under the 447 px scroll minimum set on the returned panel.
			sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Absolute, .Width = 500, .Padding = New Padding(10, 10, 10, 10)})
			sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			' Labels here are 150 px wide, wider than the 70 px on the login tab. That leaves 480
			' − 150 = 330 px for each field.
			sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.UniqueIdentifierTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
			sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.UniqueIdentifierTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
			sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.AssetSerialNoTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
			sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.AssetSerialNoTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
			sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.AssetModelTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
			sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.AssetModelTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
			sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ManufacturerTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
			sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ManufacturerTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
			sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ManufactureYearTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
			sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ManufactureYearTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
			sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.BadgeTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
			sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.BadgeTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
			sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.LabelTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
			sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.LabelTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
			sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ModuleSerialNoTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
			sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ModuleSerialNoTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
			sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ManufacturerSerialNoTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
			sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ManufacturerSerialNoTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
			sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			' This row holds a check box instead of a text box, but it uses the same label and 100
			' percent cell layout as the text rows.
			sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HasAttachedAssetCheckBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
			sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HasAttachedAssetCheckBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
			sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			' Row index 10 is the eleventh row added. The leading 100 percent spacer right-aligns
			' the Clear and Post buttons, as on the login tab.
			sections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell() With {.WidthSizeType = SizeType.Percent, .Width = 100})
			sections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.AssetCheckIn_ClearButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(6, 0, 0, 6)})
			sections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.AssetCheckIn_PostButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(6, 0, 0, 6)})

			' The right column takes the width left over from the fixed 500 px form column and
			' holds only the response box.
			sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
			sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100})
			sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.AssetCheckInResponseTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

			Return New Panel(sections) With {.AutoScrollMinSize = New Size(1150, 447), .AutoScroll = True}
		End Function

		''' <summary>
		''' Builds the conveyor lane lookup tab with the same two-column pattern. Two input rows and
		''' a button row sit on the left, and a response box sits on the right.
		''' </summary>
		Private Function GetConveyorLane_ByAssetSerialNoPanel() As Panel
			Dim sections As New List(Of ViewSection)

			sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100})
			' The form column is again a fixed 500 px with 10 px padding, matching the login and
			' asset check-in tabs.
			sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Absolute, .Width = 500, .Padding = New Padding(10, 10, 10, 10)})
			sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			' Labels on this tab are 120 px, so each text box gets 480 − 120 = 360 px of the
			' padded column.
			sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ReSortUniqueIdentifierTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 120, .Padding = New Padding(0, 0, 0, 6)})
			sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ReSortUniqueIdentifierTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
			sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ReSortAssetSerialNoTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 120, .Padding = New Padding(0, 0, 0, 6)})
			sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ReSortAssetSerialNoTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
			sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
			' The leading 100 percent spacer right-aligns the Clear and Post buttons, as on the
			' login and asset check-in tabs.
			sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.WidthSizeType = SizeType.Percent, .Width = 100})
			sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ConveyorLane_ByAssetSerialNo_ClearButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(6, 0, 0, 6)})
			sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ConveyorLane_ByAssetSerialNo_PostButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(6, 0, 0, 6)})


			sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})

			' A single 100 percent row lets the response box fill the full height of the right
			' column.
			sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100})

			sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ReSortResponseTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

			' It uses the same 1150 by 447 scroll minimum as the other three tab panels, so all
			' tabs scroll at the same window size.
			Return New Panel(sections) With {.AutoScrollMinSize = New Size(1150, 447), .AutoScroll = True}
		End Function

#End Region
	End Class
End Namespace
