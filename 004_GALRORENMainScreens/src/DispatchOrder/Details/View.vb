' Builds the dispatch-order details screen as a tree of layout descriptions: sections hold
' columns, columns hold rows, and rows hold cells that each wrap one control. CreateScreen
' assembles the top-level layout. It has a fixed-height header with labels and a strip of action
' buttons, and a content section that holds the tab dock. Before it places the dock, CreateScreen
' calls the six private panel builders and registers each result as a tab under a string key.
' Initialise later selects the "Main" tab by that same key, so it relies on CreateScreen having
' run first. Apart from one separator, every control placed here comes from the Configuration's
' Fields; this class only arranges and sizes them.
Namespace DispatchOrder.Details
    ''' <summary>
    ''' Keeps no state besides the configuration. Each builder creates new section, column, row and
    ''' cell objects on every call, and none of them is kept by the view after it returns.
    ''' </summary>
    Public Class View

        ''' <summary>
        ''' Source of every control the layouts place, reached through its Fields member, including
        ''' the tab container that CreateScreen fills and Initialise switches.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Stores the configuration as given, with no check. A Nothing value would not fail here
        ''' but at the first builder or Initialise call that reads _cfg.Fields.
        ''' </summary>
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub
        ''' <summary>
        ''' Selects the tab registered under the key "Main". Within this class, tabs are added only
        ''' by CreateScreen, so that key exists only after CreateScreen has run and the two strings
        ''' must stay identical.
        ''' </summary>
        Public Sub Initialise()
            _cfg.Fields.Tabs.SelectTab("Main")
        End Sub

#Region "Screen Panels"

        ''' <summary>
        ''' Returns the whole screen as one LayoutPanel with two sections: a 118 px header and a
        ''' content area holding the tab dock. As a side effect it adds six tabs to
        ''' _cfg.Fields.Tabs, one per private panel builder. Calling it is therefore more than a
        ''' pure construction of the returned panel.
        ''' </summary>
        Public Function CreateScreen() As RalnoRo.WinForms.Layout.Panels.LayoutPanel

            ' Sections, columns, rows and cells are all addressed below by position
            ' (rowSections(0), ViewColumns.Item(0), ViewRows.Item(2)). Inserting or reordering any
            ' of them shifts the indexes of everything after it, and each later reference must be
            ' renumbered to match.
            Dim rowSections As List(Of RalnoRo.WinForms.Layout.Views.ViewSection) = New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)()

            'Header
            rowSections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 118})

            ' The single header column carries 10 px padding on all four sides, given as left,
            ' top, right, bottom. Its three fixed rows of 32, 32 and 29 px total 93 px; with the
            ' top and bottom padding that is 113 px, inside the 118 px section height.
            rowSections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = ApplicationColor, .ForeColor = ForeColor, .Padding = New Padding(10, 10, 10, 10)})
            ' Row 0 pairs the title label with the user-info label. The title is sized in percent,
            ' so it takes the width left over, while the user-info label is pinned at 300 px on
            ' the right of it.
            rowSections(0).ViewColumns.Item(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 32})
            rowSections(0).ViewColumns.Item(0).ViewRows.Item(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})
            rowSections(0).ViewColumns.Item(0).ViewRows.Item(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 300})
            ' Row 1 carries only the subtitle label at full percent width.
            rowSections(0).ViewColumns.Item(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 32})
            rowSections(0).ViewColumns.Item(0).ViewRows.Item(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})
            ' Row 2, at 29 px, is the button strip. Each button below gets a fixed width and 10 px
            ' right padding, so the buttons sit in the order added, separated by that gap.
            rowSections(0).ViewColumns.Item(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            ' Six of the seven buttons are 160 px wide and one is 186 px, giving 6 × 160 + 186 =
            ' 1146 px of fixed cell width in this row before padding.
            rowSections.Item(0).ViewColumns.Item(0).ViewRows.Item(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.DispatchOrder_CompleteButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
            rowSections.Item(0).ViewColumns.Item(0).ViewRows.Item(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.DispatchOrder_CancelButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
            rowSections.Item(0).ViewColumns.Item(0).ViewRows.Item(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.AddFileRefButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
            rowSections.Item(0).ViewColumns.Item(0).ViewRows.Item(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.EditSalesOrderLine_DispatchApprovalButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
            ' This cell is widened to 186 px rather than the 160 px used by its neighbours.
            rowSections.Item(0).ViewColumns.Item(0).ViewRows.Item(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.EditSalesOrderLine_UndoDispatchApprovalButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 186, .Padding = New Padding(0, 0, 10, 0)})
            rowSections.Item(0).ViewColumns.Item(0).ViewRows.Item(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.EditDispatchOrder_ProcessingButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
            rowSections.Item(0).ViewColumns.Item(0).ViewRows.Item(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.ExportDispatchOrderReportButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 10, 0)})
            ' Closing cell with no control and no size set. It is appended after the buttons, so
            ' any cell added to this row later must go before it to stay among the buttons.
            rowSections.Item(0).ViewColumns.Item(0).ViewRows.Item(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell())

            ' Content
            rowSections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection())
            ' The content column is identified by CONTENT_PANEL and holds a single row whose only
            ' cell is the tab dock.
            rowSections(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
            ' Each builder runs here and its panel is registered under a string key. The keys are
            ' matched by string elsewhere, as Initialise does with "Main", so renaming one means
            ' changing every lookup of it. The tabs are added in this order: Main, sales order
            ' lines, stock cage, dispatch pallets, load orders, files.
            Me._cfg.Fields.Tabs.AddTabToTabDock("Main", GetMainPanel())
            Me._cfg.Fields.Tabs.AddTabToTabDock("SalesOrderLine", GetSalesOrderLinePanel())
            Me._cfg.Fields.Tabs.AddTabToTabDock("DispatchOrderStockLocation_StockCage", GetDispatchOrderStockLocation_StockCagePanel())
            Me._cfg.Fields.Tabs.AddTabToTabDock("StockLocation_DispatchPallet", GetStockLocation_DispatchPalletPanel())
            Me._cfg.Fields.Tabs.AddTabToTabDock("DispatchLoadOrder", GetDispatchLoadOrderPanel())
            Me._cfg.Fields.Tabs.AddTabToTabDock("DispatchOrderFile", GetDispatchOrderFilePanel())
            ' The tab dock is placed only after all six tabs have been added to it. This row and
            ' its cell are built with an object initialiser for ViewCells instead of AddViewRow
            ' followed by ViewCells.Add. Neither the row nor the section sets a size type or
            ' height.
            rowSections(1).ViewColumns.Item(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell)() From {New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.Tabs.TabDock}}})

            ' Wraps both sections in the screen-level LayoutPanel tagged with SCREEN_PANEL. The
            ' tab panels built below are plain Panel objects rather than LayoutPanel.
            Return New RalnoRo.WinForms.Layout.Panels.LayoutPanel(rowSections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

        End Function

        ''' <summary>
        ''' Builds the "Main" tab as two sections. The first fills the height (Percent 100) and
        ''' holds a 600 px form column on the left and a percent-width column on the right for asset
        ''' types and notes. The second is a 35 px strip with the Cancel and Save buttons.
        ''' </summary>
        Private Function GetMainPanel() As RalnoRo.WinForms.Layout.Panels.Panel
            Dim rowSections As List(Of RalnoRo.WinForms.Layout.Views.ViewSection) = New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)()

            'General information
            rowSections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})

            ' The form column is fixed at 600 px with 10 px padding each side, leaving 580 px for
            ' cells. Every row below is 29 px high, and each cell adds 6 px bottom padding as
            ' spacing between rows.
            rowSections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 600, .Padding = New Padding(10, 10, 10, 10)})
            ' The row pattern repeats from here: a 170 px label, then its control. Rows with two
            ' pairs shrink the first control to 110 px and let the last control take the rest in
            ' percent.
            rowSections(0).ViewColumns.Item(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            ' Row 0 fixes 170 + 110 + 70 = 350 px for the two labels and the order-number box.
            ' That leaves about 230 px of the 580 px inner width for the percent-sized status box,
            ' less the 15 px left padding below.
            rowSections(0).ViewColumns.Item(0).ViewRows.Item(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.DispatchOrderNoTextTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)})
            rowSections(0).ViewColumns.Item(0).ViewRows.Item(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.DispatchOrderNoTextTextBox, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 110, .Padding = New Padding(0, 0, 0, 6)})
            ' The 15 px left padding on a second label in a row separates the second label/control
            ' pair from the first. The same padding is used on every mid-row label that follows.
            rowSections(0).ViewColumns.Item(0).ViewRows.Item(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.DispatchOrderStatusNameTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 70, .Padding = New Padding(15, 0, 0, 6)})
            rowSections(0).ViewColumns.Item(0).ViewRows.Item(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.DispatchOrderStatusNameTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            rowSections(0).ViewColumns.Item(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            rowSections(0).ViewColumns.Item(0).ViewRows.Item(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.IsRepatriationCheckBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)})
            rowSections(0).ViewColumns.Item(0).ViewRows.Item(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.IsRepatriationCheckBox, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 110, .Padding = New Padding(0, 0, 0, 6)})
            ' This label is 125 px, wider than the 70 px status label above it, so the date picker
            ' in this row starts further right than the status box.
            rowSections(0).ViewColumns.Item(0).ViewRows.Item(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.OrderDateTimeDateTimePicker_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 125, .Padding = New Padding(15, 0, 0, 6)})
            rowSections(0).ViewColumns.Item(0).ViewRows.Item(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.OrderDateTimeDateTimePicker, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            rowSections(0).ViewColumns.Item(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            ' Rows 2 to 5 hold one label/combo pair each, with the combo at percent width filling
            ' the rest of the 580 px.
            rowSections(0).ViewColumns.Item(0).ViewRows.Item(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.ConsignmentClientIDComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)})
            rowSections(0).ViewColumns.Item(0).ViewRows.Item(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.ConsignmentClientIDComboBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            rowSections(0).ViewColumns.Item(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            rowSections(0).ViewColumns.Item(0).ViewRows.Item(3).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.OwnerClientIDComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)})
            rowSections(0).ViewColumns.Item(0).ViewRows.Item(3).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.OwnerClientIDComboBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            rowSections(0).ViewColumns.Item(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            rowSections(0).ViewColumns.Item(0).ViewRows.Item(4).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.DispatchToClientIDComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)})
            rowSections(0).ViewColumns.Item(0).ViewRows.Item(4).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.DispatchToClientIDComboBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            rowSections(0).ViewColumns.Item(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            rowSections(0).ViewColumns.Item(0).ViewRows.Item(5).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.DispatchToAddressIDComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)})
            rowSections(0).ViewColumns.Item(0).ViewRows.Item(5).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.DispatchToAddressIDComboBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            ' The address combo box is percent-sized and this 60 px button is fixed. The combo
            ' therefore yields the button its width, and the button's 6 px left padding keeps it
            ' off the combo.
            rowSections(0).ViewColumns.Item(0).ViewRows.Item(5).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.Main_EditAddressButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 60, .Padding = New Padding(6, 0, 0, 6)})
            rowSections(0).ViewColumns.Item(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            ' Row 6 returns to the two-pair pattern: a 110 px type combo, then a 170 px label with
            ' 15 px lead and a percent-width checkbox.
            rowSections(0).ViewColumns.Item(0).ViewRows.Item(6).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.DispatchOrderTypeIDComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)})
            rowSections(0).ViewColumns.Item(0).ViewRows.Item(6).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.DispatchOrderTypeIDComboBox, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 110, .Padding = New Padding(0, 0, 0, 6)})
            rowSections(0).ViewColumns.Item(0).ViewRows.Item(6).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.IsSpecifiedSerialNoCheckBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 170, .Padding = New Padding(15, 0, 0, 6)})
            rowSections(0).ViewColumns.Item(0).ViewRows.Item(6).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.IsSpecifiedSerialNoCheckBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            rowSections(0).ViewColumns.Item(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            rowSections(0).ViewColumns.Item(0).ViewRows.Item(7).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.ClientPORefTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)})
            rowSections(0).ViewColumns.Item(0).ViewRows.Item(7).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.ClientPORefTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            rowSections(0).ViewColumns.Item(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            ' Row 8 keeps the priority combo at 110 px. The empty percent cell that follows
            ' absorbs the leftover width, so the 160 px button is held at the row's far end rather
            ' than beside the combo.
            rowSections(0).ViewColumns.Item(0).ViewRows.Item(8).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.DispatchOrderPriorityIDComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)})
            rowSections(0).ViewColumns.Item(0).ViewRows.Item(8).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.DispatchOrderPriorityIDComboBox, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 110, .Padding = New Padding(0, 0, 0, 6)})
            rowSections(0).ViewColumns.Item(0).ViewRows.Item(8).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})
            rowSections(0).ViewColumns.Item(0).ViewRows.Item(8).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.Main_EditDispatchOrder_AvailableToProcessButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New Padding(6, 0, 0, 6)})
            rowSections(0).ViewColumns.Item(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            ' Row 9 mirrors the address row: a percent-width text box followed by a fixed 160 px
            ' button with 6 px left padding.
            rowSections(0).ViewColumns.Item(0).ViewRows.Item(9).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.ChargeableMovementTextTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)})
            rowSections(0).ViewColumns.Item(0).ViewRows.Item(9).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.ChargeableMovementTextTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            rowSections(0).ViewColumns.Item(0).ViewRows.Item(9).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.Main_ViewMovementButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New Padding(6, 0, 0, 6)})
            rowSections(0).ViewColumns.Item(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            ' Row 10 uses a 100 px label for the second pair instead of 170 px. This is set per
            ' cell, so the second pairs of different rows do not line up.
            rowSections(0).ViewColumns.Item(0).ViewRows.Item(10).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.PickedPercentTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)})
            rowSections(0).ViewColumns.Item(0).ViewRows.Item(10).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.PickedPercentTextBox, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 110, .Padding = New Padding(0, 0, 0, 6)})
            rowSections(0).ViewColumns.Item(0).ViewRows.Item(10).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.PickingCompleteDateTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Padding(15, 0, 0, 6)})
            rowSections(0).ViewColumns.Item(0).ViewRows.Item(10).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.PickingCompleteDateTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            rowSections(0).ViewColumns.Item(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            ' The only control created by this class rather than taken from _cfg.Fields. A new
            ' Separator is made on every call, and it fills row 11 at percent width.
            rowSections(0).ViewColumns.Item(0).ViewRows.Item(11).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = New RalnoRo.WinForms.Controls.Separators.Separator(), .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            rowSections(0).ViewColumns.Item(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            ' Rows 12 to 14 return to single label/text-box pairs below the separator. That makes
            ' 15 rows of 29 px in this column, 435 px in total before the column's 20 px of
            ' vertical padding.
            rowSections(0).ViewColumns.Item(0).ViewRows.Item(12).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.AvailableToProcessTextTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)})
            rowSections(0).ViewColumns.Item(0).ViewRows.Item(12).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.AvailableToProcessTextTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            rowSections(0).ViewColumns.Item(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            rowSections(0).ViewColumns.Item(0).ViewRows.Item(13).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.LastDispatchedDateTimeTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)})
            rowSections(0).ViewColumns.Item(0).ViewRows.Item(13).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.LastDispatchedDateTimeTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            rowSections(0).ViewColumns.Item(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            rowSections(0).ViewColumns.Item(0).ViewRows.Item(14).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.CompletedTextTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 170, .Padding = New Padding(0, 0, 0, 6)})
            rowSections(0).ViewColumns.Item(0).ViewRows.Item(14).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.CompletedTextTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' The second column is percent-sized, so it takes whatever width the section has
            ' beyond the fixed 600 px form column, with the same 10 px padding.
            rowSections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            'Asset Types
            rowSections(0).ViewColumns.Item(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            ' The add-asset-type button is fixed at 200 px. The empty percent cell after it takes
            ' the rest of the row, keeping the button at its left.
            rowSections(0).ViewColumns.Item(1).ViewRows.Item(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.Main_AddDispatchOrderAssetTypeButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 200, .Padding = New Padding(0, 0, 0, 6)})
            rowSections(0).ViewColumns.Item(1).ViewRows.Item(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})
            ' The asset-type grid row and the notes row further down are both Percent 100. Neither
            ' is weighted above the other, and both share the height left after the two 29 px rows
            ' in this column.
            rowSections(0).ViewColumns.Item(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
            rowSections(0).ViewColumns.Item(1).ViewRows.Item(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.DispatchOrderAssetTypeGrid, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            rowSections(0).ViewColumns.Item(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            rowSections(0).ViewColumns.Item(1).ViewRows.Item(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.NotesTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 60, .Padding = New Padding(0, 0, 0, 6)})
            rowSections(0).ViewColumns.Item(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
            rowSections(0).ViewColumns.Item(1).ViewRows.Item(3).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.NotesTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' Buttons 
            rowSections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 35})
            rowSections(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn())
            rowSections(1).ViewColumns.Item(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 30})
            ' An empty cell with no size set is added first, ahead of Cancel and Save, so the two
            ' 100 px buttons follow it in the row. The files tab repeats this same three-cell
            ' pattern.
            rowSections(1).ViewColumns.Item(0).ViewRows.Item(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell())
            rowSections(1).ViewColumns.Item(0).ViewRows.Item(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.MainCancelButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
            rowSections(1).ViewColumns.Item(0).ViewRows.Item(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.MainSaveButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})

            ' The panel scrolls instead of squeezing its rows once its area drops below 1150 × 447
            ' px. Every tab panel here uses 1150 px as the minimum width, with a height chosen per
            ' panel.
            Return New RalnoRo.WinForms.Layout.Panels.Panel(rowSections) With {.AutoScrollMinSize = New Size(1150, 447), .AutoScroll = True}

        End Function

        ''' <summary>
        ''' Builds the sales-order-line tab as a 97 px toolbar section above a grid section that
        ''' takes the remaining height. The toolbar has four columns: two of buttons, a spacer, and
        ''' a column of filter combo boxes.
        ''' </summary>
        Private Function GetSalesOrderLinePanel() As RalnoRo.WinForms.Layout.Panels.Panel

            Dim rowSections As List(Of RalnoRo.WinForms.Layout.Views.ViewSection) = New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)()

            'Initial info
            rowSections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 97})
            'Order Lines grid
            rowSections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
            ' The first toolbar column is 200 px with 10 px padding, leaving 180 px. It stacks
            ' three buttons of 165, 160 and 179 px, one per 29 px row; three rows make 87 px
            ' inside the 97 px section.
            rowSections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 200, .Padding = New Padding(10, 10, 10, 10)})
            rowSections(0).ViewColumns.Item(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            rowSections(0).ViewColumns.Item(0).ViewRows.Item(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.SalesOrderLine_ExportDispatchOrder_AssetButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 165, .Padding = New Padding(0, 0, 0, 6)})
            rowSections(0).ViewColumns.Item(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            rowSections(0).ViewColumns.Item(0).ViewRows.Item(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.SalesOrderLine_EditExcelImport_DispatchOrderButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 0, 6)})
            rowSections(0).ViewColumns.Item(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            rowSections(0).ViewColumns.Item(0).ViewRows.Item(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.SalesOrderLine_EditDispatchOrderImportButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 179, .Padding = New Padding(0, 0, 0, 6)})

            ' The second toolbar column is 300 px and stacks two more buttons, 247 and 288 px
            ' wide.
            rowSections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 300, .Padding = New Padding(10, 10, 10, 10)})
            rowSections(0).ViewColumns.Item(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            rowSections(0).ViewColumns.Item(1).ViewRows.Item(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.SalesOrderLine_EditExcelImport_UndoDispatchApprovalButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 247, .Padding = New Padding(0, 0, 0, 6)})
            rowSections(0).ViewColumns.Item(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            rowSections(0).ViewColumns.Item(1).ViewRows.Item(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.SalesOrderLine_EditUndoDispatchApprovalImportButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 288, .Padding = New Padding(0, 0, 0, 6)})

            ' This percent-width column holds only an empty cell. It takes the width not used by
            ' the fixed columns (200 + 300 + 450 = 950 px), pushing the filter column to the right
            ' edge.
            rowSections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            rowSections(0).ViewColumns.Item(2).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            rowSections(0).ViewColumns.Item(2).ViewRows.Item(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})

            ' The 450 px filter column stacks three rows, each a 150 px label and a percent-width
            ' combo box. That leaves about 280 px for each combo after the 20 px of horizontal
            ' padding.
            rowSections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 450, .Padding = New Padding(10, 10, 10, 10)})
            rowSections(0).ViewColumns.Item(3).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            rowSections(0).ViewColumns.Item(3).ViewRows.Item(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.SalesOrderLine_DispatchApprovedStatusIDFilterComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            rowSections(0).ViewColumns.Item(3).ViewRows.Item(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.SalesOrderLine_DispatchApprovedStatusIDFilterComboBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            rowSections(0).ViewColumns.Item(3).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            rowSections(0).ViewColumns.Item(3).ViewRows.Item(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.SalesOrderLine_AssetTypeIDFilterComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            rowSections(0).ViewColumns.Item(3).ViewRows.Item(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.SalesOrderLine_AssetTypeIDFilterComboBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            rowSections(0).ViewColumns.Item(3).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            rowSections(0).ViewColumns.Item(3).ViewRows.Item(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.SalesOrderLine_AssetModelIDFilterComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            rowSections(0).ViewColumns.Item(3).ViewRows.Item(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.SalesOrderLine_AssetModelIDFilterComboBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' Grid 
            rowSections(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            rowSections(1).ViewColumns.Item(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
            rowSections(1).ViewColumns.Item(0).ViewRows.Item(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.SalesOrderLineGrid, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' Minimum scroll size is 1150 × 345 px, smaller in height than the Main tab's 447 px.
            Return New RalnoRo.WinForms.Layout.Panels.Panel(rowSections) With {.AutoScrollMinSize = New Size(1150, 345), .AutoScroll = True}

        End Function

        ''' <summary>
        ''' Builds the stock-cage tab with the same toolbar-over-grid shape as the sales-order-line
        ''' tab, but with a 68 px toolbar. Two 29 px rows give 58 px, plus the 10 px top padding,
        ''' which makes the 68 px.
        ''' </summary>
        Private Function GetDispatchOrderStockLocation_StockCagePanel() As RalnoRo.WinForms.Layout.Panels.Panel

            Dim rowSections As List(Of RalnoRo.WinForms.Layout.Views.ViewSection) = New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)()

            'Header
            rowSections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 68})
            'Grid
            rowSections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
            ' Left column: a 200 px column holding one 160 px export button.
            rowSections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 200, .Padding = New Padding(10, 10, 10, 10)})
            rowSections(0).ViewColumns.Item(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            rowSections(0).ViewColumns.Item(0).ViewRows.Item(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.DispatchOrderStockLocation_StockCage_ExportDispatchOrderStockLocation_StockCageReportButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 0, 6)})
            ' Percent-width spacer column with only an empty cell, taking the width the 200 px and
            ' 500 px columns leave.
            rowSections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            rowSections(0).ViewColumns.Item(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            rowSections(0).ViewColumns.Item(1).ViewRows.Item(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})
            ' The 500 px filter column has two label/control rows. The first is a location combo
            ' box, the second a checkbox, each behind a 150 px label.
            rowSections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 500, .Padding = New Padding(10, 10, 10, 10)})
            rowSections(0).ViewColumns.Item(2).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            rowSections(0).ViewColumns.Item(2).ViewRows.Item(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.DispatchOrderStockLocation_StockCage_LocationIDFilterComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            rowSections(0).ViewColumns.Item(2).ViewRows.Item(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.DispatchOrderStockLocation_StockCage_LocationIDFilterComboBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            rowSections(0).ViewColumns.Item(2).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            rowSections(0).ViewColumns.Item(2).ViewRows.Item(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.DispatchOrderStockLocation_StockCage_HasCurrentDispatchOrderAssetFilterCheckBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            rowSections(0).ViewColumns.Item(2).ViewRows.Item(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.DispatchOrderStockLocation_StockCage_HasCurrentDispatchOrderAssetFilterCheckBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            ' The grid fills the second section through a single percent column, row and cell.
            rowSections(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            rowSections(1).ViewColumns.Item(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
            rowSections(1).ViewColumns.Item(0).ViewRows.Item(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.DispatchOrderStockLocation_StockCageGrid, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' Minimum scroll size is 1150 × 258 px.
            Return New RalnoRo.WinForms.Layout.Panels.Panel(rowSections) With {.AutoScrollMinSize = New Size(1150, 258), .AutoScroll = True}

        End Function
        ''' <summary>
        ''' Builds the dispatch-pallet tab. It uses the same 97 px toolbar height as the
        ''' sales-order-line tab, because its left column also stacks three 29 px button rows.
        ''' </summary>
        Private Function GetStockLocation_DispatchPalletPanel() As RalnoRo.WinForms.Layout.Panels.Panel

            Dim rowSections As List(Of RalnoRo.WinForms.Layout.Views.ViewSection) = New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)()

            'Initial info
            rowSections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 97})
            'Pallets grid
            rowSections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
            'Buttons
            rowSections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 200, .Padding = New Padding(10, 10, 10, 10)})
            ' Three 160 px buttons are stacked in the 200 px column, one per row, in the order
            ' add, print all labels, export.
            rowSections(0).ViewColumns.Item(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            rowSections(0).ViewColumns.Item(0).ViewRows.Item(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.StockLocation_DispatchPallet_AddStockLocation_DispatchPalletButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 0, 6)})
            rowSections(0).ViewColumns.Item(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            rowSections(0).ViewColumns.Item(0).ViewRows.Item(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.StockLocation_DispatchPallet_PrintAllLabelsButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 0, 6)})
            rowSections(0).ViewColumns.Item(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            rowSections(0).ViewColumns.Item(0).ViewRows.Item(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.StockLocation_DispatchPallet_ExportDispatchPalletsToExcelButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 0, 6)})
            ' Percent-width spacer column, as in the other toolbars, separating the buttons from
            ' the filters.
            rowSections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            rowSections(0).ViewColumns.Item(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            rowSections(0).ViewColumns.Item(1).ViewRows.Item(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})
            ' The 500 px filter column holds two label/combo rows, for location and dispatch load,
            ' each label fixed at 150 px.
            rowSections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 500, .Padding = New Padding(10, 10, 10, 10)})
            rowSections(0).ViewColumns.Item(2).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            rowSections(0).ViewColumns.Item(2).ViewRows.Item(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.StockLocation_DispatchPallet_LocationIDFilterComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            rowSections(0).ViewColumns.Item(2).ViewRows.Item(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.StockLocation_DispatchPallet_LocationIDFilterComboBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            rowSections(0).ViewColumns.Item(2).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            rowSections(0).ViewColumns.Item(2).ViewRows.Item(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.StockLocation_DispatchPallet_DispatchLoadIDFilterComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            rowSections(0).ViewColumns.Item(2).ViewRows.Item(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.StockLocation_DispatchPallet_DispatchLoadIDFilterComboBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            ' The pallet grid fills the lower section through one percent column, row and cell.
            rowSections(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            rowSections(1).ViewColumns.Item(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
            rowSections(1).ViewColumns.Item(0).ViewRows.Item(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.StockLocation_DispatchPalletGrid, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})


            ' Minimum scroll size is 1150 × 287 px.
            Return New RalnoRo.WinForms.Layout.Panels.Panel(rowSections) With {.AutoScrollMinSize = New Size(1150, 287), .AutoScroll = True}

        End Function
        ''' <summary>
        ''' Builds the simplest tab: a single section, column, row and cell, all sized at percent
        ''' 100, around the load-order grid. There are no toolbar or buttons.
        ''' </summary>
        Private Function GetDispatchLoadOrderPanel() As RalnoRo.WinForms.Layout.Panels.Panel

            Dim rowSections As List(Of RalnoRo.WinForms.Layout.Views.ViewSection) = New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)()

            rowSections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
            'Grid
            rowSections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            rowSections(0).ViewColumns.Item(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
            rowSections(0).ViewColumns.Item(0).ViewRows.Item(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.DispatchLoadOrderGrid, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})


            ' Minimum scroll size is 1150 × 200 px, the smallest of the six tabs.
            Return New RalnoRo.WinForms.Layout.Panels.Panel(rowSections) With {.AutoScrollMinSize = New Size(1150, 200), .AutoScroll = True}

        End Function
        ''' <summary>
        ''' Builds the files tab. A percent-height section holds the file grid above a file list
        ''' box, and a 35 px button strip holds Cancel and Save.
        ''' </summary>
        Private Function GetDispatchOrderFilePanel() As RalnoRo.WinForms.Layout.Panels.Panel

            Dim rowSections As List(Of RalnoRo.WinForms.Layout.Views.ViewSection) = New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)()

            'Initial info
            rowSections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})

            ' The column stacks four rows. The grid row is Percent 100, and the other three are
            ' fixed at 29, 29 and 250 px (308 px in total), so the grid gets whatever height
            ' remains after them.
            rowSections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            rowSections(0).ViewColumns.Item(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
            rowSections(0).ViewColumns.Item(0).ViewRows.Item(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.DispatchOrderFileGrid, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            ' Row 1 holds only an empty cell, a 29 px gap between the grid and the list box label.
            rowSections(0).ViewColumns.Item(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            rowSections(0).ViewColumns.Item(0).ViewRows.Item(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})
            rowSections(0).ViewColumns.Item(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            rowSections(0).ViewColumns.Item(0).ViewRows.Item(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.FileListBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 300, .Padding = New Padding(0, 0, 0, 6)})
            ' The list box row is fixed at 250 px, so the list box keeps that height while only
            ' the grid above it grows or shrinks with the window.
            rowSections(0).ViewColumns.Item(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 250})
            rowSections(0).ViewColumns.Item(0).ViewRows.Item(3).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.FileListBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})


            ' The button strip repeats the Main tab's layout: a 35 px section with one 30 px row.
            rowSections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 35})
            rowSections(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn())
            rowSections(1).ViewColumns.Item(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 30})
            ' An empty cell comes first, then the 100 px Cancel and Save buttons with 10 px right
            ' padding, in the same order as on the Main tab.
            rowSections(1).ViewColumns.Item(0).ViewRows.Item(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell())
            rowSections(1).ViewColumns.Item(0).ViewRows.Item(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.DispatchOrderFileCancelButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
            rowSections(1).ViewColumns.Item(0).ViewRows.Item(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = Me._cfg.Fields.DispatchOrderFileSaveButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})

            ' Uses the same 1150 × 447 px minimum scroll size as the Main tab.
            Return New RalnoRo.WinForms.Layout.Panels.Panel(rowSections) With {.AutoScrollMinSize = New Size(1150, 447), .AutoScroll = True}

        End Function

#End Region

    End Class
End Namespace
