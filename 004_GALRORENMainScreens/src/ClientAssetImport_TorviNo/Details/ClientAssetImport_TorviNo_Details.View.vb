' Builds the layout of the import details screen from controls held in the configuration's Fields.
' The top header section holds the title labels and a row of action buttons. Below it, a content
' section holds a tab dock with one tab for the valid-rows grid and one for the invalid-rows grid.
' Initialise selects the valid tab by the same key string that CreateScreen registers it under, so
' the two strings must stay identical.
Namespace ClientAssetImport_TorviNo.Details
    Public Class View
        ''' <summary>
        ''' Supplies every control placed in the layout; this class only arranges those controls and
        ''' never creates them.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        Public Sub Initialise()
            _cfg.Fields.Tabs.SelectTab("ClientAssetImport_TorviNo_ValidImport")
        End Sub

        Public Function CreateScreen() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
            ' The sections are stacked top to bottom in the order they are added, so the fixed
            ' indexes used below depend on that order: index 0 is the header and index 1 is the
            ' content.
            Dim r = New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)

            ' The header auto-sizes to its content; its three rows below are declared at heights
            ' of 32, 32 and 29.
            r.Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {.HeightSizeType = SizeType.AutoSize, .Height = 118})
            r(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
            ' In row 0 the title takes 100 percent of the width, so it absorbs the spare space,
            ' while the user info label auto-sizes from a width of 300 at the right.
            r(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 32})
            r(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            r(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.AutoSize, .Width = 300})
            r(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 32})
            r(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            ' Row 2 is the action bar. Each button auto-sizes from its declared width and has 10
            ' pixels of right padding, which spaces the buttons from each other.
            r(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.AutoSize, .Height = 29})

            r(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.CommitImportButton, .WidthSizeType = SizeType.AutoSize, .Width = 267, .Padding = New Padding(0, 0, 10, 0)})
            r(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.CancelImportButton, .WidthSizeType = SizeType.AutoSize, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
            r(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.DiscardInvalidRowsButton, .WidthSizeType = SizeType.AutoSize, .Width = 165, .Padding = New Padding(0, 0, 10, 0)})
            r(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ExportClientAssetImport_TorviNo_InvalidRowsButton, .WidthSizeType = SizeType.AutoSize, .Width = 220, .Padding = New Padding(0, 0, 10, 0)})
            r(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.EditClientButton, .WidthSizeType = SizeType.AutoSize, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
            r(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell)

            ' The content section is created with default sizing and sits below the header.
            r.Add(New RalnoRo.WinForms.Layout.Views.ViewSection)
            r(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

            ' Naming the panel functions without parentheses calls them here, so both grid panels
            ' are built at this point and registered under keys that other code refers to by
            ' string.
            _cfg.Fields.Tabs.AddTabToTabDock("ClientAssetImport_TorviNo_ValidImport", GetClientAssetImport_TorviNo_ValidImportPanel)
            _cfg.Fields.Tabs.AddTabToTabDock("ClientAssetImport_TorviNo_InvalidImport", GetClientAssetImport_TorviNo_InvalidImportPanel)

            ' The tab dock, already holding both tabs, goes into the single cell of the content
            ' column.
            r(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                                                                                                    New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}}})

            ' The finished sections are wrapped in one panel tagged with the screen panel id.
            Return New RalnoRo.WinForms.Layout.Panels.LayoutPanel(r) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
        End Function

        ''' <summary>
        ''' Uses one section, one column and one row, each at 100 percent, so the valid-rows grid
        ''' fills the tab, with 6 pixels of padding below the grid.
        ''' </summary>
        Private Function GetClientAssetImport_TorviNo_ValidImportPanel() As RalnoRo.WinForms.Layout.Panels.Panel
            Dim r = New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)
            r.Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100})
            r(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            r(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
            r(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ClientAssetImport_TorviNo_ValidImportGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            Dim ret = New RalnoRo.WinForms.Layout.Panels.Panel(r)
            ' If the tab becomes narrower than 1150 or shorter than 200, scrollbars appear instead
            ' of the grid shrinking further.
            ret.AutoScrollMinSize = New Drawing.Size(1150, 200)
            ret.AutoScroll = True

            Return ret
        End Function

        ''' <summary>
        ''' Mirrors the valid-rows panel for the invalid grid, so any layout change made to one
        ''' should also be made to the other to keep the two tabs alike.
        ''' </summary>
        Private Function GetClientAssetImport_TorviNo_InvalidImportPanel() As RalnoRo.WinForms.Layout.Panels.Panel
            Dim r = New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)
            r.Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100})
            r(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            r(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
            r(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ClientAssetImport_TorviNo_InvalidImportGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            Dim ret = New RalnoRo.WinForms.Layout.Panels.Panel(r)
            ret.AutoScrollMinSize = New Drawing.Size(1150, 200)
            ret.AutoScroll = True

            Return ret
        End Function

    End Class
End Namespace
