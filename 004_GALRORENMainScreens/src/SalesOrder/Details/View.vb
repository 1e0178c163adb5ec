' Builds the sales order details screen as a two-section layout: a fixed-height header and a
' content area that holds a tab dock. Every control placed on the screen comes from the Fields of
' the Configuration given to the constructor. CreateScreen fills that shared tab dock with eight
' keyed panels. Initialise selects the tab registered under "Main", which only CreateScreen adds.
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Visual.Toolbars
Imports RalnoRo.WinForms.Constants

Namespace SalesOrder.Details

    Partial Public Class View

        ''' <summary>
        ''' Kept for the life of the view so that Initialise and CreateScreen work on the same
        ''' Fields and the same Tabs object.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Uses the same "Main" key that CreateScreen passes to AddTabToTabDock, so the two strings
        ''' must stay in step.
        ''' </summary>
        Public Sub Initialise()
            _cfg.Fields.Tabs.SelectTab("Main")
        End Sub

        ''' <summary>
        ''' Sections, columns and rows are reached later by index in the order they were added:
        ''' Item(0) is the header and Item(1) is the content.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel

            ' The three header rows total 93 (32 + 32 + 29). The header column adds 10 top and 10
            ' bottom padding, giving 113, which fits inside this 118 height.
            Dim layoutSections As New List(Of ViewSection) From {
                New ViewSection With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 118
                }
            }

            With layoutSections
                '##################################################################################################
                '### Header Panel #################################################################################
                '##################################################################################################

                .Item(0).AddViewColumn(
                    New ViewColumn With {
                        .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                        .BackColor = MAINFORMSV.ApplicationColor,
                        .ForeColor = MAINFORMSV.ForeColor,
                        .Padding = New Padding(10, 10, 10, 10)
                    })

                ' This row becomes ViewRows(0). The subtitle row becomes ViewRows(1) and the
                ' button row ViewRows(2), so reordering these AddViewRow calls shifts every index
                ' used below.
                .Item(0).ViewColumns(0).AddViewRow(
                    New ViewRow With {
                        .HeightSizeType = SizeType.Absolute,
                        .Height = 32
                    })

                ' The title is sized by percent and the user info cell beside it has a fixed 300
                ' width, so the title is the cell that varies with the screen width.
                .Item(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
                    New ViewCell With {
                        .Control = _cfg.Fields.HeaderPanelTitleLabel,
                        .WidthSizeType = SizeType.Percent,
                        .Width = 100
                    })

                .Item(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
                    New ViewCell With {
                        .Control = _cfg.Fields.HeaderPanelUserInfoLabel,
                        .WidthSizeType = SizeType.Absolute,
                        .Width = 300
                    })

                .Item(0).ViewColumns(0).AddViewRow(
                    New ViewRow With {
                        .HeightSizeType = SizeType.Absolute,
                        .Height = 32
                    })

                .Item(0).ViewColumns(0).ViewRows(1).ViewCells.Add(
                    New ViewCell With {
                        .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                        .WidthSizeType = SizeType.Percent,
                        .Width = 100
                    })

                .Item(0).ViewColumns(0).AddViewRow(
                    New ViewRow With {
                        .HeightSizeType = SizeType.Absolute,
                        .Height = 29
                    })

                ' The four action buttons share the same 160 width and 10 right padding. They
                ' follow one another in the order the cells are added.
                .Item(0).ViewColumns(0).ViewRows(2).ViewCells.Add(
                    New ViewCell With {
                        .Control = _cfg.Fields.SalesOrder_ConfirmButton,
                        .WidthSizeType = SizeType.Absolute,
                        .Width = 160,
                        .Padding = New Padding(0, 0, 10, 0)
                    })

                .Item(0).ViewColumns(0).ViewRows(2).ViewCells.Add(
                    New ViewCell With {
                        .Control = _cfg.Fields.EditSalesOrder_DeliveryButton,
                        .WidthSizeType = SizeType.Absolute,
                        .Width = 160,
                        .Padding = New Padding(0, 0, 10, 0)
                    })

                .Item(0).ViewColumns(0).ViewRows(2).ViewCells.Add(
                    New ViewCell With {
                        .Control = _cfg.Fields.CheckInSalesOrderButton,
                        .WidthSizeType = SizeType.Absolute,
                        .Width = 160,
                        .Padding = New Padding(0, 0, 10, 0)
                    })

                .Item(0).ViewColumns(0).ViewRows(2).ViewCells.Add(
                    New ViewCell With {
                        .Control = _cfg.Fields.CancelSalesOrderButton,
                        .WidthSizeType = SizeType.Absolute,
                        .Width = 160,
                        .Padding = New Padding(0, 0, 10, 0)
                    })

                ' This trailing cell has no control and no size set, and closes the button row
                ' after the four buttons.
                .Item(0).ViewColumns(0).ViewRows(2).ViewCells.Add(
                    New ViewCell)

                '##################################################################################################
                '### Tabs Panel ###################################################################################
                '##################################################################################################

                .Add(
                    New ViewSection)

                ' The content section sets no height, unlike the 118 absolute height given to the
                ' header.
                .Item(1).AddViewColumn(
                    New ViewColumn With {
                        .Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL
                    })

                ' Each panel is built at this point and registered under a string key. Renaming
                ' "Main" here would break the SelectTab call in Initialise.
                _cfg.Fields.Tabs.AddTabToTabDock("Main", GetMainPanel())
                _cfg.Fields.Tabs.AddTabToTabDock("SalesOrderLine", GetSalesOrderLinePanel())
                _cfg.Fields.Tabs.AddTabToTabDock("SalesOrderTransferLine", GetSalesOrderTransferLinePanel())
                _cfg.Fields.Tabs.AddTabToTabDock("StockLocation_DeliveryPallet", GetStockLocation_DeliveryPalletPanel())
                _cfg.Fields.Tabs.AddTabToTabDock("SalesOrderAssetType", GetSalesOrderAssetTypePanel())
                _cfg.Fields.Tabs.AddTabToTabDock("InvoiceSettings", GetInvoiceSettingsPanel())
                _cfg.Fields.Tabs.AddTabToTabDock("SalesOrderFile", GetSalesOrderFilePanel())
                _cfg.Fields.Tabs.AddTabToTabDock("AuditTrail", GetAuditTrailPanel())

                ' The tab dock, now holding all eight panels, goes into a single cell in the only
                ' row of the content column.
                .Item(1).ViewColumns(0).AddViewRow(
                    New ViewRow With {
                          .ViewCells = {
                            New ViewCell With {
                                .Control = _cfg.Fields.Tabs.TabDock
                            }
                          }.ToList
                        })

            End With

            ' The finished sections are handed to the LayoutPanel in header-then-content order,
            ' and the panel is tagged with the screen panel id.
            Return New LayoutPanel(layoutSections) With {
                .Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL
            }

        End Function


    End Class

End Namespace
