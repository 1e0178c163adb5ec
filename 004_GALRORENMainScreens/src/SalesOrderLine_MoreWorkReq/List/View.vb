' Builds the layout for a list screen with a header, a filter sidebar and a tabbed grid. It
' arranges controls that the configuration's Fields already hold into nested sections, columns,
' rows and cells, and creates no input controls of its own. CreateScreen puts a fixed-height
' header above a centre band, and that band splits into an expanded filter column, a zero-width
' collapsed filter column and a content column. GetFilterPanel and GetGridPanel build the two
' inner panels it embeds. The grid panel is registered as a tab named "Grid" on the shared tab
' dock, and Initialise selects that same tab, so CreateScreen is expected to run before
' Initialise. The header and filter column colours come from MAINFORMSV.
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Views
Imports ViewConstants = RalnoRo.WinForms.Constants.View

Namespace SalesOrderLine_MoreWorkReq.List
''' <summary>
''' Keeps no layout state of its own. Each CreateScreen call builds fresh section lists and returns
''' a new LayoutPanel, while the controls placed in those lists are the ones reached through the
''' configuration.
''' </summary>
Public Class View
    ''' <summary>
    ''' Gives access to every control placed on the screen through its Fields member, including the
    ''' tab dock. It is set once in the constructor and never reassigned.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Only stores the configuration. No layout is built until CreateScreen is called.
    ''' </summary>
    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Selects the tab named "Grid", which this class adds only inside CreateScreen, so Initialise
    ''' should follow CreateScreen. The string here must stay identical to the one passed to
    ''' AddTabToTabDock.
    ''' </summary>
    Public Sub Initialise()
        _cfg.Fields.Tabs.SelectTab("Grid")
    End Sub

    ''' <summary>
    ''' Returns the whole screen as one LayoutPanel with two sections: index 0 is the header and
    ''' index 1 is the centre band. Sections, columns and rows below are reached by position, so the
    ''' indexes depend on the order of the Add calls. Inserting an item earlier shifts every later
    ''' index and would make these lookups point at the wrong element.
    ''' </summary>
    Public Function CreateScreen() As Panels.LayoutPanel

#Region "Outer Screen Panel"

        ' Collects the sections in top-to-bottom order. The list is handed whole to the
        ' LayoutPanel at the end.
        Dim layoutSections As New List(Of ViewSection)

        ' The header has an absolute height of 118. Its three fixed rows add up to 32 + 32 + 29 =
        ' 93, and with the column's 10 top and 10 bottom padding that makes 113, which fits within
        ' 118.
        layoutSections.Add(New ViewSection() With {
                           .HeightSizeType = SizeType.Absolute,
                           .Height = 118})
        ' The single header column carries the HEADER_PANEL id and takes its back and fore colours
        ' from MAINFORMSV, the same colours used by both filter columns below.
        layoutSections(0).AddViewColumn(New ViewColumn() With {
                                .Id = ViewConstants.HEADER_PANEL,
                               .BackColor = MAINFORMSV.ApplicationColor,
                               .ForeColor = MAINFORMSV.ForeColor,
                               .Padding = New Padding(10, 10, 10, 10)})

        ' Row 0 puts the title and the user info side by side. The title cell is sized at 100
        ' percent while the user info cell has an absolute width of 300, so only the title cell
        ' uses a percentage width.
        layoutSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        layoutSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
        layoutSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})
        ' Row 1 holds only the subtitle, across a single 100 percent cell.
        layoutSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        layoutSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
        ' Row 2 is the button strip, 3 shorter than the two text rows at 29.
        layoutSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        ' Both buttons have absolute widths, 226 here and 160 for export. Each has 10 of right
        ' padding to separate it from the next cell.
        layoutSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.AddSalesOrderLine_WorkReqButton, .WidthSizeType = SizeType.Absolute, .Width = 226, .Padding = New Padding(0, 0, 10, 0)})
        layoutSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ExportToExcelButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
        ' An empty trailing cell with no control and no sizing set, placed after the two
        ' fixed-width buttons.
        layoutSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell())


#End Region

#Region "Centre Screen Panel"

        ' The centre band, section index 1, is created with no explicit height. Its three columns
        ' are added in a fixed order: expanded filter (index 0, width 215), collapsed filter
        ' (index 1, width 0) and content (index 2). Every ViewColumns(n) lookup below relies on
        ' that order.
        layoutSections.Add(New ViewSection())

        'FilterPanel content
        layoutSections(1).AddViewColumn(New ViewColumn() With {.Id = ViewConstants.EXPANDED_FILTER_PANEL,
                               .BackColor = MAINFORMSV.ApplicationColor,
                               .ForeColor = MAINFORMSV.ForeColor,
                               .WidthSizeType = SizeType.Absolute,
                               .Width = 215,
                               .Padding = New Padding(5, 0, 0, 10)})
        ' The expanded filter column stacks four rows. Three have fixed heights (41 for this title
        ' bar, 22 for validation, 39 for buttons), which total 102; the filter input row between
        ' them has none. This title bar holds the filter label and a 30-wide collapse button.
        layoutSections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.Padding = New Padding(0, 0, 2, 0),
                                    .HeightSizeType = SizeType.Absolute, .Height = 41,
                                    .ViewCells = New List(Of ViewCell) From
                                                     {New ViewCell() With {.Control = _cfg.Fields.FilterPanelExpandedFilterLabel},
                                                      New ViewCell() With {.Control = _cfg.Fields.FilterPanelCollapseButton, .WidthSizeType = SizeType.Absolute, .Width = 30}}}
        )
        ' Holds the whole stack of filter inputs built by GetFilterPanel. The row carries the
        ' FILTER_PANEL id and, unlike its neighbours, sets no height size type.
        layoutSections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.Id = ViewConstants.FILTER_PANEL,
                                                                      .ViewCells = New List(Of ViewCell) From
                                                 {New ViewCell() With {.Control = GetFilterPanel()}}})
        ' Reserves a 22-high row for the filter validation label, between the inputs and the
        ' action buttons.
        layoutSections(1).ViewColumns(0).AddViewRow(New ViewRow() With {
        .HeightSizeType = SizeType.Absolute, .Height = 22,
        .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.Filter_ValidationLabel}}})
        ' The action row is 39 high. The clear and filter buttons are separated by an empty cell
        ' of absolute width 10, and the row has 5 of left and 10 of right padding.
        layoutSections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.Padding = New Padding(5, 0, 10, 0),
                                    .HeightSizeType = SizeType.Absolute, .Height = 39,
                                    .ViewCells = New List(Of ViewCell) From
                                                     {New ViewCell() With {.Control = _cfg.Fields.FilterPanelClearButton},
                                                      New ViewCell() With {.WidthSizeType = SizeType.Absolute, .Width = 10},
                                                        New ViewCell() With {.Control = _cfg.Fields.FilterPanelFilterButton}}})

        'collapsed filter follows
        layoutSections(1).AddViewColumn(New ViewColumn() With {.Id = ViewConstants.COLLAPSED_FILTER_PANEL,
                               .BackColor = MAINFORMSV.ApplicationColor,
                               .ForeColor = MAINFORMSV.ForeColor,
                               .Padding = New Padding(5, 0, 2, 10),
                               .WidthSizeType = SizeType.Absolute,
                               .Width = 0})
        ' The collapsed filter column is created with width 0, so at first only the 215-wide
        ' expanded column takes width. Its first row mirrors the expanded title bar at height 41,
        ' with a 30-wide expand button followed by an empty cell.
        layoutSections(1).ViewColumns(1).AddViewRow(New ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 41,
            .ViewCells = New List(Of ViewCell) From {
                New ViewCell() With {.Control = _cfg.Fields.FilterPanelExpandButton, .WidthSizeType = SizeType.Absolute, .Width = 30},
                New ViewCell()
            }
        })
        ' A 100-high row holds the collapsed filter label in a cell of absolute width 36. This
        ' cell and the expand button are the only controls in the narrow column.
        layoutSections(1).ViewColumns(1).AddViewRow(New ViewRow() With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 100,
            .ViewCells = New List(Of ViewCell) From {
                New ViewCell() With {.Control = _cfg.Fields.FilterPanelCollapsedFilterLabel, .WidthSizeType = SizeType.Absolute, .Width = 36}
            }
        })

        'content panel
        layoutSections(1).AddViewColumn(New ViewColumn With {.Id = ViewConstants.CONTENT_PANEL})

        ' Registers the grid panel as a tab named "Grid" before the tab dock is placed in the
        ' content column at index 2. Initialise selects the tab by this same name. GetGridPanel
        ' runs on every CreateScreen call, so each call builds a new wrapping panel.
        _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel())

        'grid and tabs
        layoutSections(1).ViewColumns(2).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From
            {New ViewCell() With {.Control = _cfg.Fields.Tabs.TabDock}}
        })

#End Region

        ' The header section comes first and the centre band second in the list, and the returned
        ' panel is tagged with the SCREEN_PANEL id.
        Return New Panels.LayoutPanel(layoutSections) With {.Id = ViewConstants.SCREEN_PANEL}

    End Function

    ''' <summary>
    ''' Wraps the configured grid in a panel built from one section, one column, one row and one
    ''' cell. Each of these is sized at 100 percent, and this is the panel that becomes the "Grid"
    ''' tab's content.
    ''' </summary>
    Private Function GetGridPanel() As Panels.Panel
        Dim layoutSections As New List(Of ViewSection)

#Region "Grid Panel"

        ' The section takes 100 percent of the height and the column 100 percent of the width, so
        ' the grid has no neighbouring cells to share space with.
        layoutSections.Add(New ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100})
        ' 10 of padding on every side of the column sets the grid in from the tab edges.
        layoutSections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
        layoutSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100})
        ' The grid cell adds 6 of bottom padding on top of the column's 10 below it.
        layoutSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Grid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        ' Turns on AutoScroll with a minimum scroll size of 935 by 200. In WinForms terms, a host
        ' smaller than that scrolls instead of squeezing the content further.
        Dim grid As New Panels.Panel(layoutSections) With {.AutoScrollMinSize = New Size(935, 200), .AutoScroll = True}
        Return grid

#End Region

    End Function

    ''' <summary>
    ''' Builds the filter inputs as one section with a single column. Each filter is a group of
    ''' three fixed rows: a 23-high label, a 29-high input and a 12-high spacer, so one group takes
    ''' 23 + 29 + 12 = 64 and the 18 groups take 18 × 64 = 1152. To add or remove a filter, copy or
    ''' delete a whole group so that its label, input and spacer stay together and in order.
    ''' </summary>
    Private Function GetFilterPanel() As Panels.Panel
        Dim layoutSections As New List(Of ViewSection)

        ' The section's 20 of top padding separates the first label from the panel top. The
        ' column's 5 of right padding keeps the inputs off the right edge.
        layoutSections.Add(New ViewSection() With {.Padding = New Padding(0, 20, 0, 0)})
        layoutSections(0).AddViewColumn(New ViewColumn() With {.Padding = New Padding(0, 0, 5, 0)})


        'Row ---------------------------------------------
        layoutSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.AssetSerialNoFilterTextBox_Label}},
                    .HeightSizeType = SizeType.Absolute, .Height = 23})
        ' This is the input row of the group whose label row was just added. The serial number
        ' filter is a free-text box.
        layoutSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.AssetSerialNoFilterTextBox}},
                    .HeightSizeType = SizeType.Absolute, .Height = 29})
        ' A 12-high spacer with no cells ends the group. Every group ends with one, including the
        ' last.
        layoutSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        'Row ---------------------------------------------
        layoutSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.LocationIDFilterComboBox_Label}},
                    .HeightSizeType = SizeType.Absolute, .Height = 23})
        ' The location filter is a combo box. The groups mix free-text boxes, combo boxes and one
        ' date picker, yet all of them share the same 29 input height.
        layoutSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.LocationIDFilterComboBox}},
                    .HeightSizeType = SizeType.Absolute, .Height = 29})
        layoutSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        'Row ---------------------------------------------
        layoutSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.InStockStockLocationStockLocationIDFilterComboBox_Label}},
                    .HeightSizeType = SizeType.Absolute, .Height = 23})
        ' The in-stock location filters come next, starting with a combo box for the location id
        ' and followed by two text boxes and a number box.
        layoutSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.InStockStockLocationStockLocationIDFilterComboBox}},
                    .HeightSizeType = SizeType.Absolute, .Height = 29})
        layoutSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        'Row ---------------------------------------------
        layoutSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.InStockHandlingUnitStockLocationNameFilterTextBox_Label}},
                    .HeightSizeType = SizeType.Absolute, .Height = 23})
        ' Free-text filter in the in-stock group, again using the 23/29/12 row pattern.
        layoutSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.InStockHandlingUnitStockLocationNameFilterTextBox}},
                    .HeightSizeType = SizeType.Absolute, .Height = 29})
        layoutSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        'Row ---------------------------------------------
        layoutSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.InStockStockLocationNameFilterTextBox_Label}},
                    .HeightSizeType = SizeType.Absolute, .Height = 23})
        layoutSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.InStockStockLocationNameFilterTextBox}},
                    .HeightSizeType = SizeType.Absolute, .Height = 29})
        layoutSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        'Row ---------------------------------------------
        layoutSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.InStockStockLocationNoFilterTextBox_Label}},
                    .HeightSizeType = SizeType.Absolute, .Height = 23})
        ' The last of the in-stock text filters. The groups after it switch back to combo boxes.
        layoutSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.InStockStockLocationNoFilterTextBox}},
                    .HeightSizeType = SizeType.Absolute, .Height = 29})
        layoutSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        'Row ---------------------------------------------
        layoutSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.AssetTypeIDFilterComboBox_Label}},
                    .HeightSizeType = SizeType.Absolute, .Height = 23})
        ' Asset type, model, client, contract, workflow, model group, match type, status, return
        ' reason and manufacturer each follow as a combo box group in this order. Their on-screen
        ' order is the order of these calls.
        layoutSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.AssetTypeIDFilterComboBox}},
                    .HeightSizeType = SizeType.Absolute, .Height = 29})
        layoutSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        'Row ---------------------------------------------
        layoutSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.AssetModelIDFilterComboBox_Label}},
                    .HeightSizeType = SizeType.Absolute, .Height = 23})
        layoutSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.AssetModelIDFilterComboBox}},
                    .HeightSizeType = SizeType.Absolute, .Height = 29})
        layoutSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        'Row ---------------------------------------------
        layoutSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.ConsignmentClientIDFilterComboBox_Label}},
                    .HeightSizeType = SizeType.Absolute, .Height = 23})
        ' The client combo boxes sit one after another, consignment first and composite owner
        ' second.
        layoutSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.ConsignmentClientIDFilterComboBox}},
                    .HeightSizeType = SizeType.Absolute, .Height = 29})
        layoutSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        'Row ---------------------------------------------
        layoutSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.CompositeOwnerClientIDFilterComboBox_Label}},
                    .HeightSizeType = SizeType.Absolute, .Height = 23})
        layoutSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.CompositeOwnerClientIDFilterComboBox}},
                    .HeightSizeType = SizeType.Absolute, .Height = 29})
        layoutSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        'Row ---------------------------------------------
        layoutSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.ServiceContractIDFilterComboBox_Label}},
                    .HeightSizeType = SizeType.Absolute, .Height = 23})
        layoutSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.ServiceContractIDFilterComboBox}},
                    .HeightSizeType = SizeType.Absolute, .Height = 29})
        layoutSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        'Row ---------------------------------------------
        layoutSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.WorkflowTypeIDFilterComboBox_Label}},
                    .HeightSizeType = SizeType.Absolute, .Height = 23})
        ' The workflow type group sits mid-stack, after the service contract group and before
        ' model group.
        layoutSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.WorkflowTypeIDFilterComboBox}},
                    .HeightSizeType = SizeType.Absolute, .Height = 29})
        layoutSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        'Row ---------------------------------------------
        layoutSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.ModelGroupIDFilterComboBox_Label}},
                    .HeightSizeType = SizeType.Absolute, .Height = 23})
        layoutSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.ModelGroupIDFilterComboBox}},
                    .HeightSizeType = SizeType.Absolute, .Height = 29})
        layoutSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        'Row ---------------------------------------------
        layoutSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.FilterAssetMatchTypeIDFilterComboBox_Label}},
                    .HeightSizeType = SizeType.Absolute, .Height = 23})
        ' The match type and status combo boxes are next to each other near the bottom of the
        ' stack.
        layoutSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.FilterAssetMatchTypeIDFilterComboBox}},
                    .HeightSizeType = SizeType.Absolute, .Height = 29})
        layoutSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        'Row ---------------------------------------------
        layoutSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.FilterAssetStatusIDFilterComboBox_Label}},
                    .HeightSizeType = SizeType.Absolute, .Height = 23})
        layoutSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.FilterAssetStatusIDFilterComboBox}},
                    .HeightSizeType = SizeType.Absolute, .Height = 29})
        layoutSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        'Row ---------------------------------------------
        layoutSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.ReturnReasonIDFilterComboBox_Label}},
                    .HeightSizeType = SizeType.Absolute, .Height = 23})
        layoutSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.ReturnReasonIDFilterComboBox}},
                    .HeightSizeType = SizeType.Absolute, .Height = 29})
        layoutSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        'Row ---------------------------------------------
        layoutSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.ManufacturerIDFilterComboBox_Label}},
                    .HeightSizeType = SizeType.Absolute, .Height = 23})
        ' The manufacturer group is the last combo box group, and its spacer row follows directly.
        layoutSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.ManufacturerIDFilterComboBox}},
                    .HeightSizeType = SizeType.Absolute, .Height = 29})
        layoutSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})


        'Row ---------------------------------------------
        layoutSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.CheckedInDateFilterDatePicker_Label}},
                    .HeightSizeType = SizeType.Absolute, .Height = 23})
        ' The checked-in date picker is the final input and keeps the same 29 height as the text
        ' and combo inputs.
        layoutSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.CheckedInDateFilterDatePicker}},
                    .HeightSizeType = SizeType.Absolute, .Height = 29})
        ' The closing spacer of the last group brings the fixed rows to their 1152 total.
        layoutSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 12})


        ' AddRow is called with no row description after all the fixed groups, which adds one more
        ' row to the column below the last spacer.
        layoutSections(0).ViewColumns(0).AddRow()
        ' The value 1157 is passed through unchanged alongside the sections. The fixed rows above
        ' total 1152 plus the section's 20 top padding, so adding one filter group raises that
        ' content height by 64.
        Return New Panels.Panel(layoutSections, 1157)
    End Function

End Class
End Namespace
