Imports GALROREN.Common.BusinessProcesses
Imports GALROREN.Common.VariableObjects
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Controls
Imports GALROREN.Common.Structures
Imports GALROREN.Common.BusinessProcesses.ActivitiesLogic
Imports System.Drawing
Imports GALROREN.Common.Voucher
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.Infrastructure.Structures
Imports Telerik.WinControls.UI
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Common

Namespace ServiceContractItemImport.Details

    Public Class View

        ''' <summary>
        ''' Every method here takes its controls from _cfg.Fields rather than creating them, so the
        ''' layout places the same control instances that the rest of the screen works with.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' The constructor only stores config and does not check it, so a Nothing value fails with
        ''' a NullReferenceException at the first access to _cfg.Fields.
        ''' </summary>
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Call this after CreateScreen, because CreateScreen is where the tab with this key is
        ''' added to TabDock.
        ''' </summary>
        Public Sub Initialise()
            ' This key must match the one given to AddTabToTabDock in CreateScreen, so the
            ' valid-rows tab is the one shown first.
            _cfg.Fields.Tabs.SelectTab("ServiceContractItem_ValidImport")
        End Sub

        ''' <summary>
        ''' Builds the whole screen as two stacked sections: a fixed 118-pixel header with title,
        ''' subtitle and action buttons, then a content section that holds the tab dock with the
        ''' valid and invalid import grids. It returns the result as a LayoutPanel for the caller to
        ''' host.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel

            ' Sections are indexed in the order they are added. Index 0 is the header and index 1
            ' is the content, and the code below relies on that order.
            Dim viewSections As New List(Of ViewSection)

            ' Rows of 32, 32 and 29 pixels, plus 10 pixels of top and bottom padding, use 113 of
            ' this section's 118 pixels.
            viewSections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute,
                .Height = 118})
            ' The header has exactly one column, so ViewColumns(0) below always refers to this
            ' column.
            viewSections(0).AddViewColumn(New ViewColumn() With {
                                                .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                                                .BackColor = ApplicationColor,
                                                .ForeColor = ForeColor,
                                                .Padding = New Padding(10, 10, 10, 10)})
            ' ViewRows(0), (1) and (2) refer to rows in the order they are added here. Adding or
            ' reordering rows shifts these indices.
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            ' The title and the 300-pixel user info label share the first row, with the title
            ' given the percent-based width.
            viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel,
                .WidthSizeType = SizeType.Percent, .Width = 100})
            viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel,
                .WidthSizeType = SizeType.Absolute, .Width = 300})
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            ' The subtitle is the only cell of the second row and spans its full percent width.
            viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                 .WidthSizeType = SizeType.Percent, .Width = 100})
            ' The button row is 3 pixels shorter than the two label rows above it.
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' The five action buttons have fixed widths totalling 959 pixels
            ' (254+160+165+220+160), each with 10 pixels of right padding.
            viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.CommitImportButton, .WidthSizeType = SizeType.Absolute, .Width = 254,
                                                                                      .Padding = New Padding(0, 0, 10, 0)})
            viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.CancelImportButton, .WidthSizeType = SizeType.Absolute, .Width = 160,
                                                                                      .Padding = New Padding(0, 0, 10, 0)})
            viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.DiscardInvalidRowsButton, .WidthSizeType = SizeType.Absolute, .Width = 165,
                                                                                      .Padding = New Padding(0, 0, 10, 0)})
            viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ExportServiceContractItem_InvalidRowsButton, .WidthSizeType = SizeType.Absolute, .Width = 220,
                                                                                      .Padding = New Padding(0, 0, 10, 0)})
            viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.EditServiceContractButton, .WidthSizeType = SizeType.Absolute, .Width = 160,
                                                                                      .Padding = New Padding(0, 0, 10, 0)})
            ' This sixth cell has no control and no width settings, and it follows the five
            ' fixed-width buttons in the same row.
            viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell())

            ' Unlike the header, this section sets no height or size type and keeps its default
            ' sizing.
            viewSections.Add(New ViewSection())
            viewSections(1).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

            ' Both tabs are added before TabDock is placed in the content row. These keys are also
            ' the names used by SelectTab.
            _cfg.Fields.Tabs.AddTabToTabDock("ServiceContractItem_ValidImport", GetServiceContractItem_ValidImportPanel())
            ' The invalid-rows tab is added second, so the valid-rows tab comes first in TabDock.
            _cfg.Fields.Tabs.AddTabToTabDock("ServiceContractItem_InvalidImport", GetServiceContractItem_InvalidImportPanel())

            ' The content row holds a single cell whose only control is TabDock, with no width or
            ' height set on either the row or the cell.
            viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                .ViewCells = New List(Of ViewCell) From
                {
                    New ViewCell() With {
                        .Control = _cfg.Fields.Tabs.TabDock
                    }
                }
            })
            Return New LayoutPanel(viewSections) With {
                .Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL
            }
        End Function

        ''' <summary>
        ''' Wraps the valid-rows grid in a scrollable panel with one section, one column, one row
        ''' and one cell, each sized at 100 percent. The panel is then registered as a tab by
        ''' CreateScreen.
        ''' </summary>
        Private Function GetServiceContractItem_ValidImportPanel() As Panel

            Dim viewSections As New List(Of ViewSection)
            viewSections.Add(New ViewSection With {.HeightSizeType = SizeType.Percent,
                .Height = 100})
            ' Padding of 10 pixels on every side of the column keeps the grid off the panel edges.
            viewSections(0).AddViewColumn(New ViewColumn() With {.Width = 100, .WidthSizeType = SizeType.Percent,
                .Padding = New Padding(10, 10, 10, 10)})
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100})
            ' The cell's 6-pixel bottom padding adds to the column's 10, so the grid ends 16
            ' pixels above the panel's bottom edge.
            viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ServiceContractItem_ValidImportGrid, .WidthSizeType = SizeType.Percent, .Width = 100,
                                          .Padding = New Padding(0, 0, 0, 6)})
            Dim _Panel As New Panel(viewSections)
            ' With AutoScroll on, scroll bars appear below 1150 by 200 pixels, so the grid is not
            ' squeezed any smaller.
            _Panel.AutoScrollMinSize = New Size(1150, 200)
            _Panel.AutoScroll = True

            ' A new panel is built on each call, so each AddTabToTabDock call in CreateScreen
            ' receives its own instance.
            Return _Panel

        End Function

        ''' <summary>
        ''' Builds the same structure as the valid-rows panel, differing only in the grid it holds.
        ''' A change to one layout needs the same change here to keep both tabs matching.
        ''' </summary>
        Private Function GetServiceContractItem_InvalidImportPanel() As Panel

            Dim viewSections As New List(Of ViewSection)
            viewSections.Add(New ViewSection With {.HeightSizeType = SizeType.Percent,
                .Height = 100})
            viewSections(0).AddViewColumn(New ViewColumn() With {.Width = 100, .WidthSizeType = SizeType.Percent,
                .Padding = New Padding(10, 10, 10, 10)})
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100})
            ' The cell uses the same 100-percent width and 6-pixel bottom padding as the valid
            ' grid's cell.
            viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ServiceContractItem_InvalidImportGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            Dim _Panel As New Panel(viewSections)
            ' Same minimum size as the valid-rows panel, so both tabs scroll at the same window
            ' size.
            _Panel.AutoScrollMinSize = New Size(1150, 200)
            _Panel.AutoScroll = True

            ' CreateScreen registers this panel under the ServiceContractItem_InvalidImport key.
            Return _Panel
        End Function

    End Class

End Namespace
