' Lays out the template file editor screen in code: a header band with a title and subtitle over a
' content area that holds the editing form. CreateScreen builds the outer layout and calls
' GetMainPanel for the inner form. Both build a tree of sections, then columns, then rows, then
' cells. Neither method creates input controls; each cell takes an instance already held in the
' shared configuration's Fields, so the controls shown are the same objects other code reads and
' writes. Sections, columns and rows are reached by index right after being added, so each Add
' must come before the index that reads it.
Namespace TemplateFile.Editor
Public Class View

	''' <summary>
	''' Configuration whose Fields supply every labelled control placed here; set once by the
	''' constructor.
	''' </summary>
	Private ReadOnly _cfg As Configuration

	Public Sub New(config As Configuration)
		_cfg = config
	End Sub

	''' <summary>
	'''   Creates the main UI screen through code (Designer-free).
	''' </summary>
	Public Function CreateScreen() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
		' Index 0 becomes the header and index 1 the content; later lines address them by these
		' indexes, so the Add calls must keep this order.
		Dim mainScreenPanelSections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)
		' --- header section ------------------------------------
		mainScreenPanelSections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {.HeightSizeType = SizeType.AutoSize, .Height = 88})
		' The single header column carries the HEADER_PANEL id, the application's colours and 10
		' pixels of padding on every side.
		mainScreenPanelSections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MainFormsV.ApplicationColor, .ForeColor = MainFormsV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
		' Two auto-sized rows of 32 follow: row 0 holds the title label and row 1 the subtitle,
		' each filling 100 percent of the width.
		mainScreenPanelSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 32})
		mainScreenPanelSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
		mainScreenPanelSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 32})
		mainScreenPanelSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
		' --- content section ------------------------------------
		mainScreenPanelSections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection)
		' The content column takes the CONTENT_PANEL id, and its one row holds a single cell with
		' no size settings.
		mainScreenPanelSections(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
		' GetMainPanel runs here, so every call to CreateScreen builds a fresh form panel around
		' the same field controls; the cell adds 5 pixels of padding left and right.
		mainScreenPanelSections(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = GetMainPanel(), .Padding = New System.Windows.Forms.Padding(5, 0, 5, 0)}}})

		' The finished layout is tagged with the SCREEN_PANEL id.
		Dim screenPanel As New RalnoRo.WinForms.Layout.Panels.LayoutPanel(mainScreenPanelSections, Nothing) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

		Return screenPanel
	End Function
	Private Function GetMainPanel() As RalnoRo.WinForms.Layout.Panels.Panel

		' Section 0 holds the labelled inputs and section 1 a separator above the button bar.
		Dim mainPanelSections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)
		' --- form section ------------------------------------
		mainPanelSections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {.HeightSizeType = SizeType.AutoSize, .Height = 107})
		' One auto-sized column with a width of 600 and 10 pixels of padding all round holds the
		' three input rows.
		mainPanelSections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = SizeType.AutoSize, .Width = 600, .Padding = New System.Windows.Forms.Padding(10, 10, 10, 10)})
		mainPanelSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 29})
		' Each input row pairs an auto-sized label cell of width 90 with a text box at 100
		' percent; the 6 pixels of bottom padding on both cells space the rows apart.
		mainPanelSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.TemplateNameTextBox_Label, .WidthSizeType = SizeType.AutoSize, .Width = 90, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
		mainPanelSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.TemplateNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
		mainPanelSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 29})
		mainPanelSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.TemplateDescTextBox_Label, .WidthSizeType = SizeType.AutoSize, .Width = 90, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
		mainPanelSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.TemplateDescTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
		mainPanelSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 29})
		mainPanelSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.FileNameTextBox_Label, .WidthSizeType = SizeType.AutoSize, .Width = 90, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
		mainPanelSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.FileNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New System.Windows.Forms.Padding(0, 0, 0, 6)})
		' The third row adds a 120-wide file selection button after the file name box, with 6
		' pixels on its left to separate the two.
		mainPanelSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.Main_SelectFileButton, .WidthSizeType = SizeType.AutoSize, .Width = 120, .Padding = New System.Windows.Forms.Padding(6, 0, 0, 6)})

		' The button bar section is auto-sized with a height of 55.
		mainPanelSections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {.HeightSizeType = SizeType.AutoSize, .Height = 55})

		mainPanelSections(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.Padding = New System.Windows.Forms.Padding(5, 0, 5, 10)})
		mainPanelSections(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 5})
		' A 5-high row holds a separator created here rather than taken from Fields.
		mainPanelSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = New RalnoRo.WinForms.Controls.Separators.Separator})
		mainPanelSections(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 40})
		' This cell has no control and no size settings, and it comes before the three buttons in
		' the same row.
		mainPanelSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell())
		' Delete, Cancel and Save follow left to right, each 100 wide; Delete and Cancel have 10
		' pixels on their right, and Save, the last button, has none.
		mainPanelSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.MainDeleteButton, .WidthSizeType = SizeType.AutoSize, .Width = 100, .Padding = New System.Windows.Forms.Padding(0, 10, 10, 0)})
		mainPanelSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.AutoSize, .Width = 100, .Padding = New System.Windows.Forms.Padding(0, 10, 10, 0)})
		mainPanelSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.AutoSize, .Width = 100, .Padding = New System.Windows.Forms.Padding(0, 10, 0, 0)})

		Dim screenFormPanel As New RalnoRo.WinForms.Layout.Panels.Panel(mainPanelSections, Nothing, Nothing)

		Return screenFormPanel

	End Function
End Class
End Namespace
