' Builds the WinForms layout for a pick list detail screen out of nested ViewSection, ViewColumn,
' ViewRow and ViewCell objects, placing controls that come from the injected Configuration's
' Fields. CreateScreen makes a fixed-height header with title labels and the pick list action
' buttons, then a content section whose single cell hosts the tab dock. Before adding that cell it
' builds three tab panels through the private Get...Panel methods and registers them under the
' keys "Main", "PickListItem" and "StockLocationMovement". Initialise selects the tab by the
' "Main" key, so that string is shared between the two public methods and must stay identical in
' both.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views

Namespace PickList.Details
    ''' <summary>
    ''' Holds no state but the configuration. Every control it places, except the separator in the
    ''' main tab, is owned by _cfg.Fields and is only positioned here, so building the screen a
    ''' second time reuses the same control instances.
    ''' </summary>
    Public Class View
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Stores the configuration without checking it. A Nothing argument shows up only later, as
        ''' a NullReferenceException on the first _cfg.Fields access in Initialise or CreateScreen.
        ''' </summary>
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Selects the tab by the same "Main" key that CreateScreen passes to AddTabToTabDock. The
        ''' key must match exactly for the main details panel to be the one brought forward.
        ''' </summary>
        Public Sub Initialise()
            _cfg.Fields.Tabs.SelectTab("Main")
        End Sub

        ''' <summary>
        ''' Assembles the screen as two sections: a 118 px header and a content section holding the
        ''' tab dock. The three tab panels are registered with _cfg.Fields.Tabs as a side effect
        ''' before the dock itself is placed in the layout.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel
            ' Sections, columns, rows and cells are all addressed by position, such as s(0) or
            ' ViewRows(2), which relies on each Add call appending in order. Inserting an element
            ' means renumbering every index after it.
            Dim s As New List(Of ViewSection)
            ' The header's three rows are 32 + 32 + 29 = 93 px. With the column's 10 px top and
            ' bottom padding that comes to 113 px, which fits inside this 118 px section.
            s.Add(New ViewSection With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 118})
            ' Takes its colours from MAINFORMSV and tags the column with the library's
            ' HEADER_PANEL id.
            s(0).AddViewColumn(
                New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                                     .BackColor = MAINFORMSV.ApplicationColor,
                                     .ForeColor = MAINFORMSV.ForeColor,
                                     .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})

            s(0).ViewColumns(0).AddViewRow(
                New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 32})
            ' The title takes the percentage width left beside the user info label, which is
            ' pinned at 300 px on the right of the same row.
            s(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
                New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})

            s(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
                New ViewCell With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 300})

            ' The second header row holds only the subtitle, stretched across the full width at
            ' 100 percent.
            s(0).ViewColumns(0).AddViewRow(
                New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 32})
            s(0).ViewColumns(0).ViewRows(1).ViewCells.Add(
                New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})

            ' This 29 px row holds the five pick list action buttons in a fixed left-to-right
            ' order: Cancel, Abort, Confirm, Complete, Print Label.
            s(0).ViewColumns(0).AddViewRow(
                New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})

            ' Each button cell is 160 px with 10 px of right padding to space it from the next
            ' one. The five cells together claim 800 px.
            s(0).ViewColumns(0).ViewRows(2).ViewCells.Add(
                New ViewCell With {.Control = _cfg.Fields.PickList_CancelButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New Windows.Forms.Padding(0, 0, 10, 0)})
            s(0).ViewColumns(0).ViewRows(2).ViewCells.Add(
                New ViewCell With {.Control = _cfg.Fields.PickList_AbortButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New Windows.Forms.Padding(0, 0, 10, 0)})
            s(0).ViewColumns(0).ViewRows(2).ViewCells.Add(
                New ViewCell With {.Control = _cfg.Fields.PickList_ConfirmButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New Windows.Forms.Padding(0, 0, 10, 0)})
            s(0).ViewColumns(0).ViewRows(2).ViewCells.Add(
                New ViewCell With {.Control = _cfg.Fields.PickList_CompleteButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New Windows.Forms.Padding(0, 0, 10, 0)})
            s(0).ViewColumns(0).ViewRows(2).ViewCells.Add(
                New ViewCell With {.Control = _cfg.Fields.PrintLabelButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New Windows.Forms.Padding(0, 0, 10, 0)})

            ' This cell has no control and no size set. It comes after the buttons, so any
            ' leftover row width falls to it instead of stretching a button.
            s(0).ViewColumns(0).ViewRows(2).ViewCells.Add(
                New ViewCell())

            ' The content section gets no height settings, unlike the 118 px header, and is left
            ' to the library's default sizing below the header.
            s.Add(New ViewSection)
            s(1).AddViewColumn(
                New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

            ' The tabs are registered in this order before the dock is placed. Each Get...Panel
            ' call builds a fresh panel, so calling CreateScreen again registers new panels under
            ' the same three keys.
            _cfg.Fields.Tabs.AddTabToTabDock("Main", GetMainPanel())
            _cfg.Fields.Tabs.AddTabToTabDock("PickListItem", GetPickListItemPanel())
            _cfg.Fields.Tabs.AddTabToTabDock("StockLocationMovement", GetStockLocationMovementPanel())

            ' The single cell hosts the dock control that now carries the three tab panels
            ' registered above.
            s(1).ViewColumns(0).AddViewRow(
                New ViewRow With {
                    .ViewCells = New List(Of ViewCell) From {
                        New ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}}})

            ' The section list becomes the top-level LayoutPanel, tagged with the library's
            ' SCREEN_PANEL id.
            Return New LayoutPanel(s) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
        End Function

        ''' <summary>
        ''' Builds the main details tab as three columns in one full-height section: a 550 px form
        ''' column, a 550 px notes column and a filler column. Below them sits a 35 px footer with
        ''' Cancel and Save.
        ''' </summary>
        Private Function GetMainPanel() As Panels.Panel
            Dim s As New List(Of ViewSection)
            s.Add(New ViewSection With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})

            ' The form column is fixed at 550 px with 10 px padding on every side. All of its rows
            ' are 29 px, each with 6 px of bottom padding on its cells.
            s(0).AddViewColumn(
                New ViewColumn With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 550, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})

            s(0).ViewColumns(0).AddViewRow(
                New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            ' In row 0 the fixed cells are 180 + 90 + 70 = 340 px of the 550 px column. The status
            ' name box, at 100 percent, gets what remains.
            s(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
                New ViewCell With {.Control = _cfg.Fields.PickListRefTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 180, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            s(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
                New ViewCell With {.Control = _cfg.Fields.PickListRefTextBox, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 90, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

            ' The 15 px left padding separates the status label from the reference box before it
            ' in the same row.
            s(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
                New ViewCell With {.Control = _cfg.Fields.PickListStatusNameTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 70, .Padding = New Windows.Forms.Padding(15, 0, 0, 6)})

            s(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
                New ViewCell With {.Control = _cfg.Fields.PickListStatusNameTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

            s(0).ViewColumns(0).AddViewRow(
                New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            s(0).ViewColumns(0).ViewRows(1).ViewCells.Add(
                New ViewCell With {.Control = _cfg.Fields.FromLocationIDComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 180, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            s(0).ViewColumns(0).ViewRows(1).ViewCells.Add(
                New ViewCell With {.Control = _cfg.Fields.FromLocationIDComboBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

            ' Rows 1 through 4 follow one pattern: a 180 px label and a combo box stretched across
            ' the rest, for the from and to location and stock location.
            s(0).ViewColumns(0).AddViewRow(
                New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            s(0).ViewColumns(0).ViewRows(2).ViewCells.Add(
                New ViewCell With {.Control = _cfg.Fields.FromStockLocationIDComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 180, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            s(0).ViewColumns(0).ViewRows(2).ViewCells.Add(
                New ViewCell With {.Control = _cfg.Fields.FromStockLocationIDComboBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

            s(0).ViewColumns(0).AddViewRow(
                New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            s(0).ViewColumns(0).ViewRows(3).ViewCells.Add(
                New ViewCell With {.Control = _cfg.Fields.ToLocationIDComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 180, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            s(0).ViewColumns(0).ViewRows(3).ViewCells.Add(
                New ViewCell With {.Control = _cfg.Fields.ToLocationIDComboBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

            s(0).ViewColumns(0).AddViewRow(
                New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            s(0).ViewColumns(0).ViewRows(4).ViewCells.Add(
                New ViewCell With {.Control = _cfg.Fields.ToStockLocationIDComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 180, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            s(0).ViewColumns(0).ViewRows(4).ViewCells.Add(
                New ViewCell With {.Control = _cfg.Fields.ToStockLocationIDComboBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

            s(0).ViewColumns(0).AddViewRow(
                New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            s(0).ViewColumns(0).ViewRows(5).ViewCells.Add(
                New ViewCell With {.Control = _cfg.Fields.VehicleRegTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 180, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            s(0).ViewColumns(0).ViewRows(5).ViewCells.Add(
                New ViewCell With {.Control = _cfg.Fields.VehicleRegTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

            s(0).ViewColumns(0).AddViewRow(
                New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            s(0).ViewColumns(0).ViewRows(6).ViewCells.Add(
                New ViewCell With {.Control = _cfg.Fields.PickDateTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 180, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            s(0).ViewColumns(0).ViewRows(6).ViewCells.Add(
                New ViewCell With {.Control = _cfg.Fields.PickDateTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

            ' Row 7 holds a visual break between the editable fields above and the audit text
            ' boxes below.
            s(0).ViewColumns(0).AddViewRow(
                New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            ' The separator is created here rather than taken from _cfg.Fields, so each call makes
            ' a new instance.
            s(0).ViewColumns(0).ViewRows(7).ViewCells.Add(
                New ViewCell With {.Control = New RalnoRo.WinForms.Controls.Separators.Separator, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

            s(0).ViewColumns(0).AddViewRow(
                New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            ' From row 8 on, labels narrow to 90 px, half the 180 px used in rows 0 to 6, so these
            ' text boxes start further left.
            s(0).ViewColumns(0).ViewRows(8).ViewCells.Add(
                New ViewCell With {.Control = _cfg.Fields.AddedTextTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 90, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            s(0).ViewColumns(0).ViewRows(8).ViewCells.Add(
                New ViewCell With {.Control = _cfg.Fields.AddedTextTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

            s(0).ViewColumns(0).AddViewRow(
                New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            s(0).ViewColumns(0).ViewRows(9).ViewCells.Add(
                New ViewCell With {.Control = _cfg.Fields.LastUpdatedTextTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 90, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            s(0).ViewColumns(0).ViewRows(9).ViewCells.Add(
                New ViewCell With {.Control = _cfg.Fields.LastUpdatedTextTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

            s(0).ViewColumns(0).AddViewRow(
                New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            s(0).ViewColumns(0).ViewRows(10).ViewCells.Add(
                New ViewCell With {.Control = _cfg.Fields.ConfirmedTextTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 90, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            s(0).ViewColumns(0).ViewRows(10).ViewCells.Add(
                New ViewCell With {.Control = _cfg.Fields.ConfirmedTextTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

            s(0).ViewColumns(0).AddViewRow(
                New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            s(0).ViewColumns(0).ViewRows(11).ViewCells.Add(
                New ViewCell With {.Control = _cfg.Fields.CompletedTextTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 90, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            s(0).ViewColumns(0).ViewRows(11).ViewCells.Add(
                New ViewCell With {.Control = _cfg.Fields.CompletedTextTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

            s(0).ViewColumns(0).AddViewRow(
                New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            s(0).ViewColumns(0).ViewRows(12).ViewCells.Add(
                New ViewCell With {.Control = _cfg.Fields.AbortedTextTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 90, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            s(0).ViewColumns(0).ViewRows(12).ViewCells.Add(
                New ViewCell With {.Control = _cfg.Fields.AbortedTextTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

            s(0).ViewColumns(0).AddViewRow(
                New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            ' Row 13 is the last of fourteen form rows; 14 × 29 = 406 px, the height given to the
            ' notes row in the next column.
            s(0).ViewColumns(0).ViewRows(13).ViewCells.Add(
                New ViewCell With {.Control = _cfg.Fields.CancelledTextTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 90, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})
            s(0).ViewColumns(0).ViewRows(13).ViewCells.Add(
                New ViewCell With {.Control = _cfg.Fields.CancelledTextTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

            ' The second column matches the first at 550 px wide with 10 px padding, so the notes
            ' area sits level with the form.
            s(0).AddViewColumn(New ViewColumn With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 550, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})

            ' 406 px equals the fourteen 29 px form rows, so the notes block ends where the form
            ' column ends.
            s(0).ViewColumns(1).AddViewRow(
                New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 406})

            ' The notes label is only 50 px wide, and the notes box fills the rest of the 550 px
            ' column.
            s(0).ViewColumns(1).ViewRows(0).ViewCells.Add(
                New ViewCell With {.Control = _cfg.Fields.NotesTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 50, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

            s(0).ViewColumns(1).ViewRows(0).ViewCells.Add(
                New ViewCell With {.Control = _cfg.Fields.NotesTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

            ' The third column takes the remaining width at 100 percent. Its single empty cell
            ' holds no control and only absorbs extra space to the right of the two fixed columns.
            s(0).AddViewColumn(
                New ViewColumn With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})

            s(0).ViewColumns(2).AddViewRow(
                New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
            s(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New ViewCell With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})

            ' The footer is a 35 px section containing one 30 px row.
            s.Add(
                New ViewSection With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 35})

            s(1).AddViewColumn(New ViewColumn)
            s(1).ViewColumns(0).AddViewRow(
                New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 30})
            ' This empty, unsized cell comes before the buttons. That places it to the left of
            ' Cancel and Save, while the buttons keep their fixed 100 px widths.
            s(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell)

            s(1).ViewColumns(0).ViewRows(0).ViewCells.Add(
                New ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 10, 0)})

            s(1).ViewColumns(0).ViewRows(0).ViewCells.Add(
                New ViewCell With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 10, 0)})

            ' AutoScroll with a 1150 by 447 minimum lets the tab scroll instead of compressing the
            ' fixed-width columns when the visible area is smaller.
            Return New Panels.Panel(s) With {.AutoScrollMinSize = New Size(1150, 447), .AutoScroll = True}
        End Function

        ''' <summary>
        ''' Builds the pick list item tab: a 97 px toolbar section above a full-height section that
        ''' holds only the item grid.
        ''' </summary>
        Private Function GetPickListItemPanel() As Panels.Panel
            Dim s As New List(Of ViewSection)
            ' The toolbar's three stacked 29 px rows total 87 px within this 97 px section.
            s.Add(New ViewSection With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 97})
            s.Add(New ViewSection With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})

            ' The first toolbar column is 260 px and stacks the three add buttons vertically, one
            ' per row.
            s(0).AddViewColumn(
                New ViewColumn With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 260, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})

            s(0).ViewColumns(0).AddViewRow(
                New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            s(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
                New ViewCell With {.Control = _cfg.Fields.PickListItem_AddPickListItemButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

            s(0).ViewColumns(0).AddViewRow(
                New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            s(0).ViewColumns(0).ViewRows(1).ViewCells.Add(
                New ViewCell With {.Control = _cfg.Fields.PickListItem_AddPickListItem_ReceivedButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

            s(0).ViewColumns(0).AddViewRow(
                New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            ' This button is 233 px, wider than the 160 px buttons above it, yet still within the
            ' 260 px column less its 10 px padding on each side.
            s(0).ViewColumns(0).ViewRows(2).ViewCells.Add(
                New ViewCell With {.Control = _cfg.Fields.PickListItem_AddPickListItem_UnexpectedButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 233, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

            ' The export button sits alone in a 200 px column of its own.
            s(0).AddViewColumn(New ViewColumn With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 200, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})

            s(0).ViewColumns(1).AddViewRow(
                New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            s(0).ViewColumns(1).ViewRows(0).ViewCells.Add(
                New ViewCell With {.Control = _cfg.Fields.PickListItem_ExportPickListItemListButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

            ' This 100 percent column holds one empty cell. It takes the spare width, which pushes
            ' the 500 px filter column to the right edge.
            s(0).AddViewColumn(New ViewColumn With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})

            s(0).ViewColumns(2).AddViewRow(
                New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            s(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New ViewCell With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})

            ' The filter column is fixed at 500 px. Its 150 px label leaves the rest for the
            ' status filter combo box.
            s(0).AddViewColumn(New ViewColumn With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 500, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})

            s(0).ViewColumns(3).AddViewRow(
                New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})

            s(0).ViewColumns(3).ViewRows(0).ViewCells.Add(
                New ViewCell With {.Control = _cfg.Fields.PickListItem_PickListItemStatusIDFilterComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

            s(0).ViewColumns(3).ViewRows(0).ViewCells.Add(
                New ViewCell With {.Control = _cfg.Fields.PickListItem_PickListItemStatusIDFilterComboBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

            ' The second section has one full-width, full-height column with one row, so the grid
            ' fills all space below the toolbar.
            s(1).AddViewColumn(
                New ViewColumn With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})

            s(1).ViewColumns(0).AddViewRow(
                New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})

            s(1).ViewColumns(0).ViewRows(0).ViewCells.Add(
                New ViewCell With {.Control = _cfg.Fields.PickListItemGrid, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

            ' Uses the same 1150 px minimum width as the other tabs, with a 316 px minimum height
            ' before scrollbars appear.
            Return New Panels.Panel(s) With {.AutoScrollMinSize = New Size(1150, 316), .AutoScroll = True}
        End Function

        ''' <summary>
        ''' Builds the stock location movement tab as a single full-size cell holding only the
        ''' movement grid, inside 10 px padding.
        ''' </summary>
        Private Function GetStockLocationMovementPanel() As Panels.Panel
            Dim s As New List(Of ViewSection)
            s.Add(New ViewSection With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})

            s(0).AddViewColumn(New ViewColumn With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})

            s(0).ViewColumns(0).AddViewRow(
                New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})

            s(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
                New ViewCell With {.Control = _cfg.Fields.StockLocationMovementGrid, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)})

            ' Only the minimum height differs from the other tabs, 200 px here, while the minimum
            ' width stays 1150 px.
            Return New Panels.Panel(s) With {.AutoScrollMinSize = New Size(1150, 200), .AutoScroll = True}
        End Function
    End Class
End Namespace
