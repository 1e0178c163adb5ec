Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Layout.Panels

Namespace Stocktake.Details

    ''' <summary>
    ''' Lays out the stocktake details screen. This class builds only sections, columns, rows, cells
    ''' and panels. Every label, box, button, grid and the tab dock come from _cfg.Fields.
    ''' </summary>
    Public Class View

        ''' <summary>
        ''' Source of every control this view places. It is set once in the constructor and never
        ''' replaced.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Stores the configuration without checking it, so a Nothing config fails only later, when
        ''' Initialise or CreateScreen first reads _cfg.Fields. Each control this class places is
        ''' reached through that Fields object.
        ''' </summary>
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Selecting a tab is the only work here, so the method depends wholly on the state
        ''' CreateScreen left in _cfg.Fields.Tabs. If CreateScreen runs again afterwards, it calls
        ''' AddTabToTabDock again, and nothing here runs unless the caller calls Initialise again.
        ''' </summary>
        Public Sub Initialise()
            ' "Main" is the same key CreateScreen passes to AddTabToTabDock. The two strings must
            ' match, and that tab exists only once CreateScreen has run.
            _cfg.Fields.Tabs.SelectTab("Main")
        End Sub


        ''' <summary>
        ''' Builds two sections: a 118 px header with title, user info and the complete and cancel
        ''' buttons, and a content section holding the tab dock with one panel per tab.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel

            ' Sections, columns and rows are addressed by position in add order, as in vs(0),
            ' ViewColumns(1) and ViewRows(2). Each AddViewColumn or AddViewRow must run before the
            ' index it creates is used. Reordering the adds shifts every index after them.
            Dim vs As New List(Of ViewSection)

            ' Three rows of 32 + 32 + 29 = 93, plus 10 px padding above and below, need 113 of
            ' these 118 px. Rows added to the header need this height raised.
            vs.Add(New ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 118})
            ' The header is the only column of section 0, so it spans the full width. Its 10 px
            ' padding on each side supplies the 10 above and below counted in the 118, and it also
            ' insets every header row from the left and right edges. The colours are read from
            ' MAINFORMSV at the moment CreateScreen runs.
            vs(0).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})
            ' Row 0 is the first of three fixed rows, and its 32 px is the first term of the 93 px
            ' total. For example, raising it to 40 gives 101 + 20 = 121, which is more than the
            ' 118 px section.
            vs(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 32})
            ' As a 100 percent cell beside a 300 px cell, the title gets the inner header width
            ' less 300. With the 10 px padding on each side, that is the section width less 320.
            vs(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})
            ' The user-info label keeps a fixed 300 px, and the title at 100 percent takes the
            ' rest of the row.
            vs(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 300})
            ' Row 1 is the second 32 px row. Its single cell makes the subtitle independent of the
            ' title and user-info split in the row above.
            vs(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 32})
            ' Because the subtitle is the only cell in its row, it is not limited by the 300 px
            ' user-info cell and spans the whole inner width, under both the title and the user
            ' info.
            vs(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})
            ' At 29 px, this last header row matches the button rows used throughout the tab
            ' panels. It completes the 32 + 32 + 29 = 93 px of rows.
            vs(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            ' The 10 px right padding sits inside the 160 px cell. It leaves a gap before the next
            ' button, and the button itself is drawn in the remaining width.
            vs(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.CompleteStocktakeButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New Windows.Forms.Padding(0, 0, 10, 0)})
            ' Cells appear in the order they are added, so Cancel sits right of Complete. Swapping
            ' these two lines swaps the buttons on screen.
            vs(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Stocktake_CancelButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New Windows.Forms.Padding(0, 0, 10, 0)})
            ' The trailing cell carries no control. It follows the two 160 px buttons, so they
            ' keep their fixed widths at the left of the row.
            vs(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell())

            ' Section 1 gets no height type or height, so its size is left to ViewSection's own
            ' defaults. The header's 118 px is the only height fixed in this screen.
            vs.Add(New ViewSection())
            ' The content column sets only an Id, with no padding or width. The tab dock placed in
            ' it is therefore not inset the way the header rows are.
            vs(1).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

            ' Each string is the key the tab is registered under, and Initialise selects "Main" by
            ' that key. Every tab panel is built anew on each CreateScreen call.
            _cfg.Fields.Tabs.AddTabToTabDock("Main", GetMainPanel())
            ' Each key appears once in this run of nine calls, and each panel method is called
            ' once per CreateScreen. So every call builds nine new panels, one per key.
            _cfg.Fields.Tabs.AddTabToTabDock("StocktakeAssetAudit", GetStocktakeAssetAuditPanel())
            ' This key and the two after it share the "StocktakeStockLocation" prefix but differ
            ' after it. The dock therefore receives them as three separate keys.
            _cfg.Fields.Tabs.AddTabToTabDock("StocktakeStockLocation", GetStocktakeStockLocationPanel())
            ' The stock cage panel is the only one that has both a fixed top band and a 35 px
            ' footer. Its footer is therefore vs(2) rather than vs(1).
            _cfg.Fields.Tabs.AddTabToTabDock("StocktakeStockLocation_StockCage", GetStocktakeStockLocation_StockCagePanel())
            ' The dispatch pallet panel has no top band, only a grid section and a footer. This is
            ' the same structure the stock location panel uses.
            _cfg.Fields.Tabs.AddTabToTabDock("StocktakeStockLocation_DispatchPallet", GetStocktakeStockLocation_DispatchPalletPanel())
            ' The item panel pairs a 68 px band with a grid and has no footer. Its filter column
            ' is 500 px wide.
            _cfg.Fields.Tabs.AddTabToTabDock("StocktakeItem", GetStocktakeItemPanel())
            ' The asset panel matches the item panel except for its 600 px filter column and 190
            ' px filter labels.
            _cfg.Fields.Tabs.AddTabToTabDock("StocktakeAsset", GetStocktakeAssetPanel())
            ' The movement panel has a 39 px band, a grid and no footer. Its single filter label
            ' is 150 px wide.
            _cfg.Fields.Tabs.AddTabToTabDock("Movement", GetMovementPanel())
            ' This tab is added last. Its panel differs from the movement panel only in the
            ' controls it places and its 165 px filter label.
            _cfg.Fields.Tabs.AddTabToTabDock("StockLocationMovement", GetStockLocationMovementPanel())

            ' The dock goes in after all nine AddTabToTabDock calls. It becomes the only cell of
            ' the only row in the content column, and neither the row nor the cell gets an
            ' explicit size.
            vs(1).ViewColumns(0).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}}})

            ' The sections list is local, so each call returns a new LayoutPanel tree. The
            ' controls in it are whatever _cfg.Fields returns during this call.
            Return New LayoutPanel(vs) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

        End Function

        ''' <summary>
        ''' Builds the Main tab. It has a 450 px details column, a 350 px counts column, a spacer
        ''' column, and a 35 px footer with Cancel and Save.
        ''' </summary>
        Private Function GetMainPanel() As Panel

            ' In this tab, vs(0) holds the three side-by-side columns and vs(1) holds the footer,
            ' following add order.
            Dim vs As New List(Of ViewSection)

            ' Section 0 takes the height the 35 px footer leaves. At the 447 px minimum that is
            ' 412, which covers the 10 × 29 + 20 = 310 px the counts column needs.
            vs.Add(New ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
            ' Inside the 10 px padding this column is 430 wide. Row 0 spends 130 + 60 on its two
            ' labels, leaving 240 for the reference and status boxes, which share it as percent
            ' cells.
            vs(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 450, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})

            ' Row 0 is the only row in this column with four cells. Rows 1 to 4 each hold just a
            ' label and one box.
            vs(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            ' Every label in this column is 130 wide, so the boxes in rows 0 to 4 start at the
            ' same x.
            vs(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.StocktakeRefTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 130, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            ' The reference and status boxes are both 100 percent cells, so they weigh equally and
            ' split the remaining 240 px at 120 each.
            vs(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.StocktakeRefTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            ' The 15 px left padding is inside this 60 px cell. It leaves 45 px for the status
            ' label and keeps a gap after the reference box.
            vs(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.StocktakeStatusNameTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 60, .Padding = New Windows.Forms.Padding(15, 0, 0, 6)})
            ' As the last cell in row 0, the status box ends at the column's inner right edge, 430
            ' px from the inner left edge.
            vs(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.StocktakeStatusNameTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

            ' Each of the five details rows is 29 px, so this column needs 5 × 29 + 20 = 165 px of
            ' height, far less than section 0 provides.
            vs(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            ' With one 130 px label and one 100 percent box, rows 1 to 4 give each box 430 − 130 =
            ' 300 px. That is wider than either box in row 0.
            vs(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.StocktakeDateTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 130, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            ' The 6 px bottom padding on every label and box keeps a gap beneath the control
            ' inside its 29 px row, and it is the same in each row.
            vs(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.StocktakeDateTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

            vs(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            ' The type combo box gets the same 300 px as the date box above, so both share left
            ' and right edges.
            vs(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.StockTakeTypeIDComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 130, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            ' If this row's label width changes from 130, the combo box no longer starts at the x
            ' the other details rows share.
            vs(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.StockTakeTypeIDComboBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

            vs(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            ' The location row repeats the 130 px label and 300 px combo box split.
            vs(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.LocationIDComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 130, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            ' The location combo box ends at the column's inner right edge, like every percent
            ' cell in this column.
            vs(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.LocationIDComboBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

            vs(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            ' Row 4 is the last details row. Anything added below it needs another AddViewRow
            ' before ViewRows(5) can be used.
            vs(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ConsignmentClientIDComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 130, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            ' Like the other combo boxes, the client combo box gets 300 px and aligns with the
            ' boxes above it.
            vs(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ConsignmentClientIDComboBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

            ' Inside the padding this column is 330 wide. A 165 label + 3 gap + 60 percent box =
            ' 228, so each text box gets 102 px.
            vs(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 350, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})

            ' The counts column starts its own row indexes at 0. ViewRows(n) here refers to
            ' ViewColumns(1) and is unrelated to the details column's rows.
            vs(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            ' 165 matches every label in this column, so the value boxes in all ten rows line up.
            vs(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.AllExpectedTextTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 165, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            ' The text box takes what the 165 label, 3 gap and 60 percent box leave, which is 102
            ' px inside the 330 px column.
            vs(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.AllExpectedTextTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            ' This 3 px empty cell is the gap between the text box and its 60 px percent box. Rows
            ' 6 to 9 replace both with one 63 px cell, so keep 3 + 60 = 63 if either width
            ' changes.
            vs(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell() With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 3})
            ' The 60 px percent box is the last cell, so its right edge is the column's inner
            ' right edge in every four-cell row.
            vs(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.AllExpectedPercentTextBox, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 60, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

            ' Rows 1 to 5 repeat row 0's four-cell pattern. All four widths must match in each row
            ' for the text and percent boxes to line up vertically.
            vs(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            ' The label takes the same 165 px as row 0's label.
            vs(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ExpectedInDifferentHUTextTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 165, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            ' This text box gets the same 102 px as the one above.
            vs(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ExpectedInDifferentHUTextTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            ' The same 3 px spacer as in row 0 keeps the percent box in line.
            vs(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell() With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 3})
            ' This percent box stays 60 px, matching every other percent box in the column.
            vs(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ExpectedInDifferentHUPercentTextBox, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 60, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

            ' Third counts row, again 29 px with four cells.
            vs(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            vs(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MissingTextTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 165, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            vs(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MissingTextTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            vs(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New ViewCell() With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 3})
            ' The missing percent box lines up with the percent boxes in rows 0 and 1 because the
            ' three widths before it are unchanged.
            vs(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MissingPercentTextBox, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 60, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

            ' Fourth counts row, with the same cell widths as those above.
            vs(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            vs(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MissingInMissingHUTextTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 165, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            vs(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MissingInMissingHUTextTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            vs(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New ViewCell() With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 3})
            ' Row 3's percent box follows the same 3 px spacer and 60 px width.
            vs(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MissingInMissingHUPercentTextBox, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 60, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

            ' Fifth counts row, again with text and percent boxes.
            vs(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            vs(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.PendingTextTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 165, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            vs(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.PendingTextTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            vs(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New ViewCell() With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 3})
            ' Row 4's percent box keeps the shared 60 px width.
            vs(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.PendingPercentTextBox, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 60, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

            ' Sixth row, the last one that has a percent box.
            vs(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            vs(0).ViewColumns(1).ViewRows(5).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.PendingInPendingHUTextTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 165, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            vs(0).ViewColumns(1).ViewRows(5).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.PendingInPendingHUTextTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            vs(0).ViewColumns(1).ViewRows(5).ViewCells.Add(New ViewCell() With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 3})
            ' Rows 0 to 5 all end with a 60 px percent box. The rows below end with a single 63 px
            ' blank cell instead.
            vs(0).ViewColumns(1).ViewRows(5).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.PendingInPendingHUPercentTextBox, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 60, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

            ' The first count-only row has three cells instead of four: a label, a box and one
            ' blank filler.
            vs(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            vs(0).ViewColumns(1).ViewRows(6).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.AllUnexpectedCountTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 165, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            ' The box gets 330 − 165 − 63 = 102 px, the same width as the text boxes in the rows
            ' above.
            vs(0).ViewColumns(1).ViewRows(6).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.AllUnexpectedCountTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            ' 63 is the 3 px gap plus the 60 px percent box used in the rows above. These
            ' count-only rows therefore end their text boxes at the same edge and leave the
            ' percent position blank.
            vs(0).ViewColumns(1).ViewRows(6).ViewCells.Add(New ViewCell() With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 63})

            ' The second count-only row uses the same three cells.
            vs(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            vs(0).ViewColumns(1).ViewRows(7).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ExpectedInUnexpectedHUCountTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 165, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            vs(0).ViewColumns(1).ViewRows(7).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ExpectedInUnexpectedHUCountTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            ' This 63 px filler keeps the box at 102 px, as in row 6.
            vs(0).ViewColumns(1).ViewRows(7).ViewCells.Add(New ViewCell() With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 63})

            ' The third count-only row is laid out the same way.
            vs(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            vs(0).ViewColumns(1).ViewRows(8).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MissingFromUnexpectedHUCountTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 165, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            vs(0).ViewColumns(1).ViewRows(8).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MissingFromUnexpectedHUCountTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            ' The 63 px filler again keeps the box the same width as the others.
            vs(0).ViewColumns(1).ViewRows(8).ViewCells.Add(New ViewCell() With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 63})

            ' This is the tenth and last counts row, so the column needs 10 × 29 + 20 = 310 px of
            ' height.
            vs(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            vs(0).ViewColumns(1).ViewRows(9).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.PendingInUnexpectedHUCountTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 165, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            vs(0).ViewColumns(1).ViewRows(9).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.PendingInUnexpectedHUCountTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            ' The 63 px filler here must match the gap plus percent width used in rows 0 to 5.
            vs(0).ViewColumns(1).ViewRows(9).ViewCells.Add(New ViewCell() With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 63})

            ' This column holds only an empty percent cell. It takes whatever width is left, so
            ' the 450 and 350 px columns keep their fixed sizes.
            vs(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})
            ' The spacer column's single row takes 100 percent of the section height, so the blank
            ' cell stretches vertically as well as horizontally.
            vs(0).ViewColumns(2).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
            ' This blank cell is the column's only content. It exists so the column has a row and
            ' cell to size.
            vs(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New ViewCell() With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})

            ' Section 1 is added only after section 0 is fully filled. It is the tab's footer and
            ' always 35 px tall.
            vs.Add(New ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 35})
            ' The footer column sets no width or padding, so the buttons are not inset by the 10
            ' px used in section 0.
            vs(1).AddViewColumn(New ViewColumn())

            ' The 30 px row leaves 5 px of the 35 px section unused below the buttons.
            vs(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 30})
            ' The first cell carries no control and sits left of Cancel and Save. The two 100 px
            ' buttons are therefore placed after whatever width it takes.
            vs(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell())
            ' Cancel is the first fixed cell after the blank one. Its 10 px right padding
            ' separates it from Save.
            vs(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 10, 0)})
            ' When the blank first cell fills the rest of the row, Save ends at the right edge.
            ' Its right padding then leaves 10 px before that edge.
            vs(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 10, 0)})

            ' The Panel is built from the finished sections list, so every AddViewColumn,
            ' AddViewRow and cell add must come before this line.
            Dim p As New Panel(vs)
            ' With AutoScroll on, a client area under 1150 x 447 gets scroll bars instead of
            ' squeezing the layout. At 1150 wide the two fixed columns take 800, leaving 350 for
            ' the spacer column.
            p.AutoScrollMinSize = New Size(1150, 447)
            ' The minimum size only has an effect while scrolling is on. Turning AutoScroll off
            ' would let the layout shrink below 1150 × 447.
            p.AutoScroll = True

            ' The caller receives a new Panel each time. CreateScreen passes it to the tab dock
            ' under the "Main" key.
            Return p

        End Function

        ''' <summary>
        ''' Builds the asset audit tab. A 97 px band holds the two action buttons, a spacer and the
        ''' found, missing and pending counts. Below it is a grid that takes the rest of the height.
        ''' </summary>
        Private Function GetStocktakeAssetAuditPanel() As Panel

            ' In this tab, vs(0) is the 97 px band and vs(1) is the grid section. Both are added
            ' before either one is filled.
            Dim vs As New List(Of ViewSection)

            ' 97 = 10 top padding + three 29 px rows in the counts column + 10 bottom padding. A
            ' fourth row there needs 29 more.
            vs.Add(New ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 97})


            ' This section is added before vs(0) is filled, so the grid section is vs(1) even
            ' though its content is built last.
            vs.Add(New ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})

            ' Inside the padding this column is 280 wide, enough for the 240 and 260 px buttons.
            vs(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 300, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})
            ' The first button row is 29 px, like every fixed row in this band.
            vs(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            ' The 240 px import button leaves 40 px of the column's 280 inner width unused.
            vs(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.StocktakeAssetAudit_EditExcelImport_StocktakeAssetAuditButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 240, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            ' The second button row brings this column to 2 × 29 + 20 = 78 px, under the 97 px
            ' band.
            vs(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            ' At 260 px, this button leaves 20 px of the 280 inner width, making it the tighter of
            ' the two.
            vs(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.StocktakeAssetAudit_EditStocktakeAssetAuditButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 260, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            ' The spacer column fills whatever lies between the 300 px button column and the 250
            ' px counts column. At 1150 wide, that is 600 px.
            vs(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})
            ' A 100 percent row gives the blank cell the full band height.
            vs(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
            ' The blank cell keeps the spacer column non-empty so it can take the leftover width.
            vs(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell() With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})

            ' Inside the padding this column is 230 wide. An 80 label + 3 gap + 60 percent box =
            ' 143, leaving 87 px for each text box.
            vs(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 250, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})
            ' The counts column's first row is indexed from 0 within ViewColumns(2), separate from
            ' the button column's rows.
            vs(0).ViewColumns(2).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})


            ' An 80 px label leaves more room for the text box than the 165 px labels on the Main
            ' tab.
            vs(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.FoundInAssetAuditTextTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 80, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            ' This text box gets 230 − 80 − 3 − 60 = 87 px.
            vs(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.FoundInAssetAuditTextTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            ' This 3 px blank cell is the gap before the percent box. It is the same width as on
            ' the Main tab.
            vs(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New ViewCell() With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 3})
            ' The 60 px percent box ends at the column's inner right edge.
            vs(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.FoundInAssetAuditPercentTextBox, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 60, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

            ' The second counts row repeats the four widths, so its boxes line up with row 0.
            vs(0).ViewColumns(2).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            vs(0).ViewColumns(2).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MissingFromAssetAuditTextTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 80, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            ' This text box also gets 87 px.
            vs(0).ViewColumns(2).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MissingFromAssetAuditTextTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            vs(0).ViewColumns(2).ViewRows(1).ViewCells.Add(New ViewCell() With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 3})
            ' The missing percent box sits directly under the found percent box because the widths
            ' before it match.
            vs(0).ViewColumns(2).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MissingFromAssetAuditPercentTextBox, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 60, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

            ' The third counts row is the last of the three counted in the 97 px band height.
            vs(0).ViewColumns(2).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            vs(0).ViewColumns(2).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.PendingInAssetAuditTextTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 80, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            ' The pending text box gets the same 87 px as the two above.
            vs(0).ViewColumns(2).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.PendingInAssetAuditTextTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            vs(0).ViewColumns(2).ViewRows(2).ViewCells.Add(New ViewCell() With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 3})
            ' Row 2's percent box keeps the shared 60 px width.
            vs(0).ViewColumns(2).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.PendingInAssetAuditPercentTextBox, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 60, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

            ' The grid sits in the 100 percent section, so it gets all height below the 97 px
            ' band.
            vs(1).AddViewColumn(New ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})
            ' A 100 percent row inside the 100 percent section lets the grid grow with the panel's
            ' height.
            vs(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
            ' The grid's 6 px bottom padding keeps it off the column's bottom edge, on top of the
            ' column's own 10 px padding.
            vs(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.StocktakeAssetAuditGrid, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

            ' At the minimum height of 447, the grid section gets 447 − 97 = 350 px.
            Dim p As New Panel(vs)
            ' With AutoScroll on, a client area narrower than 1150 or shorter than 447 scrolls
            ' rather than shrinks.
            p.AutoScrollMinSize = New Size(1150, 447)
            ' AutoScroll must be on for AutoScrollMinSize to produce scroll bars rather than a
            ' squeezed band.
            p.AutoScroll = True

            ' The returned panel becomes the "StocktakeAssetAudit" tab.
            Return p


        End Function

        ''' <summary>
        ''' Builds the stock location tab: a grid over the full height, apart from a 35 px footer
        ''' with Cancel and Save.
        ''' </summary>
        Private Function GetStocktakeStockLocationPanel() As Panel

            ' Here vs(0) is the grid and vs(1) is the footer. The grid section is added first, so
            ' it sits on top.
            Dim vs As New List(Of ViewSection)

            ' The 100 percent section takes all height except the 35 px footer. At the 240 px
            ' minimum that leaves 205.
            vs.Add(New ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})

            ' A full-width column with 10 px padding insets the grid from all four edges of the
            ' section.
            vs(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})
            ' The grid row takes 100 percent of the section's height, so the grid grows as the
            ' panel grows.
            vs(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
            ' The grid is the only cell, so it gets the full inner width.
            vs(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.StocktakeStockLocationGrid, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

            ' The footer is added after the grid section, so it is vs(1) and sits at the bottom.
            vs.Add(New ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 35})

            ' As on the Main tab, the footer column sets nothing, so the buttons are not inset.
            vs(1).AddViewColumn(New ViewColumn())
            ' The 30 px row leaves 5 px of the 35 px footer.
            vs(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 30})
            ' The blank first cell sits left of the two buttons, as in the Main tab's footer.
            vs(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell())
            ' Cancel is 100 px wide with 10 px right padding before Save.
            vs(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.StocktakeStockLocationCancelButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 10, 0)})
            ' Save is the last cell in the row.
            vs(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.StocktakeStockLocationSaveButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 10, 0)})

            ' The Panel is built from both sections once they are filled.
            Dim p As New Panel(vs)
            ' With AutoScroll on, a client area narrower than 1150 or shorter than 240 scrolls
            ' rather than shrinks.
            p.AutoScrollMinSize = New Size(1150, 240)
            ' AutoScroll keeps the 1150 × 240 minimum instead of letting the grid shrink below it.
            p.AutoScroll = True

            ' The returned panel becomes the "StocktakeStockLocation" tab.
            Return p

        End Function

        ''' <summary>
        ''' Builds the stock cage tab: a 39 px band with one button, the grid, and a 35 px footer
        ''' with Cancel and Save.
        ''' </summary>
        Private Function GetStocktakeStockLocation_StockCagePanel() As Panel

            ' In this tab, vs(0) is the button band, vs(1) is the grid and vs(2) is the footer,
            ' following add order.
            Dim vs As New List(Of ViewSection)

            ' 39 = 10 padding + one 29 px row + 10 padding.
            vs.Add(New ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 39})

            ' The grid section takes the height left after the 39 px band and the 35 px footer.
            vs.Add(New ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})

            ' Inside the padding this column is 180 wide, which holds the 160 px button.
            vs(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 200, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})
            ' One 29 px row makes up the band's 39 px together with the 10 px top and bottom
            ' padding.
            vs(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            ' The 160 px button leaves 20 px of the 180 inner width.
            vs(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.StocktakeStockLocation_StockCage_ViewStocktake_StocktakeStockLocationButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            ' The spacer column fills the width right of the 200 px button column.
            vs(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})
            ' The spacer's row is a fixed 29 px, the same height as the button row beside it.
            vs(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            ' The blank cell is the spacer column's only content.
            vs(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell() With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})

            ' The grid column has 10 px padding, matching the other grid tabs.
            vs(1).AddViewColumn(New ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})
            ' A 100 percent row lets the grid take all of its section's height.
            vs(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
            ' The grid fills the whole row, leaving 6 px below it.
            vs(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.StocktakeStockLocation_StockCageGrid, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

            ' This is the third section added, so it is vs(2). As a fixed 35 px footer, it leaves
            ' the grid section the remaining height.
            vs.Add(New ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 35})

            ' The footer column sets nothing, as in the other footers.
            vs(2).AddViewColumn(New ViewColumn())
            ' The 30 px row leaves 5 px of the 35 px footer.
            vs(2).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 30})
            ' The blank first cell precedes the two fixed 100 px buttons.
            vs(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell())
            ' Cancel's 10 px right padding separates it from Save.
            vs(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.StocktakeStockLocation_StockCageCancelButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 10, 0)})
            ' Save is the last cell in the footer row.
            vs(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.StocktakeStockLocation_StockCageSaveButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 10, 0)})

            ' The Panel is built from all three sections once they are filled.
            Dim p As New Panel(vs)
            ' At 269 px, the 39 px band and the 35 px footer leave 195 px for the grid section.
            p.AutoScrollMinSize = New Size(1150, 269)
            ' AutoScroll makes the 1150 × 269 minimum take effect.
            p.AutoScroll = True

            ' The returned panel becomes the "StocktakeStockLocation_StockCage" tab.
            Return p

        End Function

        ''' <summary>
        ''' Builds the dispatch pallet tab, with the same shape as the stock location tab: a grid
        ''' plus a 35 px footer with Cancel and Save.
        ''' </summary>
        Private Function GetStocktakeStockLocation_DispatchPalletPanel() As Panel

            ' Here vs(0) is the grid and vs(1) is the footer, the same order as in the stock
            ' location tab.
            Dim vs As New List(Of ViewSection)

            ' The grid section takes all height except the 35 px footer.
            vs.Add(New ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})

            ' The 10 px column padding insets the grid.
            vs(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})
            ' A 100 percent row lets the grid grow vertically.
            vs(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
            ' The dispatch pallet grid is the section's only cell.
            vs(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.StocktakeStockLocation_DispatchPalletGrid, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

            ' The fixed 35 px footer is added second, so it sits below the grid.
            vs.Add(New ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 35})

            ' The footer column sets no width or padding.
            vs(1).AddViewColumn(New ViewColumn())
            ' The 30 px button row leaves 5 px of the footer.
            vs(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 30})
            ' The blank first cell sits left of Cancel and Save.
            vs(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell())
            ' Cancel is 100 px wide, with 10 px right padding.
            vs(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.StocktakeStockLocation_DispatchPalletCancelButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 10, 0)})
            ' Save ends the row.
            vs(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.StocktakeStockLocation_DispatchPalletSaveButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 10, 0)})

            ' The Panel is built from the finished sections.
            Dim p As New Panel(vs)
            ' The minimum of 1150 × 240 matches the stock location tab. It leaves 205 px for the
            ' grid section.
            p.AutoScrollMinSize = New Size(1150, 240)
            ' AutoScroll applies the minimum size.
            p.AutoScroll = True

            ' The returned panel becomes the "StocktakeStockLocation_DispatchPallet" tab.
            Return p

        End Function

        ''' <summary>
        ''' Builds the item tab. Edit and export buttons, a spacer and a 500 px column with stock
        ''' location and status filters sit above the grid.
        ''' </summary>
        Private Function GetStocktakeItemPanel() As Panel

            ' In this tab, vs(0) is the 68 px band and vs(1) is the grid. Both are added before
            ' they are filled.
            Dim vs As New List(Of ViewSection)

            ' The band is fixed at 68 px and does not grow when the panel gets taller.
            vs.Add(New ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 68})

            ' The grid section takes all height below the 68 px band.
            vs.Add(New ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})

            ' Inside the padding this column is 180 wide, which holds the 160 px buttons.
            vs(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 200, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})
            ' The first button row holds the edit button.
            vs(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            ' The 160 px button leaves 20 px of the 180 inner width.
            vs(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.StocktakeItem_EditStocktakeItemButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            ' The second row holds the export button under the edit button.
            vs(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            ' The export button has the same 160 px width, so the two buttons line up.
            vs(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.StocktakeItem_ExportStocktakeItemToExcelButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            ' The spacer column takes the width between the 200 and 500 px columns, which is 450
            ' px at 1150 wide.
            vs(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})
            ' The spacer has one 29 px row.
            vs(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            ' The blank cell is the spacer column's only content.
            vs(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell() With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})
            ' Inside the padding this column is 480 wide. The 165 px labels leave 315 for each
            ' filter combo box.
            vs(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 500, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})
            ' The first filter row holds the stock location filter.
            vs(0).ViewColumns(2).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            ' Both filter labels are 165 px, so the two combo boxes start at the same x.
            vs(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.StocktakeItem_StocktakeStockLocationIDFilterComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 165, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            ' This combo box takes the remaining 315 px.
            vs(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.StocktakeItem_StocktakeStockLocationIDFilterComboBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            ' The second filter row holds the item status filter.
            vs(0).ViewColumns(2).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            vs(0).ViewColumns(2).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.StocktakeItem_StocktakeItemStatusIDFilterComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 165, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            ' This combo box also gets 315 px and lines up with the one above.
            vs(0).ViewColumns(2).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.StocktakeItem_StocktakeItemStatusIDFilterComboBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

            ' The grid column has 10 px padding on every side.
            vs(1).AddViewColumn(New ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})
            ' A 100 percent row lets the grid use all of the section's height.
            vs(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
            ' The item grid is the only cell in the grid section.
            vs(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.StocktakeItemGrid, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

            ' The Panel is built from both sections once they are filled.
            Dim p As New Panel(vs)
            ' At 258 px, the 68 px band leaves 190 px for the grid section.
            p.AutoScrollMinSize = New Size(1150, 258)
            ' AutoScroll applies the minimum size.
            p.AutoScroll = True

            ' The returned panel becomes the "StocktakeItem" tab.
            Return p

        End Function


        ''' <summary>
        ''' Builds the asset tab, shaped like the item tab but with a 600 px filter column.
        ''' </summary>
        Private Function GetStocktakeAssetPanel() As Panel

            ' Here vs(0) is the band and vs(1) is the grid, the same arrangement as the item tab.
            Dim vs As New List(Of ViewSection)

            ' The band is the same fixed 68 px as in the item tab.
            vs.Add(New ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 68})

            ' The grid section takes the rest of the height.
            vs.Add(New ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})

            ' The button column is 200 px, with 180 px inside its padding.
            vs(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 200, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})
            ' The first button row holds the edit button.
            vs(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            ' The 160 px edit button leaves 20 px unused.
            vs(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.StocktakeAsset_EditStocktakeAssetButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            ' The second row holds the export button.
            vs(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            ' The export button matches the edit button's width.
            vs(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.StocktakeAsset_ExportStocktakeAssetToExcelButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            ' With 200 + 600 px fixed, the spacer gets 350 px at 1150 wide.
            vs(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})
            ' The spacer has one 29 px row.
            vs(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            ' The blank cell keeps the spacer column non-empty.
            vs(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell() With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})
            ' Inside the padding this column is 580 wide. The 190 px labels leave 390 for each
            ' filter combo box.
            vs(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 600, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})
            ' The first filter row holds the stock location filter.
            vs(0).ViewColumns(2).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            ' The 190 px label is wider than the item tab's 165.
            vs(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.StocktakeAsset_StocktakeStockLocationIDFilterComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 190, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            ' This combo box gets 580 − 190 = 390 px.
            vs(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.StocktakeAsset_StocktakeStockLocationIDFilterComboBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            ' The second filter row holds the item status filter.
            vs(0).ViewColumns(2).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            vs(0).ViewColumns(2).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.StocktakeAsset_StocktakeItemStatusIDFilterComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 190, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            ' The status combo box also gets 390 px and lines up with the one above.
            vs(0).ViewColumns(2).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.StocktakeAsset_StocktakeItemStatusIDFilterComboBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

            ' The grid column has 10 px padding.
            vs(1).AddViewColumn(New ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})
            ' A 100 percent row lets the grid fill the section's height.
            vs(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
            ' The asset grid is the section's only cell.
            vs(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.StocktakeAssetGrid, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

            ' The Panel is built from both sections.
            Dim p As New Panel(vs)
            ' At 258 px, the 68 px band leaves 190 px for the grid.
            p.AutoScrollMinSize = New Size(1150, 258)
            ' AutoScroll applies the minimum size.
            p.AutoScroll = True

            ' The returned panel becomes the "StocktakeAsset" tab.
            Return p

        End Function

        ''' <summary>
        ''' Builds the movement tab. An export button, a spacer and a single stock location filter
        ''' sit above the grid, with no footer.
        ''' </summary>
        Private Function GetMovementPanel() As Panel

            ' Here vs(0) is the 39 px band and vs(1) is the grid. There is no footer section.
            Dim vs As New List(Of ViewSection)

            ' 39 = 10 padding + one 29 px row + 10 padding.
            vs.Add(New ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 39})

            ' Without a footer, the grid section takes all height below the band.
            vs.Add(New ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})

            ' The button column is 200 px, with 180 inside its padding.
            vs(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 200, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})
            ' The band's single 29 px row holds the export button.
            vs(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            ' The 160 px export button leaves 20 px unused.
            vs(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Movement_ExportMovementToExcelButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            ' The spacer fills the width between the 200 and 500 px columns, which is 450 px at
            ' 1150 wide.
            vs(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})
            ' The spacer's row matches the 29 px button row.
            vs(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            ' The blank cell is the spacer's only content.
            vs(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell() With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})
            ' Inside the padding this column is 480 wide. The 150 px label leaves 330 for the
            ' filter combo box.
            vs(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 500, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})
            ' The filter column has one row, matching the single-row band.
            vs(0).ViewColumns(2).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            ' The 150 px label is narrower than the 165 used by the stock location movement tab.
            vs(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Movement_StocktakeStockLocationIDFilterComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            ' This combo box takes the 330 px the label leaves.
            vs(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Movement_StocktakeStockLocationIDFilterComboBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

            ' The grid column has 10 px padding.
            vs(1).AddViewColumn(New ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})
            ' A 100 percent row lets the grid fill its section.
            vs(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
            ' The movement grid is the section's only cell.
            vs(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MovementGrid, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

            ' The Panel is built from both sections.
            Dim p As New Panel(vs)
            ' At 229 px, the 39 px band leaves 190 px for the grid section.
            p.AutoScrollMinSize = New Size(1150, 229)
            ' AutoScroll applies the minimum size.
            p.AutoScroll = True

            ' The returned panel becomes the "Movement" tab.
            Return p

        End Function

        ''' <summary>
        ''' Builds the stock location movement tab, shaped like the movement tab. Its 165 px filter
        ''' label leaves 315 for the combo box.
        ''' </summary>
        Private Function GetStockLocationMovementPanel() As Panel

            ' Here vs(0) is the band and vs(1) is the grid, with no footer, as in the movement
            ' tab.
            Dim vs As New List(Of ViewSection)

            ' 39 = 10 padding + one 29 px row + 10 padding.
            vs.Add(New ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 39})

            ' The grid section takes all height below the 39 px band.
            vs.Add(New ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})

            ' The button column is 200 px, with 180 inside its padding.
            vs(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 200, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})
            ' The band's only row is 29 px.
            vs(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            ' The 160 px export button leaves 20 px unused.
            vs(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.StockLocationMovement_ExportStockLocationMovementToExcelButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            ' The spacer gets 450 px at 1150 wide.
            vs(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})
            ' The spacer's row matches the 29 px button row.
            vs(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            ' The blank cell keeps the spacer column non-empty.
            vs(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell() With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})
            ' The filter column is 500 px, with 480 px inside its padding.
            vs(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 500, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})
            ' The filter column has one row.
            vs(0).ViewColumns(2).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            ' The 165 px label is 15 px wider than the movement tab's.
            vs(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.StockLocationMovement_StocktakeStockLocationIDFilterComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 165, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            ' This combo box gets 480 − 165 = 315 px.
            vs(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.StockLocationMovement_StocktakeStockLocationIDFilterComboBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

            ' The grid column has 10 px padding.
            vs(1).AddViewColumn(New ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})
            ' A 100 percent row lets the grid fill its section.
            vs(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
            ' The stock location movement grid is the section's only cell.
            vs(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.StockLocationMovementGrid, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

            ' The Panel is built from both sections.
            Dim p As New Panel(vs)
            ' At 229 px, the 39 px band leaves 190 px for the grid section.
            p.AutoScrollMinSize = New Size(1150, 229)
            ' AutoScroll applies the minimum size.
            p.AutoScroll = True

            ' The returned panel becomes the "StockLocationMovement" tab, the last one
            ' CreateScreen adds.
            Return p

        End Function

    End Class

End Namespace
