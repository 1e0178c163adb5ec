Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Layout.Panels

Namespace ServiceContract.Details
    ''' <summary>
    ''' Builds the layout tree for the service contract details screen from controls held on
    ''' _cfg.Fields. It creates no controls itself, only the sections, columns, rows and cells that
    ''' position them. Every field control is placed exactly once in this class, and the layout
    ''' refers to those same instances rather than copies.
    ''' </summary>
    Public Class View
        ''' <summary>
        ''' Every method reads its controls through this one field, and the class keeps no other
        ''' state. CreateScreen and the eight panel builders place the _cfg.Fields instances into
        ''' cells, and Initialise selects a tab on _cfg.Fields.Tabs. Because the field is ReadOnly,
        ''' a View stays tied to the configuration it was built with, so a different field set needs
        ''' a new View.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' The configuration is kept for later, and every panel reads its controls from
        ''' config.Fields. A Nothing config is not rejected here; it fails with a
        ''' NullReferenceException at the first _cfg.Fields access in Initialise or CreateScreen.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)
            ' The constructor only stores the reference. It does not read config.Fields and builds
            ' no layout, so constructing a View touches none of the controls; they are first used
            ' when CreateScreen runs.
            _cfg = config
        End Sub

        ''' <summary>
        ''' The only step is the SelectTab call on the same Tabs object that CreateScreen fills with
        ''' AddTabToTabDock. Initialise takes no arguments and builds nothing, so it adds no layout
        ''' and changes only which tab is selected.
        ''' </summary>
        Public Sub Initialise()
            ' "Main" must match the key given to AddTabToTabDock in CreateScreen. The tabs shown
            ' in this class are only added there, so call this after CreateScreen.
            _cfg.Fields.Tabs.SelectTab("Main")
        End Sub
        ''' <summary>
        ''' Builds the whole screen. The top section is a fixed header with the title, user info and
        ''' three action buttons. Below it is a content section whose only cell is the tab dock
        ''' holding all eight tab panels.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel

            ' The header height is fixed at 118. Its rows of 32 + 32 + 29 = 93, plus the header
            ' column's 10-pixel top and bottom padding, make 113, leaving 5 pixels spare. A fourth
            ' header row needs this height raised by at least its own height.
            Dim sections = New List(Of ViewSection) From {
                New ViewSection() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 118
                }
            }

            ' The header section gets a single column, ViewColumns(0), and all three header rows
            ' below are added to it. Its back and fore colours come from MAINFORMSV rather than
            ' from this class, so the header follows the application colours. The 10-pixel padding
            ' on every side is part of the 113-pixel total in the height comment above.
            sections(0).AddViewColumn(New ViewColumn() With {
                                      .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                                      .BackColor = MAINFORMSV.ApplicationColor,
                                      .ForeColor = MAINFORMSV.ForeColor,
                                      .Padding = New Padding(10, 10, 10, 10)
                                      })
            ' Rows are reached by position, so ViewRows(0), (1) and (2) are the rows in the order
            ' AddViewRow appended them. Inserting a row anywhere but the end means renumbering
            ' every later ViewRows(n) in this method, or cells will land in the wrong row. The
            ' same rule holds for ViewColumns(n) and sections(n) throughout this class.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                      .HeightSizeType = SizeType.Absolute,
                                                      .Height = 32
                                                  })
            ' Row 0 pairs the title with the user info. The title cell is the percent-width one,
            ' so it gives up width as the header narrows while user info keeps 300. For example, a
            ' 1000-pixel header leaves 1000 - 20 - 300 = 680 pixels for the title.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.HeaderPanelTitleLabel,
                                                                     .WidthSizeType = SizeType.Percent,
                                                                     .Width = 100
                                                                 })
            ' User info has a fixed 300-pixel cell. The title's 100-percent cell before it gets
            ' the rest of the row after that 300 and the column's 10 + 10 side padding.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.HeaderPanelUserInfoLabel,
                                                                     .WidthSizeType = SizeType.Absolute,
                                                                     .Width = 300
                                                                 })
            ' The second 32-pixel row. With row 0, it accounts for 64 of the 93 pixels of header
            ' rows.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                      .HeightSizeType = SizeType.Absolute,
                                                      .Height = 32
                                                  })
            ' The subtitle is the only cell in row 1 and is 100 percent wide, so it gets the full
            ' row width left after the 10 + 10 column padding. A 1000-pixel header gives it 980.
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                                                                     .WidthSizeType = SizeType.Percent,
                                                                     .Width = 100
                                                                 })
            ' The third row is 29 high, shorter than the two 32-pixel text rows. It matches the
            ' 29-pixel height used for button and field rows in every tab panel below.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                      .HeightSizeType = SizeType.Absolute,
                                                      .Height = 29
                                                  })
            ' The three action buttons get fixed widths, each with 10 pixels of right padding as a
            ' gap. Together they take 172 + 160 + 199 + 3 × 10 = 561 pixels of the header row.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.DeleteButton,
                                                                     .WidthSizeType = SizeType.Absolute,
                                                                     .Width = 172,
                                                                     .Padding = New Padding(0, 0, 10, 0)
                                                                 })
            ' The confirm button follows delete in the order the cells are added, with the same
            ' 10-pixel right padding. Swapping these Add calls swaps the buttons on screen.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.ConfirmServiceContractButton,
                                                                     .WidthSizeType = SizeType.Absolute,
                                                                     .Width = 160,
                                                                     .Padding = New Padding(0, 0, 10, 0)
                                                                 })
            ' The export button is the widest of the three at 199. After it, the row has used 561
            ' pixels, so a 1000-pixel header leaves 1000 - 20 - 561 = 419 for the trailing cell.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.ExportServiceItemReportButton,
                                                                     .WidthSizeType = SizeType.Absolute,
                                                                     .Width = 199,
                                                                     .Padding = New Padding(0, 0, 10, 0)
                                                                 })
            ' This trailing cell has no control and is the only cell in the row not given an
            ' absolute width. The three buttons before it keep their fixed sizes.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell())
            ' The content section gets no height settings here, so it uses the ViewSection
            ' defaults, unlike the fixed 118-pixel header above it.
            sections.Add(New ViewSection())

            ' The content column takes its Id from the same constants class as the header column
            ' and the screen panel. It is given no width or padding, unlike the header's 10-pixel
            ' padding. Its one row is added only after all eight tabs have been registered below.
            sections(1).AddViewColumn(New ViewColumn() With {
                                      .Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL
                                      })

            ' Each Get...Panel call builds that tab's whole layout right here, so every tab's
            ' layout exists as soon as CreateScreen returns, even for tabs never opened. The
            ' string keys are the names the tab dock uses, and Initialise relies on "Main" being
            ' one of them.
            _cfg.Fields.Tabs.AddTabToTabDock("Main", GetMainPanel())
            ' The check-in tab's builder includes a spacer row, which is why its last two flag
            ' rows are ViewRows(8) and ViewRows(9).
            _cfg.Fields.Tabs.AddTabToTabDock("ServiceContract_CheckIn", GetServiceContract_CheckInPanel())
            ' The contract models tab is a single grid section plus a footer, the simplest layout
            ' of the eight tabs.
            _cfg.Fields.Tabs.AddTabToTabDock("ServiceContractModel", GetServiceContractModelPanel())
            ' The model groups tab is the first of three tabs built as a filter strip, then a
            ' grid, then a footer.
            _cfg.Fields.Tabs.AddTabToTabDock("ModelGroup", GetModelGroupPanel())
            ' The model group items tab repeats the model groups shape, with a combo box filter
            ' instead of a checkbox.
            _cfg.Fields.Tabs.AddTabToTabDock("ModelGroupItem", GetModelGroupItemPanel())
            ' The service items tab has a taller 68-pixel top strip because its button column and
            ' filter column each have two rows.
            _cfg.Fields.Tabs.AddTabToTabDock("ServiceItem", GetServiceItemPanel())
            ' The contract items tab is the only tab built without a footer section, so it places
            ' no Cancel or Save buttons.
            _cfg.Fields.Tabs.AddTabToTabDock("ServiceContractItem", GetServiceContractItemPanel())
            ' The files tab is the only one whose grid section comes first, with a fixed file list
            ' section beneath it. Each key in this list of eight AddTabToTabDock calls is
            ' distinct.
            _cfg.Fields.Tabs.AddTabToTabDock("ServiceContractFile", GetServiceContractFilePanel())
            ' The tab dock is the content column's single row and cell. The eight tabs were added
            ' to it just above, so it already holds every panel when placed.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                  .ViewCells = New List(Of ViewCell) From {
                                                      New ViewCell() With {
                                                          .Control = _cfg.Fields.Tabs.TabDock
                                                      }
                                                  }
                                              })

            ' The returned LayoutPanel wraps just two sections, the fixed header and the content
            ' area, and takes its Id from the shared constants. Initialise should run only after
            ' this returns, because the "Main" tab exists once its AddTabToTabDock call above has
            ' run.
            Return New LayoutPanel(sections) With {
                .Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL
            }

        End Function
        ''' <summary>
        ''' Main tab layout. A fixed 600-pixel column holds ten label and field rows. A stretching
        ''' column holds status, confirmation text and notes. A 35-pixel footer below holds Cancel
        ''' and Save.
        ''' </summary>
        Private Function GetMainPanel() As Panel

            ' The Main tab's body section is 100 percent tall, and the 35-pixel footer is added
            ' after it. At the 447-pixel minimum height, the body gets 447 - 35 = 412 pixels,
            ' enough for the 310 that the left column needs.
            Dim sections = New List(Of ViewSection) From {
                New ViewSection() With {
                    .HeightSizeType = SizeType.Percent,
                    .Height = 100
                }
            }
            ' 600 less the 10 + 10 side padding leaves 580 for cells. Each 180-pixel label then
            ' leaves 400 for its 100-percent field, unless a button shares the row.
            sections(0).AddViewColumn(New ViewColumn() With {
                                      .WidthSizeType = SizeType.Absolute,
                                      .Width = 600,
                                      .Padding = New Padding(10, 10, 10, 10)
                                      })
            ' Every row in this column is 29 high, and its cells use 6 pixels of bottom padding as
            ' the gap to the next row. Ten rows take 290 pixels, or 310 with the column padding.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29
                                              })
            ' Each of the ten rows follows the same pattern: AddViewRow, then cells added to
            ' ViewRows(n), where n is the number of rows added before it. This first label cell
            ' sets the 180-pixel label width that the whole left column shares.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.ClientNameTextBox_Label,
                                                                     .WidthSizeType = SizeType.Absolute,
                                                                     .Width = 180,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            ' The column is a fixed 600 pixels, so this field's width does not change when the
            ' form is resized. The percent setting only fills what the label leaves in the row.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.ClientNameTextBox,
                                                                     .WidthSizeType = SizeType.Percent,
                                                                     .Width = 100,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            ' This is row index 1, which the next two calls fill.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29
                                              })
            ' The service type label, 180 wide with the column's standard 6-pixel bottom gap.
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.ServiceTypeNameTextBox_Label,
                                                                     .WidthSizeType = SizeType.Absolute,
                                                                     .Width = 180,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            ' The service type field takes the 400 pixels left after its label, like the client
            ' name field above it.
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.ServiceTypeNameTextBox,
                                                                     .WidthSizeType = SizeType.Percent,
                                                                     .Width = 100,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            ' Row index 2, for the asset type pair.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29
                                              })
            ' The asset type label keeps the same 180 width, so every left-column field starts at
            ' the same offset.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.AssetTypeNameTextBox_Label,
                                                                     .WidthSizeType = SizeType.Absolute,
                                                                     .Width = 180,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            ' The asset type field, a 100-percent cell after a 180-pixel label.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.AssetTypeNameTextBox,
                                                                     .WidthSizeType = SizeType.Percent,
                                                                     .Width = 100,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            ' Row index 3, for the contract name pair.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29
                                              })
            ' The contract name label. Its padding matches the other labels so the rows stay
            ' evenly spaced.
            sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.ServiceContractNameTextBox_Label,
                                                                     .WidthSizeType = SizeType.Absolute,
                                                                     .Width = 180,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            ' The contract name field gets the usual 400-pixel share in the fixed column.
            sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.ServiceContractNameTextBox,
                                                                     .WidthSizeType = SizeType.Percent,
                                                                     .Width = 100,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            ' Row index 4, for the contract reference pair.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29
                                              })
            ' The reference label is placed in the same 180-pixel cell as the rows above.
            sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.ServiceContractRefTextBox_Label,
                                                                     .WidthSizeType = SizeType.Absolute,
                                                                     .Width = 180,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            ' The reference field. It is the last two-cell row before the two rows that also carry
            ' a button.
            sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.ServiceContractRefTextBox,
                                                                     .WidthSizeType = SizeType.Percent,
                                                                     .Width = 100,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            ' Row index 5. It is one of two rows in this column with three cells: a label, a box
            ' and a button.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29
                                              })
            ' The assignment count label keeps 180 pixels, so the 120-pixel button that follows
            ' takes its width from the box, not from the label.
            sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.ServiceContractAssignmentCountTextBox_Label,
                                                                     .WidthSizeType = SizeType.Absolute,
                                                                     .Width = 180,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            ' This box is the only percent cell in its row, so it alone gives up the width taken
            ' by the 120-pixel button after it.
            sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.ServiceContractAssignmentCountTextBox,
                                                                     .WidthSizeType = SizeType.Percent,
                                                                     .Width = 100,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            ' This row also holds a 120-pixel button, so the count box gets 580 - 180 - 120 = 280
            ' pixels. The button's left padding of 6 separates it from the box.
            sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.Main_ViewServiceContractAssignmentButton,
                                                                     .WidthSizeType = SizeType.Absolute,
                                                                     .Width = 120,
                                                                     .Padding = New Padding(6, 0, 0, 6)
                                                                 })
            ' Row index 6, the second label, box and button row.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29
                                              })
            ' The sales order line count label, 180 wide like every left-column label.
            sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.SalesOrderLineCountTextBox_Label,
                                                                     .WidthSizeType = SizeType.Absolute,
                                                                     .Width = 180,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            ' A percent-width box shortened by the view-asset button added after it in the same
            ' row.
            sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.SalesOrderLineCountTextBox,
                                                                     .WidthSizeType = SizeType.Percent,
                                                                     .Width = 100,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            ' Same split as the assignment row: 580 - 180 - 120 = 280 pixels are left for the
            ' sales order line count.
            sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.Main_ViewAssetButton,
                                                                     .WidthSizeType = SizeType.Absolute,
                                                                     .Width = 120,
                                                                     .Padding = New Padding(6, 0, 0, 6)
                                                                 })
            ' Row index 7, a plain two-cell row again.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29
                                              })
            ' The store-after-days label. Its cell has the same 6-pixel bottom gap as all the
            ' other Main tab cells.
            sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.StoreAfterDaysTextBox_Label,
                                                                     .WidthSizeType = SizeType.Absolute,
                                                                     .Width = 180,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            ' The store-after-days field returns to the full 400-pixel field width, since no
            ' button shares this row.
            sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.StoreAfterDaysTextBox,
                                                                     .WidthSizeType = SizeType.Percent,
                                                                     .Width = 100,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            ' Row index 8, the only row in this column with four cells.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29
                                              })
            ' Row 8 holds two label and checkbox pairs. Two 180-pixel labels leave 580 - 360 = 220
            ' pixels for the two 100-percent checkbox cells.
            sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.IsAllAssetModelCheckBox_Label,
                                                                     .WidthSizeType = SizeType.Absolute,
                                                                     .Width = 180,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            ' This is the first of two percent cells in the row. The width left after the two
            ' labels and the second label's left padding is shared between this checkbox and the
            ' IsDefault checkbox.
            sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.IsAllAssetModelCheckBox,
                                                                     .WidthSizeType = SizeType.Percent,
                                                                     .Width = 100,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            ' The 15-pixel left padding sets the second pair apart from the first checkbox.
            sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.IsDefaultCheckBox_Label,
                                                                     .WidthSizeType = SizeType.Absolute,
                                                                     .Width = 180,
                                                                     .Padding = New Padding(15, 0, 0, 6)
                                                                 })
            ' The second percent cell in row 8. It shares the remaining row width with the
            ' IsAllAssetModel checkbox.
            sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.IsDefaultCheckBox,
                                                                     .WidthSizeType = SizeType.Percent,
                                                                     .Width = 100,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            ' Row index 9, the last of the ten 29-pixel rows that make up the 290 pixels counted
            ' above.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29
                                              })
            ' The active flag label, the last label in the fixed left column.
            sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.IsActiveCheckBox_Label,
                                                                     .WidthSizeType = SizeType.Absolute,
                                                                     .Width = 180,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            ' The active checkbox has this row to itself, so it gets the full 400 pixels after its
            ' label, unlike the paired checkboxes in row 8.
            sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.IsActiveCheckBox,
                                                                     .WidthSizeType = SizeType.Percent,
                                                                     .Width = 100,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })

            ' The second column is 100 percent wide, so it takes whatever width the fixed
            ' 600-pixel column leaves.
            sections(0).AddViewColumn(New ViewColumn() With {
                                       .WidthSizeType = SizeType.Percent,
                                       .Width = 100,
                                       .Padding = New Padding(10, 10, 10, 10)
                                      })
            ' The first row of the right column, 29 high like every fixed row in the Main tab.
            sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29
                                              })
            ' Labels in this column are 90 wide, narrower than the 180 used in the left column.
            ' The two columns do not line up.
            sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.ServiceContractStatusNameTextBox_Label,
                                                                     .WidthSizeType = SizeType.Absolute,
                                                                     .Width = 90,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            ' The status box has a fixed 140 pixels. The filler cell after it takes the rest of
            ' the row, so the box does not stretch with the column.
            sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.ServiceContractStatusNameTextBox,
                                                                     .WidthSizeType = SizeType.Absolute,
                                                                     .Width = 140,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            ' This cell has no control; it only absorbs the width left after the 90-pixel label
            ' and 140-pixel box.
            sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                                    .WidthSizeType = SizeType.Percent,
                                                                    .Width = 100
                                                                 })
            ' Row index 1 of the right column, for the confirmed text pair.
            sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29
                                              })
            ' The confirmed text label, 90 wide to match the status label above it.
            sections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.ConfirmedTextTextBox_Label,
                                                                     .WidthSizeType = SizeType.Absolute,
                                                                     .Width = 90,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            ' The confirmed text box is a fixed 140 wide, the same as the status box, so the two
            ' boxes line up.
            sections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.ConfirmedTextTextBox,
                                                                     .WidthSizeType = SizeType.Absolute,
                                                                     .Width = 140,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            ' Filler for the confirmed text row, matching the status row so both boxes stay 140
            ' wide.
            sections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell() With {
                                                                     .WidthSizeType = SizeType.Percent,
                                                                     .Width = 100
                                                                 })

            ' This is the only percent-height row in the column. The notes box grows and shrinks
            ' with the panel while the two rows above stay 29 high.
            sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Percent,
                                                  .Height = 100
                                              })
            ' The notes label sits in the stretching row, so its cell is as tall as the notes box
            ' cell next to it.
            sections(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.NotesTextBox_Label,
                                                                     .WidthSizeType = SizeType.Absolute,
                                                                     .Width = 90,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            ' This is the only control cell in the Main panel that grows both wider and taller
            ' with the panel. At the 1150-pixel minimum width, the right column gets 1150 - 600 =
            ' 550 pixels, and 530 after padding. The notes box then gets 530 - 90 = 440.
            sections(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.NotesTextBox,
                                                                     .WidthSizeType = SizeType.Percent,
                                                                     .Width = 100,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })

            ' The footer section is a fixed 35 pixels holding a single 30-pixel row. Every tab
            ' with Cancel and Save buttons uses this same footer shape.
            sections.Add(New ViewSection() With {
                         .HeightSizeType = SizeType.Absolute,
                         .Height = 35
                         })

            ' The footer column is a default ViewColumn with no width or padding set, unlike the
            ' 10-pixel-padded body columns.
            sections(1).AddViewColumn(New ViewColumn())
            ' The single 30-pixel footer row leaves 5 pixels of the 35-pixel section unused.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 30
                                                  })

            ' An empty leading cell, the only one in the footer row without an absolute width.
            ' Cancel and Save follow it in that order, each in a 100-pixel cell with 10 pixels of
            ' right padding.
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell())
            ' Cancel is added before Save, so it comes first after the empty leading cell. Each
            ' button takes 100 pixels plus 10 of right padding, 220 for the pair.
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.MainCancelButton,
                                                                     .WidthSizeType = SizeType.Absolute,
                                                                     .Width = 100,
                                                                     .Padding = New Padding(0, 0, 10, 0)
                                                                 })
            ' Save is the last cell in the footer row. Its 10-pixel right padding keeps it off the
            ' panel edge.
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.MainSaveButton,
                                                                     .WidthSizeType = SizeType.Absolute,
                                                                     .Width = 100,
                                                                     .Padding = New Padding(0, 0, 10, 0)
                                                                 })

            ' The minimum scroll size is 1150 × 447, the same as the check-in and file tabs. Below
            ' that size the panel scrolls rather than squeezing the fixed columns.
            Return New Panel(sections) With {
                                                    .AutoScrollMinSize = New Drawing.Size(1150, 447),
                                                    .AutoScroll = True
                                                }

        End Function


        ''' <summary>
        ''' Check-in requirements tab. Two fixed columns of label and checkbox rows are followed by
        ''' an empty stretching column, then a 35-pixel footer with Cancel and Save.
        ''' </summary>
        Private Function GetServiceContract_CheckInPanel() As Panel

            ' The check-in body section is 100 percent tall, like Main's. With the 35-pixel
            ' footer, the 447 minimum height leaves it 412 pixels, and the left column's ten rows
            ' need 290 + 20 = 310 of them.
            Dim sections = New List(Of ViewSection) From {
                New ViewSection() With {
                    .HeightSizeType = SizeType.Percent,
                    .Height = 100
                }
            }
            ' 400 less the 10 + 10 side padding leaves 380. Each 300-pixel label leaves 80 pixels
            ' for its checkbox.
            sections(0).AddViewColumn(New ViewColumn() With {
                                      .WidthSizeType = SizeType.Absolute,
                                      .Width = 400,
                                      .Padding = New Padding(10, 10, 10, 10)
                                      })
            ' Rows here are 29 high with 6 pixels of bottom padding on each cell, the same spacing
            ' as the Main tab.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29
                                              })
            ' The check-in labels are 300 wide, much wider than Main's 180, which leaves only 80
            ' pixels for each checkbox.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.IsAssetModelReqCheckBox_Label,
                                                                     .WidthSizeType = SizeType.Absolute,
                                                                     .Width = 300,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            ' The first checkbox fills the 80 pixels left in the 380-pixel row after its label.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.IsAssetModelReqCheckBox,
                                                                     .WidthSizeType = SizeType.Percent,
                                                                     .Width = 100,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            ' Row index 1 of the first check-in column.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29
                                              })
            ' The manufacturer-required label, in a 300-pixel cell like every label in this
            ' column.
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.IsManufacturerReqCheckBox_Label,
                                                                     .WidthSizeType = SizeType.Absolute,
                                                                     .Width = 300,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            ' The manufacturer-required checkbox takes the remaining 80 pixels.
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.IsManufacturerReqCheckBox,
                                                                     .WidthSizeType = SizeType.Percent,
                                                                     .Width = 100,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            ' Row index 2.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29
                                              })
            ' The manufacture-year label, placed with the same cell shape.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.IsManufactureYearReqCheckBox_Label,
                                                                     .WidthSizeType = SizeType.Absolute,
                                                                     .Width = 300,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            ' The manufacture-year checkbox, 80 pixels after its label.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.IsManufactureYearReqCheckBox,
                                                                     .WidthSizeType = SizeType.Percent,
                                                                     .Width = 100,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            ' Row index 3.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29
                                              })
            ' The module serial number label. Its cell settings match the other labels despite the
            ' different indentation of this call.
            sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell() With {
                                                                        .Control = _cfg.Fields.IsModuleSerialNoReqCheckBox_Label,
                                                                        .WidthSizeType = SizeType.Absolute,
                                                                        .Width = 300,
                                                                        .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            ' The module serial number checkbox, filling the rest of row 3.
            sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.IsModuleSerialNoReqCheckBox,
                                                                     .WidthSizeType = SizeType.Percent,
                                                                     .Width = 100,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            ' Row index 4.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29
                                              })
            ' The manufacturer serial number label, 300 wide.
            sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.IsManufacturerSerialNoReqCheckBox_Label,
                                                                     .WidthSizeType = SizeType.Absolute,
                                                                     .Width = 300,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            ' The manufacturer serial number checkbox.
            sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.IsManufacturerSerialNoReqCheckBox,
                                                                     .WidthSizeType = SizeType.Percent,
                                                                     .Width = 100,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            ' Row index 5.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29
                                              })
            ' The client badge label.
            sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.IsBadgeClientReqCheckBox_Label,
                                                                     .WidthSizeType = SizeType.Absolute,
                                                                     .Width = 300,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            ' The client badge checkbox, 80 pixels wide.
            sections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.IsBadgeClientReqCheckBox,
                                                                     .WidthSizeType = SizeType.Percent,
                                                                     .Width = 100,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            ' Row index 6, the last row before the spacer.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29
                                              })
            ' The client label label, the seventh and final flag of the first group.
            sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.IsLabelClientReqCheckBox_Label,
                                                                     .WidthSizeType = SizeType.Absolute,
                                                                     .Width = 300,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            ' This checkbox closes the first group of seven flags. The next row added is the empty
            ' spacer at index 7.
            sections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.IsLabelClientReqCheckBox,
                                                                     .WidthSizeType = SizeType.Percent,
                                                                     .Width = 100,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })

            ' Row 7 is a blank spacer row holding one empty filler cell. It leaves a 29-pixel gap
            ' between the first seven check-in flags and the photo and auto-destruction flags. It
            ' is also why those two rows are ViewRows(8) and ViewRows(9); removing the spacer
            ' means renumbering them.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29
                                              })

            ' The spacer's only cell carries no control, so the row shows as empty space.
            sections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell() With {
                                                                     .WidthSizeType = SizeType.Percent,
                                                                     .Width = 100
                                                                 })
            ' Row index 8, the first row after the spacer.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29
                                              })
            ' The check-in photo label. Because of the spacer above, its row index is 8 rather
            ' than 7.
            sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.IsCheckInPhotoReqCheckBox_Label,
                                                                     .WidthSizeType = SizeType.Absolute,
                                                                     .Width = 300,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            ' The check-in photo checkbox.
            sections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.IsCheckInPhotoReqCheckBox,
                                                                     .WidthSizeType = SizeType.Percent,
                                                                     .Width = 100,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            ' Row index 9, the last of the ten rows in this column.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29
                                              })

            ' The auto-destruction label is 300 wide, the same as every other label in this
            ' column.
            sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.IsAutoDestructionApprovedOnCheckInCheckBox_Label,
                                                                     .WidthSizeType = SizeType.Absolute,
                                                                     .Width = 300,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            ' The auto-destruction checkbox, the last cell in the first column.
            sections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.IsAutoDestructionApprovedOnCheckInCheckBox,
                                                                     .WidthSizeType = SizeType.Percent,
                                                                     .Width = 100,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            ' The second column is 450 wide. Less padding that leaves 430, and each 350-pixel
            ' label leaves the same 80-pixel checkbox cell as the first column.
            sections(0).AddViewColumn(New ViewColumn() With {
                                       .WidthSizeType = SizeType.Absolute,
                                       .Width = 450,
                                       .Padding = New Padding(10, 10, 10, 10)
                                      })
            ' The first row of the second check-in column. This column has seven rows, so it is 7
            ' × 29 + 20 = 223 pixels tall, shorter than the first column's 310.
            sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29
                                              })
            ' The second column's labels are 350 wide, 50 more than the first column's, and the
            ' column itself is 50 wider to match.
            sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.IsRHDCheckBox_Label,
                                                                     .WidthSizeType = SizeType.Absolute,
                                                                     .Width = 350,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            ' Each checkbox in this column gets the same 80-pixel cell as in the first column.
            sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.IsRHDCheckBox,
                                                                     .WidthSizeType = SizeType.Percent,
                                                                     .Width = 100,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            ' Row index 1 of the second column.
            sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29
                                              })
            ' The in-service testing label, 350 wide.
            sections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.IsInServiceTestingCheckBox_Label,
                                                                     .WidthSizeType = SizeType.Absolute,
                                                                     .Width = 350,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            ' The in-service testing checkbox.
            sections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.IsInServiceTestingCheckBox,
                                                                     .WidthSizeType = SizeType.Percent,
                                                                     .Width = 100,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            ' Row index 2.
            sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29
                                              })
            ' The owner-expired destruction label. This cell holds the longest control name in the
            ' panel, and it gets the same 350 pixels as the others.
            sections(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.IsAutoDestructionApprovedOnRepatAllOwnerExpiredCheckBox_Label,
                                                                     .WidthSizeType = SizeType.Absolute,
                                                                     .Width = 350,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            ' The owner-expired destruction checkbox.
            sections(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.IsAutoDestructionApprovedOnRepatAllOwnerExpiredCheckBox,
                                                                     .WidthSizeType = SizeType.Percent,
                                                                     .Width = 100,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            ' Row index 3.
            sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29
                                              })
            ' The destruction-approval label.
            sections(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.IsDestructionApprovalDuringProcessingCheckBox_Label,
                                                                     .WidthSizeType = SizeType.Absolute,
                                                                     .Width = 350,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            ' The destruction-approval checkbox, 80 pixels after its label.
            sections(0).ViewColumns(1).ViewRows(3).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.IsDestructionApprovalDuringProcessingCheckBox,
                                                                     .WidthSizeType = SizeType.Percent,
                                                                     .Width = 100,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            ' Row index 4.
            sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29
                                              })
            ' The SIM recovery label.
            sections(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.IsSIMRecoveryAtDestructionCheckBox_Label,
                                                                     .WidthSizeType = SizeType.Absolute,
                                                                     .Width = 350,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            ' The SIM recovery checkbox.
            sections(0).ViewColumns(1).ViewRows(4).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.IsSIMRecoveryAtDestructionCheckBox,
                                                                     .WidthSizeType = SizeType.Percent,
                                                                     .Width = 100,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            ' Row index 5.
            sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29
                                              })
            ' The cannibalise-parts label.
            sections(0).ViewColumns(1).ViewRows(5).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.IsCannibalisePartsCheckBox_Label,
                                                                     .WidthSizeType = SizeType.Absolute,
                                                                     .Width = 350,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            ' The cannibalise-parts checkbox.
            sections(0).ViewColumns(1).ViewRows(5).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.IsCannibalisePartsCheckBox,
                                                                     .WidthSizeType = SizeType.Percent,
                                                                     .Width = 100,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            ' Row index 6, the last row of the second column.
            sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29
                                              })
            ' The IsUseCase4 label, the final label in this tab.
            sections(0).ViewColumns(1).ViewRows(6).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.IsUseCase4CheckBox_Label,
                                                                     .WidthSizeType = SizeType.Absolute,
                                                                     .Width = 350,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            ' The IsUseCase4 checkbox. It is the last control placed in the check-in body section.
            sections(0).ViewColumns(1).ViewRows(6).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.IsUseCase4CheckBox,
                                                                     .WidthSizeType = SizeType.Percent,
                                                                     .Width = 100,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })

            ' The third column has no controls. Its single 100-percent row and cell take any width
            ' beyond the 400 + 450 = 850 pixels of fixed columns.
            sections(0).AddViewColumn(New ViewColumn() With {
                                       .WidthSizeType = SizeType.Percent,
                                       .Width = 100,
                                       .Padding = New Padding(10, 10, 10, 10)
                                      })

            ' The filler column's only row is 100 percent tall, so it spans the body section's
            ' height. At the 1150-pixel minimum width, the column gets 1150 - 850 = 300 pixels.
            sections(0).ViewColumns(2).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Percent,
                                                  .Height = 100
                                              })
            ' The filler cell holds no control and only takes up the column's space.
            sections(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                                     .WidthSizeType = SizeType.Percent,
                                                                     .Width = 100
                                                                 })

            ' The footer is sections(1) because this panel's initializer created only one section.
            sections.Add(New ViewSection() With {
                         .HeightSizeType = SizeType.Absolute,
                         .Height = 35
                         })

            ' A default footer column, with no width or padding set, as on the Main tab.
            sections(1).AddViewColumn(New ViewColumn())
            ' The 30-pixel row in the 35-pixel footer section, matching every other footer.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 30
                                                  })

            ' An empty leading cell ahead of the fixed 100-pixel Cancel and Save cells, as on the
            ' Main tab.
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell())
            ' The check-in Cancel button, added before Save, 100 wide with a 10-pixel right gap.
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.ServiceContract_CheckInCancelButton,
                                                                     .WidthSizeType = SizeType.Absolute,
                                                                     .Width = 100,
                                                                     .Padding = New Padding(0, 0, 10, 0)
                                                                 })
            ' The check-in Save button, the last cell of this tab's footer.
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.ServiceContract_CheckInSaveButton,
                                                                     .WidthSizeType = SizeType.Absolute,
                                                                     .Width = 100,
                                                                     .Padding = New Padding(0, 0, 10, 0)
                                                                 })

            ' 1150 × 447 is the same minimum as the Main tab. The 1150 width exceeds the 850
            ' pixels of fixed columns, so the filler column is never squeezed to nothing before
            ' scrolling starts.
            Return New Panel(sections) With {
                                                    .AutoScrollMinSize = New Drawing.Size(1150, 447),
                                                    .AutoScroll = True
                                                }

        End Function


        ''' <summary>
        ''' Contract models tab: one grid filling the panel, with Cancel and Save in a 35-pixel
        ''' footer.
        ''' </summary>
        Private Function GetServiceContractModelPanel() As Panel

            ' The body section is 100 percent tall. With only the 35-pixel footer after it, the
            ' 240-pixel minimum height leaves it 240 - 35 = 205 pixels.
            Dim sections = New List(Of ViewSection) From {
                New ViewSection() With {
                    .HeightSizeType = SizeType.Percent,
                    .Height = 100
                }
            }
            ' The grid column is 100 percent wide, so the grid follows the panel's width. At the
            ' 1150-pixel minimum, it gets 1150 - 20 = 1130 after padding.
            sections(0).AddViewColumn(New ViewColumn() With {
                                      .WidthSizeType = SizeType.Percent,
                                      .Width = 100,
                                      .Padding = New Padding(10, 10, 10, 10)
                                      })
            ' A 100-percent row in a 100-percent section lets the grid take all height above the
            ' footer.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Percent,
                                                  .Height = 100
                                              })

            ' The grid is the only control in this panel's body. Its 6-pixel bottom padding
            ' matches the spacing used on the field rows of other tabs.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.ServiceContractModelGrid,
                                                                     .WidthSizeType = SizeType.Percent,
                                                                     .Width = 100,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })


            ' The footer is sections(1), because the list initializer above created only one
            ' section.
            sections.Add(New ViewSection() With {
                         .HeightSizeType = SizeType.Absolute,
                         .Height = 35
                         })

            ' A default footer column with no width or padding, the same as the other footers.
            sections(1).AddViewColumn(New ViewColumn())
            ' The footer row is 30 high inside the 35-pixel section.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 30
                                                  })
            ' An empty leading cell before the fixed 100-pixel Cancel and Save cells.
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell())
            ' The contract model Cancel button, first after the empty leading cell.
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.ServiceContractModelCancelButton,
                                                                     .WidthSizeType = SizeType.Absolute,
                                                                     .Width = 100,
                                                                     .Padding = New Padding(0, 0, 10, 0)
                                                                 })
            ' The contract model Save button, the last cell in this panel.
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.ServiceContractModelSaveButton,
                                                                     .WidthSizeType = SizeType.Absolute,
                                                                     .Width = 100,
                                                                     .Padding = New Padding(0, 0, 10, 0)
                                                                 })

            ' The minimum height here is 240, lower than the other tabs, because this panel has no
            ' filter strip.
            Return New Panel(sections) With {
                                                        .AutoScrollMinSize = New Drawing.Size(1150, 240),
                                                        .AutoScroll = True
                                                    }

        End Function

        ''' <summary>
        ''' Model groups tab. A 39-pixel filter strip sits above the grid, and a 35-pixel footer
        ''' with Cancel and Save sits below.
        ''' </summary>
        Private Function GetModelGroupPanel() As Panel

            ' The first section's height is set by hand for one 29-pixel filter row: 39 = 29 + 10.
            ' Adding a filter row to column 1 needs this raised by 29, as the service item tab (39
            ' + 29) and contract item tab (39 + 29 + 29 + 29) do. Otherwise the extra row will not
            ' fit the fixed-height section.
            Dim sections = New List(Of ViewSection) From {
                New ViewSection() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 39
                },
                 New ViewSection() With {
                    .HeightSizeType = SizeType.Percent,
                    .Height = 100
                }
                }
            ' The left column of the filter strip holds only an empty filler. At 100 percent it
            ' takes the width the fixed 500-pixel filter column leaves.
            sections(0).AddViewColumn(New ViewColumn() With {
                                      .WidthSizeType = SizeType.Percent,
                                      .Width = 100,
                                      .Padding = New Padding(10, 10, 10, 10)
                                      })

            ' The filler column needs a 29-pixel row to match the filter column's row height.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29
                                              })

            ' This filler cell has no control; it exists so the filler column has a row.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                                     .WidthSizeType = SizeType.Percent,
                                                                     .Width = 100
                                                                 })

            ' The filter column is 500 wide. After 20 pixels of padding, a 150-pixel label leaves
            ' 330 for the filter control.
            sections(0).AddViewColumn(New ViewColumn() With {
                                      .WidthSizeType = SizeType.Absolute,
                                      .Width = 500,
                                      .Padding = New Padding(10, 10, 10, 10)
                                      })

            ' The filter column's single 29-pixel row, the one row this strip's height was set
            ' for.
            sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29
                                              })

            ' The filter label is 150 wide, narrower than the 180 used on the Main tab, leaving
            ' 330 for the filter control.
            sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.ModelGroup_IsActiveFilterCheckBox_Label,
                                                                     .WidthSizeType = SizeType.Absolute,
                                                                     .Width = 150,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            ' The active filter checkbox fills the 330 pixels left in the filter column's row.
            sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                                            .Control = _cfg.Fields.ModelGroup_IsActiveFilterCheckBox,
                                                                            .WidthSizeType = SizeType.Percent,
                                                                            .Width = 100,
                                                                            .Padding = New Padding(0, 0, 0, 6)
                                                                        })

            ' The grid section is the second section from the initializer, so it is sections(1),
            ' and the footer added later becomes sections(2).
            sections(1).AddViewColumn(New ViewColumn() With {
                                       .WidthSizeType = SizeType.Percent,
                                       .Width = 100,
                                       .Padding = New Padding(10, 10, 10, 10)
                                      })

            ' The grid row is 100 percent tall, so the grid takes whatever height its section
            ' gets. At the 298-pixel minimum, that is 298 - 39 - 35 = 224 pixels for the section.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Percent,
                                                  .Height = 100
                                              })

            ' The model groups grid, the only control in sections(1).
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.ModelGroupGrid,
                                                                     .WidthSizeType = SizeType.Percent,
                                                                     .Width = 100,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })

            ' The footer is sections(2) because the initializer already created two sections.
            sections.Add(New ViewSection() With {
                        .HeightSizeType = SizeType.Absolute,
                        .Height = 35
                        })

            ' A default footer column with no size settings.
            sections(2).AddViewColumn(New ViewColumn())
            ' The 30-pixel footer row, referenced as sections(2) because this panel starts with
            ' two sections.
            sections(2).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 30
                                                  })
            ' An empty leading cell before the fixed 100-pixel Cancel and Save cells.
            sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell())
            ' The model groups Cancel button, 100 wide with 10 pixels of right padding.
            sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.ModelGroupCancelButton,
                                                                     .WidthSizeType = SizeType.Absolute,
                                                                     .Width = 100,
                                                                     .Padding = New Padding(0, 0, 10, 0)
                                                                 })
            ' The model groups Save button, added last so it follows Cancel.
            sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.ModelGroupSaveButton,
                                                                     .WidthSizeType = SizeType.Absolute,
                                                                     .Width = 100,
                                                                     .Padding = New Padding(0, 0, 10, 0)
                                                                 })

            ' 1150 × 298 is shared with the model group item and service item tabs.
            Return New Panel(sections) With {
                        .AutoScrollMinSize = New Drawing.Size(1150, 298),
                        .AutoScroll = True
                        }

        End Function

        ''' <summary>
        ''' Model group items tab. It has the same shape as the model groups tab, but its single
        ''' filter is a combo box instead of a checkbox.
        ''' </summary>
        Private Function GetModelGroupItemPanel() As Panel

            ' The same two-section start as the model groups tab: a 39-pixel filter strip and a
            ' 100-percent grid section. The footer added later therefore becomes sections(2).
            Dim sections = New List(Of ViewSection) From {
                New ViewSection() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 39
                },
                 New ViewSection() With {
                    .HeightSizeType = SizeType.Percent,
                    .Height = 100
                }
                }
            ' The left filler column takes the width left by the fixed 500-pixel filter column.
            sections(0).AddViewColumn(New ViewColumn() With {
                                      .WidthSizeType = SizeType.Percent,
                                      .Width = 100,
                                      .Padding = New Padding(10, 10, 10, 10)
                                      })

            ' The filler column's 29-pixel row, matching the filter row beside it.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29
                                              })

            ' An empty filler cell. At the 1150-pixel minimum width, the filler column gets 1150 -
            ' 500 = 650 pixels.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                                     .WidthSizeType = SizeType.Percent,
                                                                     .Width = 100
                                                                 })

            ' The filter column, a fixed 500 pixels wide like the one on the model groups tab.
            sections(0).AddViewColumn(New ViewColumn() With {
                                      .WidthSizeType = SizeType.Absolute,
                                      .Width = 500,
                                      .Padding = New Padding(10, 10, 10, 10)
                                      })

            ' The filter column's only row.
            sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29
                                              })

            ' The 150-pixel label leaves 500 - 20 - 150 = 330 pixels for the model group filter
            ' combo box.
            sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.ModelGroupItem_ModelGroupIDFilterComboBox_Label,
                                                                     .WidthSizeType = SizeType.Absolute,
                                                                     .Width = 150,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            ' The model group combo box fills the 330 pixels left after its label, so a wider
            ' combo box needs the 500-pixel column widened too.
            sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                                            .Control = _cfg.Fields.ModelGroupItem_ModelGroupIDFilterComboBox,
                                                                            .WidthSizeType = SizeType.Percent,
                                                                            .Width = 100,
                                                                            .Padding = New Padding(0, 0, 0, 6)
                                                                        })

            ' The grid section is sections(1), taking all height between the 39-pixel filter strip
            ' and the footer.
            sections(1).AddViewColumn(New ViewColumn() With {
                                      .WidthSizeType = SizeType.Percent,
                                      .Width = 100,
                                      .Padding = New Padding(10, 10, 10, 10)
                                      })
            ' The grid row is 100 percent tall. At the 298-pixel minimum, the grid section gets
            ' 298 - 39 - 35 = 224 pixels.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Percent,
                                                  .Height = 100
                                              })
            ' The model group items grid, the only control in sections(1).
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.ModelGroupItemGrid,
                                                                     .WidthSizeType = SizeType.Percent,
                                                                     .Width = 100,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })

            ' The footer becomes sections(2), after the filter strip and the grid section.
            sections.Add(New ViewSection() With {
                        .HeightSizeType = SizeType.Absolute,
                        .Height = 35
                        })

            ' A default footer column.
            sections(2).AddViewColumn(New ViewColumn())
            ' The 30-pixel footer row.
            sections(2).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 30
                                                  })
            ' An empty leading cell before the fixed 100-pixel Cancel and Save cells.
            sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell())
            ' The model group items Cancel button, 100 wide with a 10-pixel right gap.
            sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.ModelGroupItemCancelButton,
                                                                     .WidthSizeType = SizeType.Absolute,
                                                                     .Width = 100,
                                                                     .Padding = New Padding(0, 0, 10, 0)
                                                                 })

            ' The model group items Save button, the last cell of this panel.
            sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.ModelGroupItemSaveButton,
                                                                     .WidthSizeType = SizeType.Absolute,
                                                                     .Width = 100,
                                                                     .Padding = New Padding(0, 0, 10, 0)
                                                                 })

            ' The same 1150 × 298 minimum as the model groups tab.
            Return New Panel(sections) With {
                                                    .AutoScrollMinSize = New Drawing.Size(1150, 298),
                                                    .AutoScroll = True
                                                }

        End Function

        ''' <summary>
        ''' Service items tab. The top strip has a 200-pixel button column, an empty stretching
        ''' column and a 500-pixel filter column. The grid fills below it, and a footer with Cancel
        ''' and Save comes last.
        ''' </summary>
        Private Function GetServiceItemPanel() As Panel

            ' 39 + 29 = 68 gives room for two 29-pixel rows. Both the button column and the filter
            ' column below have exactly two rows, so a third row in either needs another 29 added
            ' here.
            Dim sections = New List(Of ViewSection) From {
                New ViewSection() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 39 + 29
                },
                 New ViewSection() With {
                    .HeightSizeType = SizeType.Percent,
                    .Height = 100
                }
                }
            ' 200 less 20 pixels of padding leaves 180, so the two 160-pixel buttons fit with 20
            ' to spare.
            sections(0).AddViewColumn(New ViewColumn() With {
                                      .WidthSizeType = SizeType.Absolute,
                                      .Width = 200,
                                      .Padding = New Padding(10, 10, 10, 10)
                                      })
            ' The first button row, 29 high.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29
                                              })
            ' The add button is 160 wide in the 180 pixels the column leaves after padding.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.ServiceItem_AddServiceItemButton,
                                                                     .WidthSizeType = SizeType.Absolute,
                                                                     .Width = 160,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            ' The second button row. This is the row that makes the strip 39 + 29 high.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29
                                              })
            ' The copy button is the same 160 width as the add button, so the two stack evenly.
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.ServiceItem_EditServiceItem_CopyButton,
                                                                     .WidthSizeType = SizeType.Absolute,
                                                                     .Width = 160,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })

            ' The middle column is an empty 100-percent filler between the fixed button and filter
            ' columns.
            sections(0).AddViewColumn(New ViewColumn() With {
                                      .WidthSizeType = SizeType.Percent,
                                      .Width = 100,
                                      .Padding = New Padding(10, 10, 10, 10)
                                      })

            ' The middle filler column has one row, while the columns on either side have two.
            ' That is enough for it to take up the strip's width.
            sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29
                                              })

            ' An empty filler cell. At the 1150-pixel minimum width, the middle column gets 1150 -
            ' 200 - 500 = 450 pixels.
            sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                                     .WidthSizeType = SizeType.Percent,
                                                                     .Width = 100
                                                                 })

            ' The filter column is 500 wide, so each 150-pixel label leaves 330 pixels for its
            ' filter control.
            sections(0).AddViewColumn(New ViewColumn() With {
                                      .WidthSizeType = SizeType.Absolute,
                                      .Width = 500,
                                      .Padding = New Padding(10, 10, 10, 10)
                                      })

            ' The first filter row.
            sections(0).ViewColumns(2).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29
                                              })

            ' The service item type filter label, 150 wide.
            sections(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.ServiceItem_ServiceItemTypeIDFilterComboBox_Label,
                                                                     .WidthSizeType = SizeType.Absolute,
                                                                     .Width = 150,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            ' The type filter combo box fills the 330 pixels left after its label.
            sections(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                                            .Control = _cfg.Fields.ServiceItem_ServiceItemTypeIDFilterComboBox,
                                                                            .WidthSizeType = SizeType.Percent,
                                                                            .Width = 100,
                                                                            .Padding = New Padding(0, 0, 0, 6)
                                                                        })
            ' The second filter row is one of the two rows the 39 + 29 section height above was
            ' sized for.
            sections(0).ViewColumns(2).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29
                                              })
            ' The active filter label, 150 wide like the type filter label above it.
            sections(0).ViewColumns(2).ViewRows(1).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.ServiceItem_IsActiveFilterCheckBox_Label,
                                                                     .WidthSizeType = SizeType.Absolute,
                                                                     .Width = 150,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            ' The active filter checkbox, filling the rest of the second filter row.
            sections(0).ViewColumns(2).ViewRows(1).ViewCells.Add(New ViewCell() With {
                                                                            .Control = _cfg.Fields.ServiceItem_IsActiveFilterCheckBox,
                                                                            .WidthSizeType = SizeType.Percent,
                                                                            .Width = 100,
                                                                            .Padding = New Padding(0, 0, 0, 6)
                                                                        })

            ' The grid section is sections(1), filling the height between the 68-pixel top strip
            ' and the footer.
            sections(1).AddViewColumn(New ViewColumn() With {
                                      .WidthSizeType = SizeType.Percent,
                                      .Width = 100,
                                      .Padding = New Padding(10, 10, 10, 10)
                                      })
            ' The grid row is 100 percent tall. At the 298-pixel minimum, the grid section gets
            ' 298 - 68 - 35 = 195 pixels, 29 fewer than on the model group tabs.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Percent,
                                                  .Height = 100
                                              })
            ' The service items grid, the only control in sections(1).
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.ServiceItemGrid,
                                                                     .WidthSizeType = SizeType.Percent,
                                                                     .Width = 100,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })

            ' The footer becomes sections(2), after the top strip and the grid section.
            sections.Add(New ViewSection() With {
                        .HeightSizeType = SizeType.Absolute,
                        .Height = 35
                        })

            ' A default footer column.
            sections(2).AddViewColumn(New ViewColumn())
            ' The 30-pixel footer row.
            sections(2).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 30
                                                  })
            ' An empty leading cell before the fixed 100-pixel Cancel and Save cells.
            sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell())
            ' The service items Cancel button, 100 wide with a 10-pixel right gap.
            sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.ServiceItemCancelButton,
                                                                     .WidthSizeType = SizeType.Absolute,
                                                                     .Width = 100,
                                                                     .Padding = New Padding(0, 0, 10, 0)
                                                                 })

            ' The service items Save button, the last cell in the panel.
            sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.ServiceItemSaveButton,
                                                                     .WidthSizeType = SizeType.Absolute,
                                                                     .Width = 100,
                                                                     .Padding = New Padding(0, 0, 10, 0)
                                                                 })

            ' The same 1150 × 298 minimum as the model group tabs, even though this top strip is
            ' 29 pixels taller.
            Return New Panel(sections) With {
                                                    .AutoScrollMinSize = New Drawing.Size(1150, 298),
                                                    .AutoScroll = True
                                                }

        End Function


        ''' <summary>
        ''' Contract items tab. A column of four import and export buttons, an empty stretching
        ''' column and a 250-pixel filter column sit above the grid. There is no footer.
        ''' </summary>
        Private Function GetServiceContractItemPanel() As Panel

            ' 39 + 29 + 29 + 29 = 126 is sized for the four button rows in column 0, the tallest
            ' column. The filter column only has two rows, so removing a button row lets this
            ' shrink by 29. Adding a row needs another 29 here.
            Dim sections = New List(Of ViewSection) From {
                New ViewSection() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 39 + 29 + 29 + 29
                },
                 New ViewSection() With {
                    .HeightSizeType = SizeType.Percent,
                    .Height = 100
                }
                }
            ' 300 less 20 pixels of padding leaves 280. The widest button, at 239, fits within
            ' that.
            sections(0).AddViewColumn(New ViewColumn() With {
                                      .WidthSizeType = SizeType.Absolute,
                                      .Width = 300,
                                      .Padding = New Padding(10, 10, 10, 10)
                                      })
            ' The first of four 29-pixel button rows. Together they take 4 × 29 = 116 pixels of
            ' the 126-pixel strip.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29
                                              })
            ' Each button cell has its own fixed width: 178, 198, 171 and 239 pixels for the four
            ' buttons in order.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.ServiceContractItem_EditExcelImport_ServiceContractItemButton,
                                                                     .WidthSizeType = SizeType.Absolute,
                                                                     .Width = 178,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            ' The second button row.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29
                                              })
            ' The remove-import button, 198 wide, the second widest of the four.
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.ServiceContractItem_EditExcelImport_ServiceContractItem_RemoveButton,
                                                                     .WidthSizeType = SizeType.Absolute,
                                                                     .Width = 198,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            ' The third button row.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29
                                              })
            ' The contract item import button, at 171 the narrowest of the four.
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.ServiceContractItem_EditServiceContractItemImportButton,
                                                                     .WidthSizeType = SizeType.Absolute,
                                                                     .Width = 171,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            ' The fourth button row, which is why the strip height has three 29s added to 39.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29
                                              })
            ' The export button, at 239 the widest cell in this column.
            sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.ServiceContractItem_ExportServiceContractItemButton,
                                                                     .WidthSizeType = SizeType.Absolute,
                                                                     .Width = 239,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })

            ' An empty 100-percent filler column between the fixed button and filter columns.
            sections(0).AddViewColumn(New ViewColumn() With {
                                      .WidthSizeType = SizeType.Percent,
                                      .Width = 100,
                                      .Padding = New Padding(10, 10, 10, 10)
                                      })
            ' The filler column's single 29-pixel row.
            sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29
                                              })
            ' An empty filler cell. At the 1150-pixel minimum width, the middle column gets 1150 -
            ' 300 - 250 = 600 pixels.
            sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                                     .WidthSizeType = SizeType.Percent,
                                                                     .Width = 100
                                                                 })

            ' 250 less 20 pixels of padding leaves 230, and a 150-pixel label leaves 80 for each
            ' filter checkbox.
            sections(0).AddViewColumn(New ViewColumn() With {
                                      .WidthSizeType = SizeType.Absolute,
                                      .Width = 250,
                                      .Padding = New Padding(10, 10, 10, 10)
                                      })
            ' The first filter row in the narrow 250-pixel column.
            sections(0).ViewColumns(2).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29
                                              })
            ' The active filter label, 150 wide, leaving 80 pixels for its checkbox.
            sections(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.ServiceContractItem_IsActiveFilterCheckBox_Label,
                                                                     .WidthSizeType = SizeType.Absolute,
                                                                     .Width = 150,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            ' The active filter checkbox, filling those 80 pixels.
            sections(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.ServiceContractItem_IsActiveFilterCheckBox,
                                                                     .WidthSizeType = SizeType.Percent,
                                                                     .Width = 100,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            ' The active and not-active filters are two separate checkboxes in their own rows, so
            ' both can be ticked at once.
            sections(0).ViewColumns(2).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29
                                              })
            ' The not-active filter label, placed the same way as the active filter label.
            sections(0).ViewColumns(2).ViewRows(1).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.ServiceContractItem_IsNotActiveFilterCheckBox_Label,
                                                                     .WidthSizeType = SizeType.Absolute,
                                                                     .Width = 150,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            ' The not-active filter checkbox, the last cell in the top strip.
            sections(0).ViewColumns(2).ViewRows(1).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.ServiceContractItem_IsNotActiveFilterCheckBox,
                                                                     .WidthSizeType = SizeType.Percent,
                                                                     .Width = 100,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })

            ' The grid section is sections(1), taking all height below the 126-pixel top strip.
            sections(1).AddViewColumn(New ViewColumn() With {
                                      .WidthSizeType = SizeType.Percent,
                                      .Width = 100,
                                      .Padding = New Padding(10, 10, 10, 10)
                                      })
            ' The grid row is 100 percent tall. At the 316-pixel minimum height, the grid section
            ' gets 316 - 126 = 190 pixels, since no footer takes any height.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Percent,
                                                  .Height = 100
                                              })
            ' The contract items grid, the only control below the top strip.
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.ServiceContractItemGrid,
                                                                     .WidthSizeType = SizeType.Percent,
                                                                     .Width = 100,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })

            ' This tab has no footer section, so unlike the other tabs it gets no Cancel or Save
            ' cells. Only two sections exist, and sections(2) must not be referenced here.
            Return New Panel(sections) With {
                                                    .AutoScrollMinSize = New Drawing.Size(1150, 316),
                                                    .AutoScroll = True
                                                }

        End Function

        ''' <summary>
        ''' Attached files tab. The file grid is on top, a fixed 250-pixel file list section is
        ''' below it, and a 35-pixel footer with Cancel and Save comes last.
        ''' </summary>
        Private Function GetServiceContractFilePanel() As Panel

            ' The grid section is 100 percent and comes first, so it takes all height not used by
            ' the fixed 250-pixel file list section and the footer.
            Dim sections = New List(Of ViewSection) From {
                New ViewSection() With {
                    .HeightSizeType = SizeType.Percent,
                    .Height = 100
                },
                 New ViewSection() With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 250
                }
            }
            ' The grid column is 100 percent wide and padded 10 pixels like the other grid
            ' columns.
            sections(0).AddViewColumn(New ViewColumn() With {
                                      .WidthSizeType = SizeType.Percent,
                                      .Width = 100,
                                      .Padding = New Padding(10, 10, 10, 10)
                                      })
            ' A 100-percent row, so the grid fills its section. At the 447-pixel minimum height,
            ' that section gets 447 - 250 - 35 = 162 pixels.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Percent,
                                                  .Height = 100
                                              })
            ' The file grid, the only control in sections(0).
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.ServiceContractFileGrid,
                                                                     .WidthSizeType = SizeType.Percent,
                                                                     .Width = 100,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })

            ' The file list column is 100 percent wide, so the list box below follows the panel's
            ' width.
            sections(1).AddViewColumn(New ViewColumn() With {
                                      .WidthSizeType = SizeType.Percent,
                                      .Width = 100,
                                      .Padding = New Padding(10, 10, 10, 10)
                                      })
            ' The fixed 29-pixel row for the file list label.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 29
                                              })
            ' The label row is 29 high; the list box row after it takes the rest of the 250-pixel
            ' section.
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.FileListBox_Label,
                                                                     .WidthSizeType = SizeType.Absolute,
                                                                     .Width = 300,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })
            ' This percent row gets about 250 - 20 - 29 = 201 pixels, after the column padding and
            ' the label row.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Percent,
                                                  .Height = 100
                                              })
            ' The file list box fills the percent row, so it is the part of this section that
            ' changes if the 250-pixel height is edited.
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.FileListBox,
                                                                     .WidthSizeType = SizeType.Percent,
                                                                     .Width = 100,
                                                                     .Padding = New Padding(0, 0, 0, 6)
                                                                 })

            ' The footer becomes sections(2), after the grid section and the file list section.
            sections.Add(New ViewSection() With {
                        .HeightSizeType = SizeType.Absolute,
                        .Height = 35
                        })

            ' A default footer column.
            sections(2).AddViewColumn(New ViewColumn())
            ' The 30-pixel footer row.
            sections(2).ViewColumns(0).AddViewRow(New ViewRow() With {
                                                  .HeightSizeType = SizeType.Absolute,
                                                  .Height = 30
                                                  })
            ' An empty leading cell before the fixed 100-pixel Cancel and Save cells.
            sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell())
            ' The files Cancel button, 100 wide with 10 pixels of right padding.
            sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.ServiceContractFileCancelButton,
                                                                     .WidthSizeType = SizeType.Absolute,
                                                                     .Width = 100,
                                                                     .Padding = New Padding(0, 0, 10, 0)
                                                                 })

            ' The files Save button, the last cell placed in this class.
            sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                                                                     .Control = _cfg.Fields.ServiceContractFileSaveButton,
                                                                     .WidthSizeType = SizeType.Absolute,
                                                                     .Width = 100,
                                                                     .Padding = New Padding(0, 0, 10, 0)
                                                                 })

            ' 298 + 149 = 447, the same minimum height as the Main and check-in tabs.
            Return New Panel(sections) With {
                                                    .AutoScrollMinSize = New Drawing.Size(1150, 298 + 149),
                                                    .AutoScroll = True
                                                }

        End Function

    End Class
End Namespace
