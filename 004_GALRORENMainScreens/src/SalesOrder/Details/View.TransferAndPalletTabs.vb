' Builds the two tab panels of the sales order details view: one for transfer lines and one for
' delivery pallets at a stock location. Each function lays out a list of ViewSection objects,
' fills them with columns, rows and cells that hold controls taken from _cfg.Fields, and hands the
' list to a Panel. Both lean on positional indexing: ViewColumns(n) and ViewRows(n) mean the nth
' item added, so each Add must come before any line that indexes it. The functions only arrange
' existing controls and never create or wire them.
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views

Namespace SalesOrder.Details
    Partial Public Class View

        'Displays the sales order transfer lines
        Private Function GetSalesOrderTransferLinePanel() As Panel
            ' Section 0 is an auto-sized toolbar strip and section 1 a percent-sized body that
            ' takes the remaining height. The 97 matches three 29-pixel rows (87) plus 10, the
            ' same pattern as 39 = 29 + 10 in the pallet panel.
            Dim sections = New List(Of ViewSection) From {
                New ViewSection() With {
                .HeightSizeType = SizeType.AutoSize,
                .Height = 97
                },
                New ViewSection() With {
                  .HeightSizeType = SizeType.Percent,
                  .Height = 100
                  }
                }
            ' Column 0 holds three stacked action buttons, one per row. Its 270 width leaves room
            ' for the 250-wide cells plus the 10-pixel left and right padding.
            sections(0).AddViewColumn(New ViewColumn With {
                      .WidthSizeType = SizeType.AutoSize,
                      .Width = 270,
                      .Padding = New Padding(10, 10, 10, 10)
                  })
            ' Rows are read back as ViewRows(0), ViewRows(1) and ViewRows(2) in the order added,
            ' so inserting a row here shifts the index of every later button in this column.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                         .HeightSizeType = SizeType.AutoSize,
                         .Height = 29
                     })
            ' A bottom padding of 6 keeps a gap between the stacked buttons. The same value is
            ' used for every button cell in both toolbars.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                            .Control = _cfg.Fields.SalesOrderTransferLine_EditSalesOrderLine_ServiceContractTransferButton,
                            .WidthSizeType = SizeType.AutoSize,
                            .Width = 250,
                            .Padding = New Padding(0, 0, 0, 6)
                            })

            ' The second row of column 0 must exist before ViewRows(1) is read on the next
            ' statement, or the index lookup has nothing to find.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                         .HeightSizeType = SizeType.AutoSize,
                         .Height = 29
                     })
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {
                        .Control = _cfg.Fields.SalesOrderTransferLine_EditExcelImport_SalesOrderTransferLineButton,
                        .WidthSizeType = SizeType.AutoSize,
                        .Width = 250,
                        .Padding = New Padding(0, 0, 0, 6)
                        })
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                         .HeightSizeType = SizeType.AutoSize,
                         .Height = 29
                     })
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {
                            .Control = _cfg.Fields.SalesOrderTransferLine_EditSalesOrderTransferLineImportButton,
                            .WidthSizeType = SizeType.AutoSize,
                            .Width = 250,
                            .Padding = New Padding(0, 0, 0, 6)
                            })
            ' Column 1 repeats the three-button layout of column 0 for a second set of line
            ' actions, including delete and export.
            sections(0).AddViewColumn(New ViewColumn With {
                     .WidthSizeType = SizeType.AutoSize,
                     .Width = 270,
                     .Padding = New Padding(10, 10, 10, 10)
                 })
            sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {
                         .HeightSizeType = SizeType.AutoSize,
                         .Height = 29
                     })
            sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell() With {
                       .Control = _cfg.Fields.SalesOrderTransferLine_SalesOrderTransferLine_PopulateServiceContractIDButton,
                       .WidthSizeType = SizeType.AutoSize,
                       .Width = 250,
                       .Padding = New Padding(0, 0, 0, 6)
                       })
            sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {
                        .HeightSizeType = SizeType.AutoSize,
                        .Height = 29
                    })
            sections(0).ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell() With {
                        .Control = _cfg.Fields.SalesOrderTransferLine_SalesOrderTransferLine_DeleteButton,
                        .WidthSizeType = SizeType.AutoSize,
                        .Width = 250,
                        .Padding = New Padding(0, 0, 0, 6)
                        })
            sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {
                        .HeightSizeType = SizeType.AutoSize,
                        .Height = 29
                    })
            sections(0).ViewColumns(1).ViewRows(2).ViewCells.Add(New ViewCell() With {
                            .Control = _cfg.Fields.SalesOrderTransferLine_ExportSalesOrderTransferLineButton,
                            .WidthSizeType = SizeType.AutoSize,
                            .Width = 250,
                            .Padding = New Padding(0, 0, 0, 6)
                            })
            ' Column 2 is the only percent-sized column in the toolbar. It soaks up the width left
            ' over by the three auto-sized columns, which keeps the filter column at the far edge.
            sections(0).AddViewColumn(New ViewColumn With {
                      .WidthSizeType = SizeType.Percent,
                      .Width = 100,
                      .Padding = New Padding(10, 10, 10, 10)
                  })
            sections(0).ViewColumns(2).AddViewRow(New ViewRow() With {
                        .HeightSizeType = SizeType.AutoSize,
                        .Height = 29
                        })
            ' The cell has no Control. It only gives the spacer column a row with content, sized
            ' to the full column width.
            sections(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New ViewCell With {
                        .WidthSizeType = SizeType.Percent,
                    .Width = 100
                    })

            ' Column 3 is wider (350) because one row holds both the filter label (100) and the
            ' combo box, which takes the rest of the column by percent width.
            sections(0).AddViewColumn(New ViewColumn With {
                      .WidthSizeType = SizeType.AutoSize,
                      .Width = 350,
                      .Padding = New Padding(10, 10, 10, 10)
                  })
            sections(0).ViewColumns(3).AddViewRow(New ViewRow() With {
                         .HeightSizeType = SizeType.AutoSize,
                         .Height = 29
                     })
            ' The label and the combo box go in the same row, so they appear side by side in the
            ' order added.
            sections(0).ViewColumns(3).ViewRows(0).ViewCells.Add(New ViewCell() With {
                            .Control = _cfg.Fields.SalesOrderTransferLine_AssetTypeIDFilterComboBox_Label,
                            .WidthSizeType = SizeType.AutoSize,
                            .Width = 100,
                            .Padding = New Padding(0, 0, 0, 6)
                            })
            sections(0).ViewColumns(3).ViewRows(0).ViewCells.Add(New ViewCell() With {
                            .Control = _cfg.Fields.SalesOrderTransferLine_AssetTypeIDFilterComboBox,
                            .WidthSizeType = SizeType.Percent,
                            .Width = 100,
                            .Padding = New Padding(0, 0, 0, 6)
                            })
            ' The body section has one full-width column and one full-height row, so the transfer
            ' line grid fills everything below the toolbar.
            sections(1).AddViewColumn(New ViewColumn With {
                 .WidthSizeType = SizeType.Percent,
                 .Width = 100,
                      .Padding = New Padding(10, 10, 10, 10)
             })
            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {
                .HeightSizeType = SizeType.Percent,
                .Height = 100
            })
            ' The grid is the only control in the body. Resizing the panel resizes the grid, while
            ' the toolbar stays at its auto height.
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                            .Control = _cfg.Fields.SalesOrderTransferLineGrid,
                            .WidthSizeType = SizeType.Percent,
                            .Width = 100,
                            .Padding = New Padding(0, 0, 0, 6)
                        })

            ' The footer is added after the initial list is built, so it becomes sections(2) and
            ' sits below the grid. Its index depends on the two sections created above.
            sections.Add(New ViewSection With {
                       .HeightSizeType = SizeType.AutoSize,
                       .Height = 35
                   })
            ' The footer column is built with default settings, unlike the padded columns above.
            sections(2).AddViewColumn(New ViewColumn())
            sections(2).ViewColumns(0).AddViewRow(New ViewRow() With {
                        .HeightSizeType = SizeType.AutoSize,
                        .Height = 30
                    })

            ' An empty leading cell comes before the buttons, so Cancel and Save are the second
            ' and third cells of the row.
            sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell())
            ' Right padding of 10 separates Cancel from Save and Save from the panel edge.
            sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.SalesOrderTransferLineCancelButton,
                            .WidthSizeType = SizeType.AutoSize,
                            .Width = 100,
                .Padding = New Padding(0, 0, 10, 0)})

            sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.SalesOrderTransferLineSaveButton,
                            .WidthSizeType = SizeType.AutoSize,
                            .Width = 100,
                            .Padding = New Padding(0, 0, 10, 0)})

            ' AutoScroll with a minimum of 1150 by 414 lets the layout scroll instead of squeezing
            ' the toolbar and grid when the area is smaller than that.
            Return New Panel(sections) With {
                .AutoScrollMinSize = New Size(1150, 414),
                .AutoScroll = True
            }

        End Function

        'Stock location items
        Private Function GetStockLocation_DeliveryPalletPanel() As Panel
            ' Same two-section shape as the transfer panel, but the toolbar has one row of
            ' buttons, hence height 39 (29 + 10). There is no footer section.
            Dim sections = New List(Of ViewSection) From {
                New ViewSection() With {
                .HeightSizeType = SizeType.AutoSize,
                .Height = 39
                },
                New ViewSection() With {
                  .HeightSizeType = SizeType.Percent,
                  .Height = 100
                  }
                }
            ' Column 0 holds the single print-all-labels button. The column is 200 wide for a
            ' 160-wide cell plus padding.
            sections(0).AddViewColumn(New ViewColumn With {
                      .WidthSizeType = SizeType.AutoSize,
                      .Width = 200,
                      .Padding = New Padding(10, 10, 10, 10)
                  })
            sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {
                         .HeightSizeType = SizeType.AutoSize,
                         .Height = 29
                     })
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                            .Control = _cfg.Fields.StockLocation_DeliveryPallet_PrintAllLabelsButton,
                            .WidthSizeType = SizeType.AutoSize,
                            .Width = 160,
                            .Padding = New Padding(0, 0, 0, 6)
                            })
            ' A percent-width spacer column fills the rest of the toolbar, mirroring column 2 of
            ' the transfer panel.
            sections(0).AddViewColumn(New ViewColumn With {
                      .WidthSizeType = SizeType.Percent,
                      .Width = 100,
                      .Padding = New Padding(10, 10, 10, 10)
                  })
            sections(0).ViewColumns(1).AddViewRow(New ViewRow() With {
                         .HeightSizeType = SizeType.AutoSize,
                         .Height = 29
                     })
            ' The empty full-width cell gives the spacer column a row. It carries no control.
            sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {
                            .WidthSizeType = SizeType.Percent,
                        .Width = 100
                        })
            ' One full-size column and row make the pallet grid fill the body below the toolbar.
            sections(1).AddViewColumn(New ViewColumn With {
                 .WidthSizeType = SizeType.Percent,
                 .Width = 100,
                      .Padding = New Padding(10, 10, 10, 10)
             })
            sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {
                .HeightSizeType = SizeType.Percent,
                .Height = 100
            })
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                            .Control = _cfg.Fields.StockLocation_DeliveryPalletGrid,
                            .WidthSizeType = SizeType.Percent,
                            .Width = 100,
                            .Padding = New Padding(0, 0, 0, 6)
                        })

            ' The minimum scroll height is smaller here (229 against 414) because this tab has a
            ' one-row toolbar and no save and cancel footer. The width of 1150 is shared with the
            ' transfer panel.
            Return New Panel(sections) With {
                .AutoScrollMinSize = New Size(1150, 229),
                .AutoScroll = True
            }
        End Function
    End Class
End Namespace
