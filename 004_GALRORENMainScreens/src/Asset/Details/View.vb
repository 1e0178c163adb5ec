' Builds the asset details screen as a nested layout of sections, columns, rows and cells, filling
' the cells with controls taken from the shared configuration's Fields. CreateScreen produces a
' fixed-height header with title, user info and action buttons, then a content area that holds the
' tab dock. It registers five tab pages, each built by one private Get...Panel method. Every row
' and column is reached by its zero-based position in the order it was added, so the indexes in
' each method depend on the order of the Add calls above them. Initialise selects a tab that only
' CreateScreen adds, so it is meant to run after CreateScreen.
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views
Imports GALROREN.Common

Namespace Asset.Details

  ''' <summary>
  ''' Owns no controls itself; every control it places, except the separator it creates, comes from
  ''' _cfg.Fields, so this class decides only where each control sits and how it is sized.
  ''' </summary>
  Public Class View

    ''' <summary>
    ''' Shared source of the controls and of the tab dock; set once in the constructor and read by
    ''' every layout method below.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Only stores the configuration; nothing is laid out until CreateScreen runs.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)

      _cfg = config

    End Sub

    ''' <summary>
    ''' Depends on a tab registered under the key "Main" by CreateScreen, so the string here must
    ''' match the one used there.
    ''' </summary>
    Public Sub Initialise()

      ' Sets the default tab to Main
      _cfg.Fields.Tabs.SelectTab("Main")

    End Sub

    ''' <summary>
    ''' Returns the whole screen as two stacked sections: a 118-pixel header and a content section
    ''' with no height set. The tab pages are built inside this method too, because each Get...Panel
    ''' result is passed straight to AddTabToTabDock. Each call adds the five tabs again and places
    ''' the same control instances from _cfg.Fields into new cells.
    ''' </summary>
    Public Function CreateScreen() As LayoutPanel

      ' Section order matters: index 0 is the header and index 1 is the content area, and the
      ' lines below use those indexes.
      Dim sections As New List(Of ViewSection)

      ' The header height is fixed; its three rows take 32 + 32 + 29 = 93 pixels, and the column's
      ' 10-pixel top and bottom padding add 20 more, giving 113 of the 118.
      sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 118})
      ' The only column in the header carries the application colours, so the header band is
      ' painted apart from the tab content below it.
      sections(0).AddViewColumn(
             New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                                    .BackColor = MAINFORMSV.ApplicationColor,
                                    .ForeColor = MAINFORMSV.ForeColor,
                                    .Padding = New Padding(10, 10, 10, 10)})

      ' Row 0 pairs a title that takes the percent share of the width with a user info label held
      ' at a fixed 300 pixels, which keeps the user info at the same width whatever the window
      ' size.
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
      sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
      sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = SizeType.Absolute, .Width = 300})

      ' Row indexes follow the AddViewRow calls: this becomes ViewRows(1), and the next AddViewRow
      ' becomes ViewRows(2), so inserting a row here means renumbering every later index in this
      ' column.
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
      sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
      ' Row 2 is the action button strip; each button has a fixed width (160, 186, 160, 160 and
      ' 160, 826 in all) and a 10-pixel right padding that keeps the buttons apart.
      sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.EditSalesOrderLine_StockLayerStockLocationIDButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
      sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.UndoApproveDestructionButton, .WidthSizeType = SizeType.Absolute, .Width = 186, .Padding = New Padding(0, 0, 10, 0)})
      sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.UndoDestroyButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
      sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.EditSalesOrderLine_AssetSerialNoButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
      sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.EditAsset_TypeUpdateButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
      ' An empty cell with no size set closes the strip, after all the fixed-width buttons.
      sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell)

      ' Added second, so it is sections(1); no height is set on it, unlike the 118-pixel header.
      sections.Add(New ViewSection)
      sections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

      ' Tabs are registered in this order, and the string keys are the names used to select them,
      ' as Initialise does with "Main". Each argument calls its Get...Panel method at once, so all
      ' five pages are built here, not when the tab is first shown.
      _cfg.Fields.Tabs.AddTabToTabDock("Main", GetMainPanel)
      _cfg.Fields.Tabs.AddTabToTabDock("SalesOrderLine_ByAssetID", GetSalesOrderLine_ByAssetIDPanel)
      _cfg.Fields.Tabs.AddTabToTabDock("SalesOrderLine_AuditTrail", GetSalesOrderLine_AuditTrailPanel)
      _cfg.Fields.Tabs.AddTabToTabDock("Movement", GetMovementPanel)
      _cfg.Fields.Tabs.AddTabToTabDock("AssetStorage", GetAssetStoragePanel)

      ' The tab dock is placed only after the tabs are added, as the single cell of the content
      ' column, so the whole content area is given over to the tabs.
      sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {
                                                                 New ViewCell With {
                                                                   .Control = _cfg.Fields.Tabs.TabDock}}})

      ' The outer panel gets the screen id, while its header and content columns carry the header
      ' and content ids set above.
      Return New LayoutPanel(sections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

    End Function

    ''' <summary>
    ''' Builds the Main tab: one section with three columns (540 pixels, 460 pixels and a percent
    ''' filler), followed by a 35-pixel footer section with Cancel and Save. The left and middle
    ''' columns are label and field pairs, one per 29-pixel row, with the label fixed at 175 pixels
    ''' and the field taking the percent share.
    ''' </summary>
    Private Function GetMainPanel() As Panel

      Dim sections As New List(Of ViewSection)

      ' The main section takes the percent share of the height, leaving the footer added below at
      ' its fixed 35 pixels.
      sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100})
      ' At 540 pixels wide with 10-pixel side padding, the inner width is 520, so a 175-pixel
      ' label leaves about 345 pixels for its percent-sized field.
      sections(0).AddViewColumn(
             New ViewColumn() With {.WidthSizeType = SizeType.Absolute,
                                    .Width = 540,
                                    .Padding = New Padding(10, 10, 10, 10)})

      ' Every row in this column is 29 pixels tall; the 6-pixel bottom padding on each cell keeps
      ' a gap between rows. The column holds 15 rows, 15 × 29 = 435 pixels.
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
      sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AssetSerialNoTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 175, .Padding = New Padding(0, 0, 0, 6)})
      sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AssetSerialNoTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
      sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AssetTypeNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 175, .Padding = New Padding(0, 0, 0, 6)})
      sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AssetTypeNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
      sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AssetModelIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 175, .Padding = New Padding(0, 0, 0, 6)})
      sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AssetModelIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
      sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ModuleSerialNoTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 175, .Padding = New Padding(0, 0, 0, 6)})
      sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ModuleSerialNoTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
      sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ManufacturerIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 175, .Padding = New Padding(0, 0, 0, 6)})
      sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ManufacturerIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
      sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.BadgeClientIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 175, .Padding = New Padding(0, 0, 0, 6)})
      sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.BadgeClientIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
      sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.LabelClientIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 175, .Padding = New Padding(0, 0, 0, 6)})
      sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.LabelClientIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
      sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ManufacturerSerialNoTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 175, .Padding = New Padding(0, 0, 0, 6)})
      sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ManufacturerSerialNoTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
      sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ManufactureYearComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 175, .Padding = New Padding(0, 0, 0, 6)})
      sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ManufactureYearComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
      ' The separator is created here rather than taken from _cfg.Fields, so each call builds a
      ' new one; it splits the asset fields above from the location fields below.
      sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell With {.Control = New RalnoRo.WinForms.Controls.Separators.Separator, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      ' Row 10 has four cells: the label at 175, a fixed 80-pixel location field, a 3-pixel empty
      ' gap, and a second location field that takes the percent share.
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
      sections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.LocationNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 175, .Padding = New Padding(0, 0, 0, 6)})
      sections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.LocationNameTextBox, .WidthSizeType = SizeType.Absolute, .Width = 80, .Padding = New Padding(0, 0, 0, 6)})
      ' An empty fixed cell used only as a 3-pixel gap between the two location text boxes.
      sections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell With {.WidthSizeType = SizeType.Absolute, .Width = 3})
      sections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.StockLocationStockLocationNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
      sections(0).ViewColumns(0).ViewRows(11).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ConveyorStockLocationNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 175, .Padding = New Padding(0, 0, 0, 6)})
      sections(0).ViewColumns(0).ViewRows(11).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ConveyorStockLocationNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
      ' Rows 12 to 14 each add a 37-pixel edit button after the field; its 6-pixel left padding
      ' keeps it off the text box, and the field shrinks by that width because it is the
      ' percent-sized cell.
      sections(0).ViewColumns(0).ViewRows(12).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HandlingUnitStockLocationNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 175, .Padding = New Padding(0, 0, 0, 6)})
      sections(0).ViewColumns(0).ViewRows(12).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HandlingUnitStockLocationNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
      sections(0).ViewColumns(0).ViewRows(12).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Main_EditStockLocation_HandlingUnitButton, .WidthSizeType = SizeType.Absolute, .Width = 37, .Padding = New Padding(6, 0, 0, 6)})

      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
      sections(0).ViewColumns(0).ViewRows(13).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.StockLayerStockLocationFullNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 175, .Padding = New Padding(0, 0, 0, 6)})
      sections(0).ViewColumns(0).ViewRows(13).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.StockLayerStockLocationFullNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
      sections(0).ViewColumns(0).ViewRows(13).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Main_EditStockLocation_StockCageButton, .WidthSizeType = SizeType.Absolute, .Width = 37, .Padding = New Padding(6, 0, 0, 6)})

      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
      sections(0).ViewColumns(0).ViewRows(14).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.DispatchLayerStockLocationFullNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 175, .Padding = New Padding(0, 0, 0, 6)})
      sections(0).ViewColumns(0).ViewRows(14).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.DispatchLayerStockLocationFullNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
      sections(0).ViewColumns(0).ViewRows(14).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Main_EditStockLocation_DispatchPalletButton, .WidthSizeType = SizeType.Absolute, .Width = 37, .Padding = New Padding(6, 0, 0, 6)})

      ' Second column, added after every row of the first, so it is ViewColumns(1); its rows are
      ' numbered from 0 again.
      sections(0).AddViewColumn(
             New ViewColumn() With {.WidthSizeType = SizeType.Absolute,
                                    .Width = 460,
                                    .Padding = New Padding(10, 10, 10, 10)})

      sections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
      ' A single label across the whole row with no paired field, unlike the label and field rows
      ' below it.
      sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CurrentConsignment_Label, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      sections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
      sections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.WorkflowTypeNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 175, .Padding = New Padding(0, 0, 0, 6)})
      sections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.WorkflowTypeNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      sections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
      sections(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ConsignmentClientNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 175, .Padding = New Padding(0, 0, 0, 6)})
      sections(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ConsignmentClientNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      sections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
      sections(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SalesOrderNoTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 175, .Padding = New Padding(0, 0, 0, 6)})
      sections(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SalesOrderNoTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      sections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
      sections(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CompositeDeliveryDateTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 175, .Padding = New Padding(0, 0, 0, 6)})
      sections(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CompositeDeliveryDateTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      sections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
      sections(0).ViewColumns(1).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ServiceContractNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 175, .Padding = New Padding(0, 0, 0, 6)})
      sections(0).ViewColumns(1).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ServiceContractNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
      ' An edit button beside the service contract field, 35 pixels wide here against 37 for the
      ' location buttons in the left column.
      sections(0).ViewColumns(1).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Main_EditServiceContractButton, .WidthSizeType = SizeType.Absolute, .Width = 35, .Padding = New Padding(6, 0, 0, 6)})

      sections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
      sections(0).ViewColumns(1).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ModelGroupNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 175, .Padding = New Padding(0, 0, 0, 6)})
      sections(0).ViewColumns(1).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ModelGroupNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      sections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
      sections(0).ViewColumns(1).ViewRows(7).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SuggestedOwnerClientNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 175, .Padding = New Padding(0, 0, 0, 6)})
      sections(0).ViewColumns(1).ViewRows(7).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SuggestedOwnerClientNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      sections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
      sections(0).ViewColumns(1).ViewRows(8).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.OwnerClientNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 175, .Padding = New Padding(0, 0, 0, 6)})
      sections(0).ViewColumns(1).ViewRows(8).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.OwnerClientNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      sections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
      sections(0).ViewColumns(1).ViewRows(9).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AssetMatchTypeNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 175, .Padding = New Padding(0, 0, 0, 6)})
      sections(0).ViewColumns(1).ViewRows(9).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AssetMatchTypeNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      sections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
      sections(0).ViewColumns(1).ViewRows(10).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AssetStatusNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 175, .Padding = New Padding(0, 0, 0, 6)})
      sections(0).ViewColumns(1).ViewRows(10).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AssetStatusNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      sections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
      sections(0).ViewColumns(1).ViewRows(11).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CriticalFailureCategoryNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 175, .Padding = New Padding(0, 0, 0, 6)})
      sections(0).ViewColumns(1).ViewRows(11).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CriticalFailureCategoryNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      ' Third column with a percent width; with the first two fixed at 540 + 460 = 1000 pixels, it
      ' takes whatever width is left.
      sections(0).AddViewColumn(
             New ViewColumn() With {.WidthSizeType = SizeType.Percent,
                                    .Width = 100,
                                    .Padding = New Padding(10, 10, 10, 10)})

      ' This is just to force a section at the end to take up the remaining space
      sections(0).ViewColumns(2).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
      sections(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New ViewCell With {.WidthSizeType = SizeType.Percent, .Width = 100})

      ' Footer section, added after the main section so it is sections(1); its fixed 35 pixels
      ' hold one 30-pixel row.
      sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 35})
      sections(1).AddViewColumn(New ViewColumn)
      sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 30})
      ' The empty cell is added first, so Cancel and Save follow it at the end of the row.
      sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell)
      sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
      sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})

      ' AutoScrollMinSize with AutoScroll on lets the panel scroll instead of squeezing the layout
      ' when the tab is smaller than 1150 by 447 pixels; 1150 is above the 1000 pixels of fixed
      ' column width.
      Dim ret As New Panel(sections)
      ret.AutoScrollMinSize = New Size(1150, 447)
      ret.AutoScroll = True
      Return ret

    End Function

    ''' <summary>
    ''' Builds a tab page that is only a grid: one section, one column and one row, each sized to
    ''' the full percent share.
    ''' </summary>
    Private Function GetSalesOrderLine_ByAssetIDPanel() As Panel

      Dim sections As New List(Of ViewSection)

      sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100})
      sections(0).AddViewColumn(
             New ViewColumn() With {.WidthSizeType = SizeType.Percent,
                                    .Width = 100,
                                    .Padding = New Padding(10, 10, 10, 10)})

      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
      ' The grid is the only control on this page, so it gets all the space inside the 10-pixel
      ' column padding.
      sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SalesOrderLine_ByAssetIDGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      Dim ret As New Panel(sections)
      ' The minimum height here is only 200 pixels, against 447 on the other grid pages that also
      ' have a filter bar.
      ret.AutoScrollMinSize = New Size(1150, 200)
      ret.AutoScroll = True
      Return ret

    End Function

    ''' <summary>
    ''' Builds the audit trail tab: a 39-pixel bar holding a filter and an edit button, over a grid
    ''' that takes the rest of the height.
    ''' </summary>
    Private Function GetSalesOrderLine_AuditTrailPanel() As Panel

      Dim sections As New List(Of ViewSection)

      ' Both sections are added before any column, so sections(0) is the bar and sections(1) is
      ' the grid area.
      sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 39})
      sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100})
      sections(0).AddViewColumn(
             New ViewColumn() With {.WidthSizeType = SizeType.Percent,
                                    .Width = 100,
                                    .Padding = New Padding(10, 10, 10, 10)})

      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
      ' An empty percent-width cell in the first column takes up the width left by the two fixed
      ' columns, which keeps the filter and the button at the right-hand end of the bar.
      sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.WidthSizeType = SizeType.Percent, .Width = 100})

      ' The filter column is 350 pixels with 10-pixel side padding, an inner width of 330; the
      ' 150-pixel label leaves about 180 for the combo box.
      sections(0).AddViewColumn(
             New ViewColumn() With {.WidthSizeType = SizeType.Absolute,
                                    .Width = 350,
                                    .Padding = New Padding(10, 10, 10, 10)})
      sections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
      sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SalesOrderLine_AuditTrail_SalesOrderLineIDFilterComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
      sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SalesOrderLine_AuditTrail_SalesOrderLineIDFilterComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      ' Third column, 240 pixels wide, holding only the 205-pixel edit button; with 10-pixel side
      ' padding the inner width is 220.
      sections(0).AddViewColumn(
             New ViewColumn() With {.WidthSizeType = SizeType.Absolute,
                                    .Width = 240,
                                    .Padding = New Padding(10, 10, 10, 10)})

      sections(0).ViewColumns(2).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
      sections(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SalesOrderLine_AuditTrail_EditSalesOrderButton, .WidthSizeType = SizeType.Absolute, .Width = 205, .Padding = New Padding(0, 0, 0, 6)})

      ' The grid section has a single column and a single row, both at the full percent share, so
      ' the grid fills everything below the bar.
      sections(1).AddViewColumn(
             New ViewColumn() With {.WidthSizeType = SizeType.Percent,
                                    .Width = 100,
                                    .Padding = New Padding(10, 10, 10, 10)})

      sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
      sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SalesOrderLine_AuditTrailGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      Dim ret As New Panel(sections)
      ret.AutoScrollMinSize = New Size(1150, 447)
      ret.AutoScroll = True
      Return ret

    End Function

    ''' <summary>
    ''' Builds the movement tab: the same layout as the audit trail page, with a filter bar over a
    ''' grid, but without the edit button column.
    ''' </summary>
    Private Function GetMovementPanel() As Panel

      Dim sections As New List(Of ViewSection)

      ' sections(0) is the fixed 39-pixel filter bar and sections(1) takes the rest of the height
      ' for the grid.
      sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 39})
      sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100})
      sections(0).AddViewColumn(
             New ViewColumn() With {.WidthSizeType = SizeType.Percent,
                                    .Width = 100,
                                    .Padding = New Padding(10, 10, 10, 10)})

      ' Here the spacer row takes the percent share of the height, where the audit trail page uses
      ' a fixed 29-pixel row; it only pushes the filter column to the right.
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
      sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.WidthSizeType = SizeType.Percent, .Width = 100})

      ' Same 350-pixel filter column as the audit trail page: a 150-pixel label with the combo box
      ' in the remaining width.
      sections(0).AddViewColumn(
             New ViewColumn() With {.WidthSizeType = SizeType.Absolute,
                                    .Width = 350,
                                    .Padding = New Padding(10, 10, 10, 10)})
      sections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
      sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Movement_SalesOrderLineIDFilterComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
      sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Movement_SalesOrderLineIDFilterComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      sections(1).AddViewColumn(
             New ViewColumn() With {.WidthSizeType = SizeType.Percent,
                                    .Width = 100,
                                    .Padding = New Padding(10, 10, 10, 10)})

      sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
      ' The grid fills the lower section; its filter combo box sits in the bar above it.
      sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MovementGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      Dim ret As New Panel(sections)
      ret.AutoScrollMinSize = New Size(1150, 447)
      ret.AutoScroll = True
      Return ret

    End Function

    ''' <summary>
    ''' Builds the asset storage tab from three sections: a 68-pixel bar with add and end buttons on
    ''' the left and a filter on the right, a grid in the percent section, and a 35-pixel footer
    ''' with Cancel and Save.
    ''' </summary>
    Private Function GetAssetStoragePanel() As Panel

      Dim sections As New List(Of ViewSection)

      ' The bar is taller than the 39-pixel bars on the other tabs because its left column stacks
      ' two 29-pixel button rows, 58 pixels.
      sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 68})
      sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100})
      ' A 200-pixel column for the two 160-pixel buttons, one per row.
      sections(0).AddViewColumn(
             New ViewColumn() With {.WidthSizeType = SizeType.Absolute,
                                    .Width = 200,
                                    .Padding = New Padding(10, 10, 10, 10)})

      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
      sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AssetStorage_AssetStorage_AddButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 0, 6)})

      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
      sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AssetStorage_AssetStorage_EndButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 0, 6)})

      ' A percent-width middle column holds one empty cell that takes the width left by the 200-
      ' and 350-pixel columns, separating the buttons from the filter.
      sections(0).AddViewColumn(
             New ViewColumn() With {.WidthSizeType = SizeType.Percent,
                                    .Width = 100,
                                    .Padding = New Padding(10, 10, 10, 10)})

      sections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
      sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {.WidthSizeType = SizeType.Percent, .Width = 100})

      ' Third column, so ViewColumns(2); the same 350-pixel filter layout as the other grid pages.
      sections(0).AddViewColumn(
             New ViewColumn() With {.WidthSizeType = SizeType.Absolute,
                                    .Width = 350,
                                    .Padding = New Padding(10, 10, 10, 10)})
      sections(0).ViewColumns(2).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
      sections(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AssetStorage_SalesOrderLineIDFilterComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
      sections(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AssetStorage_SalesOrderLineIDFilterComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      ' The grid section has one column at the full percent share.
      sections(1).AddViewColumn(
             New ViewColumn() With {.WidthSizeType = SizeType.Percent,
                                    .Width = 100,
                                    .Padding = New Padding(10, 10, 10, 10)})

      sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
      sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AssetStorageGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      ' Footer added third, so it is sections(2); it repeats the Main tab's footer layout with
      ' this tab's own Cancel and Save buttons.
      sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 35})
      sections(2).AddViewColumn(New ViewColumn)
      sections(2).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 30})
      ' The empty cell comes first, so the two 100-pixel buttons follow it at the end of the row.
      sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell)
      sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AssetStorageCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
      sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AssetStorageSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})

      Dim ret As New Panel(sections)
      ' The minimum height is 298 pixels here, against 447 on the Main, audit trail and movement
      ' pages, while the width minimum stays at 1150.
      ret.AutoScrollMinSize = New Size(1150, 298)
      ret.AutoScroll = True
      Return ret

    End Function

  End Class

End Namespace
