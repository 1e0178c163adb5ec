' Builds the editor's layout as nested sections, columns, rows and cells. CreateScreen makes a
' fixed-height header holding the title and subtitle labels, plus a content section whose single
' cell holds the panel built by GetMainPanel. That panel has the text box row above a separator
' and the Close and Save buttons. Every control is read through the configuration's lazy Fields
' property, so the controls placed here are the same instances DataBinder fills. Sections, columns
' and rows are addressed by index, so each index depends on the order of the Add calls before it.
Imports RalnoRo.WinForms.Constants, RalnoRo.WinForms.Controls, RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Layout.Panels, RalnoRo.WinForms.Layout.Views

Namespace PickListItem.Editor

    Public Class View
        Private ReadOnly _cfg As Configuration

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Returns the top-level panel. GetMainPanel runs once per call, so each call builds a new
        ''' body panel around the same Fields controls.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel

            ' DEFINE SECTIONS
            Dim sections As New List(Of ViewSection)
            ' Header height 88 leaves room for the 10-pixel top and bottom padding plus two
            ' 32-high rows: 10 + 32 + 32 + 10 = 84.
            sections.Add(New ViewSection With {
                                  .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                  .Height = 88
                              })

            ' DEFINE HEADER COLUMNS AND ROW
            ' A column defined for every column required in the section
            sections(0).AddViewColumn(New ViewColumn With {
                                    .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                                    .BackColor = MAINFORMSV.ApplicationColor,
                                    .ForeColor = MAINFORMSV.ForeColor,
                                    .Padding = New Padding(10, 10, 10, 10)
                                      })

            ' Add row to first column
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                    .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                    .Height = 32
                                                    })

            ' Add Label to the row
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                                              .Control = _cfg.Fields.HeaderPanelTitleLabel,
                                              .WidthSizeType = Windows.Forms.SizeType.Percent,
                                              .Width = 100
                                                                                    })

            ' Add second row to first column. Column already defined above.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                    .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                    .Height = 32
                                                    })

            ' Add Label to the 2nd row
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                                              .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                                              .WidthSizeType = Windows.Forms.SizeType.Percent,
                                              .Width = 100
                                                                                    })

            ' The content section gets no fixed height, unlike the header.
            sections.Add(New ViewSection())

            '' DEFINE CONTENT COLUMNS AND CELLS
            '' A column defined for every column required in the section
            sections(1).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

            ' The whole editor body is one cell holding the panel from GetMainPanel, with 5 pixels
            ' of left and right padding.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {
                                                                                             New ViewCell() With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}}})

            ' The returned panel is tagged with the screen panel ID, while the header and content
            ' columns carry the header and content panel IDs.
            Return New LayoutPanel(sections, Nothing) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

        End Function

        Private Function GetMainPanel() As Panel
            Dim sections As New List(Of ViewSection)

            ' Input section height 49 equals the column's 10 + 10 vertical padding plus its one
            ' 29-high row.
            sections.Add(New ViewSection() With {
                                  .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                  .Height = 49
                              })

            ' Fixed at 400 wide; with 10 pixels of padding on each side, 380 remain for the label
            ' and text box.
            sections(0).AddViewColumn(New ViewColumn() With {
                                    .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                    .Width = 400,
                                    .Padding = New Padding(10, 10, 10, 10)
                                      })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                    .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                    .Height = 29
                                                     })

            ' The label is fixed at 110, so the 100-percent text box cell shares what is left,
            ' about 380 - 110 = 270 pixels.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                              .Control = _cfg.Fields.ItemStockLocationNameTextBox_Label,
                                              .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                              .Width = 110,
                                              .Padding = New Padding(0, 0, 0, 6)
                                                        })

            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                              .Control = _cfg.Fields.ItemStockLocationNameTextBox,
                                              .WidthSizeType = Windows.Forms.SizeType.Percent,
                                              .Width = 100,
                                              .Padding = New Padding(0, 0, 0, 6)
                                                         })
            ' Button section height 55 matches a 5-high separator row plus a 40-high button row
            ' plus the column's 10 bottom padding.
            sections.Add(New ViewSection() With {
                                    .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                    .Height = 55
            })

            sections(1).AddViewColumn(New ViewColumn() With {
                                      .Padding = New Padding(5, 0, 5, 10)
                                    })

            ' Row 0 is the separator row and row 1 the button row; the ViewRows indexes below rely
            ' on this order.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {
                                      .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                      .Height = 5
                                                    })
            ' The separator is created here rather than kept in Fields, so no other shown code
            ' refers to it.
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = New Separators.Separator})

            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {
                                    .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                    .Height = 40
                                                    })

            ' This cell holds no control and comes before the two fixed 100-wide buttons in the
            ' row.
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell())

            ' Right padding of 10 spaces Close from Save; both buttons have top padding of 10
            ' within the 40-high row.
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                                              .Control = _cfg.Fields.MainCancelButton,
                                              .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                              .Width = 100,
                                              .Padding = New Padding(0, 10, 10, 0)
                                                                                        })

            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                                              .Control = _cfg.Fields.MainSaveButton,
                                              .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                              .Width = 100,
                                              .Padding = New Padding(0, 10, 0, 0)
                                                                                        })

            Return New Panel(sections, Nothing, Nothing)
        End Function

    End Class

End Namespace
