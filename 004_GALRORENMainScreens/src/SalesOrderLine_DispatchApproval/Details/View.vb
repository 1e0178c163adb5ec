' Builds the dispatch-approval screen as a declarative layout tree: lists of ViewSection hold
' ViewColumn objects, columns hold ViewRow objects, and rows hold ViewCell objects whose Control
' is taken from the Configuration's Fields. CreateScreen assembles the whole screen from a
' fixed-height header band and a body split into expanded-filter, collapsed-filter and content
' columns. It calls GetFilterPanel for the filter column and
' GetSalesOrderLine_DispatchApprovalPanel for the tab placed in the content column. Initialise
' selects that tab using the same key string that CreateScreen registers it under. The class only
' arranges controls it is handed and attaches no event handlers.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views
Imports Telerik.WinControls.UI

Namespace SalesOrderLine_DispatchApproval.Details

  Public Class View
    ''' <summary>
    ''' Every builder method reads its controls and the tab dock through this configuration's
    ''' Fields, so the layout places whatever controls the configuration holds when the methods run.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    Public Sub New(ByVal config As Configuration)
      _cfg = config
    End Sub
    ''' <summary>
    ''' Selects the tab by the key that CreateScreen passes to AddTabToTabDock; the two strings must
    ''' stay identical or this selects a different tab from the one built here.
    ''' </summary>
    Public Sub Initialise()
      _cfg.Fields.Tabs.SelectTab($"SalesOrderLine_DispatchApproval")
    End Sub
    ''' <summary>
    ''' Sections, columns and rows are reached by position (sections(0), ViewColumns(2),
    ''' ViewRows(1)), so each index is simply the order of the Add calls; inserting an element
    ''' earlier shifts the index every later line relies on.
    ''' </summary>
    Public Function CreateScreen() As LayoutPanel
      Dim sections = New List(Of ViewSection)

      ' Fixed 118-pixel header band; its three rows below are 32 + 32 + 29 = 93 pixels, with the
      ' column's 10-pixel top and bottom padding also inside this height.
      sections.Add(New ViewSection With {
        .HeightSizeType = Windows.Forms.SizeType.Absolute,
        .Height = 118
      })
      ' The header column carries the HEADER_PANEL id and the application's colours, and pads its
      ' content 10 pixels on every side.
      sections(0).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 32})
      ' The title takes 100 percent of the width that remains after the fixed 300-pixel user-info
      ' cell added next to it.
      sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})
      sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 300})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 32})
      ' The subtitle is the only cell in the second row, so it spans the row.
      sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
      ' Both action buttons are fixed at 186 pixels with a 10-pixel right padding, which keeps a
      ' gap between them.
      sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.EditDispatchOrderButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 186, .Padding = New Windows.Forms.Padding(0, 0, 10, 0)})
      sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.EditSalesOrderLine_UndoDispatchApprovalButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 186, .Padding = New Windows.Forms.Padding(0, 0, 10, 0)})
      ' A trailing cell with no control and no size settings follows the two fixed-width buttons,
      ' so they are not the last cells in the row.
      sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell)

      ' The body section sets no height mode, so its height comes from ViewSection's defaults
      ' rather than from a fixed value here.
      sections.Add(New ViewSection)

      ' Expanded filter column, 215 pixels wide, identified by EXPANDED_FILTER_PANEL; its rows
      ' stack a title bar, the filter panel, a validation line and the buttons.
      sections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 215, .Padding = New Windows.Forms.Padding(5, 0, 0, 10)})
      ' Title bar of the expanded column: the label takes the space left over after the 30-pixel
      ' collapse button.
      sections(1).ViewColumns(0).AddViewRow(New ViewRow With
      {
        .Padding = New Windows.Forms.Padding(0, 0, 2, 0),
        .HeightSizeType = Windows.Forms.SizeType.Absolute,
        .Height = 41,
        .ViewCells = New List(Of ViewCell)(
        {
            New ViewCell With {.Control = _cfg.Fields.FilterPanelExpandedFilterLabel},
            New ViewCell With {.Control = _cfg.Fields.FilterPanelCollapseButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 30}
        })
      })

      ' The row holding the generated filter panel is the only row in this column without a fixed
      ' height; the rows around it add up to 41 + 22 + 39 = 102 pixels.
      sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.Id = RalnoRo.WinForms.Constants.View.FILTER_PANEL, .ViewCells = New List(Of ViewCell)({New ViewCell With {.Control = GetFilterPanel()}})})

      ' A 22-pixel row reserved for the filter validation label.
      sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 22, .ViewCells = New List(Of ViewCell)({New ViewCell With {.Control = _cfg.Fields.Filter_ValidationLabel}})})
      ' Clear and Filter buttons share the row, separated by a 10-pixel empty cell; the row pads 5
      ' pixels on the left and 10 on the right.
      sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.Padding = New Windows.Forms.Padding(5, 0, 10, 0), .HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 39, .ViewCells = New List(Of ViewCell)({New ViewCell With {.Control = _cfg.Fields.FilterPanelClearButton}, New ViewCell With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 10},
                                                                                                                                                                                                    New ViewCell With {.Control = _cfg.Fields.FilterPanelFilterButton}})})
      ' Collapsed filter column, identified by COLLAPSED_FILTER_PANEL, starts at zero width, so at
      ' first only the expanded column is visible in this section.
      sections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.COLLAPSED_FILTER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Windows.Forms.Padding(5, 0, 2, 10), .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 0})
      ' The 30-pixel expand button sits first, followed by an empty cell that takes the rest of
      ' the row.
      sections(1).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 41, .ViewCells = New List(Of ViewCell)({New ViewCell With {.Control = _cfg.Fields.FilterPanelExpandButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 30},
                                                                                                                                                                                                                                New ViewCell})})
      ' The collapsed label gets a 36-pixel-wide, 100-pixel-tall cell.
      sections(1).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 100, .ViewCells = New List(Of ViewCell)({New ViewCell With {.Control = _cfg.Fields.FilterPanelCollapsedFilterLabel, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 36}})})

      ' Content column with no width set; it is the third column added, which is why
      ' ViewColumns(2) below refers to it.
      sections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

      ' The tab is registered under the key Initialise later selects, before the TabDock itself is
      ' placed in the layout on the next line.
      _cfg.Fields.Tabs.AddTabToTabDock($"SalesOrderLine_DispatchApproval", GetSalesOrderLine_DispatchApprovalPanel())
      ' The whole tab dock becomes the single cell of the content column, so every tab shares this
      ' area.
      sections(1).ViewColumns(2).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell)({New ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}})})

      ' The screen root carries the SCREEN_PANEL id; the sections list is handed over as built, in
      ' add order.
      Return New LayoutPanel(sections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
    End Function

    ''' <summary>
    ''' Builds the tab body as three stacked sections: a 39-pixel toolbar, a grid that takes 100
    ''' percent of the remaining height, and a 35-pixel footer with Cancel and Save.
    ''' </summary>
    Private Function GetSalesOrderLine_DispatchApprovalPanel() As Panels.Panel
      Dim sections = New List(Of ViewSection)

      sections.Add(New ViewSection With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 39})

      ' The grid section is added second, before section 0's columns are configured, so it is
      ' sections(1) even though its contents are set up later.
      sections.Add(New ViewSection With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
      ' The toolbar's left column is a fixed 200 pixels wide and holds only the approve-all
      ' button.
      sections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 200, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
      ' The approve-all button is fixed at 192 pixels, with 6 pixels of bottom padding.
      sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SalesOrderLine_DispatchApproval_ApproveAllForDispatchButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 192, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

      ' The second toolbar column takes 100 percent of the leftover width and holds one empty
      ' cell, so the button stays pinned at the left.
      sections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})
      sections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
      sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})

      sections(1).AddViewColumn(New ViewColumn With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})
      sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
      ' The grid fills its row in both directions; the row itself is 100 percent of the section's
      ' height.
      sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SalesOrderLine_DispatchApprovalGrid, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

      ' Added last, so the footer is sections(2); the two fixed sections take 39 + 35 = 74 pixels,
      ' and the grid section gets the rest.
      sections.Add(New ViewSection With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 35})

      sections(2).AddViewColumn(New ViewColumn)
      sections(2).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 30})
      ' An empty leading cell with default sizing comes before the two 100-pixel buttons, so
      ' Cancel and Save follow it at the end of the row, in that order.
      sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell)
      sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SalesOrderLine_DispatchApprovalCancelButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 10, 0)})
      sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SalesOrderLine_DispatchApprovalSaveButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 10, 0)})

      ' With AutoScroll on and a 935 by 269 minimum scroll size, and assuming these behave like
      ' the WinForms properties of the same name, scrollbars appear once the panel is smaller than
      ' that; 269 minus the 74 fixed pixels leaves 195 for the grid section.
      Return New Panel(sections) With {.AutoScrollMinSize = New Drawing.Size(935, 269), .AutoScroll = True}
    End Function

    ''' <summary>
    ''' Builds the filter column as a single vertical stack: each filter is a 23-pixel label row, a
    ''' 29-pixel control row and a 12-pixel spacer, so each filter takes 64 pixels.
    ''' </summary>
    Private Function GetFilterPanel() As Panels.Panel

      Dim sections = New List(Of ViewSection)

      ' A 20-pixel top padding separates the first filter from the title bar above.
      sections.Add(New ViewSection() With {.Padding = New Windows.Forms.Padding(0, 20, 0, 0)})
      ' The 5-pixel right padding keeps the controls off the column's right edge.
      sections(0).AddViewColumn(New ViewColumn() With {.Padding = New Windows.Forms.Padding(0, 0, 5, 0)})

      sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell)({New ViewCell With {.Control = _cfg.Fields.ConsignmentClientIDFilterComboBox_Label}})})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell)({New ViewCell With {.Control = _cfg.Fields.ConsignmentClientIDFilterComboBox}})})
      ' A spacer row with no cells; each filter block ends with one of these.
      sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell)({New ViewCell With {.Control = _cfg.Fields.OwnerClientIDFilterComboBox_Label}})})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell)({New ViewCell With {.Control = _cfg.Fields.OwnerClientIDFilterComboBox}})})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell)({New ViewCell With {.Control = _cfg.Fields.AssetTypeIDFilterComboBox_Label}})})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell)({New ViewCell With {.Control = _cfg.Fields.AssetTypeIDFilterComboBox}})})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell)({New ViewCell With {.Control = _cfg.Fields.AssetModelIDFilterComboBox_Label}})})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell)({New ViewCell With {.Control = _cfg.Fields.AssetModelIDFilterComboBox}})})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell)({New ViewCell With {.Control = _cfg.Fields.WorkflowTypeIDFilterComboBox_Label}})})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell)({New ViewCell With {.Control = _cfg.Fields.WorkflowTypeIDFilterComboBox}})})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell)({New ViewCell With {.Control = _cfg.Fields.ServiceContractIDFilterComboBox_Label}})})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell)({New ViewCell With {.Control = _cfg.Fields.ServiceContractIDFilterComboBox}})})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell)({New ViewCell With {.Control = _cfg.Fields.ModelGroupIDFilterComboBox_Label}})})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell)({New ViewCell With {.Control = _cfg.Fields.ModelGroupIDFilterComboBox}})})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell)({New ViewCell With {.Control = _cfg.Fields.LocationIDFilterComboBox_Label}})})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell)({New ViewCell With {.Control = _cfg.Fields.LocationIDFilterComboBox}})})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell)({New ViewCell With {.Control = _cfg.Fields.HandlingUnitStockLocationNameFilterTextBox_Label}})})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell)({New ViewCell With {.Control = _cfg.Fields.HandlingUnitStockLocationNameFilterTextBox}})})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell)({New ViewCell With {.Control = _cfg.Fields.StockLocationNameFilterTextBox_Label}})})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell)({New ViewCell With {.Control = _cfg.Fields.StockLocationNameFilterTextBox}})})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell)({New ViewCell With {.Control = _cfg.Fields.SalesOrderIDFilterSelector_Label}})})
      ' The sales-order selector shares its row with a 28-pixel button; the selector's 3-pixel
      ' right padding keeps them apart, and the selector takes the remaining width.
      sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell)({New ViewCell With {.Control = _cfg.Fields.SalesOrderIDFilterSelector, .Padding = New Windows.Forms.Padding(0, 0, 3, 0)},
                                                                                                                                                                                                       New ViewCell With {.Control = _cfg.Fields.SalesOrderIDFilterSelector_Button, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 28, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)}})})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell)({New ViewCell With {.Control = _cfg.Fields.FilterAssetMatchTypeIDFilterComboBox_Label}})})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell)({New ViewCell With {.Control = _cfg.Fields.FilterAssetMatchTypeIDFilterComboBox}})})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell)({New ViewCell With {.Control = _cfg.Fields.FilterAssetStatusIDFilterComboBox_Label}})})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell)({New ViewCell With {.Control = _cfg.Fields.FilterAssetStatusIDFilterComboBox}})})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell)({New ViewCell With {.Control = _cfg.Fields.ReturnReasonIDFilterComboBox_Label}})})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell)({New ViewCell With {.Control = _cfg.Fields.ReturnReasonIDFilterComboBox}})})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell)({New ViewCell With {.Control = _cfg.Fields.ManufacturerIDFilterComboBox_Label}})})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell)({New ViewCell With {.Control = _cfg.Fields.ManufacturerIDFilterComboBox}})})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell)({New ViewCell With {.Control = _cfg.Fields.FailureCategoryIDFilterComboBox_Label}})})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell)({New ViewCell With {.Control = _cfg.Fields.FailureCategoryIDFilterComboBox}})})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell)({New ViewCell With {.Control = _cfg.Fields.RepatAssetDecisionIDFilterComboBox_Label}})})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell)({New ViewCell With {.Control = _cfg.Fields.RepatAssetDecisionIDFilterComboBox}})})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 23, .ViewCells = New List(Of ViewCell)({New ViewCell With {.Control = _cfg.Fields.AssetSerialNoFilterTextBox_Label}})})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell)({New ViewCell With {.Control = _cfg.Fields.AssetSerialNoFilterTextBox}})})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})
      ' Check-box filters put the label and the 13-pixel box on one 29-pixel row instead of
      ' stacking a label row above the control.
      sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell)({New ViewCell With {.Control = _cfg.Fields.IsInStorageFilterCheckBox_Label},
                                                                                                                                                                                    New ViewCell With {.Control = _cfg.Fields.IsInStorageFilterCheckBox, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 13}})})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29, .ViewCells = New List(Of ViewCell)({New ViewCell With {.Control = _cfg.Fields.IsNotInStorageFilterCheckBox_Label},
                                                                                                                                                                                    New ViewCell With {.Control = _cfg.Fields.IsNotInStorageFilterCheckBox, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 13}})})
      ' The 18 label-and-control blocks take 18 × 64 = 1152 pixels, and the two check-box rows
      ' with their spacers add 82, giving 1234 pixels of fixed rows plus the 20-pixel top padding.
      sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 12})


      ' One more row is added after the last spacer through AddRow, with no height or cells given
      ' here.
      sections(0).ViewColumns(0).AddRow

      ' The second argument is a fixed number passed alongside the sections; nothing in this
      ' method computes it from the row heights, so it stays the same when filters are added or
      ' removed.
      Return New Panel(sections, 1245)

    End Function

  End Class

End Namespace
