' Builds the undo-import review screen as nested layout descriptions: sections hold columns,
' columns hold rows, and rows hold cells, each pointing at a control from the configuration's
' fields. CreateScreen assembles a fixed-height header and a content section whose single cell is
' the tab dock. Two private builders supply the panel for each tab. Tabs are registered under
' string keys while CreateScreen runs, and Initialise later selects the valid rows tab by that
' key, so CreateScreen must run before Initialise.
Imports RalnoRo.WinForms

Namespace UndoRepatAssetActionImport.Details
    ''' <summary>
    ''' Lays out the undo-import review screen (written after RepatAssetAction.Details: header with
    ''' the cancel-import button, then the valid and invalid rows tabs) from the controls in _cfg.Fields. It creates no controls
    ''' itself, so every control placed here must already exist on that configuration.
    ''' </summary>
    Public Class View
        ''' <summary>
        ''' Shared configuration whose Fields supply every control placed on the screen, including
        ''' the tab dock that both CreateScreen and Initialise act on.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Opens the screen on the valid rows tab. The key must match the one passed to
        ''' AddTabToTabDock in CreateScreen, which is the only place that tab is added.
        ''' </summary>
        Public Sub Initialise()
            _cfg.Fields.Tabs.SelectTab("UndoRepatAssetAction_ValidImport")
        End Sub

        ''' <summary>
        ''' Returns the whole screen panel. Later lines reach sections, columns and rows by index,
        ''' so each AddViewSection, AddViewColumn or AddViewRow must come before any line that
        ''' indexes it.
        ''' </summary>
        Public Function CreateScreen() As Layout.Panels.LayoutPanel
            Dim sections = New List(Of Layout.Views.ViewSection)

            ' The header height is fixed at 118 pixels. Its three rows take 32 + 32 + 29 = 93
            ' pixels, which leaves room for the column's 10-pixel top and bottom padding.
            sections.Add(New Layout.Views.ViewSection() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 118})
            sections(0).AddViewColumn(New Layout.Views.ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 32})
            ' The title takes the percentage width that is left once the 300-pixel user info label
            ' beside it is placed.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell() With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 300})

            sections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 32})
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New Layout.Views.ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100})

            sections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New Layout.Views.ViewCell() With {.Control = _cfg.Fields.CancelImportButton, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})

            ' An empty cell after the 160-pixel cancel button takes up the rest of the third
            ' header row.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New Layout.Views.ViewCell())
            sections.Add(New Layout.Views.ViewSection())
            sections(1).AddViewColumn(New Layout.Views.ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

            ' The string keys are how tabs are found again; the valid rows tab is selected by key in
            ' Initialise.
            _cfg.Fields.Tabs.AddTabToTabDock("UndoRepatAssetAction_ValidImport", GetUndoRepatAssetAction_ValidImportPanel())
            _cfg.Fields.Tabs.AddTabToTabDock("UndoRepatAssetAction_InvalidImport", GetUndoRepatAssetAction_InvalidImportPanel())
            ' The tab dock is the only cell of the content column, so both tab panels appear
            ' inside it rather than on the screen directly. Both tabs are added before the dock is
            ' placed.
            sections(1).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow() With {.ViewCells = New List(Of Layout.Views.ViewCell) From {New Layout.Views.ViewCell() With {.Control = _cfg.Fields.Tabs.TabDock}}})

            Return New Layout.Panels.LayoutPanel(sections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
        End Function

        ''' <summary>
        ''' Builds the valid rows tab: a 39-pixel strip with the commit button in a 200-pixel column
        ''' beside a filler column, then a section taking all remaining height for the valid rows
        ''' grid.
        ''' </summary>
        Private Function GetUndoRepatAssetAction_ValidImportPanel() As Layout.Panels.Panel
            Dim sections = New List(Of Layout.Views.ViewSection)

            sections.Add(New Layout.Views.ViewSection() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 39})
            sections.Add(New Layout.Views.ViewSection() With {.HeightSizeType = System.Windows.Forms.SizeType.Percent, .Height = 100})

            sections(0).AddViewColumn(New Layout.Views.ViewColumn() With {.WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 200, .Padding = New Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell() With {.Control = _cfg.Fields.CommitImportButton, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 0, 6)})

            sections(0).AddViewColumn(New Layout.Views.ViewColumn() With {.WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(1).AddViewRow(New Layout.Views.ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
            ' A cell with no control, leaving the rest of the strip's width blank.
            sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell() With {.WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100})

            sections(1).AddViewColumn(New Layout.Views.ViewColumn() With {.WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            sections(1).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Percent, .Height = 100})
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell() With {.Control = _cfg.Fields.UndoRepatAssetAction_ValidImportGrid, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' With AutoScroll and a minimum of 1150 by 229, scroll bars appear once the tab is
            ' smaller than that, instead of the grid being squeezed.
            Return New Layout.Panels.Panel(sections) With {.AutoScrollMinSize = New Size(1150, 229), .AutoScroll = True}
        End Function

        ''' <summary>
        ''' Same shape as the valid rows panel, but its header stacks two buttons, discard and
        ''' export, in a 250-pixel column that fits the 220-pixel export button.
        ''' </summary>
        Private Function GetUndoRepatAssetAction_InvalidImportPanel() As Layout.Panels.Panel
            Dim sections = New List(Of Layout.Views.ViewSection)

            ' 68 pixels holds two 29-pixel button rows (58) plus the 10-pixel top padding. That is
            ' 29 pixels taller than the valid panel's 39-pixel strip.
            sections.Add(New Layout.Views.ViewSection() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 68})
            sections.Add(New Layout.Views.ViewSection() With {.HeightSizeType = System.Windows.Forms.SizeType.Percent, .Height = 100})

            sections(0).AddViewColumn(New Layout.Views.ViewColumn() With {.WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 250, .Padding = New Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell() With {.Control = _cfg.Fields.DiscardInvalidRowsButton, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 165, .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New Layout.Views.ViewCell() With {.Control = _cfg.Fields.ExportUndoRepatAssetActionImportButton, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 220, .Padding = New Padding(0, 0, 0, 6)})

            sections(0).AddViewColumn(New Layout.Views.ViewColumn() With {.WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(1).AddViewRow(New Layout.Views.ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
            sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell() With {.WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100})

            sections(1).AddViewColumn(New Layout.Views.ViewColumn() With {.WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            sections(1).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Percent, .Height = 100})
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell() With {.Control = _cfg.Fields.UndoRepatAssetAction_InvalidImportGrid, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' The minimum height of 258 is the valid panel's 229 plus the 29 pixels of the extra
            ' button row.
            Return New Layout.Panels.Panel(sections) With {.AutoScrollMinSize = New Size(1150, 258), .AutoScroll = True}
        End Function

    End Class

End Namespace
