' Lays out the client invoice query details screen from controls that the injected configuration
' already holds in its Fields, so the view arranges controls but creates none itself. CreateScreen
' builds a fixed-height header section and a content section. The panel from GetMainPanel is
' registered as the "Main" tab, and the tab dock is placed in the content cell. Initialise selects
' that tab by name, so it only finds a tab once CreateScreen has added it. Every layout level is
' reached by list index, so each index refers to the item added just before it in this method.
Imports RalnoRo.WinForms.Constants.View
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views

Namespace ClientInvoiceQuery.Details
	Public Class View
		''' <summary>
		''' Read by all three public and private members; the Fields object supplies every label,
		''' text box, grid and button placed below.
		''' </summary>
		Private ReadOnly _cfg as Configuration

		Public Sub New(config as Configuration)
			_cfg = config
		End Sub

        Public Sub Initialise()
            ' The tab name must match the key passed to AddTabToTabDock in CreateScreen.
            _cfg.Fields.Tabs.SelectTab("Main")
        End Sub

        ''' <summary>
        ''' Returns a two-section layout: a 118 px header and a content section. The header's three
        ''' rows (32 + 32 + 29 = 93 px) plus 10 px top and bottom padding come to 113 px, which fits
        ''' inside the 118 px section.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel
			Dim views as New List(Of ViewSection)

			'main screen
			views.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 118})
			' HEADER_PANEL, CONTENT_PANEL and SCREEN_PANEL come from the imported Constants.View
			' module; the header column takes the application colours.
			views(0).AddViewColumn(New ViewColumn With {.Id = HEADER_PANEL,.BackColor = MAINFORMSV.ApplicationColor,.ForeColor = MAINFORMSV.ForeColor,.Padding = New Padding(10,10,10,10)})
			views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
			views(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
			' The title shares its row with a fixed 300 px user-info cell, while the title itself
			' is sized by percent.
			views(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})
			views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
			views(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            views(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            views(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.EditClientInvoiceButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
            ' The empty cell holds the rest of the row beside the 160 px edit button.
            views(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell())

            views.Add(New ViewSection())
            views(1).AddViewColumn(New ViewColumn With {.Id = CONTENT_PANEL})
            ' GetMainPanel runs here on every CreateScreen call, and the tab is added before the
            ' tab dock is placed in the content cell below.
            _cfg.Fields.Tabs.AddTabToTabDock("Main", GetMainPanel())

            views(1).ViewColumns(0).AddViewRow(New ViewRow With {
                                                .ViewCells = New List(Of ViewCell) _
                                                    From {New ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}}})
			Return New LayoutPanel(views) With {.Id = SCREEN_PANEL}
		End Function

		''' <summary>
		''' Builds three sections. The first is 184 px and holds three columns: two fixed 450 px
		''' field columns and a percent-width column. The second is a percent-height section for the
		''' grid and the file list. The third is a 35 px button bar.
		''' </summary>
		Private Function GetMainPanel() As Panels.Panel
			Dim views as New List(Of ViewSection)

			views.Add(new ViewSection() with {.HeightSizeType = SizeType.Absolute, .Height = 184}) 
			views.Add(new ViewSection() with {.HeightSizeType = SizeType.Percent, .Height = 100}) 
			' Labels in this column are 100 px wide; those in the second column are 125 px.
			views(0).AddViewColumn(new ViewColumn() with {.WidthSizeType = SizeType.Absolute, .Width = 450, .Padding = new Padding(10,10,10,10)})
			views(0).ViewColumns(0).AddViewRow(new ViewRow() with {.HeightSizeType = SizeType.Absolute, .Height = 29})
			views(0).ViewColumns(0).ViewRows(0).ViewCells.Add(new ViewCell() with { .Control = _cfg.Fields.QueryByTextTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = new Padding(0,0,0,6)})
			views(0).ViewColumns(0).ViewRows(0).ViewCells.Add(new ViewCell() with { .Control = _cfg.Fields.QueryByTextTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = new Padding(0,0,0,6)})
			views(0).ViewColumns(0).AddViewRow(new ViewRow() with {.HeightSizeType = SizeType.Absolute, .Height = 145})
			views(0).ViewColumns(0).ViewRows(1).ViewCells.Add(new ViewCell() with { .Control = _cfg.Fields.QueryNotesTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = new Padding(0,0,0,6)})
			views(0).ViewColumns(0).ViewRows(1).ViewCells.Add(new ViewCell() with { .Control = _cfg.Fields.QueryNotesTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = new Padding(0,0,0,6)})
			views(0).AddViewColumn(new ViewColumn() with {.WidthSizeType = SizeType.Absolute, .Width = 450, .Padding = new Padding(10,10,10,10)})
			views(0).ViewColumns(1).AddViewRow(new ViewRow() with {.HeightSizeType = SizeType.Absolute, .Height = 29})
			views(0).ViewColumns(1).ViewRows(0).ViewCells.Add(new ViewCell() with { .Control = _cfg.Fields.QueryClosedByUserDisplayNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 125, .Padding = new Padding(0,0,0,6)})
			views(0).ViewColumns(1).ViewRows(0).ViewCells.Add(new ViewCell() with { .Control = _cfg.Fields.QueryClosedByUserDisplayNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = new Padding(0,0,0,6)})
			views(0).ViewColumns(1).AddViewRow(new ViewRow() with {.HeightSizeType = SizeType.Absolute, .Height = 145})
			views(0).ViewColumns(1).ViewRows(1).ViewCells.Add(new ViewCell() with { .Control = _cfg.Fields.QueryClosedNotesTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 125, .Padding = new Padding(0,0,0,6)})
			views(0).ViewColumns(1).ViewRows(1).ViewCells.Add(new ViewCell() with { .Control = _cfg.Fields.QueryClosedNotesTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = new Padding(0,0,0,6)})
			' The third column holds only an empty cell, which takes whatever width the two 450 px
			' columns leave.
			views(0).AddViewColumn(new ViewColumn() with {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = new Padding(10,10,10,10)})
			views(0).ViewColumns(2).AddViewRow(new ViewRow() with {.HeightSizeType = SizeType.Percent, .Height = 100})
			views(0).ViewColumns(2).ViewRows(0).ViewCells.Add(new ViewCell() with {.WidthSizeType = SizeType.Percent, .Width = 100})

			' The grid row is percent-sized, while the label row (29 px) and the file list row
			' (221 px) below it are fixed.
			views(1).AddViewColumn(new ViewColumn() with {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = new Padding(10,10,10,10)})
			views(1).ViewColumns(0).AddViewRow(new ViewRow() with {.HeightSizeType = SizeType.Percent, .Height = 100})
			views(1).ViewColumns(0).ViewRows(0).ViewCells.Add(new ViewCell() with { .Control = _cfg.Fields.ClientInvoiceQueryFileGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = new Padding(0,0,0,6)})
			views(1).ViewColumns(0).AddViewRow(new ViewRow() with {.HeightSizeType = SizeType.Absolute, .Height = 29})
			views(1).ViewColumns(0).ViewRows(1).ViewCells.Add(new ViewCell() with { .Control = _cfg.Fields.FileListBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 220, .Padding = new Padding(0,0,0,6)})
			views(1).ViewColumns(0).AddViewRow(new ViewRow() with {.HeightSizeType = SizeType.Absolute, .Height = 221})
			views(1).ViewColumns(0).ViewRows(2).ViewCells.Add(new ViewCell() with { .Control = _cfg.Fields.FileListBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = new Padding(0,0,0,6)})
			' Added only after section 1 is filled, so this section is index 2 in the Add order.
			views.Add(New ViewSection() with {.HeightSizeType = SizeType.Absolute, .Height = 35})
			views(2).AddViewColumn(new ViewColumn())
			views(2).ViewColumns(0).AddViewRow(new ViewRow() with {.HeightSizeType = SizeType.Absolute, .Height = 30})
			' An empty cell comes first, so Cancel and Save sit after it in that order, each 100
			' px wide with 10 px right padding.
			views(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell())
			views(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = new Padding(0,0,10,0)})
			views(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = new Padding(0,0,10,0)})
			' The panel has AutoScroll on and a minimum scroll size of 1150 by 447.
			Return New Panels.Panel(views) With {.AutoScrollMinSize = New System.Drawing.Size(1150, 447), .AutoScroll = True}
		End Function
	End Class
End Namespace
