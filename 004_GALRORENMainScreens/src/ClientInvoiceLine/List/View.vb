' Builds the layout of a list screen for client invoice lines: a fixed-height header band on top
' and, below it, a band holding an expanded filter column, a collapsed filter column and a content
' column whose tab dock carries the grid. CreateScreen assembles the whole tree of sections,
' columns, rows and cells and returns it as one LayoutPanel, calling GetGridPanel and
' GetFilterPanel for the two nested panels. Every label, input, button and the grid placed here
' comes from the Fields of the Configuration given to the constructor, so the view only arranges
' them. Initialise selects the tab that CreateScreen registers, and the two refer to it by the
' same name.
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views

Namespace ClientInvoiceLine.List
    Public Class View
        ''' <summary>
        ''' Set once in the constructor and never replaced; Initialise, CreateScreen and both
        ''' private builders all read their controls and the tab dock through its Fields.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Stores the configuration without checking it, so a Nothing value only surfaces when a
        ''' method first reads _cfg.Fields.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

        Public Sub Initialise()
            ' The tab is picked by the name "Grid", which has to match the key CreateScreen passes
            ' to AddTabToTabDock; renaming one without the other breaks the pairing.
            _cfg.Fields.Tabs.SelectTab("Grid")
        End Sub

        ''' <summary>
        ''' Builds two sections in order: section 0 is the header band and section 1 holds three
        ''' side-by-side columns (expanded filters, collapsed filters, content). Later code reaches
        ''' rows and columns by position, such as ViewRows(2) or ViewColumns(2), and those positions
        ''' count the items added earlier in this method, so inserting a row or column shifts every
        ''' index after it.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel
            ' The header section has a fixed height of 118 pixels. Its column pads 10 on each side
            ' and stacks rows of 32, 32 and 29, so the content needs 32 + 32 + 29 + 10 + 10 = 113
            ' pixels, which fits inside the 118.
            Dim sections = New List(Of ViewSection) From {
                New ViewSection With {
                    .HeightSizeType = Windows.Forms.SizeType.Absolute,
                    .Height = 118
                }
            }
            ' The header column is tagged with the HEADER_PANEL Id and takes its back and fore
            ' colours from MAINFORMSV, the same pair the two filter columns use below.
            sections(0).AddViewColumn(New ViewColumn With {
                .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                .BackColor = MAINFORMSV.ApplicationColor,
                .ForeColor = MAINFORMSV.ForeColor,
                .Padding = New Padding(10, 10, 10, 10)
            })
            ' Row 0 of the header is 32 pixels high and carries the title and the user info on one
            ' line.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 32
            })
            ' The title is sized at 100 percent and sits beside a cell fixed at 300 pixels, so the
            ' title's width depends on how the layout shares what the fixed cell leaves.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.HeaderPanelTitleLabel,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100
                })
            ' The user info label keeps a fixed 300-pixel width whatever the screen width.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.HeaderPanelUserInfoLabel,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 300
            })

            ' Sub Title (1)
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 32
            })

            ' ViewRows(1) is the 32-pixel sub-title row added just above; the sub-title is alone
            ' on its row at 100 percent width.
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100
            })

            ' Row 2 of the header is 29 pixels high, shorter than the two label rows, and holds
            ' the action button.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29
            })

            ' The export button is fixed at 186 pixels with 10 pixels of right padding, keeping it
            ' apart from the cell that follows.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.ExportClientInvoiceLineButton,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 186,
                .Padding = New Padding(0, 0, 10, 0)
            })
            ' An empty ViewCell with no control and no size settings follows the button, so this
            ' row has two cells but only one visible control.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell())

            'Filtered Columns
            sections.Add(New ViewSection)
            ' Section 1 has no height settings of its own. Its first column is the expanded filter
            ' panel, fixed at 215 pixels wide with 5 pixels of left padding and 10 of bottom
            ' padding, and tagged EXPANDED_FILTER_PANEL.
            sections(1).AddViewColumn(New ViewColumn With {
                .Id = RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL,
                .BackColor = MAINFORMSV.ApplicationColor,
                .ForeColor = MAINFORMSV.ForeColor,
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 215,
                .Padding = New Padding(5, 0, 0, 10)
            })
            ' The top row of the expanded column is 41 pixels high: the filter title label takes a
            ' cell with no size settings and the collapse button takes a fixed 30 pixels beside
            ' it. The 2-pixel right padding keeps the button off the column edge.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                .Padding = New Padding(0, 0, 2, 0),
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 41,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.FilterPanelExpandedFilterLabel
                    }, New ViewCell With {
                    .Control = _cfg.Fields.FilterPanelCollapseButton,
                    .WidthSizeType = Windows.Forms.SizeType.Absolute,
                    .Width = 30
                    }
                }
            })

            ' The middle row carries the FILTER_PANEL Id and no height settings, and holds the
            ' scrolling list of filter inputs that GetFilterPanel builds fresh on each call.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                .Id = RalnoRo.WinForms.Constants.View.FILTER_PANEL,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = GetFilterPanel()
                    }
                }
            })

            ' A fixed 22-pixel row below the filter inputs holds the filter validation label.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 22,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.Filter_ValidationLabel
                        }
                    }
                })

            ' The bottom row of the expanded column is 39 pixels high and puts the clear and
            ' filter buttons side by side, split by an empty cell fixed at 10 pixels. The row is
            ' padded 5 on the left and 10 on the right.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                .Padding = New Padding(5, 0, 10, 0),
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 39,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.FilterPanelClearButton
                    },
                    New ViewCell With {
                    .WidthSizeType = Windows.Forms.SizeType.Absolute,
                    .Width = 10
                    },
                    New ViewCell With {
                        .Control = _cfg.Fields.FilterPanelFilterButton
                    }
                }
            })

            ' The second column of section 1 is the collapsed filter panel, fixed at width 0, so
            ' in the layout as first built it takes no horizontal space and only the expanded
            ' column shows filters.
            sections(1).AddViewColumn(New ViewColumn With {
                .Id = RalnoRo.WinForms.Constants.View.COLLAPSED_FILTER_PANEL,
                .BackColor = MAINFORMSV.ApplicationColor,
                .ForeColor = MAINFORMSV.ForeColor,
                .Padding = New Padding(5, 0, 2, 10),
                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                .Width = 0
            })

            ' The collapsed column also starts with a 41-pixel row, the same height as the
            ' expanded column's header row, holding the expand button at 30 pixels followed by an
            ' empty cell.
            sections(1).ViewColumns(1).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 41,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .WidthSizeType = Windows.Forms.SizeType.Absolute,
                        .Width = 30,
                        .Control = _cfg.Fields.FilterPanelExpandButton
                    }, New ViewCell()
                }
            })

            ' The collapsed label sits in a 100-pixel-high row and a 36-pixel-wide cell, which is
            ' wider than the column's starting width of 0.
            sections(1).ViewColumns(1).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 100,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .WidthSizeType = Windows.Forms.SizeType.Absolute,
                        .Width = 36,
                        .Control = _cfg.Fields.FilterPanelCollapsedFilterLabel
                    }
                }
            })
            ' The third column holds the main content. It has an Id but no width settings, unlike
            ' the two fixed-width filter columns.
            sections(1).AddViewColumn(New ViewColumn With {
                .Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL
            })

            ' The grid panel is built and registered as the "Grid" tab first, and only then is the
            ' tab dock placed in the content column; ViewColumns(2) is the content column because
            ' it was the third one added to section 1.
            _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel())
            sections(1).ViewColumns(2).AddViewRow(New ViewRow With {
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {
                        .Control = _cfg.Fields.Tabs.TabDock
                    }
                }
            })

            ' The finished tree is wrapped in one LayoutPanel tagged SCREEN_PANEL; each call
            ' builds new sections and panels around the same configured controls.
            Return New LayoutPanel(sections) With {
                .Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL
            }
        End Function

        ''' <summary>
        ''' Wraps the grid in a single-section panel whose section, column, row and cell are all
        ''' sized at 100 percent, so the grid fills the panel apart from the padding set below.
        ''' </summary>
        Private Function GetGridPanel() As Panel
            Dim sections = New List(Of ViewSection) From {
                New ViewSection With {
                    .HeightSizeType = Sizetype.Percent,
                    .Height = 100
                }
            }

            ' The column pads 10 pixels on each side, keeping the grid off the panel's edges.
            sections(0).AddViewColumn(New ViewColumn With {
                .WidthSizeType = Sizetype.Percent,
                .Width = 100,
                .Padding = New Padding(10, 10, 10, 10)
            })


            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Sizetype.Percent,
                .Height = 100
            })

            ' The grid cell adds 6 pixels of bottom padding on top of the column's 10.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                .Control = _cfg.Fields.Grid,
                .WidthSizeType = Sizetype.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })

            Dim panel = New Panel(sections)
            ' Using the meaning these properties have on WinForms scrollable controls, AutoScroll
            ' shows scroll bars once the visible area is smaller than 935 by 200 pixels, instead
            ' of squeezing the grid below that size.
            panel.AutoScrollMinSize = New Size(935, 200)
            panel.AutoScroll = True
            Return panel
        End Function

        ''' <summary>
        ''' Lays out every filter as one column of rows: a 23-pixel label row, a 29-pixel input row,
        ''' then a 12-pixel spacer. The two checkbox filters skip the label row and put label and
        ''' box on one 29-pixel row. With 18 label-and-input filters (23 + 29 = 52 each), two
        ''' checkbox rows (29 each) and twenty spacers (12 each), the fixed rows add up to 936 + 58
        ''' + 240 = 1234 pixels.
        ''' </summary>
        Private Function GetFilterPanel() As Panel

            ' The single section is padded 20 pixels at the top, leaving a gap between the filter
            ' column's header row and the first filter label.
            Dim sections = New List(Of ViewSection) From {
                New ViewSection With {.Padding = New Padding(0, 20, 0, 0)}
            }

            ' The one column pads 5 pixels on the right, so inputs stop short of the column's
            ' right edge.
            sections(0).AddViewColumn(New ViewColumn With {.Padding = New Padding(0, 0, 5, 0)})
            ' Each filter repeats the same three-row block; adding or moving a filter means
            ' copying the whole label, input and spacer block so the spacing stays even.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 23,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.ClientIDFilterComboBox_Label }
                }
            })


            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.ClientIDFilterComboBox}
                }
            })

            ' Every 12-pixel spacer row is empty, with no cells, and only adds vertical space
            ' between filter blocks.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 12
            })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 23,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.ClientInvoiceIDFilterSelector_Label }
                }
            })


            ' Selector filters share their 29-pixel row between the selector and a 28-pixel
            ' button. The selector gets 3 pixels of right padding and the button 6 pixels of
            ' bottom padding.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.ClientInvoiceIDFilterSelector,
                        .Padding = New Padding(0, 0, 3, 0)},
                    New ViewCell With {.Control = _cfg.Fields.ClientInvoiceIDFilterSelector_Button,
                        .WidthSizeType = Windows.Forms.SizeType.Absolute,
                        .Width = 28,
                        .Padding = New Padding(0, 0, 0, 6)}
                }
            })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 12
            })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 23,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.InvoiceLineTypeIDFilterComboBox_Label }
                }
            })


            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.InvoiceLineTypeIDFilterComboBox}
                }
            })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 12
            })


            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 23,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.ProcessedDateFilterDatePicker_Label }
                }
            })


            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.ProcessedDateFilterDatePicker}
                }
            })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 12
            })


            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 23,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.HazardousBatteryConsignmentClientIDFilterComboBox_Label }
                }
            })


            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.HazardousBatteryConsignmentClientIDFilterComboBox}
                }
            })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 12
            })


            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 23,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.AssetTypeIDFilterComboBox_Label }
                }
            })


            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.AssetTypeIDFilterComboBox}
                }
            })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 12
            })


            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 23,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.AssetModelIDFilterComboBox_Label }
                }
            })


            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.AssetModelIDFilterComboBox}
                }
            })


            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 12
            })


            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 23,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.SmartMeterGroupIDFilterComboBox_Label }
                }
            })


            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.SmartMeterGroupIDFilterComboBox}
                }
            })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 12
            })


            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 23,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.HazardGroupIDFilterComboBox_Label }
                }
            })


            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.HazardGroupIDFilterComboBox}
                }
            })


            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 12
            })


            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 23,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.ClientPriceIDFilterComboBox_Label }
                }
            })


            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.ClientPriceIDFilterComboBox}
                }
            })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 12
            })

            ' This checkbox filter has no separate label row: its label takes the width left over
            ' and the box takes a fixed 13 pixels on the same 29-pixel row.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.HasClientPriceFilterCheckBox_Label },
                    New ViewCell With {.Control = _cfg.Fields.HasClientPriceFilterCheckBox,
                        .WidthSizeType = Windows.Forms.SizeType.Absolute,
                        .Width = 13}
                }
            })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 12
            })

            ' This second checkbox filter uses the same single-row shape as the one above and sits
            ' directly after it, with only a spacer between them.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.HasNoClientPriceFilterCheckBox_Label },
                    New ViewCell With {.Control = _cfg.Fields.HasNoClientPriceFilterCheckBox,
                        .WidthSizeType = Windows.Forms.SizeType.Absolute,
                        .Width = 13}
                }
            })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 12
            })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 23,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.AssetSerialNoFilterTextBox_Label }
                }
            })


            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.AssetSerialNoFilterTextBox}
                }
            })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 12
            })


            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 23,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.ServiceContractIDFilterComboBox_Label }
                }
            })


            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.ServiceContractIDFilterComboBox}
                }
            })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 12
            })


            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 23,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.SalesOrderIDFilterSelector_Label }
                }
            })


            ' The sales order selector repeats the shape of the client invoice selector: 3 pixels
            ' of right padding on the selector and a 28-pixel button with 6 pixels of bottom
            ' padding.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.SalesOrderIDFilterSelector,
                    .Padding = New Padding(0, 0, 3, 0)},
                    New ViewCell With {.Control = _cfg.Fields.SalesOrderIDFilterSelector_Button,
                        .WidthSizeType = Windows.Forms.SizeType.Absolute,
                        .Width = 28,
                        .Padding = New Padding(0, 0, 0, 6)}
                }
            })


            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 12
            })


            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 23,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.ClientInvoiceGroupIDFilterComboBox_Label }
                }
            })


            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.ClientInvoiceGroupIDFilterComboBox}
                }
            })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 12
            })


            ' The remaining filters from here down are text boxes, still laid out with the same
            ' label, input and spacer rows.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 23,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.DispatchOrderNoFilterTextBox_Label }
                }
            })


            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.DispatchOrderNoFilterTextBox}
                }
            })


            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 12
            })


            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 23,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.DispatchLoadNoFilterTextBox_Label }
                }
            })


            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.DispatchLoadNoFilterTextBox}
                }
            })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 12
            })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 23,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.CertificateNoFilterTextBox_Label }
                }
            })


            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.CertificateNoFilterTextBox}
                }
            })


            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 12
            })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 23,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.StockLocationNameFilterTextBox_Label }
                }
            })


            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 29,
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {.Control = _cfg.Fields.StockLocationNameFilterTextBox}
                }
            })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.Absolute,
                .Height = 12
            })


            ' A last row is added through AddRow with no size settings after the final spacer, so
            ' its size is left to the layout library's defaults.
            sections(0).ViewColumns(0).AddRow()

            ' A new Panel is created on every call, but it wraps the same filter controls from
            ' _cfg.Fields each time.
            Return New Panel(sections, 1251)
        End Function

    End Class
End Namespace
