' Builds the client details screen as two stacked layout sections: a fixed-height header holding
' title, user-info and subtitle labels plus a delete button, and a content section whose only row
' hosts the tab dock. Every control comes from the Fields of the Configuration given to the
' constructor, so the View arranges controls it does not create. CreateScreen registers twelve
' named tabs on Fields.Tabs and returns the finished LayoutPanel. Initialise then selects the
' "Main" tab, which CreateScreen registers, so it belongs after screen creation.
Namespace Client.Details

    Partial Public Class View

        ' Configuration
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Constructor
        ''' </summary>
        Public Sub New(ByVal config As Configuration)
            ' The config is stored without a check; every other method reads _cfg.Fields, so
            ' passing Nothing fails on the first call that uses it.
            _cfg = config
        End Sub

        ''' <summary>
        ''' Initialise form and display
        ''' </summary>
        Public Sub Initialise()
            ' "Main" must match the key used in AddTabToTabDock inside CreateScreen.
            _cfg.Fields.Tabs.SelectTab("Main")

        End Sub

        ''' <summary>
        ''' The header section is 118 pixels high: its rows of 32, 32 and 29 add up to 93 pixels,
        ''' and with 10 pixels of top and bottom padding the total is 113, leaving 5 pixels spare.
        ''' Row indexes 0, 1 and 2 below depend on the order the rows are added.
        ''' </summary>
        Public Function CreateScreen() As RalnoRo.WinForms.Layout.Panels.LayoutPanel

            'Create Sections
            Dim sections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)

            'Render section
            sections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {.HeightSizeType = SizeType.Absolute,
                                                                                 .Height = 118})

            'Setup title bar
            sections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {
                .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                .BackColor = MAINFORMSV.ApplicationColor,
                .ForeColor = MAINFORMSV.ForeColor,
                .Padding = New Padding(10,
                                       10,
                                       10,
                                       10)})

            'Create row
            sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute,
                                                                                                        .Height = 32})
            'Add view header title label
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
                .Control = _cfg.Fields.HeaderPanelTitleLabel,
                .WidthSizeType = SizeType.Percent,
                .Width = 100})
            ' This cell is added after the title cell in the same row, so the 300-pixel user info
            ' label sits to the right of the title.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
                .Control = _cfg.Fields.HeaderPanelUserInfoLabel,
                .WidthSizeType = SizeType.Absolute,
                .Width = 300})

            'Create row
            sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute,
                                                                                                        .Height = 32})
            'Add view header sub title label
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
                .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                .WidthSizeType = SizeType.Percent,
                .Width = 100})

            'Create row
            sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute,
                                                                                     .Height = 29})

            'Create Delete button
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
                .Control = _cfg.Fields.DeleteButton,
                .WidthSizeType = SizeType.Absolute,
                .Width = 160,
                .Padding = New Padding(0, 0, 10, 0)
                                                                        })
            ' An empty cell follows the 160-pixel delete button and fills the rest of the row. The
            ' button's right padding of 10 keeps a gap between it and this cell.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell())

            'Render section
            sections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection())

            'Add content panel
            sections(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {
                                                                .Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

            'Add tabs
            _cfg.Fields.Tabs.AddTabToTabDock("Main", GetMainPanel())
            ' Each tab is keyed by the string given here, and the panel is built by its matching
            ' Get method when the tab is added.
            _cfg.Fields.Tabs.AddTabToTabDock("Contact", GetContactPanel())
            _cfg.Fields.Tabs.AddTabToTabDock("InvoiceSettings", GetInvoiceSettingsPanel())
            _cfg.Fields.Tabs.AddTabToTabDock("ClientInvoiceLineType", GetClientInvoiceLineTypePanel())
            _cfg.Fields.Tabs.AddTabToTabDock("ClientInvoiceGroup", GetClientInvoiceGroupPanel())
            _cfg.Fields.Tabs.AddTabToTabDock("ClientAssetModel", GetClientAssetModelPanel())
            _cfg.Fields.Tabs.AddTabToTabDock("ClientBadgeLabel", GetClientBadgeLabelPanel())
            _cfg.Fields.Tabs.AddTabToTabDock("ClientAssetType", GetClientAssetTypePanel())
            ' No parentheses are used here, but VB still calls these methods, so each panel is
            ' built just like the ones above.
            _cfg.Fields.Tabs.AddTabToTabDock("ModelGroup_ForeignAsset", GetModelGroup_ForeignAssetPanel)
            _cfg.Fields.Tabs.AddTabToTabDock("ModelGroupItem_ForeignAsset", GetModelGroupItem_ForeignAssetPanel)
            _cfg.Fields.Tabs.AddTabToTabDock("ModelGroup_RepatAsset", GetModelGroup_RepatAssetPanel)
            _cfg.Fields.Tabs.AddTabToTabDock("ModelGroupItem_RepatAsset", GetModelGroupItem_RepatAssetPanel)

            ' The content column gets one row with a single cell holding the TabDock, so the tab
            ' control fills the whole content section.
            sections(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With
                                    {.ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From
                                             {New RalnoRo.WinForms.Layout.Views.ViewCell With
                                                                         {.Control = _cfg.Fields.Tabs.TabDock}}})


            ' The two sections are wrapped in one LayoutPanel tagged with the screen panel Id.
            Return New RalnoRo.WinForms.Layout.Panels.LayoutPanel(sections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

        End Function


    End Class

End Namespace
