Imports GALROREN.Common
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Separators

Namespace PickListItem_Received.Editor
	Public Class View

#Region "Configuration"

		Private ReadOnly _cfg As Configuration

#End Region

#Region "Constructor"

		Public Sub New(
		  config As Configuration
		)

			' Set Reference To Config
			_cfg = config

		End Sub

#End Region

#Region "Screen Layout"

		''' <summary>
		''' Builds a fixed header section above a content section holding the main panel. The header
		''' is 88 high: two 32-high title rows inside 10-pixel padding top and bottom come to
		''' 32+32+10+10 = 84. Sections, columns and rows are reached by the index of their Add call,
		''' so inserting one earlier shifts every later index.
		''' </summary>
		Public Function CreateScreen() As LayoutPanel

			' Create Sections For Screen Layout/View
			Dim linq_Sections As New List(Of ViewSection)

			' ===============================================================================================================================
			' Header Panel Section
			' ===============================================================================================================================

			linq_Sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 88})

			' Add Column To Section
			linq_Sections(0).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor,
						.ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})

			' Add Row To Section Column
			linq_Sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})

			' Add View-Cell To Section Column Row
			linq_Sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel,
						.WidthSizeType = SizeType.Percent, .Width = 100})

			' Add Row To Section Column
			linq_Sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})

			' Add View-Cell To Section Column Row
			linq_Sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel,
						.WidthSizeType = SizeType.Percent, .Width = 100})

			' ===============================================================================================================================
			' Content Panel Section
			' ===============================================================================================================================

			' Add Section By Adding Column
			linq_Sections.Add(New ViewSection())

			' Add Main Screen Column
			linq_Sections(1).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

			' ===============================================================================================================================
			' Main Screen Panel
			' ===============================================================================================================================

			' Add Row To Section Column
			linq_Sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {
				New ViewCell() With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}}})

			' Wrap View In DynamicFlowPanel
			Return (New LayoutPanel(linq_Sections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL})

		End Function

		''' <summary>
		''' The field section is 49 high: a 29-high row plus 10 top and 10 bottom padding. Its
		''' column is fixed at 400 wide, with 110 for the label and the rest for the text box. The
		''' button section is 55 high: a 5-high separator row, a 40-high button row and 10 bottom
		''' padding.
		''' </summary>
		Private Function GetMainPanel() As RalnoRo.WinForms.Layout.Panels.Panel

			' Setup Master Screen Layout
			' ===============================================================================================================================
			Dim linq_Sections As New List(Of ViewSection)

			' Add Screen Filter Options
			' ===============================================================================================================================
			linq_Sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 49})

			' Add Column To Section
			linq_Sections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Absolute, .Width = 400, .Padding = New Padding(10, 10, 10, 10)})

			' Add Row To Section Column
			linq_Sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})

			' Add View-Cell To Section Column Row
			linq_Sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ItemStockLocationNameTextBox_Label,
						.WidthSizeType = SizeType.Absolute, .Width = 110, .Padding = New Padding(0, 0, 0, 6)})

			' Add View-Cell To Section Column Row
			linq_Sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ItemStockLocationNameTextBox,
						.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

			' ===============================================================================================================================
			' Grid Section
			' ===============================================================================================================================

			linq_Sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 55})

			' Add Column To Section
			linq_Sections(1).AddViewColumn(New ViewColumn() With {.Padding = New Padding(5, 0, 5, 10)})

			' THIS ROW IS A BUFFER
			' Add Row To Section Column
			linq_Sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 5})
			' Separator filling the 5-high buffer row between the item field and the buttons.
			linq_Sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = New Separator()})

			'SAVE/CANCEL BUTTONS ROW
			' Add Row To Section Column
			linq_Sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 40})
			' Empty first cell with no control, placed ahead of the two fixed 100-wide button
			' cells.
			linq_Sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell())
			' Add Button Control View-Cell To Section Column Row
			linq_Sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {
				.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
			' Save has no right padding while Close has 10, leaving a gap between the two buttons
			' and none after Save.
			linq_Sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {
				.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})

			' Wrap View In DynamicFlowPanel
			Return (New RalnoRo.WinForms.Layout.Panels.Panel(linq_Sections))

		End Function

#End Region

	End Class
End Namespace
