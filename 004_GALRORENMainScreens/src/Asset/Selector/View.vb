' Builds the asset selector's layout tree from controls held in the configuration. CreateScreen
' stacks a fixed-height header with title and subtitle over a content section that holds
' GetMainPanel's panel. GetMainPanel places a labelled search box and the grid in a 900-wide
' column, then a separator and a button row with Clear and Cancel after an empty cell. Nothing is
' cached: each CreateScreen call builds new panels and a new separator around the same field
' controls.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views

Namespace Asset.Selector
    ''' <summary>
    ''' Lays out the asset selector screen from the controls held in the configuration. It keeps
    ''' no state besides that configuration.
    ''' </summary>
    Public Class View
        Private ReadOnly _cfg As Configuration

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        Public Function CreateScreen() As LayoutPanel
            Dim sections As New List(Of ViewSection)
            ' The header is a fixed 88 high and holds two 32-high rows, title then subtitle, each
            ' spanning the full width.
            sections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 88})
            sections(0).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor,
                   .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})


            ' Given no size settings, unlike the fixed-height header above.
            sections.Add(New ViewSection())
            sections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With
                {
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}
                    }
            })
            Return New LayoutPanel(sections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
        End Function

        Private Function GetMainPanel() As Panel
            Dim sections As New List(Of ViewSection)
            ' 299 matches the rows below plus padding: 23 * 1.24 = 28.52 and 202 * 1.24 = 250.48
            ' sum to 279, and the column's top and bottom padding of 10 each bring it to 299.
            sections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 299})


            sections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 900, .Padding = New Padding(10, 10, 10, 10)})
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23 * 1.24})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SearchTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 50, .Padding = New Padding(0, 0, 0, 6)})
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SearchTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 202 * 1.24})

            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Grid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' 44 * 1.24 = 54.56, close to the 5-high separator row plus the 40-high button row and
            ' the column's 10 of bottom padding.
            sections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 44 * 1.24})
            sections(1).AddViewColumn(New ViewColumn With {.Padding = New Padding(5, 0, 5, 10)})
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 5})

            ' A new separator is created on each call; it is the only control here not taken from
            ' Fields.
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = New Controls.Separators.Separator})

            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 40})
            ' An empty cell ahead of the two 100-wide buttons, which takes the remaining width of
            ' the row.
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell)
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainClearButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})

            Return New Panel(sections)
        End Function

    End Class
End Namespace
