' Builds the layout for the current asset-status list screen: nested sections, columns, rows and
' cells that place controls already held in the configuration's Fields. CreateScreen produces a
' header band and a body with three side-by-side columns: an expanded filter column, a zero-width
' collapsed filter strip, and a content column that hosts the tab dock. During that build,
' GetFilterPanel supplies the stacked filter controls and GetGridPanel supplies the grid, which is
' registered as the "Grid" tab. Initialise selects that "Grid" tab, and only CreateScreen adds it,
' so CreateScreen is the call that makes the tab exist.
Imports RalnoRo

Namespace AssetStatus_Current.List
''' <summary>
''' Holds no layout state of its own: every method reads controls from the one configuration object,
''' and each build creates fresh layout objects around those same control instances.
''' </summary>
Public Class View

    ''' <summary>
    ''' Shared by all three builders and Initialise as the single source of controls and of the tab
    ''' container; ReadOnly, so it is fixed for the life of the view.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Only stores the reference without checking it, so a Nothing configuration surfaces as a
    ''' NullReferenceException on the first use of _cfg.Fields in Initialise or CreateScreen.
    ''' </summary>
    Sub New(config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Switches the tab dock to the tab added in CreateScreen; the name here must match the name
    ''' used with AddTabToTabDock, or the two calls refer to different tabs.
    ''' </summary>
    Public Sub Initialise()
        _cfg.Fields.Tabs.SelectTab("Grid")
    End Sub

    ''' <summary>
    ''' Assembles the screen top to bottom: section 0 is the header, section 1 the body with filter
    ''' and content columns. Every later step reaches earlier objects by position
    ''' (sections(1).ViewColumns(2), ViewRows(2) and so on), so the order of the Add calls is part
    ''' of the contract, and inserting a row or column anywhere shifts every index after it. Each
    ''' call also builds a new filter panel and grid panel and calls AddTabToTabDock again.
    ''' </summary>
    Public Function CreateScreen() As WinForms.Layout.Panels.LayoutPanel

        ' Position in this list is the only way later lines find a section, so the header must be
        ' added first and the body second.
        Dim sections As New List(Of WinForms.Layout.Views.ViewSection)

        ' The fixed 118 px height has to hold the header rows: 32 + 32 + 29 = 93 px, plus the
        ' column's 10 px top and 10 px bottom padding gives 113 px, which fits within 118.
        Dim headerSection As WinForms.Layout.Views.ViewSection =
            New WinForms.Layout.Views.ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 118}

        sections.Add(headerSection)

        ' One header column with no width settings, coloured from MAINFORMSV so the band matches
        ' the filter columns below, which use the same two colours.
        sections(0).AddViewColumn(
                New WinForms.Layout.Views.ViewColumn With {
                .Id = WinForms.Constants.View.HEADER_PANEL,
                .BackColor = MAINFORMSV.ApplicationColor,
                .ForeColor = MAINFORMSV.ForeColor,
                .Padding = New Padding(10, 10, 10, 10)})

        ' Row 0 of the header: it pairs a percent-width title with a fixed 300 px user-info cell,
        ' so only the title cell is sized as a share of the row.
        sections(0).ViewColumns(0).AddViewRow(
            New WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})

        ' ViewRows(0) is the row added just above; this lookup depends on that AddViewRow having
        ' run first.
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
             New WinForms.Layout.Views.ViewCell With {
             .Control = _cfg.Fields.HeaderPanelTitleLabel,
             .WidthSizeType = SizeType.Percent,
             .Width = 100})

        ' Fixed at 300 px whatever the window width, so long user text must fit that width.
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
                New WinForms.Layout.Views.ViewCell With {
                .Control = _cfg.Fields.HeaderPanelUserInfoLabel,
                .WidthSizeType = SizeType.Absolute,
                .Width = 300
                })

        ' Row 1 holds only the subtitle, at the same 32 px as the title row.
        sections(0).ViewColumns(0).AddViewRow(
            New WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})

        sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(
         New WinForms.Layout.Views.ViewCell With {
         .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
         .WidthSizeType = SizeType.Percent,
         .Width = 100})


        ' Row 2 is slightly shorter at 29 px and holds the action button.
        sections(0).ViewColumns(0).AddViewRow(
            New WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})

        ' The button is fixed at 160 px, and the 10 px right padding keeps a gap between it and
        ' the next cell.
        sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(
            New WinForms.Layout.Views.ViewCell With {
            .Control = _cfg.Fields.ExportReportButton,
            .WidthSizeType = SizeType.Absolute,
            .Width = 160,
            .Padding = New Padding(0, 0, 10, 0)})

        ' An empty cell with the ViewCell defaults follows the button, so the button is not the
        ' last cell in the row.
        sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(
            New WinForms.Layout.Views.ViewCell)

        ' The body section sets no height, unlike the 118 px header, so its size comes from the
        ' ViewSection defaults.
        sections.Add(New WinForms.Layout.Views.ViewSection)

        ' Column 0 of the body is the expanded filter column, fixed at 215 px. Its left padding of
        ' 5 and bottom padding of 10 inset the filter controls from the column edge.
        sections(1).AddViewColumn(
            New WinForms.Layout.Views.ViewColumn With {.Id = WinForms.Constants.View.EXPANDED_FILTER_PANEL,
            .BackColor = MAINFORMSV.ApplicationColor,
            .ForeColor = MAINFORMSV.ForeColor,
            .WidthSizeType = SizeType.Absolute,
            .Width = 215,
            .Padding = New Padding(5, 0, 0, 10)})

        ' Title row, 41 px: the label cell has no width settings, and the collapse button beside
        ' it is fixed at 30 px. The 2 px right padding keeps the button off the column edge.
        sections(1).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow With {.Padding = New Padding(0, 0, 2, 0),
                                                                                      .HeightSizeType = SizeType.Absolute,
                                                                                      .Height = 41,
                                                                                      .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
                                                                                        New WinForms.Layout.Views.ViewCell With {
                                                                                        .Control = _cfg.Fields.FilterPanelExpandedFilterLabel},
                                                                                        New WinForms.Layout.Views.ViewCell With {
                                                                                        .Control = _cfg.Fields.FilterPanelCollapseButton,
                                                                                        .WidthSizeType = SizeType.Absolute,
                                                                                        .Width = 30}}})

        ' Middle row with no height settings; it holds the whole stacked filter panel, built fresh
        ' by GetFilterPanel on each CreateScreen call. It carries the FILTER_PANEL id so it can be
        ' told apart from the fixed rows around it.
        sections(1).ViewColumns(0).AddViewRow(
            New WinForms.Layout.Views.ViewRow With {.Id = WinForms.Constants.View.FILTER_PANEL,
                                                    .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
                                                    New WinForms.Layout.Views.ViewCell With {.Control = GetFilterPanel()}}})

        ' A 22 px row below the filters is set aside for the validation label, so showing
        ' validation text does not move the buttons.
        sections(1).ViewColumns(0).AddViewRow(
            New WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute,
                                                    .Height = 22,
                                                    .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
                                                    New WinForms.Layout.Views.ViewCell With {
                                                    .Control = _cfg.Fields.Filter_ValidationLabel}}})


        ' Button row, 39 px. The 10 px cell with no control is a spacer between Clear and Filter;
        ' the two button cells have no width settings. Padding of 5 left and 10 right insets the
        ' pair.
        sections(1).ViewColumns(0).AddViewRow(
            New WinForms.Layout.Views.ViewRow With {
                                                    .Padding = New Padding(5, 0, 10, 0),
                                                    .HeightSizeType = SizeType.Absolute,
                                                    .Height = 39,
                                                    .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
                                                    New WinForms.Layout.Views.ViewCell With {
                                                    .Control = _cfg.Fields.FilterPanelClearButton},
                                                    New WinForms.Layout.Views.ViewCell With {
                                                    .WidthSizeType = SizeType.Absolute,
                                                    .Width = 10},
                                                    New WinForms.Layout.Views.ViewCell With {
                                                    .Control = _cfg.Fields.FilterPanelFilterButton}}})

        ' Column 1 is the collapsed filter strip. Width 0 gives it no space when the screen is
        ' built, while the expanded column has 215 px, so the screen first shows with the filters
        ' expanded.
        sections(1).AddViewColumn(
            New WinForms.Layout.Views.ViewColumn With {.Id = WinForms.Constants.View.COLLAPSED_FILTER_PANEL,
            .BackColor = MAINFORMSV.ApplicationColor,
            .ForeColor = MAINFORMSV.ForeColor,
            .Padding = New Padding(5, 0, 2, 10),
            .WidthSizeType = SizeType.Absolute,
            .Width = 0
                     })

        ' The 30 px expand button matches the width of the collapse button in the expanded column.
        ' The trailing empty cell takes the rest of the row.
        sections(1).ViewColumns(1).AddViewRow(New WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute,
                                                                                     .Height = 41,
                                                                                      .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
                                                                                                   New WinForms.Layout.Views.ViewCell With {
                                                                                                   .WidthSizeType = SizeType.Absolute,
                                                                                                   .Width = 30,
                                                                                                   .Control = _cfg.Fields.FilterPanelExpandButton},
                                                                                                   New WinForms.Layout.Views.ViewCell}})

        ' A 100 px tall, 36 px wide cell holds the collapsed-state label inside the narrow strip.
        sections(1).ViewColumns(1).AddViewRow(New WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute,
                                                                                      .Height = 100,
                                                                                      .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
                                                                                                   New WinForms.Layout.Views.ViewCell With {
                                                                                                   .Control = _cfg.Fields.FilterPanelCollapsedFilterLabel,
                                                                                                   .WidthSizeType = SizeType.Absolute,
                                                                                                   .Width = 36}}})

        ' Column 2 holds the main content and sets no width, so its size comes from the ViewColumn
        ' defaults. It must be the third AddViewColumn call, because the row below reaches it as
        ' ViewColumns(2).
        sections(1).AddViewColumn(
            New WinForms.Layout.Views.ViewColumn With {.Id = WinForms.Constants.View.CONTENT_PANEL})

        ' GetGridPanel is called here: without AddressOf, Visual Basic calls the parameterless
        ' function, so the grid panel is built now and passed as the tab's content. "Grid" must
        ' match the name in Initialise.
        _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel)

        ' The content row places the tab dock itself, so whichever tab is selected fills the
        ' content column.
        sections(1).ViewColumns(2).AddViewRow(
            New WinForms.Layout.Views.ViewRow With {
            .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
            New WinForms.Layout.Views.ViewCell With {
            .Control = _cfg.Fields.Tabs.TabDock}}})

        ' Wraps both sections in the outer panel. The SCREEN_PANEL id marks it alongside the
        ' HEADER_PANEL, FILTER_PANEL and other ids given to inner parts.
        Return New WinForms.Layout.Panels.LayoutPanel(sections) With {.Id = WinForms.Constants.View.SCREEN_PANEL}
    End Function

    ''' <summary>
    ''' Builds a single-cell layout in which the section, column, row and cell are each sized at 100
    ''' percent, so the grid fills the tab, inset by the column's 10 px padding on all sides.
    ''' </summary>
    Private Function GetGridPanel() As WinForms.Layout.Panels.Panel
        Dim sections As New List(Of WinForms.Layout.Views.ViewSection)
        ' The percent height of 100 lets this one section take the panel's full height, unlike
        ' CreateScreen's fixed 118 px header.
        sections.Add(New WinForms.Layout.Views.ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100})

        ' The 10 px padding puts a margin around the grid on all four sides.
        sections(0).AddViewColumn(New WinForms.Layout.Views.ViewColumn with {.WidthSizeType = SizeType.Percent,
                                                                                        .Width = 100,
                                                                                        .Padding = New Padding(10, 10, 10, 10)})
        ' One row at 100 percent height gives the grid cell the whole column height.
        sections(0).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Percent,
                                                                                      .Height = 100})

        ' The extra 6 px bottom padding on the cell adds to the column's 10 px, so the grid sits
        ' 16 px above the bottom edge.
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New WinForms.Layout.Views.ViewCell With {
                  .Control = _cfg.Fields.Grid,
                  .WidthSizeType = SizeType.Percent,
                  .Width = 100,
                  .Padding = New Padding(0, 0, 0, 6)})

        ' AutoScroll with a 935 by 200 minimum scroll size lets the panel scroll when it has less
        ' room than that, instead of squeezing the grid below that size.
        Return New WinForms.Layout.Panels.Panel(sections) With {.AutoScrollMinSize = New Size(935, 200),
                                                      .AutoScroll = True}
    End Function

    ''' <summary>
    ''' Stacks the filters vertically in one column. Each filter is a 23 px label row, then a 29 px
    ''' control row, then a 12 px empty spacer row: 64 px per filter. Seven combo boxes and four
    ''' date pickers make 11 × 64 = 704 px; the checkbox row (29) and its spacer (12) bring the
    ''' fixed rows to 745 px, plus 20 px of section top padding. To add a filter, copy the same
    ''' three-row group so the spacing stays even.
    ''' </summary>
    Private Function GetFilterPanel() As WinForms.Layout.Panels.Panel
        Dim sections As New List(Of WinForms.Layout.Views.ViewSection)

        ' The 20 px top padding separates the first filter label from the 41 px title row above it
        ' in the expanded column.
        sections.Add(New WinForms.Layout.Views.ViewSection With {.Padding = New Padding(0, 20, 0, 0)})

        ' The 5 px right padding keeps the controls off the column's right edge.
        sections(0).AddViewColumn(New WinForms.Layout.Views.ViewColumn With {.Padding = New Padding(0, 0, 5, 0)})

        ' Label row for the asset status filter; it is 23 px, shorter than the 29 px control row
        ' beneath it.
        sections(0).ViewColumns(0).AddViewRow(
            New WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute,
                                                     .Height = 23,
                                                     .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
                                                     New WinForms.Layout.Views.ViewCell With {
                                                     .Control = _cfg.Fields.AssetStatusIDFilterComboBox_Label
                                                     }}})

        ' Control rows are 29 px, the same height as the header's button row.
        sections(0).ViewColumns(0).AddViewRow(
            New WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute,
                                                    .Height = 29,
                                                    .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
                                                    New WinForms.Layout.Views.ViewCell With {
                                                    .Control = _cfg.Fields.AssetStatusIDFilterComboBox
                                                    }}})

        ' A spacer row with no cells; it only adds 12 px between one filter group and the next.
        sections(0).ViewColumns(0).AddViewRow(
            New WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute,
                                                    .Height = 12
                                                    })

        ' Asset type group, with the same 23/29/12 pattern as the first group.
        sections(0).ViewColumns(0).AddViewRow(
            New WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute,
                                                     .Height = 23,
                                                     .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
                                                     New WinForms.Layout.Views.ViewCell With {
                                                     .Control = _cfg.Fields.AssetTypeIDFilterComboBox_Label
                                                     }}})

        ' The combo box fills its cell, since the cell sets no width.
        sections(0).ViewColumns(0).AddViewRow(
            New WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute,
                                                    .Height = 29,
                                                    .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
                                                    New WinForms.Layout.Views.ViewCell With {
                                                    .Control = _cfg.Fields.AssetTypeIDFilterComboBox
                                                    }}})

        sections(0).ViewColumns(0).AddViewRow(
            New WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute,
                                                    .Height = 12
                                                    })

        ' Asset model group.
        sections(0).ViewColumns(0).AddViewRow(
            New WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute,
                                                     .Height = 23,
                                                     .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
                                                     New WinForms.Layout.Views.ViewCell With {
                                                     .Control = _cfg.Fields.AssetModelIDFilterComboBox_Label
                                                     }}})

        sections(0).ViewColumns(0).AddViewRow(
            New WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute,
                                                    .Height = 29,
                                                    .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
                                                    New WinForms.Layout.Views.ViewCell With {
                                                    .Control = _cfg.Fields.AssetModelIDFilterComboBox
                                                    }}})

        sections(0).ViewColumns(0).AddViewRow(
            New WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute,
                                                    .Height = 12
                                                    })

        ' Manufacturer group.
        sections(0).ViewColumns(0).AddViewRow(
            New WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute,
                                                    .Height = 23,
                                                     .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
                                                     New WinForms.Layout.Views.ViewCell With {
                                                     .Control = _cfg.Fields.ManufacturerIDFilterComboBox_Label
                                                     }}})

        sections(0).ViewColumns(0).AddViewRow(
            New WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute,
                                                    .Height = 29,
                                                    .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
                                                    New WinForms.Layout.Views.ViewCell With {
                                                    .Control = _cfg.Fields.ManufacturerIDFilterComboBox
                                                    }}})

        sections(0).ViewColumns(0).AddViewRow(
            New WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute,
                                                    .Height = 12
                                                    })


        ' Consignment client group.
        sections(0).ViewColumns(0).AddViewRow(
        New WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute,
                                                 .Height = 23,
                                                 .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
                                                 New WinForms.Layout.Views.ViewCell With {
                                                 .Control = _cfg.Fields.ConsignmentClientIDFilterComboBox_Label
                                                 }}})

        sections(0).ViewColumns(0).AddViewRow(
        New WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute,
                                                .Height = 29,
                                                .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
                                                New WinForms.Layout.Views.ViewCell With {
                                                .Control = _cfg.Fields.ConsignmentClientIDFilterComboBox
                                                }}})

        sections(0).ViewColumns(0).AddViewRow(
        New WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute,
                                                .Height = 12
                                               })

        ' Owner client group; it is separate from the consignment client group above, each with
        ' its own combo box.
        sections(0).ViewColumns(0).AddViewRow(
            New WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute,
                                                    .Height = 23,
                                                     .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
                                                     New WinForms.Layout.Views.ViewCell With {
                                                     .Control = _cfg.Fields.OwnerClientIDFilterComboBox_Label
                                                     }}})

        sections(0).ViewColumns(0).AddViewRow(
            New WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute,
                                                    .Height = 29,
                                                    .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
                                                    New WinForms.Layout.Views.ViewCell With {
                                                    .Control = _cfg.Fields.OwnerClientIDFilterComboBox
                                                    }}})

        sections(0).ViewColumns(0).AddViewRow(
           New WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute,
                                                   .Height = 12
                                                  })


        ' Service type group, the last of the combo-box filters.
        sections(0).ViewColumns(0).AddViewRow(
            New WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute,
                                                    .Height = 23,
                                                     .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
                                                     New WinForms.Layout.Views.ViewCell With {
                                                     .Control = _cfg.Fields.ServiceTypeIDFilterComboBox_Label
                                                     }}})

        sections(0).ViewColumns(0).AddViewRow(
            New WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute,
                                                    .Height = 29,
                                                    .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
                                                    New WinForms.Layout.Views.ViewCell With {
                                                    .Control = _cfg.Fields.ServiceTypeIDFilterComboBox
                                                    }}})

        sections(0).ViewColumns(0).AddViewRow(
            New WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute,
                                                    .Height = 12
                                                    })

        ' The date filters come in from/to pairs, each bound of the range with its own label and
        ' picker group: consignment arrival first.
        sections(0).ViewColumns(0).AddViewRow(
            New WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute,
                                                     .Height = 23,
                                                     .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
                                                     New WinForms.Layout.Views.ViewCell With {
                                                     .Control = _cfg.Fields.ConsignmentArrivalFromDateFilterDatePicker_Label
                                                     }}})

        sections(0).ViewColumns(0).AddViewRow(
            New WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute,
                                                    .Height = 29,
                                                    .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
                                                    New WinForms.Layout.Views.ViewCell With {
                                                    .Control = _cfg.Fields.ConsignmentArrivalFromDateFilterDatePicker
                                                    }}})

        sections(0).ViewColumns(0).AddViewRow(
            New WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute,
                                                    .Height = 12
                                                    })

        ' Upper bound of the consignment arrival range, directly below its lower bound.
        sections(0).ViewColumns(0).AddViewRow(
            New WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute,
                                                     .Height = 23,
                                                     .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
                                                     New WinForms.Layout.Views.ViewCell With {
                                                     .Control = _cfg.Fields.ConsignmentArrivalToDateFilterDatePicker_Label
                                                     }}})

        sections(0).ViewColumns(0).AddViewRow(
            New WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute,
                                                    .Height = 29,
                                                    .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
                                                    New WinForms.Layout.Views.ViewCell With {
                                                    .Control = _cfg.Fields.ConsignmentArrivalToDateFilterDatePicker
                                                    }}})

        sections(0).ViewColumns(0).AddViewRow(
            New WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute,
                                                    .Height = 12
                                                    })


        ' The processing-complete range follows the same from/to layout as the arrival range.
        sections(0).ViewColumns(0).AddViewRow(
            New WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute,
                                                     .Height = 23,
                                                     .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
                                                     New WinForms.Layout.Views.ViewCell With {
                                                     .Control = _cfg.Fields.ProcessingCompleteFromDateFilterDatePicker_Label
                                                     }}})

        sections(0).ViewColumns(0).AddViewRow(
            New WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute,
                                                    .Height = 29,
                                                    .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
                                                    New WinForms.Layout.Views.ViewCell With {
                                                    .Control = _cfg.Fields.ProcessingCompleteFromDateFilterDatePicker
                                                    }}})

        sections(0).ViewColumns(0).AddViewRow(
            New WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute,
                                                    .Height = 12
                                                    })

        ' Upper bound of the processing-complete range.
        sections(0).ViewColumns(0).AddViewRow(
        New WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute,
                                                 .Height = 23,
                                                 .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
                                                 New WinForms.Layout.Views.ViewCell With {
                                                 .Control = _cfg.Fields.ProcessingCompleteToDateFilterDatePicker_Label
                                                 }}})

        sections(0).ViewColumns(0).AddViewRow(
        New WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute,
                                                .Height = 29,
                                                .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
                                                New WinForms.Layout.Views.ViewCell With {
                                                .Control = _cfg.Fields.ProcessingCompleteToDateFilterDatePicker
                                                }}})

        sections(0).ViewColumns(0).AddViewRow(
            New WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute,
                                                    .Height = 12
                                                    })

        ' The checkbox breaks the label-above-control pattern: the label and checkbox share one 29
        ' px row. The label cell has no width settings and the checkbox cell is fixed at 13 px,
        ' which places the box at the right end of the row.
        sections(0).ViewColumns(0).AddViewRow(
            New WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute,
                                                   .Height = 29,
                                                   .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
                                                        New WinForms.Layout.Views.ViewCell With {
                                                        .Control = _cfg.Fields.IsNotPendingDeliveryFilterCheckBox_Label
                                                        },
                                                        New WinForms.Layout.Views.ViewCell With {
                                                        .Control = _cfg.Fields.IsNotPendingDeliveryFilterCheckBox,
                                                        .WidthSizeType = SizeType.Absolute,
                                                        .Width = 13
                                                        }
                                                   }})

        ' The trailing 12 px spacer matches the gaps between the filter groups.
        sections(0).ViewColumns(0).AddViewRow(
            New WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute,
                                                    .Height = 12
                                                    })

        ' A final row added with AddRow and no settings, after all the fixed-height rows; unlike
        ' the others it is not built from a ViewRow here.
        sections(0).ViewColumns(0).AddRow()

        ' Unlike GetGridPanel, this panel is built from the sections plus a number, and no
        ' AutoScroll properties are set on it here.
        Return New WinForms.Layout.Panels.Panel(sections, 750)
    End Function

End Class
End Namespace
