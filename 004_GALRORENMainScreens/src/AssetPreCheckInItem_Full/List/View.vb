' Builds the layout tree for a list screen of asset pre-check-in items and wires in controls that
' already exist on the Configuration's Fields, so View only arranges them. CreateScreen stacks a
' 118-pixel header band above a body section. The body is split into three columns: an expanded
' filter column, a collapsed filter column that starts at zero width, and a content column that
' hosts the tab dock. GetGridPanel and GetFilterPanel each build one nested panel for that tree.
' The only tab this class adds is "Grid", added in CreateScreen, and Initialise selects a tab by
' that same name, so Initialise expects CreateScreen to have run first.
Namespace AssetPreCheckInItem_Full.List
''' <summary>
''' Holds no state besides the configuration, so each CreateScreen call builds a fresh layout tree
''' around the same shared control instances.
''' </summary>
Public Class View

    ''' <summary>
    ''' Source of every control placed in the layout and of the tab dock; it is set once in the
    ''' constructor and never replaced.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

    Public Sub Initialise()
        ' The tab name must match the "Grid" string passed to AddTabToTabDock in CreateScreen
        ' exactly, or this selects a different tab or none.
        _cfg.Fields.Tabs.SelectTab("Grid")
    End Sub

    ''' <summary>
    ''' Returns the whole screen as a LayoutPanel made of two sections. Section 0 is the header.
    ''' Section 1 is the body with its three columns, which are added in a fixed order that the
    ''' content-row code at the end relies on. The filter panel is built inline by GetFilterPanel,
    ''' and the grid panel is built by GetGridPanel as it is handed to the tab dock.
    ''' </summary>
    Public Function CreateScreen() As RalnoRo.WinForms.Layout.Panels.LayoutPanel

        ' Define sections for the layout
        Dim panelViewSections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {
            New RalnoRo.WinForms.Layout.Views.ViewSection With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 118
            }
        }

        ' Header section with applied padding
        panelViewSections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {
            .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
            .BackColor = MAINFORMSV.ApplicationColor,
            .ForeColor = MAINFORMSV.ForeColor,
            .Padding = New Padding(10, 10, 10, 10)
        })

        ' The header column stacks three fixed rows of 32, 32 and 29 pixels, which total 93. With
        ' the column's 10-pixel top and bottom padding this comes to 113, which fits inside the
        ' section's 118-pixel height with 5 pixels spare. Taller rows or more padding need the
        ' section height raised to match.
        panelViewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        ' The title cell is sized as 100 percent, while the user-info cell in the same row is a
        ' fixed 300 pixels. The title is therefore the one that gives up width as the window
        ' narrows.
        panelViewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
        ' The user-info label keeps its 300-pixel width at every window size, to the right of the
        ' title.
        panelViewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})

        ' The second header row holds only the subtitle, at full percent width.
        panelViewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        panelViewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
        ' The third header row is 29 pixels tall, a little shorter than the 32-pixel label rows
        ' above it, and holds the action buttons.
        panelViewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
        ' The export button is a fixed 160 pixels wide, and its 10-pixel right padding leaves a
        ' gap before whatever cell follows it.
        panelViewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ExportToExcelButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
        ' This trailing cell has no control, so the only visible content in the row is the export
        ' button on the left.
        panelViewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell())


        ' Add a new row with the expanded/collapsed filter panel section
        panelViewSections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection)

        ' The body section is given no height, unlike the fixed 118-pixel header, so its size
        ' comes from the layout library's default for a section. Columns are added inside this
        ' block in the order expanded filter (index 0), collapsed filter (index 1) and content
        ' (index 2).
        With panelViewSections(1)
            ' The expanded filter column is a fixed 215 pixels wide. Its rows, in order, are a
            ' 41-pixel title bar with the collapse button, the scrolling filter panel, a 22-pixel
            ' validation label, and a 39-pixel row with the Clear and Filter buttons separated by
            ' a 10-pixel empty cell. The filter panel row alone has no fixed height.
            .AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .WidthSizeType = SizeType.Absolute, .Width = 215, .Padding = New Padding(5, 0, 0, 10)})
            ' Expanded filter top section
            .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.Padding = New Padding(0, 0, 2, 0), .HeightSizeType = SizeType.Absolute, .Height = 41, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.FilterPanelExpandedFilterLabel},
                New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.FilterPanelCollapseButton, .WidthSizeType = SizeType.Absolute, .Width = 30}
                }})
            ' Filter panel row
            .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.Id = RalnoRo.WinForms.Constants.View.FILTER_PANEL, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = GetFilterPanel()}
                }})
            ' Validation row
            .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 22, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.Filter_ValidationLabel}
                }})
            ' Clear and filter buttons row
            .ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.Padding = New Padding(5, 0, 10, 0), .HeightSizeType = SizeType.Absolute, .Height = 39, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.FilterPanelClearButton},
                New RalnoRo.WinForms.Layout.Views.ViewCell With {.WidthSizeType = SizeType.Absolute, .Width = 10},
                New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.FilterPanelFilterButton}
                }})
            ' Collapsed filter
            .AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.COLLAPSED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(5, 0, 2, 10), .WidthSizeType = SizeType.Absolute, .Width = 0})
            ' The collapsed column is created with width 0, so only the expanded column shows at
            ' first. Its first row mirrors the expanded title bar at the same 41-pixel height,
            ' with the expand button in a 30-pixel cell. Switching between the two columns is left
            ' to whatever code changes their widths by their Ids.
            .ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 41, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.FilterPanelExpandButton, .WidthSizeType = SizeType.Absolute, .Width = 30},
                New RalnoRo.WinForms.Layout.Views.ViewCell
                }})
            ' The second collapsed-column row gives the collapsed filter label a fixed 36-pixel
            ' cell in a 100-pixel-tall row.
            .ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 100, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.FilterPanelCollapsedFilterLabel, .WidthSizeType = SizeType.Absolute, .Width = 36}
                }})
            ' Content column
            .AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

        End With

        ' GetGridPanel is invoked here without parentheses, so its result is what gets passed. The
        ' grid panel is built once per CreateScreen call and registered under the name that
        ' Initialise later selects.
        _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel)
        ' Index 2 is the content column only because it was the third column added in the With
        ' block above. Inserting or reordering body columns means this index must change with
        ' them.
        panelViewSections(1).ViewColumns(2).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
            New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}
            }})
        ' The returned panel is tagged with the screen-panel Id, alongside the header, filter and
        ' content Ids set on the inner columns and rows.
        Return New RalnoRo.WinForms.Layout.Panels.LayoutPanel(panelViewSections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
    End Function

    ''' <summary>
    ''' Wraps the grid in a single section, column and row, each sized at 100 percent, so the grid
    ''' fills the tab. The column's 10-pixel padding on every side frames the grid, and the cell
    ''' adds a further 6 pixels below it.
    ''' </summary>
    Private Function GetGridPanel() As RalnoRo.WinForms.Layout.Panels.Panel

        Dim viewSections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {
            New RalnoRo.WinForms.Layout.Views.ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100}
        }

        viewSections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
        viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
        viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.Grid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        ' The panel is given a minimum scrollable area of 935 by 200 pixels with AutoScroll on.
        ' When the tab is smaller than that area, the grid keeps that minimum size inside a
        ' scrolling panel instead of shrinking.
        Return New RalnoRo.WinForms.Layout.Panels.Panel(viewSections) With {.AutoScrollMinSize = New Size(935, 200), .AutoScroll = True}

    End Function

    ''' <summary>
    ''' Builds the stack of filter inputs as one column, with 20 pixels of top padding on the
    ''' section and 5 pixels on the column's right. Each filter is a block of three fixed rows: a
    ''' 23-pixel label, a 29-pixel input, and a 12-pixel spacer. That makes 64 pixels per filter,
    ''' and with thirteen filters the fixed rows total 832 pixels. Rows are shown top to bottom in
    ''' the order they are added.
    ''' </summary>
    Private Function GetFilterPanel() As RalnoRo.WinForms.Layout.Panels.Panel

        Dim viewSections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {
            New RalnoRo.WinForms.Layout.Views.ViewSection With {.Padding = New Padding(0, 20, 0, 0)}
        }

        viewSections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {.Padding = New Padding(0, 0, 5, 0)})
        ' The first block holds the serial-number text box. Every block below repeats the same
        ' label, input and spacer pattern, so a new filter is added by inserting all three rows at
        ' the position where it should appear.
        viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
            New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.AssetSerialNoFilterTextBox_Label}
            }})
        viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
            New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.AssetSerialNoFilterTextBox}
            }})
        ' The spacer rows have no cells and exist only to separate one block from the next.
        ' Dropping one brings the two neighbouring blocks together.
        viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        ' The status filter is a combo box, placed second in the stack.
        viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
            New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.FilterAssetPreCheckInStatusIDFilterComboBox_Label}
            }})
        viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
            New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.FilterAssetPreCheckInStatusIDFilterComboBox}
            }})
        viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        ' The added-from and added-to date pickers sit in consecutive blocks so the two ends of
        ' the date range appear together.
        viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
            New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.AddedFromDateFilterDatePicker_Label}
            }})
        viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
            New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.AddedFromDateFilterDatePicker}
            }})
        viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
            New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.AddedToDateFilterDatePicker_Label}
            }})
        viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
            New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.AddedToDateFilterDatePicker}
            }})
        viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        ' Blocks for the added-by, consignment-client and tracking-code filters follow the added
        ' date range.
        viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
            New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.AddedByUIDFilterComboBox_Label}
            }})
        viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
            New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.AddedByUIDFilterComboBox}
            }})
        viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
            New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ConsignmentClientIDFilterComboBox_Label}
            }})
        viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
            New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ConsignmentClientIDFilterComboBox}
            }})
        viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
            New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.TrackingCodeFilterTextBox_Label}
            }})
        viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
            New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.TrackingCodeFilterTextBox}
            }})
        viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        ' The return-reason combo box comes next, followed by the checked-in date range.
        viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
            New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ReturnReasonIDFilterComboBox_Label}
            }})
        viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
            New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.ReturnReasonIDFilterComboBox}
            }})
        viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        ' The checked-in-from and checked-in-to pickers form a second date range and keep the same
        ' from-before-to order as the added range.
        viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
            New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.CheckedInFromDateFilterDatePicker_Label}
            }})
        viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
            New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.CheckedInFromDateFilterDatePicker}
            }})
        viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
            New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.CheckedInToDateFilterDatePicker_Label}
            }})
        viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
            New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.CheckedInToDateFilterDatePicker}
            }})
        viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        ' The checked-in-by block comes next, followed by the asset type and asset model blocks.
        viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
            New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.CheckedInByUIDFilterComboBox_Label}
            }})
        viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
            New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.CheckedInByUIDFilterComboBox}
            }})
        viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
            New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.AssetTypeIDFilterComboBox_Label}
            }})
        viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
            New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.AssetTypeIDFilterComboBox}
            }})
        viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})


        ' The asset model block is the thirteenth and last, and the spacer after it ends the fixed
        ' rows.
        viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
            New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.AssetModelIDFilterComboBox_Label}
            }})
        viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
            New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.AssetModelIDFilterComboBox}
            }})
        viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        ' A final row is added with the parameterless AddRow, after all the fixed-height rows.
        viewSections(0).ViewColumns(0).AddRow()

        ' The section list is passed together with the value 837, which takes the place of the
        ' explicit Height used elsewhere in this class; its meaning is decided inside the Panel
        ' constructor.
        Return New RalnoRo.WinForms.Layout.Panels.Panel(viewSections, 837)


    End Function

End Class
End Namespace
