' Builds the layout for a list screen as nested sections, columns, rows and cells, each cell
' holding one control from the shared Configuration's Fields. CreateScreen stacks a fixed-height
' header of labels above a content section whose only cell is the tab dock. GetGridPanel supplies
' the scrollable grid panel, which CreateScreen registers in that dock under the key "Grid".
' Initialise later selects that same key, so the two strings must stay in step.
Namespace Contact_RepatAssetAllOwnerRecipient.List
    Public Class View

        'Please Note For Any Future Changes
        ' When Item Are added to the Controls Collection of a Panel
        ' set them to back color Of panel

        ' Panels in the screen have been given the a name to assist with VIew maintenance

        Private ReadOnly _cfg As Configuration

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        Public Sub Initialise()

            ' Selects the tab that CreateScreen registered as "Grid"; the keys must match for this
            ' to reach the grid panel.
            _cfg.Fields.Tabs.SelectTab("Grid")


        End Sub

        Public Function CreateScreen() As RalnoRo.WinForms.Layout.Panels.LayoutPanel

            ' One border width is used on all four sides of the header, so changing it also
            ' changes the 20 pixels of vertical padding counted against the header's 118.
            Dim VIEW_galleryBorder As Integer = 10


            Dim screenSections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)

            ' The header has a fixed height of 118 pixels. Its rows take 32 + 32 + 29 = 93 pixels,
            ' and the top and bottom padding add 20, giving 113.
            screenSections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Absolute,
                                                                                     .Height = 118})

            ' Later calls reach parts by position, as ViewColumns(0) and ViewRows(n), so the order
            ' of the Add calls fixes those indexes. Inserting a row earlier shifts every later
            ' index.
            screenSections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                                                                                               .BackColor = MAINFORMSV.ApplicationColor,
                                                                                               .ForeColor = MAINFORMSV.ForeColor,
                                                                                               .Padding = New Padding(VIEW_galleryBorder, VIEW_galleryBorder, VIEW_galleryBorder, VIEW_galleryBorder)})


            screenSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute,
                                                                                                        .Height = 32})

            ' Under SizeType rules the 300-pixel absolute cell beside it is reserved first, and
            ' this 100 percent cell takes the remaining width. The title therefore grows with the
            ' window while the user info keeps its width.
            screenSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel,
                                                                                                                          .WidthSizeType = Windows.Forms.SizeType.Percent,
                                                                                                                          .Width = 100}) ' Label

            screenSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.HeaderPanelUserInfoLabel,
                                                                                                                         .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                                                                                                         .Width = 300}) ' Label

            screenSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute,
                                                                                                        .Height = 32})
            screenSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                                                                                                                          .WidthSizeType = Windows.Forms.SizeType.Percent,
                                                                                                                          .Width = 100}) ' Label

            screenSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute,
                                                             .Height = 29})

            ' A cell with no control, which leaves the 29-pixel third row as blank space under the
            ' subtitle.
            screenSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell())

            ' The content section is given no size settings, unlike the header, and sits below it
            ' holding the tab dock.
            screenSections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection())

            screenSections(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})


            ' Registers the grid panel as the tab keyed "Grid", then places the whole dock as the
            ' single cell of the content column.
            _cfg.Fields.Tabs.AddTabToTabDock("Grid", GetGridPanel())
            screenSections(1).ViewColumns(0).AddViewRow(
                New RalnoRo.WinForms.Layout.Views.ViewRow() With {
                .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {New RalnoRo.WinForms.Layout.Views.ViewCell With {.Control = _cfg.Fields.Tabs.TabDock}}})


            Return New RalnoRo.WinForms.Layout.Panels.LayoutPanel(screenSections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

        End Function

        ''' <summary>
        ''' Wraps the grid in its own one-cell layout where section, column, row and cell are each
        ''' 100 percent. The grid fills the panel apart from the column's 10-pixel padding on every
        ''' side and the cell's 6-pixel bottom padding.
        ''' </summary>
        Private Function GetGridPanel() As RalnoRo.WinForms.Layout.Panels.Panel

            Dim screenSections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)
            screenSections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Percent,
                                                                                         .Height = 100})

            screenSections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Percent,
                                                                                                 .Width = 100,
                                                                                                 .Padding = New Padding(10, 10, 10, 10)})

            screenSections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Percent,
                                                                                                        .Height = 100})

            screenSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.Grid,
                                                                                                                          .WidthSizeType = Windows.Forms.SizeType.Percent,
                                                                                                                          .Width = 100,
                                                                                                                          .Padding = New Padding(0, 0, 0, 6)})

            ' With AutoScroll on, scroll bars appear once the panel is narrower than 1150 or
            ' shorter than 200 pixels, so the grid scrolls instead of shrinking below that size.
            Return New RalnoRo.WinForms.Layout.Panels.Panel(screenSections) With {.AutoScrollMinSize = New Size(1150, 200),
                                                                                  .AutoScroll = True}

        End Function


    End Class
End Namespace
