' Builds the movement list screen as a tree of sections, columns, rows and cells that places
' controls taken from the configuration's Fields. The view creates no input controls of its own.
' CreateScreen is the entry point. It stacks a fixed header band over a second band that holds an
' expanded filter column, a zero-width collapsed filter column and a content column. It calls
' GetFilterPanel for the stack of filter inputs and GetGridPanel for the grid, which it registers
' as the "Grid" tab. Initialise later selects that tab by the same name, so it depends on
' CreateScreen having run first.
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views
Imports CONSTANTS = RalnoRo.WinForms.Constants
Imports Panel = RalnoRo.WinForms.Layout.Panels.Panel

Namespace Movement.List

  ''' <summary>
  ''' Keeps one Configuration and turns it into layout objects. Apart from adding and selecting the
  ''' "Grid" tab on Fields.Tabs, no method changes anything on the configuration.
  ''' </summary>
  Public Class View

    ' Members
    Private ReadOnly _cfg As Configuration

    ' Constructor
    Public Sub New(config As Configuration)
      ' The configuration is stored as given, with no check. Every other method dereferences
      ' _cfg.Fields, so a Nothing config only raises an error when Initialise or CreateScreen
      ' runs.
      _cfg = config
    End Sub

    ' Initialise
    Public Sub Initialise()
      ' Selects the tab that CreateScreen registers under the key "Grid". The two strings must
      ' stay identical, and the tab exists only after CreateScreen has added it, so this call
      ' belongs after the screen is built.
      _cfg.Fields.Tabs.SelectTab("Grid")
    End Sub

    ' Screen 
    Public Function CreateScreen() As LayoutPanel
      ' Header Panel 
      Dim sections As New List(Of ViewSection) From {
         New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 118}
      }
      ' The single header column spans the band. Its 10-pixel padding top and bottom plus the
      ' three row heights (32 + 32 + 29 = 93) come to 113 pixels, which fits in the 118-pixel
      ' absolute section height. Any change to a row height should be checked against that 118.
      sections(0).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
      ' The title and the user info share the first row. The user info label is fixed at 300
      ' pixels and the title is sized at 100 percent, so the title is set to take the width left
      ' beside it.
      sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
      sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})
      ' The second row holds only the subtitle, again at 100 percent, so it runs under both the
      ' title and the user info.
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
      sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
      ' The export button is held at 160 pixels, and its 10 pixels of right padding leave a gap
      ' before the empty cell that follows. That empty cell sets no size of its own.
      sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ExportMovementReportButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
      sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell())

      ' Filter Panel
      sections.Add(New ViewSection())
      ' The expanded filter column is fixed at 215 pixels wide, with 5 pixels of left padding and
      ' 10 at the bottom. Its colours come from MAINFORMSV, like the header, so the filter strip
      ' and the header share one background.
      sections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .WidthSizeType = SizeType.Absolute, .Width = 215,
                                                     .Padding = New Padding(5, 0, 0, 10)})
      ' This column's top row is 41 pixels high. It puts the expanded filter label beside a
      ' collapse button fixed at 30 pixels. The label cell sets no width, so it takes what the
      ' layout leaves after the button.
      sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.Padding = New Padding(0, 0, 2, 0), .HeightSizeType = SizeType.Absolute, .Height = 41,
                                                              .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.FilterPanelExpandedFilterLabel},
                                                                                                       New ViewCell With {.Control = _cfg.Fields.FilterPanelCollapseButton, .WidthSizeType = SizeType.Absolute, .Width = 30}
                                                                                                       }
                                                              })
      ' The other three rows of this column are absolute (41 + 22 + 39 = 102 pixels). This row
      ' sets no height, so its size is left to the layout's default. Its Id marks the row that
      ' holds the filter stack built by GetFilterPanel.
      sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.Id = RalnoRo.WinForms.Constants.View.FILTER_PANEL, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = GetFilterPanel()}}})
      ' A 22-pixel row for the filter validation label sits between the filter inputs and the
      ' buttons, so messages appear just above Clear and Filter.
      sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 22,
                                                              .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.Filter_ValidationLabel}}})
      ' The Clear and Filter buttons set no width and are separated by a 10-pixel empty cell. The
      ' row padding of 5 on the left and 10 on the right narrows the space the three cells share.
      sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.Padding = New Padding(5, 0, 10, 0), .HeightSizeType = SizeType.Absolute, .Height = 39,
                                                              .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.FilterPanelClearButton},
                                                                                                       New ViewCell With {.WidthSizeType = SizeType.Absolute, .Width = 10},
                                                                                                       New ViewCell With {.Control = _cfg.Fields.FilterPanelFilterButton}
                                                                                                       }
                                                              })

      ' Filter Panel Collapsed
      sections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.COLLAPSED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(5, 0, 2, 10), .WidthSizeType = SizeType.Absolute, .Width = 0})
      ' The collapsed column is added with width 0, so when the layout is first built it takes no
      ' horizontal space and only the 215-pixel expanded column shows. Its first row is 41 pixels
      ' high, matching the expanded column's top row, so the two headers line up.
      sections(1).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 41,
                                                              .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.FilterPanelExpandButton, .WidthSizeType = SizeType.Absolute, .Width = 30},
                                                                                                       New ViewCell()
                                                                                                       }
                                                              })
      ' The collapsed filter label cell is 36 wide and 100 high. With the column padding of 5 on
      ' the left and 2 on the right, the column needs at least 36 + 5 + 2 = 43 pixels to show the
      ' label in full once it is given a width.
      sections(1).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 100,
                                                              .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.FilterPanelCollapsedFilterLabel, .WidthSizeType = SizeType.Absolute, .Width = 36}}
                                                              })

      ' The content column is the third column added and sets no width. It takes index 2, which
      ' the lines below rely on.
      sections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
      ' The grid panel is registered as a tab before the TabDock is placed in the content cell.
      ' Each call to CreateScreen runs this line again, so building the screen twice adds a second
      ' tab under the same "Grid" name.
      _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel())
      ' ViewColumns(2) depends on the order of the three AddViewColumn calls: expanded is 0,
      ' collapsed is 1 and content is 2. Inserting a column earlier in this section would shift
      ' these indexes and the other index-based lookups here.
      sections(1).ViewColumns(2).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}}})

      ' The outer panel gets the screen Id. Each named section, column and row above carries its
      ' own Id from the same Constants.View set.
      Return New LayoutPanel(sections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
    End Function

    ' Grid
    Private Function GetGridPanel() As Panel
      ' The grid panel is a single section at 100 percent height. Nothing else shares the tab, so
      ' the grid fills it apart from the padding.
      Dim sections As New List(Of ViewSection) From {
          New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100}
      }
      ' The one column takes the full width with 10 pixels of padding on every side, so the grid
      ' sits inset from the tab edges.
      sections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
      ' The grid's own bottom padding of 6 adds to the column's 10, leaving 16 pixels under the
      ' grid.
      sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Grid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      ' AutoScroll is on with a minimum scroll area of 935 by 200 pixels. When the tab is smaller
      ' than that, the panel is set to scroll rather than shrink the grid further.
      Return New Panel(sections) With {.AutoScrollMinSize = New Size(935, 200), .AutoScroll = True}
    End Function

    ' Filter Panel
    Private Function GetFilterPanel() As Panel

      ' The filter stack has one section whose 20-pixel top padding separates the first label from
      ' the 41-pixel header row above it in CreateScreen.
      Dim sections As New List(Of ViewSection) From {
        New ViewSection With {.Padding = New Padding(0, 20, 0, 0)}
      }
      ' The column's 5 pixels of right padding keep the inputs off the edge of the 215-pixel
      ' filter column.
      sections(0).AddViewColumn(New ViewColumn With {.Padding = New Padding(0, 0, 5, 0)})
      ' Each filter is three rows: a 23-pixel label, a 29-pixel input and a 12-pixel spacer, which
      ' makes 64 pixels per filter. The screen shows the filters in call order, so move all three
      ' lines together when reordering.
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.FromLocationIDFilterComboBox_Label}}})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.FromLocationIDFilterComboBox}}})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.MovementTypeIDFilterComboBox_Label}}})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.MovementTypeIDFilterComboBox}}})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ConsignmentClientIDFilterComboBox_Label}}})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ConsignmentClientIDFilterComboBox}}})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.CompositeOwnerClientIDFilterComboBox_Label}}})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.CompositeOwnerClientIDFilterComboBox}}})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
      ' The dispatch order filter and the chargeable dispatch order filter below it are two
      ' separate groups, each with its own label, combo box and spacer.
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.DispatchOrderIDFilterComboBox_Label}}})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.DispatchOrderIDFilterComboBox}}})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ChargeableDispatchOrderIDFilterComboBox_Label}}})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ChargeableDispatchOrderIDFilterComboBox}}})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.AssetTypeIDFilterComboBox_Label}}})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.AssetTypeIDFilterComboBox}}})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.AssetModelIDFilterComboBox_Label}}})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.AssetModelIDFilterComboBox}}})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.WorkflowTypeIDFilterComboBox_Label}}})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.WorkflowTypeIDFilterComboBox}}})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ServiceContractIDFilterComboBox_Label}}})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ServiceContractIDFilterComboBox}}})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ModelGroupIDFilterComboBox_Label}}})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ModelGroupIDFilterComboBox}}})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
      ' The from and to stock location name filters are text boxes, yet they use the same 23/29/12
      ' pattern as the combo boxes, so the stack keeps a uniform 64-pixel step.
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.FilterFromStockLocationNameFilterTextBox_Label}}})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.FilterFromStockLocationNameFilterTextBox}}})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.FilterToStockLocationNameFilterTextBox_Label}}})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.FilterToStockLocationNameFilterTextBox}}})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
      ' The added-from and added-to date pickers are separate filters in consecutive groups, so
      ' the range reads top to bottom, from before to.
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.AddedFromDateFilterDatePicker_Label}}})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.AddedFromDateFilterDatePicker}}})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.AddedToDateFilterDatePicker_Label}}})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.AddedToDateFilterDatePicker}}})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ReturnReasonIDFilterComboBox_Label}}})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ReturnReasonIDFilterComboBox}}})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ManufacturerIDFilterComboBox_Label}}})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.ManufacturerIDFilterComboBox}}})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
      ' The asset serial number text box uses the same three-row group as the combo boxes around
      ' it.
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.AssetSerialNoFilterTextBox_Label}}})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.AssetSerialNoFilterTextBox}}})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.AddedByUIDFilterComboBox_Label}}})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.AddedByUIDFilterComboBox}}})
      ' This spacer closes the 19th and last group. The nineteen groups add up to 19 × 64 = 1216
      ' pixels, before the section's 20-pixel top padding.
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

      ' AddRow group at end to get scroll bar
      sections(0).ViewColumns(0).AddRow()

      ' The panel receives the sections together with 1221 as a second argument. Adding or
      ' removing a filter changes the row total above by 64 pixels per filter, while this argument
      ' stays as written.
      Return New Panel(sections, 1221)
    End Function

  End Class

End Namespace
