' Builds the screen layout from nested sections, columns, rows and cells, using the controls held
' in the configuration's Fields. CreateScreen stacks a fixed-height header over a content section.
' That section holds GetMainPanel's panel: the item label and text box, then a separator, then the
' Close and Save buttons. Fields must already hold its controls when CreateScreen runs, because
' each cell stores the control reference it sees at that moment.
Imports RalnoRo
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views


Namespace PickListItem_Unexpected.Editor
    Public Class View


        Private ReadOnly _cfg As Configuration

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        Public Function CreateScreen() As LayoutPanel

            Dim viewSections As New List(Of ViewSection)
            ' 88 fits the header: 10 top padding plus two 32-high rows plus 10 bottom padding is
            ' 84, leaving 4 spare.
            viewSections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 88})

            viewSections(0).AddViewColumn(New ViewColumn With {.Id = WinForms.Constants.View.HEADER_PANEL,
                                                               .BackColor = MAINFORMSV.ApplicationColor,
                                                               .ForeColor = MAINFORMSV.ForeColor,
                                                               .Padding = New Padding(10, 10, 10, 10)})

            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute,
                                                      .Height = 32})
            ' Rows are reached by index, so ViewRows(0) and ViewRows(1) depend on the order of the
            ' AddViewRow calls; inserting a row earlier shifts these indexes.
            viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

            ' header panel

            viewSections.Add(New ViewSection)
            ' This section sets no height, so its size is left to the layout's defaults, unlike
            ' the fixed header above it.
            viewSections(1).AddViewColumn(New ViewColumn With {.Id = WinForms.Constants.View.CONTENT_PANEL})
            ' content panel
            viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                                            .ViewCells = New List(Of ViewCell) From {
                                                 New ViewCell With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}}
                                            })


            ' content panel


            Return New LayoutPanel(viewSections) With {.Id = WinForms.Constants.View.SCREEN_PANEL}

        End Function

        Private Function GetMainPanel() As Panel

            Dim viewSections As New List(Of ViewSection)

            ' 49 covers the 29-high row plus 10 padding above and below.
            viewSections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 49})
            ' The 400-wide column loses 10 padding on each side, leaving 380; the label takes a
            ' fixed 110 of that and the text box is sized by percent beside it.
            viewSections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 400, .Padding = New Padding(10, 10, 10, 10)})
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ItemStockLocationNameTextBox_Label,
                                                                     .WidthSizeType = SizeType.Absolute,
                                                                     .Width = 110,
                                                                     .Padding = New Padding(0, 0, 0, 6)})
            viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ItemStockLocationNameTextBox,
                                                      .WidthSizeType = SizeType.Percent,
                                                      .Width = 100,
                                                      .Padding = New Padding(0, 0, 0, 6)})

            ' 55 covers the 5-high separator row, the 40-high button row and the 10 bottom
            ' padding.
            viewSections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 55})
            viewSections(1).AddViewColumn(New ViewColumn With {.Padding = New Padding(5, 0, 5, 10)})
            viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 5})
            viewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = New WinForms.Controls.Separators.Separator})

            viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 40})

            ' An empty cell with no control or width goes first, and the two 100-wide buttons
            ' follow it, Close before Save.
            viewSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell())
            viewSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
            ' Close has 10 right padding and Save has none, which keeps a gap between the two
            ' buttons.
            viewSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})

            ' Only this inner Panel is returned; CreateScreen puts it into the single cell of the
            ' content section.
            Return New Panel(viewSections)

        End Function

    End Class
End Namespace
