' Builds the stocktake item details screen as nested sections, columns, rows and cells, with every
' cell hosting a control taken from the configuration's Fields. CreateScreen returns the root
' layout: a fixed-height header band on top, and below it an expanded filter column, a collapsed
' filter column that starts at zero width, and a content column holding the tab dock. It calls
' GetFilterPanel and GetStocktakeItemPanel to build the nested panels, and it registers the item
' panel as a tab under the key "StocktakeItem". Initialise selects a tab by that same key, so the
' two strings must stay identical.
Imports GALROREN.Main.Screens.StocktakeItem.Abstract
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Panels

Namespace StocktakeItem.Details
    Public Class View
        ''' <summary>
        ''' Source of every control placed in the layout. It is assigned once in the constructor and
        ''' read by all the other methods through its Fields.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Stores the configuration without checking it. A null config only fails later, when a
        ''' method reads _cfg.Fields.
        ''' </summary>
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Selects the tab that CreateScreen registers with AddTabToTabDock. If the key is renamed
        ''' in one place, it must be renamed in the other.
        ''' </summary>
        Public Sub Initialise()
            _cfg.Fields.Tabs.SelectTab("StocktakeItem")
        End Sub

        ''' <summary>
        ''' Each call builds a new control tree, adds the "StocktakeItem" tab to the dock again and
        ''' builds new filter and item panels. The ViewColumns(n) and ViewRows(n) indexes used below
        ''' depend on the order of the earlier Add calls, so inserting a column or row shifts every
        ''' index after it.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel


            Dim Sections = New List(Of Views.ViewSection)()
            ' The header is fixed at 118 pixels. Its column padding of 10 top and 10 bottom plus
            ' rows of 32, 32 and 29 make 113 pixels, which leaves 5 pixels spare. Growing any
            ' header row beyond that needs this height raised too.
            Sections.Add(New Views.ViewSection() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 118})
            'Header panel
            Sections(0).AddViewColumn(New Views.ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
            ' First header row: the title is sized at 100 percent and the user info label sits
            ' beside it at a fixed 300 pixels.
            Sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 32})
            Sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New Views.ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100})
            Sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New Views.ViewCell() With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 300})
            ' Second header row holds only the subtitle, across the full percent width.
            Sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 32})
            Sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New Views.ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100})
            ' Third row, 29 pixels high, holds the action buttons.
            Sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
            ' The add button is 160 pixels wide. Its 10-pixel right padding separates it from the
            ' next button.
            Sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New Views.ViewCell() With {
                                                                     .Control = _cfg.Fields.AddStocktakeItemButton,
                                                                     .WidthSizeType = System.Windows.Forms.SizeType.Absolute,
                                                                     .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
            ' The complete button is 240 pixels wide with the same 10-pixel right gap.
            Sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New Views.ViewCell() With {
                                                                     .Control = _cfg.Fields.EditStocktakeStockLocation_StockLocationCompleteButton,
                                                                     .WidthSizeType = System.Windows.Forms.SizeType.Absolute,
                                                                     .Width = 240, .Padding = New Padding(0, 0, 10, 0)})
            ' A trailing cell with no control and no size set follows the two fixed-width buttons
            ' as filler.
            Sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New Views.ViewCell())

            ' The body section sets no height, unlike the fixed 118-pixel header.
            Sections.Add(New Views.ViewSection())
            'Left section of Filter panel
            Sections(1).AddViewColumn(New Views.ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 215, .Padding = New Padding(5, 0, 0, 10)})
            ' The expanded filter column is 215 pixels wide. Its 41-pixel top row pairs the filter
            ' label with a 30-pixel collapse button. The row's 2-pixel right padding lines up with
            ' the collapsed column's own 2-pixel right padding.
            Sections(1).ViewColumns(0).AddViewRow(New Views.ViewRow() With {.Padding = New Padding(0, 0, 2, 0), .HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 41,
                                                                   .ViewCells = New List(Of Views.ViewCell) From {
                                                                             New Views.ViewCell() With {.Control = _cfg.Fields.FilterPanelExpandedFilterLabel},
                                                                             New Views.ViewCell() With {.Control = _cfg.Fields.FilterPanelCollapseButton, .WidthSizeType = SizeType.Absolute, .Width = 30}
                                                                         }})
            ' The row tagged FILTER_PANEL hosts the panel from GetFilterPanel and gives no height,
            ' unlike its fixed-height neighbours.
            Sections(1).ViewColumns(0).AddViewRow(New Views.ViewRow() With {.Id = RalnoRo.WinForms.Constants.View.FILTER_PANEL,
                                                                   .ViewCells = New List(Of Views.ViewCell) From {
                                                                             New Views.ViewCell() With {.Control = GetFilterPanel()}
                                                                         }})
            ' This row is a fixed 22 pixels for the filter validation label.
            Sections(1).ViewColumns(0).AddViewRow(New Views.ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 22,
                                                                   .ViewCells = New List(Of Views.ViewCell) From {
                                                                             New Views.ViewCell() With {.Control = _cfg.Fields.Filter_ValidationLabel}
                                                                         }})
            ' The clear and filter buttons are separated by an empty 10-pixel cell. The two
            ' buttons have no width set.
            Sections(1).ViewColumns(0).AddViewRow(New Views.ViewRow() With {.Padding = New Padding(5, 0, 10, 0), .HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 39,
                                                                   .ViewCells = New List(Of Views.ViewCell) From {
                                                                             New Views.ViewCell() With {.Control = _cfg.Fields.FilterPanelClearButton},
                                                                             New Views.ViewCell() With {.WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 10},
                                                                             New Views.ViewCell() With {.Control = _cfg.Fields.FilterPanelFilterButton}
                                                                         }})

            'Right section of Filter panel
            Sections(1).AddViewColumn(New Views.ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.COLLAPSED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(5, 0, 2, 10), .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 0})
            ' The collapsed column is declared with width 0, so at first only the expanded column
            ' shows. Its 41-pixel top row matches the expanded column's top row, with a 30-pixel
            ' expand button followed by an empty filler cell.
            Sections(1).ViewColumns(1).AddViewRow(New Views.ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 41,
                                                                   .ViewCells = New List(Of Views.ViewCell) From {
                                                                             New Views.ViewCell() With {.Control = _cfg.Fields.FilterPanelExpandButton, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 30},
                                                                             New Views.ViewCell()
                                                                         }})
            ' A 100-pixel row holds the collapsed filter label in a 36-pixel-wide cell.
            Sections(1).ViewColumns(1).AddViewRow(New Views.ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 100,
                                                                   .ViewCells = New List(Of Views.ViewCell) From {
                                                                             New Views.ViewCell() With {.Control = _cfg.Fields.FilterPanelCollapsedFilterLabel, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 36}
                                                                         }})

            ' The content column is index 2 because it is the third AddViewColumn call on this
            ' section, and ViewColumns(2) below relies on that.
            Sections(1).AddViewColumn(New Views.ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
            ' Registers the item grid panel under the key Initialise later selects. The dock
            ' control is then placed as the content column's only cell.
            _cfg.Fields.Tabs.AddTabToTabDock("StocktakeItem", GetStocktakeItemPanel())
            Sections(1).ViewColumns(2).AddViewRow(New Views.ViewRow With {.ViewCells = New List(Of Views.ViewCell) From {New Views.ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}}})


            ' The root panel is tagged SCREEN_PANEL, just as the header, filter and content parts
            ' carry their own View constant Ids.
            Return New LayoutPanel(Sections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
        End Function
        ''' <summary>
        ''' Builds the tab content in two sections. The grid takes 100 percent of the height, and a
        ''' fixed 35-pixel strip below holds the cancel and save buttons.
        ''' </summary>
        Private Function GetStocktakeItemPanel() As Panel
            Dim Sections = New List(Of Views.ViewSection)()
            Sections.Add(New Views.ViewSection() With {.HeightSizeType = System.Windows.Forms.SizeType.Percent, .Height = 100})
            Sections(0).AddViewColumn(New Views.ViewColumn() With {.WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            Sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Percent, .Height = 100})
            ' The grid's 6-pixel bottom padding keeps it off the button strip.
            Sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New Views.ViewCell() With {.Control = _cfg.Fields.StocktakeItemGrid, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            Sections.Add(New Views.ViewSection() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 35})
            Sections(1).AddViewColumn(New Views.ViewColumn())
            ' The button row is 30 pixels high inside the 35-pixel section.
            Sections(1).ViewColumns(0).AddViewRow(New Views.ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 30})
            ' An empty leading cell comes before the two fixed 100-pixel buttons, so the buttons
            ' come last in the row, cancel before save.
            Sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New Views.ViewCell())

            Sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New Views.ViewCell() With {.Control = _cfg.Fields.StocktakeItemCancelButton, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
            Sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New Views.ViewCell() With {.Control = _cfg.Fields.StocktakeItemSaveButton, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
            ' Auto-scroll is switched on with a minimum scroll size of 935 by 240, so the grid and
            ' buttons keep at least that area when the tab is made smaller.
            Return New Panel(Sections) With {.AutoScrollMinSize = New Size(935, 240), .AutoScroll = True}
        End Function
        ''' <summary>
        ''' Builds the filter fields as one column of fixed-height rows. Each label row is 23 pixels
        ''' and each input row 29. Each checkbox row is 29 pixels with its label beside a 13-pixel
        ''' checkbox. Groups are separated by 12-pixel spacer rows.
        ''' </summary>
        Private Function GetFilterPanel() As Panel
            Dim Sections = New List(Of Views.ViewSection)()
            ' The 20-pixel top padding puts space between the first label and the filter header
            ' row above it.
            Sections.Add(New Views.ViewSection() With {.Padding = New Padding(0, 20, 0, 0)})

            ' The 5-pixel right padding keeps the inputs clear of the column edge.
            Sections(0).AddViewColumn(New Views.ViewColumn() With {.Padding = New Padding(0, 0, 5, 0)})
            Sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 23,
                                                                  .ViewCells = New List(Of Views.ViewCell) From {
                                                                          New Views.ViewCell() With {.Control = _cfg.Fields.StocktakeStockLocationIDFilterComboBox_Label}
                                                                      }})
            Sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29,
                                                                  .ViewCells = New List(Of Views.ViewCell) From {
                                                                          New Views.ViewCell() With {.Control = _cfg.Fields.StocktakeStockLocationIDFilterComboBox}
                                                                      }})

            'Height spacer
            Sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 12})

            ' The location name text box uses the same pattern as the combo box above: a 23-pixel
            ' label row, then a 29-pixel input row.
            Sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 23,
                                                                  .ViewCells = New List(Of Views.ViewCell) From {
                                                                          New Views.ViewCell() With {.Control = _cfg.Fields.ParentHandlingUnitStockLocationNameFilterTextBox_Label}
                                                                      }})
            Sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29,
                                                                  .ViewCells = New List(Of Views.ViewCell) From {
                                                                          New Views.ViewCell() With {.Control = _cfg.Fields.ParentHandlingUnitStockLocationNameFilterTextBox}
                                                                      }})

            'Height spacer
            Sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 12})

            ' In each checkbox row the label cell has no width set, and the checkbox is fixed at
            ' 13 pixels to its right.
            Sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29,
                .ViewCells = New List(Of Views.ViewCell) From {
                    New Views.ViewCell() With {.Control = _cfg.Fields.IsRecentFilterCheckBox_Label},
                    New Views.ViewCell() With {.Control = _cfg.Fields.IsRecentFilterCheckBox, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 13}
                }
            })

            'Height spacer
            Sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 12})

            Sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29,
                .ViewCells = New List(Of Views.ViewCell) From {
                    New Views.ViewCell() With {.Control = _cfg.Fields.IsCurrentUserFilterCheckBox_Label},
                    New Views.ViewCell() With {.Control = _cfg.Fields.IsCurrentUserFilterCheckBox, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 13}
                }
            })

            'Height spacer
            Sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 12})

            ' The pending and not-pending checkboxes use the same row shape as the two checkboxes
            ' above them.
            Sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29,
                .ViewCells = New List(Of Views.ViewCell) From {
                    New Views.ViewCell() With {.Control = _cfg.Fields.IsAllPendingFilterCheckBox_Label},
                    New Views.ViewCell() With {.Control = _cfg.Fields.IsAllPendingFilterCheckBox, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 13}
                }
            })

            'Height spacer
            Sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 12})

            Sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29,
                .ViewCells = New List(Of Views.ViewCell) From {
                    New Views.ViewCell() With {.Control = _cfg.Fields.IsAllNotPendingFilterCheckBox_Label},
                    New Views.ViewCell() With {.Control = _cfg.Fields.IsAllNotPendingFilterCheckBox, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 13}
                }
            })

            'Height spacer
            Sections(0).ViewColumns(0).AddViewRow(New Views.ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 12})

            ' The final row is added with no settings, unlike every other row here. The fixed rows
            ' above total 292 pixels: two label-and-input groups of 23, 29 and 12, plus four
            ' checkbox rows of 29 each with a 12-pixel spacer. Adding the 20-pixel top padding
            ' gives 312 pixels.
            Sections(0).ViewColumns(0).AddRow()
            'Overall panel
            Return New Panel(Sections, 297)
        End Function
    End Class
End Namespace
