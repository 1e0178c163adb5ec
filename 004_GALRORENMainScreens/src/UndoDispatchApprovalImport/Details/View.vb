' Builds the undo dispatch approval import screen from nested sections, columns, rows and cells. A
' fixed-height header holds the titles, the user info and four action buttons, and a content area
' holds a tab dock. CreateScreen registers two tabs, and a private helper builds each one as a
' scrolling panel around one grid taken from the shared configuration fields. Initialise switches
' to the valid-rows tab by the same key that CreateScreen registers, so it relies on that tab
' having been added.
Option Explicit On
Option Infer Off
Option Strict On

Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views

Namespace UndoDispatchApprovalImport.Details

    Public Class View

#Region " Private Variables "

        ''' <summary>
        ''' Shared screen configuration. Its Fields supply every control placed in the layout,
        ''' including the tab container.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#End Region

#Region " Constructors "

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

#End Region

#Region " Public Methods "

        ''' <summary>
        ''' The key is a plain string, so renaming the tab in CreateScreen without changing it here
        ''' breaks the selection.
        ''' </summary>
        Public Sub Initialise()
            _cfg.Fields.Tabs.SelectTab("UndoDispatchApproval_ValidImport")
        End Sub

        ''' <summary>
        ''' Creates the screen layout.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel

            ' Sections are addressed by index below: section 0 is the header and section 1 is the
            ' content. Inserting a section earlier would shift every index.
            Dim viewSections As New List(Of ViewSection)

            '------------------------------------------------------------------------------
            '
            ' Header Panel
            '
            '------------------------------------------------------------------------------
            viewSections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 118})
            ' The 118-pixel header fits rows of 32, 32 and 29 pixels plus 10 pixels of top and
            ' bottom padding: 32 + 32 + 29 + 20 = 113, leaving 5 pixels spare.
            viewSections(0).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                                      .BackColor = MAINFORMSV.ApplicationColor,
                                      .ForeColor = MAINFORMSV.ForeColor,
                                      .Padding = New Padding(10, 10, 10, 10)
                })
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
                    New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel,
                                       .WidthSizeType = SizeType.Percent, .Width = 100
                })
            viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
                    New ViewCell With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel,
                                       .WidthSizeType = SizeType.Absolute, .Width = 300
                })
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(
                    New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                                       .WidthSizeType = SizeType.Percent, .Width = 100
                })
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' Row 2 holds four fixed-width buttons, 160 + 160 + 165 + 220 = 705 pixels, and each
            ' cell carries 10 pixels of right padding as a gap.
            viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(
                    New ViewCell With {.Control = _cfg.Fields.CommitImportButton,
                                       .WidthSizeType = SizeType.Absolute, .Width = 160,
                                       .Padding = New Padding(0, 0, 10, 0)
                })
            viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(
                    New ViewCell With {.Control = _cfg.Fields.CancelImportButton,
                                       .WidthSizeType = SizeType.Absolute, .Width = 160,
                                       .Padding = New Padding(0, 0, 10, 0)
                })
            viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(
                    New ViewCell With {.Control = _cfg.Fields.DiscardInvalidRowsButton,
                                       .WidthSizeType = SizeType.Absolute, .Width = 165,
                                       .Padding = New Padding(0, 0, 10, 0)
                })

            viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(
                    New ViewCell With {.Control = _cfg.Fields.ExportUndoDispatchApprovalImportButton,
                                       .WidthSizeType = SizeType.Absolute, .Width = 220,
                                       .Padding = New Padding(0, 0, 10, 0)
                })

            ' A trailing empty cell with default sizing ends the button row after the fixed-width
            ' cells.
            viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell())

            '------------------------------------------------------------------------------
            '
            ' Content Panel
            '
            '------------------------------------------------------------------------------
            viewSections.Add(New ViewSection())
            ' The content section uses default sizing, unlike the absolute-height header, and its
            ' single column carries the content panel id.
            viewSections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})

            'add tab(s)
            _cfg.Fields.Tabs.AddTabToTabDock("UndoDispatchApproval_ValidImport", GetUndoDispatchApproval_ValidImportPanel())
            ' Tabs are added valid first, then invalid, and each helper builds a new panel on
            ' every CreateScreen call.
            _cfg.Fields.Tabs.AddTabToTabDock("UndoDispatchApproval_InvalidImport", GetUndoDispatchApproval_InvalidImportPanel())

            ' The tab dock control fills the one cell of the content column's only row, and it is
            ' placed after both tabs have been added.
            viewSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = _cfg.Fields.Tabs.TabDock}}})

            ' The finished layout is tagged with the screen panel id.
            Return New LayoutPanel(viewSections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

        End Function

#End Region

#Region " Private Methods "

        ''' <summary>
        ''' Wraps the valid import grid in a one-cell layout: section, column and row are each 100
        ''' percent, with 10 pixels of padding around the column and 6 pixels below the grid.
        ''' </summary>
        Private Function GetUndoDispatchApproval_ValidImportPanel() As Panel
            Dim viewSections As New List(Of ViewSection)
            viewSections.Add(New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100})

            ' Content
            viewSections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
            viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
                New ViewCell With {.Control = _cfg.Fields.UndoDispatchApproval_ValidImportGrid,
                                   .WidthSizeType = SizeType.Percent, .Width = 100,
                                   .Padding = New Padding(0, 0, 0, 6)})

            ' With AutoScroll on and a minimum scroll size of 1150 by 200 pixels, a tab area
            ' smaller than that scrolls instead of shrinking the grid further.
            Return New Panel(viewSections) With {.AutoScrollMinSize = New Size(1150, 200), .AutoScroll = True}

        End Function

        ''' <summary>
        ''' Uses the same layout as the valid panel, including the 1150 by 200 scroll minimum, but
        ''' holds the invalid import grid. A layout change made in one helper is not picked up by
        ''' the other.
        ''' </summary>
        Private Function GetUndoDispatchApproval_InvalidImportPanel() As Panel
            Dim viewSections As New List(Of ViewSection)
            viewSections.Add(New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100})

            ' Content
            viewSections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
            viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
                New ViewCell With {.Control = _cfg.Fields.UndoDispatchApproval_InvalidImportGrid,
                                   .WidthSizeType = SizeType.Percent, .Width = 100,
                                   .Padding = New Padding(0, 0, 0, 6)})

            Return New Panel(viewSections) With {.AutoScrollMinSize = New Size(1150, 200), .AutoScroll = True}

        End Function

#End Region

    End Class

End Namespace
