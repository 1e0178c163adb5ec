' Builds the WinForms layout tree for a sales order line summary report screen, taking every
' control it places from the Fields of the Configuration passed to the constructor. CreateScreen
' assembles two sections: a fixed-height header strip, and a body split into an expanded filter
' column, a collapsed filter column that starts at zero width, and a content column that hosts the
' tab dock. Two private helpers build nested panels for this tree: a scrolling panel holding the
' report grid, which is registered as a tab, and a stacked filter panel of labelled inputs.
' Initialise selects that tab using the same key string that CreateScreen registers with
' AddTabToTabDock, so the two strings must stay identical.
Imports LVS = RalnoRo.WinForms.Layout.Views
Imports CSC = RalnoRo.WinForms.Constants

Namespace SalesOrderLine_Report.Details
''' <summary>
''' Holds no controls of its own; each method reads them from the shared configuration, so the
''' layout places the very control instances that other code configures through the same Fields
''' object.
''' </summary>
Public Class View

#Region "Constructors"

    ''' <summary>
    ''' Only stores the configuration; no layout is built here, so nothing appears on screen until
    ''' CreateScreen is called and its result is hosted.
    ''' </summary>
    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

#End Region

#Region "Variables"

    ''' <summary>
    ''' Read-only after construction, so every call to CreateScreen or Initialise on this instance
    ''' works against the same Fields set.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#End Region

#Region "Setup"

    ''' <summary>
    ''' Selects the tab keyed "SalesOrderLine_Summary_Report", which is the key CreateScreen uses
    ''' when it adds the grid panel to the tab dock; renaming one without the other leaves this call
    ''' pointing at a different key.
    ''' </summary>
    Public Sub Initialise()
        _cfg.Fields.Tabs.SelectTab("SalesOrderLine_Summary_Report")
    End Sub

#End Region

#Region "Create Screen"

    ''' <summary>
    ''' Builds the screen as a list of sections whose columns, rows and cells are reached by
    ''' position (sections(0), ViewColumns(0), ViewRows(2) and so on), so each index refers to the
    ''' item added just before it and reordering or inserting an Add call shifts every later index.
    ''' The method also creates both nested panels and registers the grid tab as side effects, so
    ''' calling it twice adds the tab a second time.
    ''' </summary>
    Public Function CreateScreen() As RalnoRo.WinForms.Layout.Panels.LayoutPanel

        ' Header section is fixed at 118 px: its three rows are 32 + 32 + 29 = 93 px, and with the
        ' column's 10 px top and bottom padding that is 113 px, which fits inside 118.
        Dim sections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {
            New LVS.ViewSection With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 118
            }
        }

        ' The single header column carries the HEADER_PANEL id and the application colours; its 10
        ' px padding on all sides insets the labels and buttons from the edge of the strip.
        sections(0).AddViewColumn(New LVS.ViewColumn With {
                                      .Id = CSC.View.HEADER_PANEL,
                                      .BackColor = MAINFORMSV.ApplicationColor,
                                      .ForeColor = MAINFORMSV.ForeColor,
                                      .Padding = New Padding(10, 10, 10, 10)
                                  })

        ' First header row, 32 px high, holds the title on the left and the user info label on the
        ' right.
        sections(0).ViewColumns(0).AddViewRow(New LVS.ViewRow With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 32
                                              })

        ' The title cell is AutoSize, so its width follows the label; the user info cell that
        ' follows is a fixed 300 px.
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New LVS.ViewCell With {
                                                               .Control = _cfg.Fields.HeaderPanelTitleLabel,
                                                               .WidthSizeType = SizeType.AutoSize,
                                                               .Width = 100
                                                           })

        ' Second cell of row 0; fixed at 300 px wide regardless of the title's length.
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New LVS.ViewCell With {
                                                               .Control = _cfg.Fields.HeaderPanelUserInfoLabel,
                                                               .WidthSizeType = SizeType.Absolute,
                                                               .Width = 300
                                                           })

        ' Second header row, also 32 px, for the subtitle only.
        sections(0).ViewColumns(0).AddViewRow(New LVS.ViewRow With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 32
                                              })

        ' Goes into ViewRows(1), the row added just above; the AutoSize setting lets the subtitle
        ' size to its text.
        sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New LVS.ViewCell With {
                                                              .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                                                              .WidthSizeType = SizeType.AutoSize,
                                                              .Width = 100
                                                          })

        ' Third header row is 29 px, slightly shorter than the two label rows, and holds the
        ' export buttons.
        sections(0).ViewColumns(0).AddViewRow(New LVS.ViewRow With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29
                                              })

        ' 192 px includes the 10 px right padding, which is the gap between this button and the
        ' next one.
        sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New LVS.ViewCell With {
                                                              .Control = _cfg.Fields.ExportSalesOrderLine_AssetSummaryButton,
                                                              .WidthSizeType = SizeType.Absolute,
                                                              .Width = 192,
                                                              .Padding = New Padding(0, 0, 10, 0)
                                                          })

        ' Second export button at 213 px, again with 10 px right padding, so the two buttons take
        ' 192 + 213 = 405 px of the row.
        sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New LVS.ViewCell With {
                                                              .Control = _cfg.Fields.ExportSalesOrderLine_AssetBreakdownButton,
                                                              .WidthSizeType = SizeType.Absolute,
                                                              .Width = 213,
                                                              .Padding = New Padding(0, 0, 10, 0)
                                                          })

        ' A cell with no control and default sizing follows the two buttons in the same row.
        sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New LVS.ViewCell())

#Region "Filter Panel"

        ' Body section is added with default sizing, unlike the header's absolute 118 px height;
        ' it becomes sections(1) and holds the three body columns in order.
        sections.Add(New LVS.ViewSection)

        ' Column 0 of the body, tagged EXPANDED_FILTER_PANEL, is fixed at 215 px wide and shares
        ' the header's colours so the filter area matches the strip above it.
        sections(1).AddViewColumn(New LVS.ViewColumn With {
                                      .Id = CSC.View.EXPANDED_FILTER_PANEL,
                                      .BackColor = MAINFORMSV.ApplicationColor,
                                      .ForeColor = MAINFORMSV.ForeColor,
                                      .WidthSizeType = SizeType.Absolute,
                                      .Width = 215,
                                      .Padding = New Padding(5, 0, 0, 10)
                                  })

        ' Title row of the expanded filter column, 41 px high: the label cell has no size settings
        ' and the collapse button gets a fixed 30 px to its right, with 2 px right padding on the
        ' row.
        sections(1).ViewColumns(0).AddViewRow(New LVS.ViewRow With {
                                                  .Padding = New Padding(0, 0, 2, 0),
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 41,
                                                  .ViewCells = New List(Of LVS.ViewCell) From {
                                                      New LVS.ViewCell With {
                                                          .Control = _cfg.Fields.FilterPanelExpandedFilterLabel
                                                      },
                                                      New LVS.ViewCell With {
                                                          .Control = _cfg.Fields.FilterPanelCollapseButton,
                                                          .WidthSizeType = SizeType.Absolute,
                                                          .Width = 30
                                                      }
                                                  }
                                              })

        ' Row tagged FILTER_PANEL has no height setting and holds the nested panel built by
        ' GetFilterPanel, which is created here, while this row is added.
        sections(1).ViewColumns(0).AddViewRow(New LVS.ViewRow With {
                                                  .Id = CSC.View.FILTER_PANEL,
                                                  .ViewCells = New List(Of LVS.ViewCell) From {
                                                      New LVS.ViewCell With {.Control = GetFilterPanel()}
                                                  }
                                              })

        ' A 22 px row under the filters for the validation label.
        sections(1).ViewColumns(0).AddViewRow(New LVS.ViewRow With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 22,
                                                  .ViewCells = New List(Of LVS.ViewCell) From {
                                                      New LVS.ViewCell With {.Control = _cfg.Fields.Filter_ValidationLabel}
                                                  }
                                              })

        ' Bottom row of the filter column, 39 px: Clear and Filter buttons separated by an empty
        ' 10 px cell, with 5 px left and 10 px right padding on the row.
        sections(1).ViewColumns(0).AddViewRow(New LVS.ViewRow With {
                                                  .Padding = New Padding(5, 0, 10, 0),
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 39,
                                                  .ViewCells = New List(Of LVS.ViewCell) From {
                                                      New LVS.ViewCell With {.Control = _cfg.Fields.FilterPanelClearButton},
                                                      New LVS.ViewCell With {
                                                          .WidthSizeType = SizeType.Absolute,
                                                          .Width = 10
                                                      },
                                                      New LVS.ViewCell With {.Control = _cfg.Fields.FilterPanelFilterButton}
                                                  }
                                              })

#End Region

#Region "Expanded Side Panel"

        ' Column 1 of the body, tagged COLLAPSED_FILTER_PANEL, starts at width 0, so at build time
        ' only the 215 px expanded column shows; nothing in this class changes either width.
        sections(1).AddViewColumn(New LVS.ViewColumn With {
                                      .Id = CSC.View.COLLAPSED_FILTER_PANEL,
                                      .BackColor = MAINFORMSV.ApplicationColor,
                                      .ForeColor = MAINFORMSV.ForeColor,
                                      .Padding = New Padding(5, 0, 2, 10),
                                      .WidthSizeType = SizeType.Absolute,
                                      .Width = 0
                                  })

        ' A 41 px row matching the expanded column's title row height, with the expand button at a
        ' fixed 30 px and an empty cell after it.
        sections(1).ViewColumns(1).AddViewRow(New LVS.ViewRow With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 41,
                                                  .ViewCells = New List(Of LVS.ViewCell) From {
                                                      New LVS.ViewCell With {
                                                          .Control = _cfg.Fields.FilterPanelExpandButton,
                                                          .WidthSizeType = SizeType.Absolute,
                                                          .Width = 30
                                                      },
                                                      New LVS.ViewCell
                                                  }
                                              })

        ' A 100 px row with a 36 px wide cell for the collapsed filter label.
        sections(1).ViewColumns(1).AddViewRow(New LVS.ViewRow With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 100,
                                                  .ViewCells = New List(Of LVS.ViewCell) From {
                                                      New LVS.ViewCell With {.Control = _cfg.Fields.FilterPanelCollapsedFilterLabel, .WidthSizeType = SizeType.Absolute, .Width = 36}
                                                  }
                                              })

#End Region

#Region "Content Panel"

        ' Column 2, tagged CONTENT_PANEL, has no width setting; it is the third column added,
        ' which is why the code below reaches it as ViewColumns(2).
        sections(1).AddViewColumn(New LVS.ViewColumn With {.Id = CSC.View.CONTENT_PANEL})

        ' Registers the grid panel under the same key Initialise selects; this runs before the tab
        ' dock is placed in the layout, so the dock already holds the tab when it is laid out.
        _cfg.Fields.Tabs.AddTabToTabDock("SalesOrderLine_Summary_Report", GetSalesOrderLine_Summary_ReportPanel())

        ' The whole content column is one row with one cell, the shared tab dock control from
        ' Fields.
        sections(1).ViewColumns(2).AddViewRow(New LVS.ViewRow With {
                                                  .ViewCells = New List(Of LVS.ViewCell) From {
                                                      New LVS.ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}
                                                  }
                                              })

        ' The LayoutPanel is built from the finished sections list, so every Add above must happen
        ' before this line; the SCREEN_PANEL id tags the root of the tree.
        Dim screenPanel = New RalnoRo.WinForms.Layout.Panels.LayoutPanel(sections) With {
            .Id = CSC.View.SCREEN_PANEL
        }

#End Region

        Return screenPanel
    End Function

    ''' <summary>
    ''' Wraps the report grid in its own Panel so it can be added as a tab page: one section, one
    ''' column, one row and one cell, each set to AutoSize, and the panel itself scrolls.
    ''' </summary>
    Private Function GetSalesOrderLine_Summary_ReportPanel() As RalnoRo.WinForms.Layout.Panels.Panel

        ' AutoSize section; the 100 px Height is set next to AutoSize here just as on the column,
        ' row and cell below.
        Dim sections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {
            New LVS.ViewSection With {
                .HeightSizeType = SizeType.AutoSize,
                .Height = 100
            }
        }

        ' The 10 px padding on all sides keeps the grid off the edges of the tab page.
        sections(0).AddViewColumn(New LVS.ViewColumn With {
                                      .WidthSizeType = SizeType.AutoSize,
                                      .Width = 100,
                                      .Padding = New Padding(10, 10, 10, 10)
                                  })

        ' Single row for the grid; no other row is added, so the grid is the only control on this
        ' tab.
        sections(0).ViewColumns(0).AddViewRow(New LVS.ViewRow With {
                                                  .HeightSizeType = SizeType.AutoSize,
                                                  .Height = 100
                                              })

        ' The 6 px bottom padding leaves a gap between the grid and the bottom edge, on top of the
        ' column's 10 px padding.
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New LVS.ViewCell With {
                                                               .Control = _cfg.Fields.SalesOrderLine_Summary_ReportGrid,
                                                               .WidthSizeType = SizeType.AutoSize,
                                                               .Width = 100,
                                                               .Padding = New Padding(0, 0, 0, 6)
                                                           })

        ' With AutoScroll on and a 935 by 200 minimum scroll size, a tab area narrower than 935 px
        ' or shorter than 200 px is scrolled rather than shrinking the content below that size.
        Return New RalnoRo.WinForms.Layout.Panels.Panel(sections) With {
            .AutoScrollMinSize = New Size(935, 200),
            .AutoScroll = True
        }

    End Function

    ''' <summary>
    ''' Builds the stacked filter inputs as one column of rows: each filter takes a 23 px label row
    ''' and a 29 px input row, followed by a 12 px spacer row, so each filter uses 23 + 29 + 12 = 64
    ''' px.
    ''' </summary>
    Private Function GetFilterPanel() As RalnoRo.WinForms.Layout.Panels.Panel

        ' The 20 px top padding pushes the first label below the 41 px title row of the expanded
        ' column.
        Dim sections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {
        New LVS.ViewSection With {
            .Padding = New Padding(0, 20, 0, 0)
        }}

        ' The 5 px right padding on the column keeps the inputs clear of the column's right edge.
        sections(0).AddViewColumn(New LVS.ViewColumn With {
                                      .Padding = New Padding(0, 0, 5, 0)
                                  })

        ' Each label row holds only the label, so the label sits directly above its input in the
        ' next row.
        sections(0).ViewColumns(0).AddViewRow(New LVS.ViewRow With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 23,
                                                  .ViewCells = New List(Of LVS.ViewCell) From {
                                                      New LVS.ViewCell With {.Control = _cfg.Fields.ConsignmentClientIDFilterComboBox_Label}
                                                  }
                                              })

        ' Input row for the consignment client combo box; 29 px gives the control more height than
        ' the 23 px label row.
        sections(0).ViewColumns(0).AddViewRow(New LVS.ViewRow With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29,
                                                  .ViewCells = New List(Of LVS.ViewCell) From {
                                                      New LVS.ViewCell With {.Control = _cfg.Fields.ConsignmentClientIDFilterComboBox}
                                                  }
                                              })

        ' Spacer rows have no cells, so they add only the 12 px vertical gap between one filter
        ' and the next.
        sections(0).ViewColumns(0).AddViewRow(New LVS.ViewRow With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 12
                                              })

        ' Same label, input and spacer pattern as above, repeated for the asset type filter.
        sections(0).ViewColumns(0).AddViewRow(New LVS.ViewRow With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 23,
                                                  .ViewCells = New List(Of LVS.ViewCell) From {
                                                      New LVS.ViewCell With {.Control = _cfg.Fields.AssetTypeIDFilterComboBox_Label}
                                                  }
                                              })

        sections(0).ViewColumns(0).AddViewRow(New LVS.ViewRow With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29,
                                                  .ViewCells = New List(Of LVS.ViewCell) From {
                                                      New LVS.ViewCell With {.Control = _cfg.Fields.AssetTypeIDFilterComboBox}
                                                  }
                                              })

        sections(0).ViewColumns(0).AddViewRow(New LVS.ViewRow With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 12
                                              })

        ' Asset model filter, following the same 23, 29 and 12 px pattern.
        sections(0).ViewColumns(0).AddViewRow(New LVS.ViewRow With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 23,
                                                  .ViewCells = New List(Of LVS.ViewCell) From {
                                                      New LVS.ViewCell With {.Control = _cfg.Fields.AssetModelIDFilterComboBox_Label}
                                                  }
                                              })

        sections(0).ViewColumns(0).AddViewRow(New LVS.ViewRow With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29,
                                                  .ViewCells = New List(Of LVS.ViewCell) From {
                                                      New LVS.ViewCell With {.Control = _cfg.Fields.AssetModelIDFilterComboBox}
                                                  }
                                              })

        sections(0).ViewColumns(0).AddViewRow(New LVS.ViewRow With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 12
                                              })

        ' Service type filter label; the Fields member names from here on start with Filter, but
        ' the row layout is unchanged.
        sections(0).ViewColumns(0).AddViewRow(New LVS.ViewRow With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 23,
                                                  .ViewCells = New List(Of LVS.ViewCell) From {
                                                      New LVS.ViewCell With {.Control = _cfg.Fields.FilterServiceTypeIDFilterComboBox_Label}
                                                  }
                                              })

        sections(0).ViewColumns(0).AddViewRow(New LVS.ViewRow With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29,
                                                  .ViewCells = New List(Of LVS.ViewCell) From {
                                                      New LVS.ViewCell With {.Control = _cfg.Fields.FilterServiceTypeIDFilterComboBox}
                                                  }
                                              })

        sections(0).ViewColumns(0).AddViewRow(New LVS.ViewRow With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 12
                                              })

        ' Service contract filter label row.
        sections(0).ViewColumns(0).AddViewRow(New LVS.ViewRow With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 23,
                                                  .ViewCells = New List(Of LVS.ViewCell) From {
                                                      New LVS.ViewCell With {.Control = _cfg.Fields.FilterServiceContractIDFilterComboBox_Label}
                                                  }
                                              })

        sections(0).ViewColumns(0).AddViewRow(New LVS.ViewRow With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29,
                                                  .ViewCells = New List(Of LVS.ViewCell) From {
                                                      New LVS.ViewCell With {.Control = _cfg.Fields.FilterServiceContractIDFilterComboBox}
                                                  }
                                              })

        sections(0).ViewColumns(0).AddViewRow(New LVS.ViewRow With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 12
                                              })

        ' Sales order selector label row; its input row below is the only one with two cells.
        sections(0).ViewColumns(0).AddViewRow(New LVS.ViewRow With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 23,
                                                  .ViewCells = New List(Of LVS.ViewCell) From {
                                                      New LVS.ViewCell With {.Control = _cfg.Fields.FilterSalesOrderIDFilterSelector_Label}
                                                  }
                                              })

        ' Selector and its button share one 29 px row: the button is fixed at 28 px, the selector
        ' cell takes the rest with 3 px right padding as a gap, and the button's 6 px bottom
        ' padding shortens it against the row.
        sections(0).ViewColumns(0).AddViewRow(New LVS.ViewRow With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29,
                                                  .ViewCells = New List(Of LVS.ViewCell) From {
                                                      New LVS.ViewCell With {
                                                          .Control = _cfg.Fields.FilterSalesOrderIDFilterSelector,
                                                          .Padding = New Padding(0, 0, 3, 0)
                                                      },
                                                      New LVS.ViewCell With {
                                                          .Control = _cfg.Fields.FilterSalesOrderIDFilterSelector_Button,
                                                          .WidthSizeType = SizeType.Absolute,
                                                          .Width = 28,
                                                          .Padding = New Padding(0, 0, 0, 6)
                                                      }
                                                  }
                                              })

        sections(0).ViewColumns(0).AddViewRow(New LVS.ViewRow With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 12
                                              })

        ' Date range filters start here as From and To pairs, each with its own label row, input
        ' row and spacer.
        sections(0).ViewColumns(0).AddViewRow(New LVS.ViewRow With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 23,
                                                  .ViewCells = New List(Of LVS.ViewCell) From {
                                                      New LVS.ViewCell With {.Control = _cfg.Fields.CheckedInDateFromFilterDatePicker_Label}
                                                  }
                                              })

        sections(0).ViewColumns(0).AddViewRow(New LVS.ViewRow With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29,
                                                  .ViewCells = New List(Of LVS.ViewCell) From {
                                                      New LVS.ViewCell With {.Control = _cfg.Fields.CheckedInDateFromFilterDatePicker}
                                                  }
                                              })

        sections(0).ViewColumns(0).AddViewRow(New LVS.ViewRow With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 12
                                              })

        ' To date for the checked-in range, laid out exactly like the From date above it.
        sections(0).ViewColumns(0).AddViewRow(New LVS.ViewRow With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 23,
                                                  .ViewCells = New List(Of LVS.ViewCell) From {
                                                      New LVS.ViewCell With {.Control = _cfg.Fields.CheckedInDateToFilterDatePicker_Label}
                                                  }
                                              })

        sections(0).ViewColumns(0).AddViewRow(New LVS.ViewRow With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29,
                                                  .ViewCells = New List(Of LVS.ViewCell) From {
                                                      New LVS.ViewCell With {.Control = _cfg.Fields.CheckedInDateToFilterDatePicker}
                                                  }
                                              })

        sections(0).ViewColumns(0).AddViewRow(New LVS.ViewRow With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 12
                                              })

        ' Actual delivery date range, again as a From and To pair.
        sections(0).ViewColumns(0).AddViewRow(New LVS.ViewRow With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 23,
                                                  .ViewCells = New List(Of LVS.ViewCell) From {
                                                      New LVS.ViewCell With {.Control = _cfg.Fields.ActualDeliveryDateFromFilterDatePicker_Label}
                                                  }
                                              })

        sections(0).ViewColumns(0).AddViewRow(New LVS.ViewRow With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29,
                                                  .ViewCells = New List(Of LVS.ViewCell) From {
                                                      New LVS.ViewCell With {.Control = _cfg.Fields.ActualDeliveryDateFromFilterDatePicker}
                                                  }
                                              })

        sections(0).ViewColumns(0).AddViewRow(New LVS.ViewRow With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 12
                                              })

        ' Last label row of the stack; ten filters in all make ten label rows, ten input rows and
        ' ten spacers, 10 x 64 = 640 px of fixed rows.
        sections(0).ViewColumns(0).AddViewRow(New LVS.ViewRow With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 23,
                                                  .ViewCells = New List(Of LVS.ViewCell) From {
                                                      New LVS.ViewCell With {.Control = _cfg.Fields.ActualDeliveryDateToFilterDatePicker_Label}
                                                  }
                                              })

        sections(0).ViewColumns(0).AddViewRow(New LVS.ViewRow With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29,
                                                  .ViewCells = New List(Of LVS.ViewCell) From {
                                                      New LVS.ViewCell With {.Control = _cfg.Fields.ActualDeliveryDateToFilterDatePicker}
                                                  }
                                              })

        ' The final spacer comes after the last date picker, so the stack ends with a 12 px gap
        ' like every other filter.
        sections(0).ViewColumns(0).AddViewRow(New LVS.ViewRow With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 12
                                              })

        ' A last row is added with AddRow and no height setting of its own, unlike every other row
        ' in this panel, which is fixed-height.
        sections(0).ViewColumns(0).AddRow()

        ' Returns a plain Panel, not a LayoutPanel; CreateScreen places it in the FILTER_PANEL row
        ' of the expanded filter column, with 651 passed as the second constructor argument.
        Return New RalnoRo.WinForms.Layout.Panels.Panel(sections, 651)

    End Function

#End Region

End Class
End Namespace
