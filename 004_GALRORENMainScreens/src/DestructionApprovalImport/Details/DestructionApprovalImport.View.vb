' Builds the layout of the destruction-approval import screen from nested view sections, columns,
' rows and cells, placing controls that already exist on the shared configuration's Fields object.
' CreateScreen assembles a fixed-height header with title labels and four action buttons. It then
' registers two tab pages, one per import grid, and puts the tab dock into the content section
' before wrapping everything in a screen-level LayoutPanel. The two private page builders differ
' only in which grid they host. Initialise selects the valid-import page by the same key that
' CreateScreen uses to register it.
Namespace DestructionApprovalImport.Details
    Public Class View
        ''' <summary>
        ''' Shared configuration whose Fields supply every control placed in the layout; this class
        ''' builds only layout objects around them.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        Public Sub Initialise()
            ' The key is the one CreateScreen passes to AddTabToTabDock, so the valid-import page
            ' is the one brought to the front.
            _cfg.Fields.Tabs.SelectTab("DestructionApproval_ValidImport")
        End Sub

        ''' <summary>
        ''' Later steps address rows and columns by position, such as ViewRows(2), so inserting a
        ''' row or column above shifts every later index.
        ''' </summary>
        Public Function CreateScreen() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
            ' The header is fixed at 118 px. Its three rows of 32, 32 and 29 px total 93 px, and
            ' the column's 10 px top and bottom padding bring that to 113 px, leaving 5 px spare.
            Dim viewSections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {
                New RalnoRo.WinForms.Layout.Views.ViewSection With {
                    .HeightSizeType = Windows.Forms.SizeType.Absolute,
                    .Height = 118
                }
            }

            '-------- HEADER PANEL ---------'
            viewSections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {
                                              .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                                              .BackColor = MAINFORMSV.ApplicationColor,
                                              .ForeColor = MAINFORMSV.ForeColor,
                                              .Padding = New Padding(10, 10, 10, 10)
                                          })


            ' Row 0 puts the title and the user info side by side.
            viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {
                                                          .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                                          .Height = 32
                                                      })

            ' A 100 percent cell beside a 300 px absolute cell gives the title whatever width is
            ' left once the user-info label has its 300 px.
            viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
                                                .Control = _cfg.Fields.HeaderPanelTitleLabel,
                                                .WidthSizeType = Windows.Forms.SizeType.Percent,
                                                .Width = 100
                                            })

            viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
                                                .Control = _cfg.Fields.HeaderPanelUserInfoLabel,
                                                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                                .Width = 300
                                            })

            ' Row 1 holds only the subtitle across the full width.
            viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {
                                                           .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                                           .Height = 32
                                                       })

            viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
                                                .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                                                .WidthSizeType = Windows.Forms.SizeType.Percent,
                                                .Width = 100
                                            })

            ' Row 2 (29 px) is the button strip; the cells below index it as ViewRows(2), so this
            ' must stay the third row added.
            viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {
                                                          .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                                          .Height = 29
                                                      })

            ' The four buttons have fixed widths of 172, 160, 165 and 220 px, 717 px in all. Each
            ' has 10 px right padding as the gap before the next button.
            viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
                                                .Control = _cfg.Fields.CommitImportButton,
                                                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                                .Width = 172,
                                                .Padding = New Padding(0, 0, 10, 0)
                                            })

            viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
                                                .Control = _cfg.Fields.CancelImportButton,
                                                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                                .Width = 160,
                                                .Padding = New Padding(0, 0, 10, 0)
                                            })

            viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
                                                .Control = _cfg.Fields.DiscardInvalidRowsButton,
                                                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                                .Width = 165,
                                                .Padding = New Padding(0, 0, 10, 0)
                                            })

            viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
                                                .Control = _cfg.Fields.ExportDestructionApproved_InvalidImportButton,
                                                .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                                .Width = 220,
                                                .Padding = New Padding(0, 0, 10, 0)
                                            })

            ' A trailing cell with no control and no size settings follows the four buttons.
            viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell())

            '--- Content Panel --- '
            viewSections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection())

            ' Unlike the 118 px header, the content section is given no explicit height.
            viewSections(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {
                                          .Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL
                                            })

            ' Both pages are registered before the tab dock is placed in the content row below.
            _cfg.Fields.Tabs.AddTabToTabDock("DestructionApproval_ValidImport", GetDestructionApproval_ValidImportPanel())
            _cfg.Fields.Tabs.AddTabToTabDock("DestructionApproval_InvalidImport", GetDestructionApproval_InvalidImportPanel())

            ' This row's single cell holds the tab dock, so the content section shows the tab dock
            ' and its two pages.
            viewSections(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {
                                                                                                        .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                New RalnoRo.WinForms.Layout.Views.ViewCell With {
                    .Control = _cfg.Fields.Tabs.TabDock
                }
            }})

            ' The screen panel gets the SCREEN_PANEL id, matching the HEADER_PANEL and
            ' CONTENT_PANEL ids given to the two columns.
            Return New RalnoRo.WinForms.Layout.Panels.LayoutPanel(viewSections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
        End Function

        ''' <summary>
        ''' Builds the valid-import page from one section, one column, one row and one cell, each at
        ''' 100 percent. The grid therefore takes the whole page inside the column's 10 px padding,
        ''' with a 6 px gap at the bottom.
        ''' </summary>
        Private Function GetDestructionApproval_ValidImportPanel() As RalnoRo.WinForms.Layout.Panels.Panel

            Dim viewSections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {
                New RalnoRo.WinForms.Layout.Views.ViewSection With {
                    .HeightSizeType = Windows.Forms.SizeType.Percent,
                    .Height = 100
                }
            }

            viewSections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {
                                           .WidthSizeType = Windows.Forms.SizeType.Percent,
                                           .Width = 100,
                                           .Padding = New Padding(10, 10, 10, 10)
                                       })

            viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {
                                                          .HeightSizeType = Windows.Forms.SizeType.Percent,
                                                          .Height = 100
                                                      })

            viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
                                                .Control = _cfg.Fields.DestructionApproval_ValidImportGrid,
                                                .WidthSizeType = Windows.Forms.SizeType.Percent,
                                                .Width = 100,
                                                .Padding = New Padding(0, 0, 0, 6)
                                            })

            ' With AutoScroll on and a 1150 by 200 minimum, an area smaller than that scrolls
            ' instead of squeezing the grid further.
            Return New RalnoRo.WinForms.Layout.Panels.Panel(viewSections) With {
                            .AutoScrollMinSize = New Size(1150, 200),
                            .AutoScroll = True
                            }
        End Function

        ''' <summary>
        ''' Same layout as the valid-import page, differing only in the grid it hosts; keep the two
        ''' in step when changing either.
        ''' </summary>
        Private Function GetDestructionApproval_InvalidImportPanel() As RalnoRo.WinForms.Layout.Panels.Panel

            Dim viewSections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {
                New RalnoRo.WinForms.Layout.Views.ViewSection With {
                    .HeightSizeType = Windows.Forms.SizeType.Percent,
                    .Height = 100
                }
            }

            viewSections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn With {
                                           .WidthSizeType = Windows.Forms.SizeType.Percent,
                                           .Width = 100,
                                           .Padding = New Padding(10, 10, 10, 10)
                                       })

            viewSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {
                                                          .HeightSizeType = Windows.Forms.SizeType.Percent,
                                                          .Height = 100
                                                      })

            viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell With {
                                                .Control = _cfg.Fields.DestructionApproval_InvalidImportGrid,
                                                .WidthSizeType = Windows.Forms.SizeType.Percent,
                                                .Width = 100,
                                                .Padding = New Padding(0, 0, 0, 6)
                                            })

            Return New RalnoRo.WinForms.Layout.Panels.Panel(viewSections) With {
                            .AutoScrollMinSize = New Size(1150, 200),
                            .AutoScroll = True
                            }
        End Function

    End Class
End Namespace
