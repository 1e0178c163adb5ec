' Builds a list screen as a nested layout of sections, columns, rows and cells, placing controls
' that all come from the Configuration passed to the constructor. CreateScreen assembles a
' fixed-height header section and a body section of three columns: an expanded filter column, a
' collapsed filter column that starts at zero width, and a content column holding the tab dock.
' GetFilterPanel builds the stacked filter controls that sit inside the expanded column.
' GetGridPanel builds the grid page, which CreateScreen registers in the tab dock under the name
' "Grid". Initialise then selects that tab by the same name, so it expects CreateScreen to have
' run first.
Imports RalnoRo

Namespace StockLocationMovement.List
    ''' <summary>
    ''' Holds nothing but the configuration; every control it places, including the tab dock, is
    ''' read from _cfg.Fields, so the View arranges controls but never creates them itself.
    ''' </summary>
    Public Class View
        ''' <summary>
        ''' Set once in the constructor and read by all three builder methods and by Initialise.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' No null check is made, so passing Nothing only fails later, when Initialise or
        ''' CreateScreen first reads _cfg.Fields.
        ''' </summary>
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Selects the tab by the literal "Grid", the same name CreateScreen passes to
        ''' AddTabToTabDock; the two strings must stay identical, and this call relies on
        ''' CreateScreen having already added the tab.
        ''' </summary>
        Public Sub Initialise()
            _cfg.Fields.Tabs.SelectTab("Grid")
        End Sub


        ''' <summary>
        ''' Section 0 is the fixed header and section 1 is the body. Rows and columns are reached by
        ''' index straight after they are added, so each ViewRows(n) or ViewColumns(n) below depends
        ''' on the order of the Add calls before it; inserting a row or column earlier shifts every
        ''' later index. Each call also builds a new filter panel and grid page and adds another
        ''' "Grid" tab to the dock.
        ''' </summary>
        Public Function CreateScreen() As WinForms.Layout.Panels.LayoutPanel
            ' The header height is an absolute 118: its three rows take 32 + 32 + 29 = 93, and the
            ' column's top and bottom padding of 10 each bring that to 113 of the 118.
            Dim sections As New List(Of WinForms.Layout.Views.ViewSection) From {
            New WinForms.Layout.Views.ViewSection With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 118
            }
        }
            'First Section is the header section
            sections(0).AddViewColumn(New WinForms.Layout.Views.ViewColumn With {
            .Id = WinForms.Constants.View.HEADER_PANEL,
            .BackColor = MAINFORMSV.ApplicationColor,
            .ForeColor = MAINFORMSV.ForeColor,
            .Padding = New Padding(10, 10, 10, 10)
        })
            sections(0).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow With {
            .HeightSizeType = SizeType.Absolute,
            .Height = 32
        })

            ' First header row: the title cell is sized by percent and the user info cell is an
            ' absolute 300, so under the SizeType rules the title gets the width left after the
            ' fixed 300 is taken.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
            New WinForms.Layout.Views.ViewCell With {
                .Control = _cfg.Fields.HeaderPanelTitleLabel,
                .WidthSizeType = SizeType.Percent,
                .Width = 100
            }
        )
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
                New WinForms.Layout.Views.ViewCell With {
                    .Control = _cfg.Fields.HeaderPanelUserInfoLabel,
                    .WidthSizeType = SizeType.Absolute,
                    .Width = 300
                }
            )

            sections(0).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 32
            })

            ' The second header row holds only the subtitle, at 100 percent of the row width.
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(
                New WinForms.Layout.Views.ViewCell With {
                    .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                    .WidthSizeType = SizeType.Percent,
                    .Width = 100
                }
            )

            ' The third header row is 29 high rather than 32, and holds the export button at a
            ' fixed 160 wide with 10 of right padding that separates it from the cell after it.
            sections(0).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29
            })

            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(
                New WinForms.Layout.Views.ViewCell With {
                    .Control = _cfg.Fields.ExportStockLocationMovementReportButton,
                    .WidthSizeType = SizeType.Absolute,
                    .Width = 160,
                    .Padding = New Padding(0, 0, 10, 0)
                }
            )

            ' An empty cell with no control and no width settings, added last so the row has
            ' something after the fixed-width button to take the remaining width.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(
                New WinForms.Layout.Views.ViewCell()
            )


            'Second Section is a 3 column Section containing the Filter and Grid Panels
            sections.Add(New WinForms.Layout.Views.ViewSection)

            'First column is the Filter Panel
            sections(1).AddViewColumn(New WinForms.Layout.Views.ViewColumn With {
                .Id = WinForms.Constants.View.EXPANDED_FILTER_PANEL,
                .BackColor = MAINFORMSV.ApplicationColor,
                .ForeColor = MAINFORMSV.ForeColor,
                .WidthSizeType = SizeType.Absolute,
                .Width = 215,
                .Padding = New Padding(5, 0, 0, 10)
            })

            ' The expanded filter column is an absolute 215 wide with 5 left and 10 bottom
            ' padding. Its top row, 41 high with 2 of right padding, pairs the filter title label,
            ' whose cell sets no width, with a collapse button fixed at 30.
            sections(1).ViewColumns(0).AddViewRow(
                New WinForms.Layout.Views.ViewRow With {
                    .Padding = New Padding(0, 0, 2, 0),
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 41,
                    .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
                        New WinForms.Layout.Views.ViewCell With {
                            .Control = _cfg.Fields.FilterPanelExpandedFilterLabel
                        },
                        New WinForms.Layout.Views.ViewCell With {
                            .Control = _cfg.Fields.FilterPanelCollapseButton,
                            .WidthSizeType = SizeType.Absolute,
                            .Width = 30
                        }
                    }
                }
            )

            ' The filter stack row carries the FILTER_PANEL Id and, unlike the 41, 22 and 39 high
            ' rows around it, sets no height; GetFilterPanel runs here, so its panel is built
            ' fresh on every CreateScreen call.
            sections(1).ViewColumns(0).AddViewRow(
                New WinForms.Layout.Views.ViewRow With {
                    .Id = WinForms.Constants.View.FILTER_PANEL,
                    .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
                        New WinForms.Layout.Views.ViewCell With {
                            .Control = GetFilterPanel()
                        }
                    }
                }
            )


            ' A 22-high row that holds only the filter validation label, placed between the filter
            ' stack and the button row.
            sections(1).ViewColumns(0).AddViewRow(
                New WinForms.Layout.Views.ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 22,
                    .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
                        New WinForms.Layout.Views.ViewCell With {
                            .Control = _cfg.Fields.Filter_ValidationLabel
                        }
                    }
                }
            )

            ' Button row, 39 high with 5 left and 10 right padding: Clear and Filter sit either
            ' side of a control-less cell fixed at 10 wide that serves only as the gap between
            ' them; neither button cell sets a width.
            sections(1).ViewColumns(0).AddViewRow(
                New WinForms.Layout.Views.ViewRow With {
                    .Padding = New Padding(5, 0, 10, 0),
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 39,
                    .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
                        New WinForms.Layout.Views.ViewCell With {
                            .Control = _cfg.Fields.FilterPanelClearButton
                        },
                        New WinForms.Layout.Views.ViewCell With {
                            .WidthSizeType = SizeType.Absolute,
                            .Width = 10
                        },
                        New WinForms.Layout.Views.ViewCell With {
                            .Control = _cfg.Fields.FilterPanelFilterButton
                        }
                    }
                }
            )

            ' The collapsed filter column is built with width 0, so when the screen is first built
            ' only the 215-wide expanded column takes horizontal space. It is the second column
            ' added to section 1, which is why it is reached as ViewColumns(1) below.
            sections(1).AddViewColumn(New WinForms.Layout.Views.ViewColumn With {
                .Id = WinForms.Constants.View.COLLAPSED_FILTER_PANEL,
                .BackColor = MAINFORMSV.ApplicationColor,
                .ForeColor = MAINFORMSV.ForeColor,
                .Padding = New Padding(5, 0, 2, 10),
                .WidthSizeType = SizeType.Absolute,
                .Width = 0
            })

            ' The expand button is fixed at 30 and followed by an empty cell; the row is 41 high,
            ' the same as the expanded column's top row holding the collapse button.
            sections(1).ViewColumns(1).AddViewRow(
                New WinForms.Layout.Views.ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 41,
                    .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
                        New WinForms.Layout.Views.ViewCell With {
                            .Control = _cfg.Fields.FilterPanelExpandButton,
                            .WidthSizeType = SizeType.Absolute,
                            .Width = 30
                        },
                        New WinForms.Layout.Views.ViewCell()
                    }
                }
            )

            ' A 100-high row holding the collapsed filter label in a cell fixed at 36 wide, inside
            ' the column's 5 left and 2 right padding.
            sections(1).ViewColumns(1).AddViewRow(
                New WinForms.Layout.Views.ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 100,
                .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
                    New WinForms.Layout.Views.ViewCell With {
                        .Control = _cfg.Fields.FilterPanelCollapsedFilterLabel,
                        .WidthSizeType = SizeType.Absolute,
                        .Width = 36
                    }
                }
            }
            )

            ' The content column sets no width, unlike the 215 and 0 columns before it, and as the
            ' third column added it is reached as ViewColumns(2).
            sections(1).AddViewColumn(New WinForms.Layout.Views.ViewColumn With {
                .Id = WinForms.Constants.View.CONTENT_PANEL
                })

            'Main Tab Dock
            _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel())

            ' The grid page has just been added to the tab dock as "Grid", and here the dock
            ' control itself becomes the single cell of the content column's only row.
            sections(1).ViewColumns(2).AddViewRow(
                New WinForms.Layout.Views.ViewRow With {
                    .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
                        New WinForms.Layout.Views.ViewCell With {
                            .Control = _cfg.Fields.Tabs.TabDock
                        }
                    }
                }
            )

            ' Both sections go into one LayoutPanel tagged with SCREEN_PANEL; the panel is new on
            ' each call while the controls inside it are the same _cfg.Fields instances.
            Return New WinForms.Layout.Panels.LayoutPanel(sections) With {
                .Id = WinForms.Constants.View.SCREEN_PANEL
            }
        End Function

        ''' <summary>
        ''' Builds the page shown in the "Grid" tab: one section, column, row and cell, each at 100
        ''' percent, so the grid fills the page apart from 10 of column padding on every side and 6
        ''' of bottom padding on its cell.
        ''' </summary>
        Private Function GetGridPanel() As WinForms.Layout.Panels.Panel
            ' This section is sized by percent, where the header section in CreateScreen uses an
            ' absolute 118.
            Dim sections As New List(Of WinForms.Layout.Views.ViewSection) From {
                New WinForms.Layout.Views.ViewSection With {
            .HeightSizeType = SizeType.Percent,
            .Height = 100
            }
            }
            'Grid Section
            sections(0).AddViewColumn(New WinForms.Layout.Views.ViewColumn With {
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(10, 10, 10, 10)
            })

            sections(0).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow With {
                .HeightSizeType = SizeType.Percent,
                .Height = 100
            })
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New WinForms.Layout.Views.ViewCell With {
                .Control = _cfg.Fields.Grid,
                .WidthSizeType = SizeType.Percent,
                .Width = 100,
                .Padding = New Padding(0, 0, 0, 6)
            })

            Dim panel As New WinForms.Layout.Panels.Panel(sections)

            ' With AutoScroll switched on, a minimum scroll size of 935 by 200 makes a page
            ' narrower than 935 or shorter than 200 scroll, rather than squeezing the grid below
            ' that size.
            panel.AutoScrollMinSize = New Size(935, 200)
            panel.AutoScroll = True

            Return panel
        End Function

        ''' <summary>
        ''' Stacks every filter control in one column, with 20 of top padding on the section and 5
        ''' of right padding on the column. Most filters use the same three rows: a 23-high label, a
        ''' 29-high input and a 12-high spacer, 64 in all. The order of the Add calls is the order
        ''' the filters appear from top to bottom.
        ''' </summary>
        Private Function GetFilterPanel() As WinForms.Layout.Panels.Panel
            Dim sections As New List(Of WinForms.Layout.Views.ViewSection) From {
            New WinForms.Layout.Views.ViewSection With {
                .Padding = New Padding(0, 20, 0, 0)
            }
        }

            'Column 1
            sections(0).AddViewColumn(New WinForms.Layout.Views.ViewColumn With {
                .Padding = New Padding(0, 0, 5, 0)
            })

            ' This trio pattern repeats for 17 filters; with the single checkbox row and its
            ' spacer the fixed heights add up to 17 × 64 + 29 + 12 = 1129. To add a filter, copy a
            ' label row, input row and spacer together at the position it should appear.
            sections(0).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 23,
                .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
                    New WinForms.Layout.Views.ViewCell With {
                        .Control = _cfg.Fields.MovementTypeIDFilterComboBox_Label
                    }
                }
            })

            sections(0).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29,
                .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
                    New WinForms.Layout.Views.ViewCell With {
                        .Control = _cfg.Fields.MovementTypeIDFilterComboBox
                    }
                }
            })

            ' Spacer rows carry no cells; they only put 12 between one filter's input and the next
            ' filter's label.
            sections(0).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 12
            })

            sections(0).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 23,
                .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
                    New WinForms.Layout.Views.ViewCell With {
                        .Control = _cfg.Fields.ItemStockLocationTypeIDFilterComboBox_Label
                    }
                }
            })

            ' Combo boxes and text boxes both go in 29-high rows with a single cell that sets no
            ' width, so every input gets the same height whatever its kind.
            sections(0).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29,
                .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
                    New WinForms.Layout.Views.ViewCell With {
                        .Control = _cfg.Fields.ItemStockLocationTypeIDFilterComboBox
                    }
                }
            })

            sections(0).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 12
            })


            sections(0).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 23,
                .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
                    New WinForms.Layout.Views.ViewCell With {
                        .Control = _cfg.Fields.FromLocationIDFilterComboBox_Label
                    }
                }
            })

            sections(0).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29,
                .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
                    New WinForms.Layout.Views.ViewCell With {
                        .Control = _cfg.Fields.FromLocationIDFilterComboBox
                    }
                }
            })

            sections(0).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 12
            })

            sections(0).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 23,
                .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
                    New WinForms.Layout.Views.ViewCell With {
                        .Control = _cfg.Fields.FromStockLocationStockLocationIDFilterComboBox_Label
                    }
                }
            })

            sections(0).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29,
                .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
                    New WinForms.Layout.Views.ViewCell With {
                        .Control = _cfg.Fields.FromStockLocationStockLocationIDFilterComboBox
                    }
                }
            })

            sections(0).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 12
            })

            sections(0).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 23,
                .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
                    New WinForms.Layout.Views.ViewCell With {
                        .Control = _cfg.Fields.FromHandlingUnitStockLocationNameFilterTextBox_Label
                    }
                }
            })

            sections(0).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29,
                .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
                    New WinForms.Layout.Views.ViewCell With {
                        .Control = _cfg.Fields.FromHandlingUnitStockLocationNameFilterTextBox
                    }
                }
            })

            sections(0).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 12
            })

            sections(0).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 23,
                .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
                    New WinForms.Layout.Views.ViewCell With {
                        .Control = _cfg.Fields.ToLocationIDFilterComboBox_Label
                    }
                }
            })

            sections(0).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29,
                .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
                    New WinForms.Layout.Views.ViewCell With {
                        .Control = _cfg.Fields.ToLocationIDFilterComboBox
                    }
                }
            })

            sections(0).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 12
            })

            sections(0).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 23,
                .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
                    New WinForms.Layout.Views.ViewCell With {
                        .Control = _cfg.Fields.ToStockLocationStockLocationIDFilterComboBox_Label
                    }
                }
            })

            sections(0).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29,
                .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
                    New WinForms.Layout.Views.ViewCell With {
                        .Control = _cfg.Fields.ToStockLocationStockLocationIDFilterComboBox
                    }
                }
            })

            sections(0).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 12
            })

            sections(0).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 23,
                .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
                    New WinForms.Layout.Views.ViewCell With {
                        .Control = _cfg.Fields.ToHandlingUnitStockLocationNameFilterTextBox_Label
                    }
                }
            })

            sections(0).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29,
                .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
                    New WinForms.Layout.Views.ViewCell With {
                        .Control = _cfg.Fields.ToHandlingUnitStockLocationNameFilterTextBox
                    }
                }
            })

            sections(0).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 12
            })

            sections(0).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 23,
                .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
                    New WinForms.Layout.Views.ViewCell With {
                        .Control = _cfg.Fields.ItemStockLocationNameFilterTextBox_Label
                    }
                }
            })

            sections(0).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29,
                .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
                    New WinForms.Layout.Views.ViewCell With {
                        .Control = _cfg.Fields.ItemStockLocationNameFilterTextBox
                    }
                }
            })

            sections(0).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 12
            })

            sections(0).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 23,
                .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
                    New WinForms.Layout.Views.ViewCell With {
                        .Control = _cfg.Fields.PickListRefFilterTextBox_Label
                    }
                }
            })

            sections(0).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29,
                .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
                    New WinForms.Layout.Views.ViewCell With {
                        .Control = _cfg.Fields.PickListRefFilterTextBox
                    }
                }
            })

            sections(0).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 12
            })

            sections(0).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 23,
                .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
                    New WinForms.Layout.Views.ViewCell With {
                        .Control = _cfg.Fields.StocktakeRefFilterTextBox_Label
                    }
                }
            })

            sections(0).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29,
                .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
                    New WinForms.Layout.Views.ViewCell With {
                        .Control = _cfg.Fields.StocktakeRefFilterTextBox
                    }
                }
            })

            sections(0).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 12
            })

            sections(0).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 23,
                .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
                    New WinForms.Layout.Views.ViewCell With {
                        .Control = _cfg.Fields.DispatchOrderNoFilterTextBox_Label
                    }
                }
            })

            sections(0).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29,
                .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
                    New WinForms.Layout.Views.ViewCell With {
                        .Control = _cfg.Fields.DispatchOrderNoFilterTextBox
                    }
                }
            })

            sections(0).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 12
            })

            sections(0).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 23,
                .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
                    New WinForms.Layout.Views.ViewCell With {
                        .Control = _cfg.Fields.ConsignmentClientIDFilterComboBox_Label
                    }
                }
            })

            sections(0).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29,
                .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
                    New WinForms.Layout.Views.ViewCell With {
                        .Control = _cfg.Fields.ConsignmentClientIDFilterComboBox
                    }
                }
            })

            sections(0).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 12
            })

            sections(0).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 23,
                .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
                    New WinForms.Layout.Views.ViewCell With {
                        .Control = _cfg.Fields.StockCageOwnerClientIDFilterComboBox_Label
                    }
                }
            })

            sections(0).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29,
                .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
                    New WinForms.Layout.Views.ViewCell With {
                        .Control = _cfg.Fields.StockCageOwnerClientIDFilterComboBox
                    }
                }
            })

            sections(0).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 12
            })

            ' The checkbox filter breaks the pattern: its label and box share one 29-high row with
            ' no separate label row, the box cell fixed at 13 wide and the label cell setting no
            ' width.
            sections(0).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29,
                .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
                    New WinForms.Layout.Views.ViewCell With {
                        .Control = _cfg.Fields.IsInternalFilterCheckBox_Label
                    },
                    New WinForms.Layout.Views.ViewCell With {
                        .Control = _cfg.Fields.IsInternalFilterCheckBox,
                        .WidthSizeType = SizeType.Absolute,
                        .Width = 13
                    }
                }
            })

            sections(0).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 12
            })

            sections(0).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 23,
                .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
                    New WinForms.Layout.Views.ViewCell With {
                        .Control = _cfg.Fields.AddedByUIDFilterComboBox_Label
                    }
                }
            })

            sections(0).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29,
                .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
                    New WinForms.Layout.Views.ViewCell With {
                        .Control = _cfg.Fields.AddedByUIDFilterComboBox
                    }
                }
            })

            sections(0).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 12
            })

            ' The from-date and to-date pickers are laid out as two independent filters, each with
            ' its own label, input and spacer; the layout sets no link between them.
            sections(0).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 23,
                .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
                    New WinForms.Layout.Views.ViewCell With {
                        .Control = _cfg.Fields.AddedFromDateFilterDatePicker_Label
                    }
                }
            })

            sections(0).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29,
                .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
                    New WinForms.Layout.Views.ViewCell With {
                        .Control = _cfg.Fields.AddedFromDateFilterDatePicker
                    }
                }
            })

            sections(0).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 12
            })

            sections(0).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 23,
                .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
                    New WinForms.Layout.Views.ViewCell With {
                        .Control = _cfg.Fields.AddedToDateFilterDatePicker_Label
                    }
                }
            })

            sections(0).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 29,
                .ViewCells = New List(Of WinForms.Layout.Views.ViewCell) From {
                    New WinForms.Layout.Views.ViewCell With {
                        .Control = _cfg.Fields.AddedToDateFilterDatePicker
                    }
                }
            })

            sections(0).ViewColumns(0).AddViewRow(New WinForms.Layout.Views.ViewRow With {
                .HeightSizeType = SizeType.Absolute,
                .Height = 12
            })

            ' Closes the stack with a row that, unlike every row above it, sets neither a height
            ' nor any cells.
            sections(0).ViewColumns(0).AddRow()

            ' The 1134 passed with the sections is a literal, not computed from the rows above, so
            ' adding or removing a filter changes the 1129 row total but leaves this value as it
            ' is.
            Return New WinForms.Layout.Panels.Panel(sections, 1134)
        End Function

    End Class
End Namespace
