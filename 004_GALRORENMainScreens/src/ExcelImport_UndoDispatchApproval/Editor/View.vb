' Builds the screen layout from nested sections, columns, rows and cells that hold the controls
' created in Fields. CreateScreen makes a fixed-height header with title and subtitle rows. It
' then adds a content section whose single cell holds the panel that GetMainPanel builds.
' GetMainPanel stacks a status row (label plus text box) above a separator and a row holding Close
' and Save. The Configuration given to the constructor must already carry its Fields, because
' every cell reads its control from them while the layout is built.
Namespace ExcelImport_UndoDispatchApproval.Editor

    Public Class View
        Dim _cfg As Configuration

        Sub New(config As Configuration)
            MyBase.New
            _cfg = config
        End Sub

        Function CreateScreen() As RalnoRo.WinForms.Layout.Panels.LayoutPanel


            ' The 88-pixel header holds two 32-pixel rows plus the column's 10-pixel top and
            ' bottom padding: 32 + 32 + 10 + 10 = 84, leaving 4 pixels spare.
            Dim views As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {
                    New RalnoRo.WinForms.Layout.Views.ViewSection With {
                        .HeightSizeType = SizeType.Absolute,
                        .Height = 88
                    }
                }

            views(0).AddViewColumn(
                    New RalnoRo.WinForms.Layout.Views.ViewColumn With {
                        .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                        .BackColor = MAINFORMSV.ApplicationColor,
                        .ForeColor = MAINFORMSV.ForeColor,
                        .Padding = New Padding(10, 10, 10, 10)
                    }
                )

            ' Rows are reached by index in the order they are added, so ViewRows(0) is the title
            ' row and ViewRows(1) the subtitle row. Reordering the AddViewRow calls would put each
            ' label in the wrong row.
            views(0).ViewColumns(0).AddViewRow(
                    New RalnoRo.WinForms.Layout.Views.ViewRow With {
                        .HeightSizeType = SizeType.Absolute,
                        .Height = 32
                    }
                )

            views(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
                    New RalnoRo.WinForms.Layout.Views.ViewCell With {
                        .Control = _cfg.Fields.HeaderPanelTitleLabel,
                        .WidthSizeType = SizeType.Percent,
                        .Width = 100
                    }
                )

            views(0).ViewColumns(0).AddViewRow(
                    New RalnoRo.WinForms.Layout.Views.ViewRow With {
                        .HeightSizeType = SizeType.Absolute,
                        .Height = 32
                    }
                )

            views(0).ViewColumns(0).ViewRows(1).ViewCells.Add(
                    New RalnoRo.WinForms.Layout.Views.ViewCell With {
                        .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                        .WidthSizeType = SizeType.Percent,
                        .Width = 100
                    }
                )

            ' Unlike the header, the content section gets no height settings here, so its sizing
            ' is left to the section's defaults.
            views.Add(New RalnoRo.WinForms.Layout.Views.ViewSection)

            views(1).AddViewColumn(
                    New RalnoRo.WinForms.Layout.Views.ViewColumn With {
                        .Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL
                    }
                )

            ' This row is built with its cell list in the initializer rather than through
            ' ViewCells.Add. GetMainPanel runs here, so each CreateScreen call builds a new main
            ' panel around the same Fields controls.
            views(1).ViewColumns(0).AddViewRow(
                    New RalnoRo.WinForms.Layout.Views.ViewRow With {
                        .ViewCells = New List(Of RalnoRo.WinForms.Layout.Views.ViewCell) From {
                            New RalnoRo.WinForms.Layout.Views.ViewCell With {
                                .Control = Me.GetMainPanel,
                                .Padding = New Padding(5, 0, 5, 0)
                            }
                        }
                    }
                )

            Return New RalnoRo.WinForms.Layout.Panels.LayoutPanel(views, Nothing) With {
                    .Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL
                }
        End Function

        ''' <summary>
        ''' Lays out the status area and the button bar as two fixed-height sections. All sizes are
        ''' absolute except the status text box width, which is a percentage.
        ''' </summary>
        Private Function GetMainPanel() As RalnoRo.WinForms.Layout.Panels.Panel
            ' 49 pixels is exactly the 29-pixel status row plus the column's 10-pixel top and
            ' bottom padding.
            Dim views As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From {
                        New RalnoRo.WinForms.Layout.Views.ViewSection With {
                            .HeightSizeType = SizeType.Absolute,
                            .Height = 49
                        }
                    }

            ' The column is 400 pixels wide, which leaves 380 inside its 10-pixel side padding.
            ' The label takes a fixed 55 pixels of that and the text box is sized by percentage.
            views(0).AddViewColumn(
                        New RalnoRo.WinForms.Layout.Views.ViewColumn With {
                            .WidthSizeType = SizeType.Absolute,
                            .Width = 400,
                            .Padding = New Padding(10, 10, 10, 10)
                        }
                    )

            views(0).ViewColumns(0).AddViewRow(
                        New RalnoRo.WinForms.Layout.Views.ViewRow With {
                            .HeightSizeType = SizeType.Absolute,
                            .Height = 29
                        }
                    )

            ' The 6-pixel bottom padding on both cells leaves 29 - 6 = 23 pixels, matching the
            ' text box's height of 23 set in Fields, so the label and box line up.
            views(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
                        New RalnoRo.WinForms.Layout.Views.ViewCell With {
                            .Control = _cfg.Fields.ImportProgressTextBox_Label,
                            .WidthSizeType = SizeType.Absolute,
                            .Width = 55,
                            .Padding = New Padding(0, 0, 0, 6)
                        }
                    )
            views(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
                        New RalnoRo.WinForms.Layout.Views.ViewCell With {
                            .Control = _cfg.Fields.ImportProgressTextBox,
                            .WidthSizeType = SizeType.Percent,
                            .Width = 100,
                            .Padding = New Padding(0, 0, 0, 6)
                        }
                    )

            ' 55 pixels covers the 5-pixel separator row, the 40-pixel button row and the column's
            ' 10-pixel bottom padding.
            views.Add(New RalnoRo.WinForms.Layout.Views.ViewSection With {.HeightSizeType = SizeType.Absolute,
                                                          .Height = 55})

            views(1).AddViewColumn(
                New RalnoRo.WinForms.Layout.Views.ViewColumn With {
                    .Padding = New Padding(5, 0, 5, 10)
                }
            )

            views(1).ViewColumns(0).AddViewRow(
                New RalnoRo.WinForms.Layout.Views.ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 5
                }
            )

            views(1).ViewColumns(0).ViewRows(0).ViewCells.Add(
                New RalnoRo.WinForms.Layout.Views.ViewCell With {
                    .Control = New RalnoRo.WinForms.Controls.Separators.Separator
                }
            )

            views(1).ViewColumns(0).AddViewRow(
                New RalnoRo.WinForms.Layout.Views.ViewRow With {
                    .HeightSizeType = SizeType.Absolute,
                    .Height = 40
                }
            )

            ' An empty cell with no control and no size comes before the two fixed 100-pixel
            ' button cells, so Close and Save take the last two places in the row.
            views(1).ViewColumns(0).ViewRows(1).ViewCells.Add(
                New RalnoRo.WinForms.Layout.Views.ViewCell
            )

            ' The 10-pixel right padding on Close is the gap between the two buttons. Save's cell
            ' has none.
            views(1).ViewColumns(0).ViewRows(1).ViewCells.Add(
                New RalnoRo.WinForms.Layout.Views.ViewCell With {
                    .Control = _cfg.Fields.MainCancelButton,
                    .WidthSizeType = SizeType.Absolute,
                    .Width = 100,
                    .Padding = New Padding(0, 10, 10, 0)
                }
            )
            views(1).ViewColumns(0).ViewRows(1).ViewCells.Add(
                New RalnoRo.WinForms.Layout.Views.ViewCell With {
                    .Control = _cfg.Fields.MainSaveButton,
                    .WidthSizeType = SizeType.Absolute,
                    .Width = 100,
                    .Padding = New Padding(0, 10, 0, 0)
                }
            )

            Return New RalnoRo.WinForms.Layout.Panels.Panel(views, Nothing, Nothing)
        End Function

    End Class

End Namespace
