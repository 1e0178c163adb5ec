' Builds the layout of the stocktake stock location list screen by nesting sections, columns, rows
' and cells from the layout library and placing controls read from _cfg.Fields. CreateScreen
' produces the whole screen: a fixed-height header, then a body section with three side-by-side
' columns for the expanded filter, the collapsed filter and the tabbed content. GetFilterPanel and
' GetGridPanel build the two sub-panels that CreateScreen drops into cells. Initialise selects the
' tab that CreateScreen registers under the name "Grid", so it relies on CreateScreen having run
' first and on both using the same tab name.
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views

Namespace Stocktake_StocktakeStockLocation.List
Public Class View
    ''' <summary>
    ''' Holds the configuration whose Fields supply every control placed on the screen, including
    ''' the Tabs object shared by CreateScreen and Initialise.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Sub New(config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Selects the tab by the same "Grid" name CreateScreen passes to AddTabToTabDock; renaming one
    ''' without the other breaks the selection.
    ''' </summary>
    Public Sub Initialise()
        _cfg.Fields.Tabs.SelectTab("Grid")
    End Sub

    ''' <summary>
    ''' Returns the root LayoutPanel with the SCREEN_PANEL Id. Cells are reached by position
    ''' (sections(0), ViewColumns(0), ViewRows(2) and so on), so each index only exists once the
    ''' matching Add call above it has run. Inserting or reordering an Add shifts every later index.
    ''' </summary>
    Public Function CreateScreen() As LayoutPanel
        Dim sections As New List(Of ViewSection)

        ' The header height matches its contents: three rows of 32, 32 and 29 make 93, plus 10 top
        ' and 10 bottom padding from the column gives 113, leaving 5 px spare inside the 118.
        sections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 118})

        ' The header column carries the HEADER_PANEL Id and takes its colours from MAINFORMSV, the
        ' same pair used by both filter columns.
        sections(0).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
        ' The first header row pairs a percent-width title with a fixed 300 px user info cell, so
        ' the title takes whatever width the user info cell leaves.
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})

        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})

        ' The second header row holds only the subtitle, stretched across the full width.
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

        ' The third header row is 29 px, the same height as the filter inputs and the grid button
        ' row height plus padding, and holds the action buttons.
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})

        ' Each action button is 160 px with 10 px right padding, giving the gap between them.
        sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SelectAllButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
        sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.RefreshStockLocation_StockCageMixedAssetButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
        ' This cell has no control and acts as a filler after the two fixed-width buttons.
        sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell)

        ' The body section sets no height, unlike the header's absolute 118, and holds the three
        ' body columns in order: expanded filter, collapsed filter, content.
        sections.Add(New ViewSection)

        ' The expanded filter column is fixed at 215 px and carries the EXPANDED_FILTER_PANEL Id.
        ' That Id is the handle other code can use to find this column.
        sections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .WidthSizeType = SizeType.Absolute, .Width = 215, .Padding = New Padding(5, 0, 0, 10)})

        ' The filter title row puts the label beside a 30 px collapse button; the 2 px right
        ' padding keeps the button off the column edge.
        sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.Padding = New Padding(0, 0, 2, 0), .HeightSizeType = SizeType.Absolute, .Height = 41, .ViewCells = New List(Of ViewCell) From {
                                                       New ViewCell With {.Control = _cfg.Fields.FilterPanelExpandedFilterLabel},
                                                       New ViewCell With {.Control = _cfg.Fields.FilterPanelCollapseButton, .WidthSizeType = SizeType.Absolute, .Width = 30}
                                                       }})
        ' This row carries the FILTER_PANEL Id and sets no height, so it is the one row here not
        ' given an absolute size. It holds the scrollable-height filter panel built by
        ' GetFilterPanel.
        sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.Id = RalnoRo.WinForms.Constants.View.FILTER_PANEL, .ViewCells = New List(Of ViewCell) From {
                                                                        New ViewCell With {.Control = GetFilterPanel()}
             }})
        ' A 22 px row reserved for filter validation messages, placed between the filter inputs
        ' and the buttons so messages appear next to the action that triggers them.
        sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 22, .ViewCells = New List(Of ViewCell) From {
                                                       New ViewCell With {.Control = _cfg.Fields.Filter_ValidationLabel}
                                                       }})
        ' Clear and Filter sit on either side of a 10 px spacer cell with no control; the 5 px
        ' left and 10 px right padding insets the pair from the column edges.
        sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.Padding = New Padding(5, 0, 10, 0), .HeightSizeType = SizeType.Absolute, .Height = 39, .ViewCells = New List(Of ViewCell) From {
                                                                   New ViewCell With {.Control = _cfg.Fields.FilterPanelClearButton},
                                                                      New ViewCell With {.Width = 10, .WidthSizeType = SizeType.Absolute},
                                                                   New ViewCell With {.Control = _cfg.Fields.FilterPanelFilterButton}
             }})

        'Collapsed filter
        sections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.COLLAPSED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(5, 0, 2, 10), .WidthSizeType = SizeType.Absolute, .Width = 0})
        ' The collapsed column starts at width 0, so on first display only the expanded filter
        ' shows. Its first row mirrors the expanded title row, with a 30 px expand button in place
        ' of the collapse button and an empty filler cell beside it.
        sections(1).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 41, .ViewCells = New List(Of ViewCell) From {
                                                     New ViewCell With {.Control = _cfg.Fields.FilterPanelExpandButton, .WidthSizeType = SizeType.Absolute, .Width = 30},
                                                        New ViewCell
                                                        }})
        ' The collapsed label gets a narrow 36 px by 100 px cell, a tall narrow slot unlike the
        ' full-width expanded label.
        sections(1).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 100, .ViewCells = New List(Of ViewCell) From {
                                                        New ViewCell With {.Control = _cfg.Fields.FilterPanelCollapsedFilterLabel, .WidthSizeType = SizeType.Absolute, .Width = 36}
             }})

        'Tabs
        sections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

        ' The grid tab is registered before the TabDock is placed in the layout. This is the tab
        ' Initialise later selects by the name "Grid".
        _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel())

        ' The content column has no width set and holds the TabDock as its only cell, taking the
        ' space left after the two filter columns.
        sections(1).ViewColumns(2).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {
             New ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}
             }})

        Return New LayoutPanel(sections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
    End Function

    ''' <summary>
    ''' Builds the grid tab's contents as two sections: a percent-height section for the grid and a
    ''' fixed 35 px button bar below it.
    ''' </summary>
    Private Function GetGridPanel() As Panel
        Dim sections As New List(Of ViewSection)

        sections.Add(New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100})

        sections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
        ' The grid fills its single cell; the 6 px bottom padding separates it from the button
        ' bar.
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Grid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        ' The button bar section is 35 px high while its row is 30 px, leaving 5 px unused below
        ' the buttons.
        sections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 35})

        sections(1).AddViewColumn(New ViewColumn)

        sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 30})

        ' An empty leading cell with no control sits before the two fixed 100 px buttons, which
        ' places Cancel and Save at the right-hand end of the row.
        sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell)

        sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.GridCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
        sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.GridSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})

        ' With AutoScroll on, AutoScrollMinSize makes scroll bars appear once the panel is smaller
        ' than 935 by 240 px, instead of squeezing the grid and buttons below that size.
        Dim gridPanel As New Panel(sections)
        gridPanel.AutoScrollMinSize = New Size(935, 240)
        gridPanel.AutoScroll = True

        Return gridPanel
    End Function

    ''' <summary>
    ''' Builds the filter inputs as one column of rows. Text and combo filters take a 23 px label
    ''' row followed by a 29 px input row, and each check box filter takes one 29 px row with its
    ''' label and a 13 px box. Each group is followed by a 12 px spacer row.
    ''' </summary>
    Private Function GetFilterPanel() As RalnoRo.WinForms.Layout.Panels.Panel
        Dim sections As New List(Of ViewSection)

        ' The 20 px top padding on the section pushes the first label down from the filter title
        ' row above.
        sections.Add(New ViewSection With {.Padding = New Padding(0, 20, 0, 0)})

        ' The 5 px right padding keeps the inputs clear of the column's right edge.
        sections(0).AddViewColumn(New ViewColumn With {.Padding = New Padding(0, 0, 5, 0)})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {
            New ViewCell With {.Control = _cfg.Fields.LocationIDFilterComboBox_Label}
             }})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {
           New ViewCell With {.Control = _cfg.Fields.LocationIDFilterComboBox}
            }})

        ' Spacer rows like this one carry no cells; they only separate one filter group from the
        ' next.
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {
           New ViewCell With {.Control = _cfg.Fields.StockLocationStockLocationIDFilterComboBox_Label}
         }})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {
           New ViewCell With {.Control = _cfg.Fields.StockLocationStockLocationIDFilterComboBox}
          }})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {
           New ViewCell With {.Control = _cfg.Fields.StocktakeIDFilterComboBox_Label}
         }})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {
           New ViewCell With {.Control = _cfg.Fields.StocktakeIDFilterComboBox}
          }})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {
       New ViewCell With {.Control = _cfg.Fields.HandlingUnitStockLocationNameFilterTextBox_Label}
       }})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {
New ViewCell With {.Control = _cfg.Fields.HandlingUnitStockLocationNameFilterTextBox}
            }})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {
       New ViewCell With {.Control = _cfg.Fields.StockLocationNameFilterTextBox_Label}
       }})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {
New ViewCell With {.Control = _cfg.Fields.StockLocationNameFilterTextBox}
            }})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {
       New ViewCell With {.Control = _cfg.Fields.FilterConsignmentClientIDFilterComboBox_Label}
       }})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {
New ViewCell With {.Control = _cfg.Fields.FilterConsignmentClientIDFilterComboBox}
            }})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {
       New ViewCell With {.Control = _cfg.Fields.FilterSalesOrderIDFilterSelector_Label}
       }})

        ' The sales order filter is the only text-style input sharing its row, with a 28 px
        ' button. The 3 px right padding on the selector separates the two, and the 6 px bottom
        ' padding on the button lines its height up with the selector.
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {
          New ViewCell With {.Control = _cfg.Fields.FilterSalesOrderIDFilterSelector, .Padding = New Padding(0, 0, 3, 0)},
           New ViewCell With {.Control = _cfg.Fields.FilterSalesOrderIDFilterSelector_Button, .WidthSizeType = SizeType.Absolute, .Width = 28, .Padding = New Padding(0, 0, 0, 6)}
            }})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {
       New ViewCell With {.Control = _cfg.Fields.FilterDispatchOrderIDFilterComboBox_Label}
       }})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {
New ViewCell With {.Control = _cfg.Fields.FilterDispatchOrderIDFilterComboBox}
            }})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {
       New ViewCell With {.Control = _cfg.Fields.FilterServiceContractIDFilterComboBox_Label}
       }})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {
New ViewCell With {.Control = _cfg.Fields.FilterServiceContractIDFilterComboBox}
            }})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell) From {
       New ViewCell With {.Control = _cfg.Fields.FilterAssetSerialNoFilterTextBox_Label}
       }})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {
New ViewCell With {.Control = _cfg.Fields.FilterAssetSerialNoFilterTextBox}
            }})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
        ' From here on, each check box row puts the label in a cell with no width set and the box
        ' in a fixed 13 px cell. Because of that, the label takes the remaining width and the box
        ' sits at the right end.
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {
       New ViewCell With {.Control = _cfg.Fields.HasMixedAssetFilterCheckBox_Label},
      New ViewCell With {.Control = _cfg.Fields.HasMixedAssetFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}
            }})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {
New ViewCell With {.Control = _cfg.Fields.HasMixedOwnerClientFilterCheckBox_Label},
New ViewCell With {.Control = _cfg.Fields.HasMixedOwnerClientFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}
            }})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {
New ViewCell With {.Control = _cfg.Fields.HasMixedConsignmentClientFilterCheckBox_Label},
New ViewCell With {.Control = _cfg.Fields.HasMixedConsignmentClientFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}
            }})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {
New ViewCell With {.Control = _cfg.Fields.HasMixedServiceContractFilterCheckBox_Label},
New ViewCell With {.Control = _cfg.Fields.HasMixedServiceContractFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}
            }})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {
       New ViewCell With {.Control = _cfg.Fields.HasMixedAssetTypeFilterCheckBox_Label},
       New ViewCell With {.Control = _cfg.Fields.HasMixedAssetTypeFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}
            }})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {
       New ViewCell With {.Control = _cfg.Fields.HasMixedAssetModelFilterCheckBox_Label},
       New ViewCell With {.Control = _cfg.Fields.HasMixedAssetModelFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}
            }})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {
       New ViewCell With {.Control = _cfg.Fields.HasMixedAssetStatusFilterCheckBox_Label},
     New ViewCell With {.Control = _cfg.Fields.HasMixedAssetStatusFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}
            }})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {
      New ViewCell With {.Control = _cfg.Fields.HasMixedFailureCategoryFilterCheckBox_Label},
      New ViewCell With {.Control = _cfg.Fields.HasMixedFailureCategoryFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}
            }})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {
      New ViewCell With {.Control = _cfg.Fields.HasMixedForeignAssetFilterCheckBox_Label},
      New ViewCell With {.Control = _cfg.Fields.HasMixedForeignAssetFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}
            }})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {
      New ViewCell With {.Control = _cfg.Fields.HasMixedRepatriationFilterCheckBox_Label},
      New ViewCell With {.Control = _cfg.Fields.HasMixedRepatriationFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}
            }})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell) From {
      New ViewCell With {.Control = _cfg.Fields.IsNotInternalFilterCheckBox_Label},
       New ViewCell With {.Control = _cfg.Fields.IsNotInternalFilterCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 13}
            }})

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 12})

        ' A final row added by AddRow follows the fixed rows. The fixed rows come to 1091 px: ten
        ' labelled inputs at 52, eleven check box rows at 29 and twenty-one spacers at 12. With
        ' the 20 px top padding that makes 1111 px.
        sections(0).ViewColumns(0).AddRow()

        ' Returns the filter panel, built from the sections and the value 1102.
        Return New Panel(sections, 1102)
    End Function
End Class
End Namespace
