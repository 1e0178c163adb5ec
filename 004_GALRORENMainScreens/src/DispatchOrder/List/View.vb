' Builds the dispatch order list screen as a tree of RalnoRo layout sections, columns, rows and
' cells, filling each cell with a control taken from the shared Configuration's Fields.
' CreateScreen puts a fixed-height header above a body section that has three columns: an expanded
' filter column, a collapsed filter column and a content column. It calls GetFilterPanel for the
' stack of filter inputs and GetGridPanel for the grid, and registers the grid in the tab dock
' under the name Grid. Initialise selects that same Grid tab. Nested elements are reached by
' index, so each index depends on the order of the Add calls before it.
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms
Imports Telerik.WinControls.UI

Namespace DispatchOrder.List
''' <summary>
''' Arranges this screen's controls into RalnoRo layout sections. Every control comes from
''' _cfg.Fields; this class only places them and creates none of its own.
''' </summary>
Public Class View
  ''' <summary>
  ''' Source of every control this class places, and of the tab dock. It is assigned once in the
  ''' constructor and never replaced, so CreateScreen, its helpers and Initialise all work on the
  ''' same Fields instances.
  ''' </summary>
  Private ReadOnly _cfg As Configuration
  ''' <summary>
  ''' Only stores the configuration. No layout is built and no tab is added until CreateScreen runs.
  ''' </summary>
  Sub New(config As Configuration)
    _cfg = config
  End Sub

  ''' <summary>
  ''' Within this class the Grid tab is added to the dock only by CreateScreen, so call this after
  ''' CreateScreen if the tab is to exist when it is selected.
  ''' </summary>
  Sub Initialise()
    _cfg.Fields.Tabs.SelectTab("Grid")
  End Sub
  ''' <summary>
  ''' Returns a LayoutPanel holding two sections: sections(0) is the header and sections(1) is the
  ''' body with its three columns. Each call builds a new layout tree but places the same control
  ''' instances from Fields, and each call also registers the grid panel with the tab dock again.
  ''' </summary>
  Function CreateScreen() As LayoutPanel
    ' Sections are appended in screen order from top to bottom. The sections(0) and sections(1)
    ' lookups below rely on the header being added first and the body second.
    Dim sections As New List(Of ViewSection)
    'Header
    sections.Add(New ViewSection() With {
                   .HeightSizeType = SizeType.Absolute,
                   .Height = 118
                 })
    ' The header has one column, coloured from MAINFORMSV. Its 10-pixel padding on every side
    ' leaves 118 - 20 = 98 pixels of height inside it, and the three rows below use 32 + 32 + 29 =
    ' 93 of those.
    sections(0).AddViewColumn(New ViewColumn() With {
                                .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                                .BackColor = MAINFORMSV.ApplicationColor,
                                .ForeColor = MAINFORMSV.ForeColor,
                                .Padding = New Windows.Forms.Padding(10, 10, 10, 10)
                                })
    ' ViewRows(0) exists only after this call. The cell additions below reach rows by position, so
    ' inserting a row earlier would shift every later ViewRows index.
    sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                            .HeightSizeType = SizeType.Absolute,
                                            .Height = 32
                                            })
    ' Set to 100 percent, the title shares its row with a fixed 300-pixel cell, so it gets the
    ' width the user info cell leaves. For example, a header 1020 pixels wide has 1000 inside its
    ' padding, which leaves the title about 700.
    sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                                                           .Control = _cfg.Fields.HeaderPanelTitleLabel,
                                                           .WidthSizeType = SizeType.Percent,
                                                           .Width = 100
                                                           })
    ' Fixed at 300 pixels to the right of the title, so the user info text has a constant width
    ' whatever the window size.
    sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                                                           .Control = _cfg.Fields.HeaderPanelUserInfoLabel,
                                                           .WidthSizeType = SizeType.Absolute,
                                                           .Width = 300
                                                           })
    ' Second 32-pixel row, holding only the subtitle at the full width inside the header padding.
    sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                            .HeightSizeType = SizeType.Absolute,
                                            .Height = 32
                                            })
    sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                                                           .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                                                           .WidthSizeType = SizeType.Percent,
                                                           .Width = 100
                                                           })
    ' The button row is 29 pixels high, 3 fewer than the text rows above, and uses the last 29 of
    ' the 93 pixels of row height.
    sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                            .HeightSizeType = SizeType.Absolute,
                                            .Height = 29
                                            })
    ' Each button cell is 160 pixels wide, and its 10-pixel right padding is included in that
    ' width. The button sits in the first 150 pixels, leaving a 10-pixel gap before the next cell.
    sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {
                                                           .Control = _cfg.Fields.AddDispatchOrderButton,
                                                           .WidthSizeType = SizeType.Absolute,
                                                           .Width = 160,
                                                           .Padding = New Windows.Forms.Padding(0, 0, 10, 0)
                                                           })
    ' Same size and padding as the add button, so both buttons match in width and spacing and
    ' start 160 pixels apart.
    sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {
                                                           .Control = _cfg.Fields.ExportReportButton,
                                                           .WidthSizeType = SizeType.Absolute,
                                                           .Width = 160,
                                                           .Padding = New Windows.Forms.Padding(0, 0, 10, 0)
                                                           })
    ' An empty cell with no control and no size set, placed after the 2 × 160 = 320 pixels of
    ' buttons so the rest of the row holds no control.
    sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell)

    'Filter Panel
    sections.Add(New ViewSection())
    ' First body column, 215 pixels wide, in the same colours as the header. Its padding of 5 on
    ' the left and 10 at the bottom is taken from inside those 215 pixels.
    sections(1).AddViewColumn(New ViewColumn() With {
                            .Id = RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL,
                            .BackColor = MAINFORMSV.ApplicationColor,
                            .ForeColor = MAINFORMSV.ForeColor,
                            .WidthSizeType = SizeType.Absolute,
                            .Width = 215,
                            .Padding = New Windows.Forms.Padding(5, 0, 0, 10)
                            })
    ' Title row of the expanded filter column. The label cell has no width set and the collapse
    ' button is fixed at 30 pixels, so the label takes what remains inside the row's 2-pixel right
    ' padding.
    sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                                            .Padding = New Windows.Forms.Padding(0, 0, 2, 0),
                                            .HeightSizeType = SizeType.Absolute,
                                            .Height = 41,
                                            .ViewCells = New List(Of ViewCell) From {
                                              New ViewCell With {
                                                .Control = _cfg.Fields.FilterPanelExpandedFilterLabel
                                              },
                                              New ViewCell With {
                                                .Control = _cfg.Fields.FilterPanelCollapseButton,
                                                .WidthSizeType = SizeType.Absolute,
                                                .Width = 30
                                              }
                                            }
                                          })
    ' The only row here that sets no height, so it takes the column height the fixed rows leave
    ' over: 41 + 22 + 39 = 102 pixels. It holds the whole panel built by GetFilterPanel as a
    ' single control.
    sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                                            .Id = RalnoRo.WinForms.Constants.View.FILTER_PANEL,
                                            .ViewCells = New List(Of ViewCell) From {
                                              New ViewCell With {
                                                .Control = GetFilterPanel()
                                              }
                                            }
                                          })
    ' A 22-pixel row for the filter validation label, placed between the filter inputs and the
    ' Clear and Filter buttons.
    sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                                             .HeightSizeType = SizeType.Absolute,
                                             .Height = 22,
                                          .ViewCells = New List(Of ViewCell) From {
                                            New ViewCell With {
                                              .Control = _cfg.Fields.Filter_ValidationLabel
                                            }
                                          }
                                          })
    ' Clear and Filter set no width and are separated by a fixed 10-pixel spacer cell that holds
    ' no control. The row padding keeps 5 pixels on the left and 10 on the right.
    sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {
                                              .Padding = New Windows.Forms.Padding(5, 0, 10, 0),
                                              .HeightSizeType = SizeType.Absolute,
                                              .Height = 39,
                                            .ViewCells = New List(Of ViewCell) From {
                                              New ViewCell With {
                                                .Control = _cfg.Fields.FilterPanelClearButton
                                              },
                                              New ViewCell With {
                                                .WidthSizeType = SizeType.Absolute,
                                                .Width = 10
                                              },
                                              New ViewCell With {
                                                .Control = _cfg.Fields.FilterPanelFilterButton
                                              }
                                            }
                                          })


    'Filter Panel (Collapsed)
    sections(1).AddViewColumn(New ViewColumn() With {
                            .Id = RalnoRo.WinForms.Constants.View.COLLAPSED_FILTER_PANEL,
                            .BackColor = MAINFORMSV.ApplicationColor,
                            .ForeColor = MAINFORMSV.ForeColor,
                            .Padding = New Windows.Forms.Padding(5, 0, 2, 10),
                            .WidthSizeType = SizeType.Absolute,
                            .Width = 0
                            })
    ' Added second, the collapsed column is ViewColumns(1). It starts at width 0, so on first
    ' layout only the 215-pixel expanded column shows. This first row pairs the 30-pixel expand
    ' button with an empty cell that holds no control.
    sections(1).ViewColumns(1).AddViewRow(New ViewRow() With {
                                            .HeightSizeType = SizeType.Absolute,
                                            .Height = 41,
                                            .ViewCells = New List(Of ViewCell) From {
                                              New ViewCell With {
                                  .Control = _cfg.Fields.FilterPanelExpandButton,
                                  .WidthSizeType = SizeType.Absolute,
                                  .Width = 30
                                              },
                                              New ViewCell
                                            }
                                          })
    ' A 100-pixel row whose only cell is 36 pixels wide and holds the collapsed filter label.
    ' Nothing else in this column takes height after it.
    sections(1).ViewColumns(1).AddViewRow(New ViewRow() With {
                                            .HeightSizeType = SizeType.Absolute,
                                            .Height = 100,
                                            .ViewCells = New List(Of ViewCell) From {
                                              New ViewCell With {
                                                .Control = _cfg.Fields.FilterPanelCollapsedFilterLabel,
                                                .WidthSizeType = SizeType.Absolute,
                                                .Width = 36
                                              }
                                            }
                                          })

    'Content Panel
    sections(1).AddViewColumn(New ViewColumn() With {
                            .Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL
                            })
    ' The grid panel is registered under the name Grid, the same string Initialise passes to
    ' SelectTab. Renaming one without the other leaves Initialise selecting a name this class
    ' never adds.
    _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel())
    ' The content column is ViewColumns(2) because it is the third column added to sections(1). It
    ' sets no width, so it takes the width the 215-pixel expanded column and the zero-width
    ' collapsed column leave. Its single cell holds the dock itself, not the grid panel directly.
    sections(1).ViewColumns(2).AddViewRow(New ViewRow With {
                            .ViewCells = New List(Of ViewCell) From {
                                New ViewCell With {
                                    .Control = _cfg.Fields.Tabs.TabDock
                                }
                            }
                            })

    'Screen
    Dim pnlScreenMain As New LayoutPanel(sections) With {
                        .Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL
                    }
    ' The returned panel carries the screen panel Id from the library constants. Sizes and colours
    ' are fixed here and depend only on MAINFORMSV and the controls in Fields.
    Return pnlScreenMain
  End Function


  ''' <summary>
  ''' Stacks the filter controls in one column. Each text box, combo box and date picker gets a
  ''' 23-pixel label row above a 29-pixel input row. Each check box shares one 29-pixel row with its
  ''' label. Every group is followed by a 12-pixel spacer row.
  ''' </summary>
  Private Function GetFilterPanel() As Panel
    ' This list is separate from CreateScreen's sections. The whole tree built here ends up as the
    ' control of one cell in the outer layout.
    Dim Sections As New List(Of ViewSection)

    ' The 20-pixel top padding puts space between the first filter label and the title row above
    ' it in the expanded column.
    Sections.Add(New ViewSection() With {
                    .Padding = New Windows.Forms.Padding(0, 20, 0, 0)
                    })
    ' One column with 5 pixels of right padding, so each input stops short of the column's right
    ' edge. The written 00 is simply zero.
    Sections(0).AddViewColumn(New ViewColumn() With {
                .Padding = New Windows.Forms.Padding(0, 00, 5, 0)
                })
    'Line 1
    Sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                              .HeightSizeType = SizeType.Absolute,
                                              .Height = 23,
                                            .ViewCells = New List(Of ViewCell) From {
                                              New ViewCell With {
                                                .Control = _cfg.Fields.FilterDispatchOrderStatusIDFilterComboBox_Label
                                              }
                                            }
                                          })
    ' The input row is 29 pixels against 23 for its label. A label, its input and the spacer that
    ' follows come to 23 + 29 + 12 = 64 pixels per group.
    Sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                              .HeightSizeType = SizeType.Absolute,
                                              .Height = 29,
                                            .ViewCells = New List(Of ViewCell) From {
                                              New ViewCell With {
                                                .Control = _cfg.Fields.FilterDispatchOrderStatusIDFilterComboBox
                                              }
                                            }
                                          })
    ' Spacer rows set a height but add no cells. They exist only to open a 12-pixel gap between
    ' filter groups.
    Sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                             .HeightSizeType = SizeType.Absolute,
                                             .Height = 12
                                          })
    ' Second group, for the dispatch order number text box, laid out with the same 23-pixel label
    ' row above its input.
    Sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                          .HeightSizeType = SizeType.Absolute,
                                          .Height = 23,
                                          .ViewCells = New List(Of ViewCell) From {
                                            New ViewCell With {
                                              .Control = _cfg.Fields.DispatchOrderNoFilterTextBox_Label
                                            }
                                          }
                                        })
    Sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                          .HeightSizeType = SizeType.Absolute,
                                          .Height = 29,
                                          .ViewCells = New List(Of ViewCell) From {
                                            New ViewCell With {
                                              .Control = _cfg.Fields.DispatchOrderNoFilterTextBox
                                            }
                                          }
                                        })
    Sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                           .HeightSizeType = SizeType.Absolute,
                                       .Height = 12
                                    })
    ' The priority combo box follows the same label-then-input-then-spacer pattern. Its rows are
    ' still appended to ViewColumns(0), so the order written here is the order on screen.
    Sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                          .HeightSizeType = SizeType.Absolute,
                                          .Height = 23,
                                          .ViewCells = New List(Of ViewCell) From {
                                            New ViewCell With {
                                              .Control = _cfg.Fields.DispatchOrderPriorityIDFilterComboBox_Label
                                            }
                                          }
                                        })
    Sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                          .HeightSizeType = SizeType.Absolute,
                                          .Height = 29,
                                          .ViewCells = New List(Of ViewCell) From {
                                            New ViewCell With {
                                              .Control = _cfg.Fields.DispatchOrderPriorityIDFilterComboBox
                                            }
                                          }
                                        })
    Sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                          .HeightSizeType = SizeType.Absolute,
                                        .Height = 12
                                     })
    ' The type combo box group is the fourth 64-pixel group from the top, so with the 20-pixel top
    ' padding its label starts at 20 + 3 × 64 = 212 pixels.
    Sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                            .HeightSizeType = SizeType.Absolute,
                                            .Height = 23,
                                          .ViewCells = New List(Of ViewCell) From {
                                            New ViewCell With {
                                              .Control = _cfg.Fields.DispatchOrderTypeIDFilterComboBox_Label
                                            }
                                          }
                                        })
    Sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                          .HeightSizeType = SizeType.Absolute,
                                          .Height = 29,
                                          .ViewCells = New List(Of ViewCell) From {
                                            New ViewCell With {
                                              .Control = _cfg.Fields.DispatchOrderTypeIDFilterComboBox
                                            }
                                          }
                                        })
    Sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                          .HeightSizeType = SizeType.Absolute,
                                        .Height = 12
                                     })
    ' Check box rows put the label first and the check box last in a 13-pixel cell, so the box
    ' sits at the column's right edge. Such a group takes 29 + 12 = 41 pixels with its spacer.
    Sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                              .HeightSizeType = SizeType.Absolute,
                                              .Height = 29,
                                            .ViewCells = New List(Of ViewCell) From {
                                              New ViewCell With {
                                                .Control = _cfg.Fields.IsSpecifiedSerialNoFilterCheckBox_Label
                                              },
                                              New ViewCell With {
                                                .Control = _cfg.Fields.IsSpecifiedSerialNoFilterCheckBox,
                                                .WidthSizeType = SizeType.Absolute,
                                                .Width = 13
                                              }
                                            }
                                          })
    Sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                         .HeightSizeType = SizeType.Absolute,
                                     .Height = 12
                                  })
    ' A separate check box laid out in the same 41-pixel pattern as the one above. The layout sets
    ' nothing that links the two.
    Sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                              .HeightSizeType = SizeType.Absolute,
                                              .Height = 29,
                                            .ViewCells = New List(Of ViewCell) From {
                                              New ViewCell With {
                                                .Control = _cfg.Fields.IsNotSpecifiedSerialNoFilterCheckBox_Label
                                              },
                                              New ViewCell With {
                                                .Control = _cfg.Fields.IsNotSpecifiedSerialNoFilterCheckBox,
                                                .WidthSizeType = SizeType.Absolute,
                                                .Width = 13
                                              }
                                            }
                                          })
    Sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                         .HeightSizeType = SizeType.Absolute,
                                     .Height = 12
                                  })
    ' The three client combo boxes come next, each as a 64-pixel label-over-input group, in the
    ' order consignment, owner, dispatch-to.
    Sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                              .HeightSizeType = SizeType.Absolute,
                                              .Height = 23,
                                            .ViewCells = New List(Of ViewCell) From {
                                              New ViewCell With {
                                                .Control = _cfg.Fields.ConsignmentClientIDFilterComboBox_Label
                                              }
                                            }
                                          })
    Sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                          .HeightSizeType = SizeType.Absolute,
                                          .Height = 29,
                                          .ViewCells = New List(Of ViewCell) From {
                                            New ViewCell With {
                                              .Control = _cfg.Fields.ConsignmentClientIDFilterComboBox
                                            }
                                          }
                                        })
    Sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                          .HeightSizeType = SizeType.Absolute,
                                          .Height = 12
                                        })
    ' Second of the three client groups, with the same row heights as the consignment client group
    ' above.
    Sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                              .HeightSizeType = SizeType.Absolute,
                                              .Height = 23,
                                            .ViewCells = New List(Of ViewCell) From {
                                              New ViewCell With {
                                                .Control = _cfg.Fields.OwnerClientIDFilterComboBox_Label
                                              }
                                            }
                                          })
    Sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                         .HeightSizeType = SizeType.Absolute,
                                         .Height = 29,
                                         .ViewCells = New List(Of ViewCell) From {
                                           New ViewCell With {
                                             .Control = _cfg.Fields.OwnerClientIDFilterComboBox
                                           }
                                         }
                                       })
    Sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                         .HeightSizeType = SizeType.Absolute,
                                       .Height = 12
                                    })
    ' Third client group, again a 23-pixel label over a 29-pixel combo box, followed by a spacer.
    Sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                              .HeightSizeType = SizeType.Absolute,
                                              .Height = 23,
                                            .ViewCells = New List(Of ViewCell) From {
                                              New ViewCell With {
                                                .Control = _cfg.Fields.DispatchToClientIDFilterComboBox_Label
                                              }
                                            }
                                          })
    Sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                         .HeightSizeType = SizeType.Absolute,
                                         .Height = 29,
                                         .ViewCells = New List(Of ViewCell) From {
                                           New ViewCell With {
                                             .Control = _cfg.Fields.DispatchToClientIDFilterComboBox
                                           }
                                         }
                                       })
    Sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                         .HeightSizeType = SizeType.Absolute,
                                       .Height = 12
                                    })
    ' The client purchase order reference text box group follows the client combo boxes and uses
    ' the same 64 pixels.
    Sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                              .HeightSizeType = SizeType.Absolute,
                                              .Height = 23,
                                            .ViewCells = New List(Of ViewCell) From {
                                              New ViewCell With {
                                                .Control = _cfg.Fields.ClientPORefFilterTextBox_Label
                                              }
                                            }
                                          })
    Sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                          .HeightSizeType = SizeType.Absolute,
                                          .Height = 29,
                                          .ViewCells = New List(Of ViewCell) From {
                                            New ViewCell With {
                                              .Control = _cfg.Fields.ClientPORefFilterTextBox
                                            }
                                          }
                                        })
    Sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                          .HeightSizeType = SizeType.Absolute,
                                        .Height = 12
                                     })
    ' The repatriation check box uses the label-left, 13-pixel-box-right row, like the serial
    ' number check boxes earlier.
    Sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                              .HeightSizeType = SizeType.Absolute,
                                              .Height = 29,
                                            .ViewCells = New List(Of ViewCell) From {
                                              New ViewCell With {
                                                .Control = _cfg.Fields.IsRepatriationFilterCheckBox_Label
                                              },
                                              New ViewCell With {
                                                .Control = _cfg.Fields.IsRepatriationFilterCheckBox,
                                                .WidthSizeType = SizeType.Absolute,
                                                .Width = 13
                                              }
                                            }
                                          })
    Sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                        .HeightSizeType = SizeType.Absolute,
                                    .Height = 12
                                 })
    ' Last check box group. Like the others, its label cell sets no width, so the label takes the
    ' width the 13-pixel box leaves.
    Sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                              .HeightSizeType = SizeType.Absolute,
                                              .Height = 29,
                                            .ViewCells = New List(Of ViewCell) From {
                                              New ViewCell With {
                                                .Control = _cfg.Fields.HasNonZeroTransportCostDispatchLoadOrderFilterCheckBox_Label
                                              },
                                              New ViewCell With {
                                                .Control = _cfg.Fields.HasNonZeroTransportCostDispatchLoadOrderFilterCheckBox,
                                                .WidthSizeType = SizeType.Absolute,
                                                .Width = 13
                                              }
                                            }
                                          })
    Sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                         .HeightSizeType = SizeType.Absolute,
                                         .Height = 12
                                      })
    ' The order date range starts here. The From picker is placed above the To picker, and each
    ' has its own label row.
    Sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                              .HeightSizeType = SizeType.Absolute,
                                              .Height = 23,
                                            .ViewCells = New List(Of ViewCell) From {
                                              New ViewCell With {
                                                .Control = _cfg.Fields.OrderDateFromFilterDatePicker_Label
                                              }
                                            }
                                          })
    Sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                          .HeightSizeType = SizeType.Absolute,
                                          .Height = 29,
                                          .ViewCells = New List(Of ViewCell) From {
                                            New ViewCell With {
                                              .Control = _cfg.Fields.OrderDateFromFilterDatePicker
                                            }
                                          }
                                        })
    Sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                         .HeightSizeType = SizeType.Absolute,
                                       .Height = 12
                                    })
    ' The To date label follows the 12-pixel spacer after the From picker, in the same 23-pixel
    ' label row used everywhere in this stack.
    Sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                              .HeightSizeType = SizeType.Absolute,
                                              .Height = 23,
                                            .ViewCells = New List(Of ViewCell) From {
                                              New ViewCell With {
                                                .Control = _cfg.Fields.OrderDateToFilterDatePicker_Label
                                              }
                                            }
                                          })
    Sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                          .HeightSizeType = SizeType.Absolute,
                                          .Height = 29,
                                          .ViewCells = New List(Of ViewCell) From {
                                            New ViewCell With {
                                              .Control = _cfg.Fields.OrderDateToFilterDatePicker
                                            }
                                          }
                                        })
    Sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                         .HeightSizeType = SizeType.Absolute,
                                       .Height = 12
                                    })
    ' Ten 64-pixel groups and four 41-pixel check box groups come to 640 + 164 = 804 pixels of
    ' fixed rows before this call. The call takes no arguments and adds no control of its own.
    Sections(0).ViewColumns(0).AddRow


    'Screen
    Dim pnlScreenMain As New Panel(Sections, 809)
    ' The returned panel becomes the only control of the FILTER_PANEL row in CreateScreen's
    ' expanded filter column.
    Return pnlScreenMain
  End Function
  ''' <summary>
  ''' Builds the content of the Grid tab: one section, one column, one row and one cell, each set to
  ''' 100 percent, so the grid fills the tab apart from its padding.
  ''' </summary>
  Private Function GetGridPanel() As Panel
    ' A separate list from the filter panel's, so the grid's layout shares no sections with the
    ' rest of the screen.
    Dim Sections As New List(Of ViewSection)

    ' The section is set to 100 percent height, so it fills the panel's height rather than taking
    ' a fixed pixel size.
    Sections.Add(New ViewSection() With {
                    .HeightSizeType = SizeType.Percent,
                    .Height = 100
                    })
    ' The 10-pixel padding on every side keeps the grid off the edges of the tab. In a tab 1000
    ' pixels wide, the grid's cell gets 980.
    Sections(0).AddViewColumn(New ViewColumn() With {
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Windows.Forms.Padding(10, 10, 10, 10)
                })
    'Line 1
    Sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                         .HeightSizeType = SizeType.Percent,
                                         .Height = 100
                                      })
    ' The grid cell adds 6 pixels of bottom padding on top of the column's 10, so the grid ends 16
    ' pixels above the bottom of the tab.
    Sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                                                           .Control = _cfg.Fields.Grid,
                                                           .WidthSizeType = SizeType.Percent,
                                                           .Width = 100,
                                                           .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
                                                           })
    'Screen
    Dim pnlScreenMain As New Panel(Sections) With {
      .AutoScrollMinSize = New Drawing.Size(935, 200),
      .AutoScroll = True
    }
    ' With AutoScroll on and a minimum scroll size of 935 by 200, a tab area smaller than that
    ' keeps the layout at that size and shows scrollbars instead of shrinking the grid further.
    Return pnlScreenMain
  End Function
End Class
End Namespace
