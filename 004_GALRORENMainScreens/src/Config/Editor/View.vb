' Builds the editor screen as a nested layout of sections, columns, rows and cells, and fills the
' cells with controls taken from the shared Configuration's Fields. CreateScreen makes the outer
' screen: a fixed-height header with title and subtitle labels, then a content section. That
' content section holds the panel that GetMainPanel builds. The main panel has a 600-wide form of
' three labelled inputs, then a footer with a separator and right-hand Cancel and Save buttons.
' The View creates none of the input controls itself, so their values and events belong to
' whatever populated the Configuration.
Namespace Config.Editor
    Public Class View

        ''' <summary>
        ''' Holds the Configuration passed to the constructor; every cell that shows a field control
        ''' reads it from this object's Fields, so it must be fully populated before CreateScreen is
        ''' called.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Returns a new LayoutPanel each call, tagged with the SCREEN_PANEL id. GetMainPanel is
        ''' called while the content row is being built, so the main panel is rebuilt on every call
        ''' too.
        ''' </summary>
        Public Function CreateScreen() As RalnoRo.WinForms.Layout.Panels.LayoutPanel

            ' Section 0 is the header, fixed at 88 high. Its two 32-high rows plus 10 top and 10
            ' bottom column padding sum to 84.
            Dim sections = New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {
                            New RalnoRo.WinForms.Layout.Views.ViewSection() With {
                                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                .Height = 88
                            }
                        }

            'Header Panel 
            sections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {
                    .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                   .BackColor = MAINFORMSV.ApplicationColor,
                    .ForeColor = MAINFORMSV.ForeColor,
                    .Padding = New Windows.Forms.Padding(10, 10, 10, 10)
                }
                )

            ' Rows are reached by position, so this first AddViewRow must come before any
            ' ViewRows(0) access, and the next one before ViewRows(1). Reordering these calls
            ' shifts which label lands in which row.
            sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {
                    .HeightSizeType = Windows.Forms.SizeType.Absolute,
                    .Height = 32
                }
             )

            ' A single cell at 100 percent gives the title label the full row width.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
                                                          .Control = _cfg.Fields.HeaderPanelTitleLabel,
                                                          .WidthSizeType = Windows.Forms.SizeType.Percent,
                                                          .Width = 100
                                                          }
                                      )

            ' This second row becomes ViewRows(1) because it is appended after the title row.
            sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {
                    .HeightSizeType = Windows.Forms.SizeType.Absolute,
                    .Height = 32
                }
             )

            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
                                                          .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                                                          .WidthSizeType = Windows.Forms.SizeType.Percent,
                                                          .Width = 100
                                                          }
                                      )

            ' The content section gets no height settings, unlike the 88-high header, so its size
            ' is left to the library's defaults for a ViewSection.
            sections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection)

            sections(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {
                                       .Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL
                }
             )

            ' The row's cells are set in the initializer rather than added afterwards.
            ' GetMainPanel is therefore evaluated here, and its result gets 5 of padding on the
            ' left and right only.
            sections(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {
                .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                    New RalnoRo.WinForms.Layout.Views.ViewCell With {
                        .Control = GetMainPanel(),
                        .Padding = New Windows.Forms.Padding(5, 0, 5, 0)
                    }
                }
            })

            Return New RalnoRo.WinForms.Layout.Panels.LayoutPanel(sections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
        End Function

        ''' <summary>
        ''' Builds the main form panel in two sections: three fixed rows of label and input, then a
        ''' footer with a separator and the buttons. Indexes again depend on rows being added in
        ''' order.
        ''' </summary>
        Private Function GetMainPanel() As RalnoRo.WinForms.Layout.Panels.Panel

            ' 107 is exactly three 29-high rows (87) plus the column's 10 top and 10 bottom
            ' padding.
            Dim sections = New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {
                            New RalnoRo.WinForms.Layout.Views.ViewSection() With {
                                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                .Height = 107
                            }
                        }

            ' The absolute 600 width caps the form column, so the percent-width inputs below share
            ' what is left after the 130-wide labels and padding. That leaves 600 minus 20 minus
            ' 130, or 450.
            sections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 600,
                    .Padding = New Windows.Forms.Padding(10, 10, 10, 10)
                }
             )

            sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })

            ' Each label cell is fixed at 130 wide so the three inputs line up in one column. The
            ' 6 bottom padding on both cells spaces the rows apart.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
                                                          .Control = _cfg.Fields.CurrentDateTimeDateTimePicker_Label,
                                                          .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                                          .Width = 130,
                                                          .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
                                                              }
                                      )

            ' At 100 percent, the input takes the rest of the row after the 130-wide label.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
                                                          .Control = _cfg.Fields.CurrentDateTimeDateTimePicker,
                                                          .WidthSizeType = Windows.Forms.SizeType.Percent,
                                                          .Width = 100,
                                                          .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
                                                              }
                                      )

            sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })

            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
                                                          .Control = _cfg.Fields.TestEmailAddressTextBox_Label,
                                                          .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                                          .Width = 130,
                                                          .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
                                                              }
                                      )
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
                                                          .Control = _cfg.Fields.TestEmailAddressTextBox,
                                                          .WidthSizeType = Windows.Forms.SizeType.Percent,
                                                          .Width = 100,
                                                          .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
                                                              }
                                      )

            sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })

            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
                                                          .Control = _cfg.Fields.IsWebsiteOfflineCheckBox_Label,
                                                          .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                                          .Width = 130,
                                                          .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
                                                              }
                                      )
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
                                                          .Control = _cfg.Fields.IsWebsiteOfflineCheckBox,
                                                          .WidthSizeType = Windows.Forms.SizeType.Percent,
                                                          .Width = 100,
                                                          .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
                                                              }
                                      )

            ' The footer is 55 high: a 5-high separator row plus a 40-high button row is 45, and
            ' the column adds 10 bottom padding.
            sections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection() With {
                        .HeightSizeType = Windows.Forms.SizeType.Absolute,
                        .Height = 55
                })

            ' The 5 left and right padding indents the separator and buttons slightly inside the
            ' footer.
            sections(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {
                               .Padding = New Windows.Forms.Padding(5, 0, 5, 10)
                 }
                )

            sections(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 5
            })

            ' This cell sets only a Separator control and no width, so it is the sole cell in the
            ' 5-high row.
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(
                New RalnoRo.WinForms.Layout.Views.ViewCell With {
                .Control = New RalnoRo.WinForms.Controls.Separators.Separator()
            })

            sections(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 40
            })

            ' This empty cell has no control and no width settings, unlike the two 100-wide button
            ' cells after it. It comes first in the row so the buttons follow it.
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell)

            ' Cancel's 10 right padding keeps a gap before Save. Both buttons get 10 top padding
            ' inside the 40-high row.
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
                                                           .Control = _cfg.Fields.MainCancelButton,
                                                           .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                                           .Width = 100,
                .Padding = New Windows.Forms.Padding(0, 10, 10, 0)
                                                            }
                                       )

            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
                                             .Control = _cfg.Fields.MainSaveButton,
                                             .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                             .Width = 100,
                                             .Padding = New Windows.Forms.Padding(0, 10, 0, 0)
                                            }
                                     )

            ' Returns a plain Panel, not a LayoutPanel, so it can sit inside the content cell
            ' built in CreateScreen.
            Return New RalnoRo.WinForms.Layout.Panels.Panel(sections)


        End Function

    End Class
End Namespace
