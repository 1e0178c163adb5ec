' Builds the layout of the client details main tab and returns it as a scrollable panel. The
' layout is a tree of sections, columns, rows and cells, and each cell holds one of the controls
' found in _cfg.Fields or is left empty as a spacer. Rows and columns are reached by position
' right after they are added, so the order of the AddViewRow and AddViewColumn calls decides which
' index every later cell uses. The first section fills the height and has four columns: client
' fields with a type grid, a narrow gap, address and key contact fields, and a stretching filler.
' The second section is a fixed-height footer holding the Cancel and Save buttons.
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views

Imports GALROREN.Main.Diagnostics
Imports GALROREN.Common.Cache
Imports GALROREN.Common.Enumerations
Imports GALROREN.Common.Models
Imports Telerik.WinControls.UI
Imports System.Windows.Forms

Namespace Client.Details
    Partial Public Class View

#Region "Layout"

        ''' <summary>
        ''' Each call builds a fresh section tree and a new Panel, reading the controls from
        ''' _cfg.Fields as they are at that moment. Two calls give two panels that reference the
        ''' same control objects.
        ''' </summary>
        Private Function GetMainPanel() As RalnoRo.WinForms.Layout.Panels.Panel

            'Main panel
            Dim mainSections As New List(Of ViewSection)

            'Form and columns
            mainSections.Add(New ViewSection() With {.HeightSizeType = System.Windows.Forms.SizeType.Percent, .Height = 100})
            ' Column 0 is fixed at 620 px with 10 px padding on every side. Every label cell in
            ' this column is 350 px wide, so all inputs start at the same x position.
            mainSections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 620, .Padding = New Padding(10, 10, 10, 10)})

            'Client Group
            mainSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
            ' Each field row is 29 px high and pairs a fixed label cell with an input cell. A 100
            ' percent input cell takes whatever width is left in the column after the 350 px
            ' label. The Padding order is left, top, right, bottom, so the 6 px bottom padding
            ' leaves a gap between stacked rows.
            mainSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ClientNameTextBox_Label, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 350, .Padding = New Padding(0, 0, 0, 6)})
            mainSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ClientNameTextBox, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            ' ViewRows(1) is the row added on this line, because rows are indexed in the order
            ' they are added. Inserting a new row earlier in this column shifts every later
            ' ViewRows index by one, and each of those indexes must then be renumbered.
            mainSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
            mainSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ClientRefTextBox_Label, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 350, .Padding = New Padding(0, 0, 0, 6)})
            ' The reference box is held to 60 px. The empty 100 percent cell after it takes the
            ' rest of the row, so the box does not stretch.
            mainSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ClientRefTextBox, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 60, .Padding = New Padding(0, 0, 0, 6)})
            mainSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100})

            mainSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
            ' Row 2 repeats the label and stretching input pattern used in row 0.
            mainSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ClientTextTextBox_Label, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 350, .Padding = New Padding(0, 0, 0, 6)})
            mainSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ClientTextTextBox, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            mainSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
            ' Row 3 holds a label, then a checkbox, then a button, then a filler, so the row has
            ' four cells instead of two.
            mainSections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HasServiceContractCheckBox_Label, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 350, .Padding = New Padding(0, 0, 0, 6)})
            ' The checkbox cell is 20 px, just wide enough for the box, so the button can sit
            ' right next to it.
            mainSections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HasServiceContractCheckBox, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 20, .Padding = New Padding(0, 0, 0, 6)})
            ' The button cell is 37 px and has 6 px of left padding to keep it apart from the
            ' checkbox. The filler on the next line stops the button from widening.
            mainSections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Main_ViewServiceContractButton, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 37, .Padding = New Padding(6, 0, 0, 6)})
            mainSections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell() With {.WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100})


            ' Rows 4 to 8 go back to the two-cell label and input pattern. A checkbox given a 100
            ' percent cell fills the rest of the row, but only the box itself is drawn.
            mainSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
            mainSections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HasActiveConfirmedServiceContractCheckBox_Label, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 350, .Padding = New Padding(0, 0, 0, 6)})
            mainSections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HasActiveConfirmedServiceContractCheckBox, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            mainSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
            mainSections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.TrackingCodePrefixTextBox_Label, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 350, .Padding = New Padding(0, 0, 0, 6)})
            ' The prefix box is fixed at 60 px like the reference box, and the next line's empty
            ' percent cell takes up the remaining width.
            mainSections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.TrackingCodePrefixTextBox, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 60, .Padding = New Padding(0, 0, 0, 6)})
            mainSections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell() With {.WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100})

            mainSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
            mainSections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.IsForeignAssetCheckInPhotoReqCheckBox_Label, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 350, .Padding = New Padding(0, 0, 0, 6)})
            ' Each checkbox row from here to row 8 has the same 350 px label width, which keeps
            ' the boxes in one vertical line.
            mainSections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.IsForeignAssetCheckInPhotoReqCheckBox, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            mainSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
            mainSections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.IsMixedRepatStockCageCheckBox_Label, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 350, .Padding = New Padding(0, 0, 0, 6)})
            mainSections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.IsMixedRepatStockCageCheckBox, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            mainSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
            mainSections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.IsActiveCheckBox_Label, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 350, .Padding = New Padding(0, 0, 0, 6)})
            ' Row 8 is the last fixed-height row in column 0. Nine 29 px rows come to 9 × 29 = 261
            ' px above the grid.
            mainSections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.IsActiveCheckBox, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            'Client Type grid.
            mainSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Percent, .Height = 100})
            ' This is the only percent-height row in column 0, so the grid gets all the vertical
            ' space left below the 261 px of fields. Its 100 percent width fills the column's
            ' inner width.
            mainSections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ClientTypeItemGrid, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            'Address Group
            mainSections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 50, .Padding = New Padding(10, 10, 10, 10)})
            mainSections(0).ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Percent, .Height = 100})
            ' The empty cell gives the gap column its single row a cell, matching the shape of the
            ' other columns.
            mainSections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell() With {.WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100})
            ' Column 2 is fixed at 450 px. Its label cells are 140 px, so the address and contact
            ' inputs start at one shared x position inside this column.
            mainSections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 450, .Padding = New Padding(10, 10, 10, 10)})
            mainSections(0).ViewColumns(2).AddViewRow(New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
            mainSections(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Address1TextBox_Label, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 140, .Padding = New Padding(0, 0, 0, 6)})
            mainSections(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Address1TextBox, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            mainSections(0).ViewColumns(2).AddViewRow(New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
            mainSections(0).ViewColumns(2).ViewRows(1).ViewCells.Add(New ViewCell() With {.WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 140})
            mainSections(0).ViewColumns(2).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Address2TextBox, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            mainSections(0).ViewColumns(2).AddViewRow(New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
            mainSections(0).ViewColumns(2).ViewRows(2).ViewCells.Add(New ViewCell() With {.WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 140})
            mainSections(0).ViewColumns(2).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Address3TextBox, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            mainSections(0).ViewColumns(2).AddViewRow(New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
            ' The town, county and postcode rows go back to the label and input pair, using the
            ' same 140 px label width.
            mainSections(0).ViewColumns(2).ViewRows(3).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.TownTextBox_Label, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 140, .Padding = New Padding(0, 0, 0, 6)})
            mainSections(0).ViewColumns(2).ViewRows(3).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.TownTextBox, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            mainSections(0).ViewColumns(2).AddViewRow(New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
            mainSections(0).ViewColumns(2).ViewRows(4).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.CountyTextBox_Label, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 140, .Padding = New Padding(0, 0, 0, 6)})
            mainSections(0).ViewColumns(2).ViewRows(4).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.CountyTextBox, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            mainSections(0).ViewColumns(2).AddViewRow(New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
            mainSections(0).ViewColumns(2).ViewRows(5).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.PostcodeTextBox_Label, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 140, .Padding = New Padding(0, 0, 0, 6)})
            mainSections(0).ViewColumns(2).ViewRows(5).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.PostcodeTextBox, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            mainSections(0).ViewColumns(2).AddViewRow(New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
            ' The 134 px spacer plus the button cell's 6 px left padding gives 134 + 6 = 140 px.
            ' This puts the button's left edge in line with the input boxes above it.
            mainSections(0).ViewColumns(2).ViewRows(6).ViewCells.Add(New ViewCell() With {.WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 134})
            mainSections(0).ViewColumns(2).ViewRows(6).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Main_EditAddressButton, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(6, 0, 0, 6)})
            ' Row 7 holds one empty stretching cell. It leaves a blank 29 px gap between the
            ' address rows and the contact rows.
            mainSections(0).ViewColumns(2).AddViewRow(New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
            mainSections(0).ViewColumns(2).ViewRows(7).ViewCells.Add(New ViewCell() With {.WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100})
            'Contact Details Groups
            mainSections(0).ViewColumns(2).AddViewRow(New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
            ' The contact rows continue at ViewRows(8) in column 2, straight after the blank gap
            ' row. They use the same 140 px label and stretching input pattern.
            mainSections(0).ViewColumns(2).ViewRows(8).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.KeyContactNameTextBox_Label, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 140, .Padding = New Padding(0, 0, 0, 6)})
            mainSections(0).ViewColumns(2).ViewRows(8).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.KeyContactNameTextBox, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            mainSections(0).ViewColumns(2).AddViewRow(New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
            mainSections(0).ViewColumns(2).ViewRows(9).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.KeyContactEmailTextBox_Label, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 140, .Padding = New Padding(0, 0, 0, 6)})
            mainSections(0).ViewColumns(2).ViewRows(9).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.KeyContactEmailTextBox, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            mainSections(0).ViewColumns(2).AddViewRow(New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
            ' Row 10 is the last row of column 2. The column has no percent-height row, so any
            ' height below its eleven 29 px rows is left unused.
            mainSections(0).ViewColumns(2).ViewRows(10).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.KeyContactPhoneTextBox_Label, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 140, .Padding = New Padding(0, 0, 0, 6)})
            mainSections(0).ViewColumns(2).ViewRows(10).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.KeyContactPhoneTextBox, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            ' Column 3 is 100 percent wide and takes any width beyond the fixed columns. Those
            ' fixed columns total 620 + 50 + 450 = 1120 px before padding, so widening the window
            ' only widens this empty column.
            mainSections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            mainSections(0).ViewColumns(3).AddViewRow(New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Percent, .Height = 100})
            ' The empty full-size cell is all column 3 holds, so it acts only as filler.
            mainSections(0).ViewColumns(3).ViewRows(0).ViewCells.Add(New ViewCell() With {.WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100})

            ' The second section is fixed at 35 px, while the first section's 100 percent height
            ' gives it everything else. This keeps the footer at the bottom as the panel grows.
            mainSections.Add(New ViewSection() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 35})

            'Buttons Footer
            mainSections(1).AddViewColumn(New ViewColumn())
            ' The footer's single column is created with no size settings. Its one row is fixed at
            ' 30 px, inside the 35 px section.
            mainSections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 30})
            ' The first footer cell has no control and no size settings. It sits to the left of
            ' the two buttons, so they follow it in the row.
            mainSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell())
            ' Both buttons are 100 px wide with 10 px right padding. Cancel is added before Save,
            ' so Cancel appears on the left.
            mainSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
            mainSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})


            'Main Screen Panel Object
            Dim mainscreenPanel As New RalnoRo.WinForms.Layout.Panels.Panel(mainSections)
            ' In WinForms auto-scrolling, scroll bars appear when the panel's client area is
            ' smaller than this 1150 × 447 size. Below that size, the fixed-width columns scroll
            ' instead of being squeezed.
            mainscreenPanel.AutoScrollMinSize = New System.Drawing.Size(1150, 447)
            mainscreenPanel.AutoScroll = True

            ' The panel is returned without being added to any parent, so placing it on the form
            ' is left to the caller.
            Return mainscreenPanel

        End Function

#End Region



    End Class
End Namespace
