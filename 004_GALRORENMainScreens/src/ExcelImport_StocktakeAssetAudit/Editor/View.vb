' Builds the screen layout from nested sections, columns, rows and cells, placing the controls
' held by the configuration's Fields. CreateScreen stacks a fixed-height header, holding the title
' and subtitle labels, over a content area. GetMainPanel fills that area with the progress box, a
' separator and the Close and Save buttons. Fields must already be built, because the cells take
' the existing control instances rather than creating new ones.
Imports RalnoRo

Namespace ExcelImport_StocktakeAssetAudit.Editor
    Public Class View
        Private ReadOnly _cfg As Configuration

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        Public Function CreateScreen() As WinForms.Layout.Panels.LayoutPanel

            Dim allViewSections As New List(Of WinForms.Layout.Views.ViewSection) From {
                 New WinForms.Layout.Views.ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 88}
            }


            ' The header column uses the application colours and 10-pixel padding. Its two
            ' 32-pixel rows plus 20 pixels of padding take 84 of the section's 88 pixels.
            allViewSections(0).AddViewColumn(New WinForms.Layout.Views.ViewColumn With {
                                    .Id = WinForms.Constants.View.HEADER_PANEL,
                                    .BackColor = MAINFORMSV.ApplicationColor,
                                    .ForeColor = MAINFORMSV.ForeColor,
                                    .Padding = New Padding(10)})

            allViewSections(0).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            ' Rows are reached by index, so each AddViewRow must come before the cell added to it.
            ' Reordering would put a label in the wrong row or run past the rows added so far.
            allViewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New WinForms.Layout.Views.ViewCell With {
                              .Control = _cfg.Fields.HeaderPanelTitleLabel,
                              .WidthSizeType = SizeType.Percent,
                              .Width = 100})


            allViewSections(0).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            allViewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New WinForms.Layout.Views.ViewCell With {
                              .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                              .WidthSizeType = SizeType.Percent,
                              .Width = 100})

            ' The content section, unlike the header, gets no size settings. It holds the main
            ' panel with 5 pixels of padding on each side.
            allViewSections.Add(New WinForms.Layout.Views.ViewSection)
            allViewSections(1).AddViewColumn(New WinForms.Layout.Views.ViewColumn With {
                                                   .Id = WinForms.Constants.View.CONTENT_PANEL})
            allViewSections(1).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow() With {
                                                   .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
                                                    New WinForms.Layout.Views.ViewCell With {
                                                        .Padding = New Padding(5, 0, 5, 0),
                                                        .Control = GetMainPanel()}}})

            ' The three Ids tag the header, content and whole-screen panels with framework
            ' constants.
            Return New WinForms.Layout.Panels.LayoutPanel(allViewSections) With {.Id = WinForms.Constants.View.SCREEN_PANEL}

        End Function

        Private Function GetMainPanel() As WinForms.Layout.Panels.Panel

            ' The first section is sized to fit its contents: a 29-pixel row plus 10 pixels of
            ' column padding above and below gives 49.
            Dim mainPanelViewDefinition As New List(Of WinForms.Layout.Views.ViewSection) From {
                New WinForms.Layout.Views.ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 49}
            }

            mainPanelViewDefinition(0).AddViewColumn(New WinForms.Layout.Views.ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 400, .Padding = New Padding(10)})
            mainPanelViewDefinition(0).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' The 23-pixel text box plus 6 pixels of bottom padding fills the 29-pixel row, and
            ' the box stretches across the 400-pixel-wide column.
            mainPanelViewDefinition(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New WinForms.Layout.Views.ViewCell With {
                        .Control = _cfg.Fields.ImportProgressTextBox,
                        .WidthSizeType = SizeType.Percent,
                        .Width = 100,
                        .Padding = New Padding(0, 0, 0, 6)})

            ' Likewise, the 5-pixel separator row, the 40-pixel button row and 10 pixels of bottom
            ' padding make up the 55-pixel footer section.
            mainPanelViewDefinition.Add(New WinForms.Layout.Views.ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 55})
            mainPanelViewDefinition(1).AddViewColumn(New WinForms.Layout.Views.ViewColumn With {
                                                    .Padding = New Padding(5, 0, 5, 10)})
            mainPanelViewDefinition(1).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 5})
            mainPanelViewDefinition(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New WinForms.Layout.Views.ViewCell With {
                                                    .Control = New WinForms.Controls.Separators.Separator()})

            mainPanelViewDefinition(1).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 40})
            ' An empty cell with no width set leads the button row, ahead of two 100-pixel cells
            ' for Close and then Save.
            mainPanelViewDefinition(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New WinForms.Layout.Views.ViewCell())

            ' The 10-pixel top padding lowers the 29-pixel buttons inside the 40-pixel row, and
            ' the Close cell's 10-pixel right padding separates it from Save.
            mainPanelViewDefinition(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New WinForms.Layout.Views.ViewCell With {
                                       .Control = _cfg.Fields.MainCancelButton,
                                       .WidthSizeType = SizeType.Absolute,
                                       .Width = 100,
                                       .Padding = New Padding(0, 10, 10, 0)})
            mainPanelViewDefinition(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New WinForms.Layout.Views.ViewCell With {
                                       .Control = _cfg.Fields.MainSaveButton,
                                       .WidthSizeType = SizeType.Absolute,
                                       .Width = 100,
                                       .Padding = New Padding(0, 10, 0, 0)})

            Return New WinForms.Layout.Panels.Panel(mainPanelViewDefinition)

        End Function

    End Class

End Namespace
