' Builds the WinForms layout for a details screen out of controls already held by the
' Configuration passed in, arranging them as nested sections, columns, rows and cells.
' CreateScreen makes a header strip and a content area. It registers four tab pages, built by the
' private Get...Panel functions, with the shared tab dock, and places that dock in the content
' area. The controls all come from _cfg.Fields, so this class only positions them and sets no
' values or handlers. Initialise selects the "Main" tab, which exists only after CreateScreen has
' added it, so CreateScreen must run first.
Imports RalnoRo.WinForms

Namespace RepatAssetAction.Details
    Public Class View
        ''' <summary>
        ''' Source of every control placed on the screen, including the tab dock that CreateScreen
        ''' fills and Initialise selects from; it is set once in the constructor and never replaced.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' "Main" must match the key passed to AddTabToTabDock in CreateScreen exactly, because
        ''' that call is where the tab is registered.
        ''' </summary>
        Public Sub Initialise()
            _cfg.Fields.Tabs.SelectTab("Main")
        End Sub

        ''' <summary>
        ''' Builds the whole screen as two sections: a fixed-height header and a content section
        ''' holding the tab dock. Rows and cells are reached by index, such as ViewRows(2), so each
        ''' index depends on the order of the Add calls above it. Inserting or reordering an
        ''' AddViewRow call shifts later indices and attaches cells to the wrong row.
        ''' </summary>
        Public Function CreateScreen() As Layout.Panels.LayoutPanel
            Dim sections = New List(Of Layout.Views.ViewSection)

            ' The header is fixed at 118 pixels: its three rows of 32, 32 and 29 total 93, and the
            ' column's top and bottom padding of 10 each bring that to 113, which fits inside 118.
            sections.Add(New Layout.Views.ViewSection() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 118})
            ' The colours come from MAINFORMSV, so the header matches whatever values that
            ' supplies rather than fixed colours.
            sections(0).AddViewColumn(New Layout.Views.ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 32})
            ' Absolute cells take their fixed size first, and Percent cells share what is left.
            ' The title therefore gets the row width minus the 300 pixels given to the user info
            ' label.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell() With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 300})

            sections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 32})
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New Layout.Views.ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100})

            sections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
            ' The right padding of 10 keeps a gap between the cancel button and the cell that
            ' follows it in the same row.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New Layout.Views.ViewCell() With {.Control = _cfg.Fields.CancelImportButton, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})

            ' This cell has no control and no size set, so it only fills the rest of the third
            ' header row.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New Layout.Views.ViewCell())
            ' The content section sets no height, so its size comes from the layout's defaults
            ' rather than from this code.
            sections.Add(New Layout.Views.ViewSection())
            sections(1).AddViewColumn(New Layout.Views.ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

            ' The string keys used here identify the tabs, and "Main" is the one Initialise later
            ' selects. The four panels are built on each CreateScreen call, so calling it twice
            ' registers the tabs again.
            _cfg.Fields.Tabs.AddTabToTabDock("Main", GetMainPanel())
            _cfg.Fields.Tabs.AddTabToTabDock("SalesOrderLine", GetSalesOrderLinePanel())
            _cfg.Fields.Tabs.AddTabToTabDock("RepatAssetAction_ValidImport", GetRepatAssetAction_ValidImportPanel())
            _cfg.Fields.Tabs.AddTabToTabDock("RepatAssetAction_InvalidImport", GetRepatAssetAction_InvalidImportPanel())
            ' The tab dock goes into the content column only after all four tabs are added, as a
            ' single row holding one cell.
            sections(1).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow() With {.ViewCells = New List(Of Layout.Views.ViewCell) From {New Layout.Views.ViewCell() With {.Control = _cfg.Fields.Tabs.TabDock}}})

            ' The outer panel and its header and content columns carry Ids from the View
            ' constants, which lets them be identified by those names.
            Return New Layout.Panels.LayoutPanel(sections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
        End Function

        ''' <summary>
        ''' Builds the "Main" tab in three stacked sections: a fixed 195-pixel form area, a
        ''' grid-and-file-list area that takes the remaining height, and a fixed 35-pixel button bar
        ''' added last.
        ''' </summary>
        Private Function GetMainPanel() As Layout.Panels.Panel
            Dim sections = New List(Of Layout.Views.ViewSection)

            sections.Add(New Layout.Views.ViewSection() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 195})
            sections.Add(New Layout.Views.ViewSection() With {.HeightSizeType = System.Windows.Forms.SizeType.Percent, .Height = 100})

            ' The left form column is 400 wide. Taking away 10 + 10 padding leaves 380, and each
            ' 165-pixel label leaves about 215 for the text box beside it.
            sections(0).AddViewColumn(New Layout.Views.ViewColumn() With {.WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 400, .Padding = New Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
            ' The bottom padding of 6 on each label and text box cell spaces consecutive 29-pixel
            ' rows apart.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell() With {.Control = _cfg.Fields.OwnerClientNameTextBox_Label, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 165, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell() With {.Control = _cfg.Fields.OwnerClientNameTextBox, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New Layout.Views.ViewCell() With {.Control = _cfg.Fields.ClaimOwnershipYNAnswerNameTextBox_Label, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 165, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New Layout.Views.ViewCell() With {.Control = _cfg.Fields.ClaimOwnershipYNAnswerNameTextBox, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' This row is 98 pixels high instead of 29, giving the action text box more than three
            ' times the height of the other fields.
            sections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 98})
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New Layout.Views.ViewCell() With {.Control = _cfg.Fields.ActionTextTextBox_Label, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 165, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New Layout.Views.ViewCell() With {.Control = _cfg.Fields.ActionTextTextBox, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New Layout.Views.ViewCell() With {.Control = _cfg.Fields.CommitedTextTextBox_Label, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 165, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New Layout.Views.ViewCell() With {.Control = _cfg.Fields.CommitedTextTextBox, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' The second column of the form section takes the width left over after the 400-pixel
            ' column. Its single cell holds no control, so it acts as empty space.
            sections(0).AddViewColumn(New Layout.Views.ViewColumn() With {.WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(1).AddViewRow(New Layout.Views.ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell() With {.WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100})

            ' In this column the grid row is Percent 100, while the three rows after it are fixed
            ' at 29, 29 and 204, 262 in total. The grid therefore gets whatever height remains
            ' after those.
            sections(1).AddViewColumn(New Layout.Views.ViewColumn() With {.WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            sections(1).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Percent, .Height = 100})
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell() With {.Control = _cfg.Fields.RepatAssetActionFileGrid, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            ' The 29-pixel row whose cell has no control leaves a gap between the grid and the
            ' file list label.
            sections(1).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New Layout.Views.ViewCell With {.WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100})

            sections(1).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
            sections(1).ViewColumns(0).ViewRows(2).ViewCells.Add(New Layout.Views.ViewCell() With {.Control = _cfg.Fields.FileListBox_Label, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 300, .Padding = New Padding(0, 0, 0, 6)})
            sections(1).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 204})
            sections(1).ViewColumns(0).ViewRows(3).ViewCells.Add(New Layout.Views.ViewCell() With {.Control = _cfg.Fields.FileListBox, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' The button bar section is added only after sections 0 and 1 have been filled, so it
            ' becomes index 2.
            sections.Add(New Layout.Views.ViewSection() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 35})

            sections(2).AddViewColumn(New Layout.Views.ViewColumn())
            sections(2).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 30})

            ' The empty first cell has no size set and comes before the two buttons in the row, so
            ' it sits to their left.
            sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell())
            sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell() With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
            sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell() With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})

            ' The panel scrolls once it is smaller than 1150 by 447. Taking the fixed 195 and 35
            ' sections from 447 leaves 217 for the middle section.
            Return New Layout.Panels.Panel(sections) With {.AutoScrollMinSize = New Size(1150, 447), .AutoScroll = True}
        End Function

        ''' <summary>
        ''' Builds the "SalesOrderLine" tab as one section, column and row, each sized Percent 100,
        ''' so the single grid fills the tab apart from the 10-pixel column padding.
        ''' </summary>
        Private Function GetSalesOrderLinePanel() As Layout.Panels.Panel
            Dim sections = New List(Of Layout.Views.ViewSection)

            sections.Add(New Layout.Views.ViewSection() With {.HeightSizeType = System.Windows.Forms.SizeType.Percent, .Height = 100})
            sections(0).AddViewColumn(New Layout.Views.ViewColumn() With {.WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Percent, .Height = 100})

            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell() With {.Control = _cfg.Fields.SalesOrderLineGrid, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' The minimum scroll height here is 200, with no fixed sections to subtract, so all of
            ' it goes to the grid area.
            Return New Layout.Panels.Panel(sections) With {.AutoScrollMinSize = New Size(1150, 200), .AutoScroll = True}
        End Function

        ''' <summary>
        ''' Builds the "RepatAssetAction_ValidImport" tab: a fixed strip with the commit button,
        ''' over a grid that fills the remaining height.
        ''' </summary>
        Private Function GetRepatAssetAction_ValidImportPanel() As Layout.Panels.Panel
            Dim sections = New List(Of Layout.Views.ViewSection)

            ' The 39-pixel strip holds one 29-pixel row, plus the column's 10-pixel top padding.
            sections.Add(New Layout.Views.ViewSection() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 39})
            sections.Add(New Layout.Views.ViewSection() With {.HeightSizeType = System.Windows.Forms.SizeType.Percent, .Height = 100})

            sections(0).AddViewColumn(New Layout.Views.ViewColumn() With {.WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 200, .Padding = New Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
            ' The button is 160 wide inside a 200-wide column. With 10 + 10 padding, 180 is
            ' usable, so 20 of it stays empty.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell() With {.Control = _cfg.Fields.RepatAssetAction_ValidImport_CommitImportButton, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 0, 6)})

            sections(0).AddViewColumn(New Layout.Views.ViewColumn() With {.WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(1).AddViewRow(New Layout.Views.ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell() With {.WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100})

            sections(1).AddViewColumn(New Layout.Views.ViewColumn() With {.WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            sections(1).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Percent, .Height = 100})
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell() With {.Control = _cfg.Fields.RepatAssetAction_ValidImportGrid, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' Of the 229 minimum height, the fixed 39-pixel strip takes its share, leaving 190 for
            ' the grid section before scrolling starts.
            Return New Layout.Panels.Panel(sections) With {.AutoScrollMinSize = New Size(1150, 229), .AutoScroll = True}
        End Function

        ''' <summary>
        ''' Builds the "RepatAssetAction_InvalidImport" tab: a fixed strip with two stacked buttons,
        ''' over a grid that fills the remaining height.
        ''' </summary>
        Private Function GetRepatAssetAction_InvalidImportPanel() As Layout.Panels.Panel
            Dim sections = New List(Of Layout.Views.ViewSection)

            ' The strip is 68 high because it holds two 29-pixel rows, 58 in total, plus 10 of top
            ' padding.
            sections.Add(New Layout.Views.ViewSection() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 68})
            sections.Add(New Layout.Views.ViewSection() With {.HeightSizeType = System.Windows.Forms.SizeType.Percent, .Height = 100})

            sections(0).AddViewColumn(New Layout.Views.ViewColumn() With {.WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 250, .Padding = New Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell() With {.Control = _cfg.Fields.RepatAssetAction_InvalidImport_DiscardInvalidRowsButton, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 165, .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
            ' This cell is 220 wide to fit the export button, but its column is only 250 wide.
            ' After 10 + 10 padding, that leaves 230.
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New Layout.Views.ViewCell() With {.Control = _cfg.Fields.RepatAssetAction_InvalidImport_ExportRepatAssetActionImportButton, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 220, .Padding = New Padding(0, 0, 0, 6)})

            sections(0).AddViewColumn(New Layout.Views.ViewColumn() With {.WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(1).AddViewRow(New Layout.Views.ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell() With {.WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100})

            sections(1).AddViewColumn(New Layout.Views.ViewColumn() With {.WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            sections(1).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Percent, .Height = 100})
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell() With {.Control = _cfg.Fields.RepatAssetAction_InvalidImportGrid, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' Of the 258 minimum height, the 68-pixel strip takes its share, leaving 190 for the
            ' grid section, the same as the valid import tab.
            Return New Layout.Panels.Panel(sections) With {.AutoScrollMinSize = New Size(1150, 258), .AutoScroll = True}
        End Function

    End Class
End Namespace
