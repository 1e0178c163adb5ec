' Builds the WinForms layout for the stock-location-complete editor screen as nested sections,
' columns, rows and cells, placing controls taken from the configuration's Fields. CreateScreen
' assembles a coloured header with a title and subtitle, and a content area below it. It fills
' that content area by calling GetMainPanel. GetMainPanel lays out the warning message label and
' text box, a spacer row, a separator, and the cancel and save buttons. Every control except the
' separator comes from the configuration passed to the constructor.
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Controls.Separators

Namespace StocktakeStockLocation_StockLocationComplete.Editor
    Public Class View

        ''' <summary>
        ''' Source of every field control placed on the screen; it is set once by the constructor
        ''' and read on each layout call.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Returns the outer panel tagged with the screen panel id. Each call builds a new section
        ''' tree and calls GetMainPanel again, but places the same field controls from the
        ''' configuration.
        ''' </summary>
        Public Function CreateScreen() As Panels.LayoutPanel

            Dim sections As New List(Of Views.ViewSection)
            ' The header height of 88 fits two 32-pixel rows plus the 10-pixel top and bottom
            ' padding: 32 + 32 + 10 + 10 = 84.
            sections.Add(New Views.ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 88})
            With sections
                .Item(0).AddViewColumn(New Views.ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
                ' Sections, columns and rows are reached by position, so indexes 0 and 1 below
                ' depend on the order of the Add and AddViewRow calls.
                With .Item(0).ViewColumns(0)
                    .AddViewRow(New Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
                    .ViewRows(0).ViewCells.Add(New Views.ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

                    .AddViewRow(New Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
                    .ViewRows(1).ViewCells.Add(New Views.ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
                End With

                ' Unlike the header, this section sets no height, and it holds the single content
                ' cell.
                .Add(New Views.ViewSection())
                With .Item(1)
                    .AddViewColumn(New Views.ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

                    With .ViewColumns(0)
                        .AddViewRow(New Views.ViewRow() With {.ViewCells = New List(Of Views.ViewCell) From {
                                New Views.ViewCell() With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}
                            }})
                    End With
                End With
            End With
            Return New Panels.LayoutPanel(sections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
        End Function

        Private Function GetMainPanel() As Panels.Panel
            Dim sections As New List(Of Views.ViewSection)
            ' The height of 249 equals the two rows plus the column's top and bottom padding: 200
            ' + 29 + 10 + 10.
            sections.Add(New Views.ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 249})
            With sections
                .Item(0).AddViewColumn(New Views.ViewColumn() With {.WidthSizeType = SizeType.Absolute, .Width = 600, .Padding = New Padding(10, 10, 10, 10)})
                With .Item(0).ViewColumns(0)
                    .AddViewRow(New Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 200})
                    .ViewRows(0).ViewCells.Add(New Views.ViewCell() With {.Control = _cfg.Fields.WarningMessageTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
                    .ViewRows(0).ViewCells.Add(New Views.ViewCell() With {.Control = _cfg.Fields.WarningMessageTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

                    .AddViewRow(New Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
                    ' This cell has no control and only fills the 29-pixel row below the warning
                    ' message.
                    .ViewRows(1).ViewCells.Add(New Views.ViewCell() With {.WidthSizeType = SizeType.Percent, .Width = 100})
                End With

                ' The height of 55 equals the 5-pixel separator row, the 40-pixel button row and
                ' the 10-pixel bottom padding: 5 + 40 + 10.
                .Add(New Views.ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 55})
                With .Item(1)
                    .AddViewColumn(New Views.ViewColumn() With {.Padding = New Padding(5, 0, 5, 10)})
                    With .ViewColumns(0)
                        .AddViewRow(New Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 5})
                        .ViewRows(0).ViewCells.Add(New Views.ViewCell() With {.Control = New Separator()})

                        .AddViewRow(New Views.ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 40})
                        ' An empty cell with no width set, placed ahead of the two fixed 100-pixel
                        ' buttons.
                        .ViewRows(1).ViewCells.Add(New Views.ViewCell())
                        .ViewRows(1).ViewCells.Add(New Views.ViewCell() With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
                        .ViewRows(1).ViewCells.Add(New Views.ViewCell() With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})
                    End With
                End With
            End With

            Return New Panels.Panel(sections)
        End Function

    End Class
End Namespace
