' Builds the client invoice list screen by placing controls that already exist on the
' configuration's Fields into nested layout sections, columns, rows and cells, without creating
' any of those controls itself. CreateScreen puts a fixed-height header above a second section
' that holds three columns: an expanded filter column, a collapsed filter column and a content
' column. Its helpers build the nested parts: GetFilterPanel becomes the expanded filter's body
' and GetGridPanel becomes the "Grid" tab's content. Initialise selects the "Grid" tab by name,
' and that tab is only added inside CreateScreen.
Imports Telerik.WinControls.UI
Imports GALROREN.Common
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Constants

Namespace ClientInvoice.List

    Public Class View

        ''' <summary>
        ''' Source of every control placed by this class, reached through _cfg.Fields, including the
        ''' tab set that Initialise and CreateScreen both use, so the two methods act on the same
        ''' tabs.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Only stores the configuration; no layout is built until CreateScreen is called.
        ''' </summary>
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Selects the tab by its name string, which has to match the "Grid" name used when the tab
        ''' is registered in CreateScreen.
        ''' </summary>
        Public Sub Initialise()
            _cfg.Fields.Tabs.SelectTab("Grid")
        End Sub

        ''' <summary>
        ''' Builds the whole screen as a LayoutPanel with Id SCREEN_PANEL; the later ViewSections,
        ''' ViewColumns and ViewRows index lookups depend on the order in which each piece is added
        ''' here.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel
            Dim viewSections As New List(Of ViewSection) From {
                New ViewSection With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 118
                }
             }
            ' Header column with the application colours; the three header rows below add up to 32
            ' + 32 + 29 = 93 pixels, and with the 10-pixel top and bottom padding that comes to
            ' 113 of the section's fixed 118.
            viewSections(0).AddViewColumn(New ViewColumn With {
                .Id = HEADER_PANEL,
                .BackColor = MAINFORMSV.ApplicationColor,
                .ForeColor = MAINFORMSV.ForeColor,
                .Padding = New Windows.Forms.Padding(10, 10, 10, 10)
            })
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 32})
            ' The title takes 100 percent of the row that remains after the user info label's
            ' fixed 300-pixel cell is placed beside it.
            viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})
            viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 300})

            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 32})
            viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})

            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            ' Action buttons in the third header row, each with a fixed width and 10 pixels of
            ' right padding; the five widths add up to 247 + 220 + 160 + 213 + 160 = 1000 pixels.
            viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AddClientInvoice_SalesOrderButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 247, .Padding = New Windows.Forms.Padding(0, 0, 10, 0)})
            viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AddClientInvoice_ClientInvoiceGroupButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 220, .Padding = New Windows.Forms.Padding(0, 0, 10, 0)})
            viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AddClientInvoice_ManualButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New Windows.Forms.Padding(0, 0, 10, 0)})
            viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientInvoice_RefreshButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 213, .Padding = New Windows.Forms.Padding(0, 0, 10, 0)})
            viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ExportToExcelButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New Windows.Forms.Padding(0, 0, 10, 0)})
            ' A trailing cell with no control and default sizing, placed after the fixed-width
            ' buttons.
            viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell)


            '-----options panel bar-----
            viewSections.Add(New ViewSection())
            ' The second section is created with default sizing and no height, unlike the
            ' fixed-height header. Its first column is the expanded filter panel, fixed at 215
            ' pixels wide and identified by EXPANDED_FILTER_PANEL.
            viewSections(1).AddViewColumn(New ViewColumn With {.Id = EXPANDED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 215, .Padding = New Windows.Forms.Padding(5, 0, 0, 10)})
            ' Title row of the expanded filter: the label cell has no size set and sits next to a
            ' 30-pixel collapse button.
            viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.Padding = New Windows.Forms.Padding(0, 0, 2, 0), .HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 41, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.FilterPanelExpandedFilterLabel}, New ViewCell() With {.Control = _cfg.Fields.FilterPanelCollapseButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 30}}})

            ' Row Id FILTER_PANEL holds the stacked filter inputs that GetFilterPanel builds, and
            ' no height is set for it, unlike the fixed-height rows around it.
            viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.Id = FILTER_PANEL, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = GetFilterPanel()}}})
            ' Fixed 22-pixel row that holds the validation label beneath the filter inputs.
            viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 22, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.Filter_ValidationLabel}}})
            ' Clear and Filter buttons, with a 10-pixel empty cell between them to keep them
            ' apart.
            viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.Padding = New Windows.Forms.Padding(5, 0, 10, 0), .HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 39, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.FilterPanelClearButton}, New ViewCell With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 10}, New ViewCell With {.Control = _cfg.Fields.FilterPanelFilterButton}}})

            ' Collapsed filter column, which starts at width 0 so only the 215-pixel expanded
            ' column shows when the screen is first built; the two Ids let the columns be found
            ' again.
            viewSections(1).AddViewColumn(New ViewColumn With {.Id = COLLAPSED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Windows.Forms.Padding(5, 0, 2, 10), .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 0})
            ' Expand button fixed at 30 pixels, followed by an empty default cell.
            viewSections(1).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 41, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.FilterPanelExpandButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 30}, New ViewCell()}})
            ' The collapsed label gets a narrow cell, 36 pixels wide and 100 pixels high.
            viewSections(1).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 100, .ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.FilterPanelCollapsedFilterLabel, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 36}}})


            '-----content panel-----
            viewSections(1).AddViewColumn(New ViewColumn With {.Id = CONTENT_PANEL})
            ' GetGridPanel is called here, so the grid panel is built and registered as the "Grid"
            ' tab before the tab dock is placed in the content column.
            _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel)
            ' Index 2 is the content column only because it was the third column added to this
            ' section, after the expanded and collapsed filter columns.
            viewSections(1).ViewColumns(2).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}}})

            Return New LayoutPanel(viewSections) With {.Id = SCREEN_PANEL}
        End Function

        ''' <summary>
        ''' Wraps the grid in a single full-size section, column, row and cell, each set to 100
        ''' percent, with 10 pixels of padding around the column and 6 pixels under the grid cell.
        ''' </summary>
        Private Function GetGridPanel() As Panel
            Dim viewSections As New List(Of ViewSection) From {
                New ViewSection With {
                .HeightSizeType = Windows.Forms.SizeType.Percent,
                .Height = 100
                }
             }

            viewSections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
            viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Grid, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

            Dim panel = New Panel(viewSections)
            ' With AutoScroll on, when the panel's visible area is narrower than 935 or shorter
            ' than 200 pixels it gets scroll bars, and the grid is not squeezed below that size.
            panel.AutoScrollMinSize = New Size(935, 200) ' hack to get panel to show scroll bars work-a-round but a decent one.
            ' The minimum size on the line above only has an effect while AutoScroll is enabled.
            panel.AutoScroll = True
            Return panel
        End Function

        ''' <summary>
        ''' Stacks the filter inputs in one column. Each filter uses a 23-pixel label row, a
        ''' 29-pixel input row and a 12-pixel spacer row, so 64 pixels per filter. With eleven
        ''' filters that comes to 704 pixels of fixed rows under the section's 20-pixel top padding.
        ''' </summary>
        Private Function GetFilterPanel() As Panel

            Dim viewSections As New List(Of ViewSection) From {
                New ViewSection With {
                .Padding = New Windows.Forms.Padding(0, 20, 0, 0)
            }
            }

            ' Five pixels of right padding, so the inputs stop short of the column's right edge.
            viewSections(0).AddViewColumn(New ViewColumn With {
               .Padding = New Windows.Forms.Padding(0, 0, 5, 0)
           })
            ' Invoice reference filter; the filters that follow use the same three-row pattern of
            ' label, input and spacer.
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23, .ViewCells =
                                          New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.InvoiceRefFilterTextBox_Label}}})
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells =
                                        New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.InvoiceRefFilterTextBox}}})
            ' Fixed spacer row with no cells, used between each filter and the next.
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})

            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23, .ViewCells =
                                                      New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.ClientIDFilterComboBox_Label}}})
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells =
                                                      New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.ClientIDFilterComboBox}}})
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})

            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23, .ViewCells =
            New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.InvoiceTypeIDFilterComboBox_Label}}})
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells =
            New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.InvoiceTypeIDFilterComboBox}}})
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})

            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23, .ViewCells =
                                     New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.ClientInvoiceGroupTypeIDFilterComboBox_Label}}})
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells =
                                     New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.ClientInvoiceGroupTypeIDFilterComboBox}}})
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})

            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23, .ViewCells =
                                       New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.SalesOrderIDFilterSelector_Label}}})
            ' The sales order selector shares its row with a 28-pixel button; the selector gets 3
            ' pixels of right padding for a gap, and the button gets 6 pixels of bottom padding.
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells =
                                      New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.SalesOrderIDFilterSelector, .Padding = New Windows.Forms.Padding(0, 0, 3, 0)},
                                                                  New ViewCell() With {.Control = _cfg.Fields.SalesOrderIDFilterSelector_Button, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 28, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)}}})
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})

            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23, .ViewCells =
                           New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.ClientInvoiceGroupIDFilterComboBox_Label}}})
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells =
                           New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.ClientInvoiceGroupIDFilterComboBox}}})
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})

            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23, .ViewCells =
                           New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.FilterInvoiceStatusIDFilterComboBox_Label}}})
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells =
                           New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.FilterInvoiceStatusIDFilterComboBox}}})
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})

            ' Statement and invoice date ranges each use a separate From picker and To picker,
            ' each with its own label row.
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23, .ViewCells =
                           New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.StatementDateFromFilterDatePicker_Label}}})
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells =
                           New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.StatementDateFromFilterDatePicker}}})
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})

            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23, .ViewCells =
           New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.StatementDateToFilterDatePicker_Label}}})

            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells =
                           New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.StatementDateToFilterDatePicker}}})
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})

            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23, .ViewCells =
                           New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.InvoiceDateFromFilterDatePicker_Label}}})
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells =
                           New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.InvoiceDateFromFilterDatePicker}}})
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})

            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23, .ViewCells =
           New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.InvoiceDateToFilterDatePicker_Label}}})
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells =
                           New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.InvoiceDateToFilterDatePicker}}})
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})

            ' A final row with default settings, added after the last fixed spacer row.
            viewSections(0).ViewColumns(0).AddRow()

            ' The returned panel is placed in the FILTER_PANEL row inside CreateScreen.
            Return New Panel(viewSections, 715, Nothing)

        End Function

    End Class

End Namespace
