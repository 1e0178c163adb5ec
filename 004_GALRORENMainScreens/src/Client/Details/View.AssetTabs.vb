' Builds the three grid-editing panels of the client details view: asset models, badge labels and
' asset types. Each builder fills a list of ViewSection objects, adds columns, rows and cells to
' them, and places controls that already exist in _cfg.Fields into those cells. The list is then
' handed to a new Panel that scrolls once it is smaller than a fixed minimum size. Controls are
' only placed here, never created or wired, so _cfg must be populated before any builder runs.
Imports RalnoRo.WinForms.Hosts.Views
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views
Imports GALROREN.Models.Localization
Imports Telerik.WinControls.UI

Namespace Client.Details
    Partial Public Class View

        ''' <summary>
        ''' Produces a two-section layout: a grid filling all the height the panel can spare, above
        ''' a fixed-height strip holding Cancel and Save. Every index used below refers to an item
        ''' added a few lines earlier, so the Add calls must stay in this order.
        ''' </summary>
        Private Function GetClientAssetModelPanel() As Panel
            ' Sections are addressed by their position in this list: 0 is the grid section and 1
            ' is the button strip.
            Dim sections As New List(Of ViewSection)

            'Client Asset Model Grid
            sections.Add(New ViewSection With {
                         .HeightSizeType = Windows.Forms.SizeType.Percent,
                         .Height = 100
                         })

            ' Padding takes left, top, right and bottom in that order, so the grid column is inset
            ' 10 pixels on every side.
            sections(0).AddViewColumn(New ViewColumn With {
                                      .WidthSizeType = Windows.Forms.SizeType.Percent,
                                      .Width = 100,
                                      .Padding = New Windows.Forms.Padding(10, 10, 10, 10)
                                      })

            ' A single row at 100 percent takes the section's whole height. A grid placed in it
            ' therefore grows and shrinks with the panel.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                  .HeightSizeType = Windows.Forms.SizeType.Percent,
                                                  .Height = 100
                                                  })

            ' The bottom padding of 6 keeps a small gap between the grid and the button strip
            ' beneath it.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                                                                 .Control = _cfg.Fields.ClientAssetModelGrid,
                                                                 .WidthSizeType = Windows.Forms.SizeType.Percent,
                                                                 .Width = 100,
                                                                 .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
                                                                 })

            'Button Row
            sections.Add(New ViewSection With {
                 .HeightSizeType = Windows.Forms.SizeType.Absolute,
                 .Height = 35
                 })

            ' The strip's column has no size settings, so it keeps whatever defaults ViewColumn
            ' has. Only its row and cells carry explicit sizes.
            sections(1).AddViewColumn(New ViewColumn)
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                                                  .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                                  .Height = 30
                                                  })
            ' This cell has no control and comes first in the row. The Cancel and Save buttons are
            ' therefore the second and third cells, not the first two.
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell)

            ' Cancel is given a fixed width of 100 and a 10-pixel right padding. The same values
            ' are used for Save, so the two buttons match in size and spacing.
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                                                                 .Control = _cfg.Fields.ClientAssetModelCancelButton,
                                                                 .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                                                 .Width = 100,
                                                                 .Padding = New Windows.Forms.Padding(0, 0, 10, 0)
                                                                 })

            ' Save is added last, so it follows Cancel in the row.
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                                                                 .Control = _cfg.Fields.ClientAssetModelSaveButton,
                                                                 .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                                                 .Width = 100,
                                                                 .Padding = New Windows.Forms.Padding(0, 0, 10, 0)
                                                                 })

            'Pass it to the Panel
            Dim p As New Panel(sections, Nothing, Nothing)
            ' When AutoScroll is on, this sets the smallest client area before scrollbars appear.
            ' A panel shown at 1000 by 200 pixels would scroll both ways instead of compressing
            ' the grid below 1150 by 240.
            p.AutoScrollMinSize = New Drawing.Size(1150, 240)
            p.AutoScroll = True
            Return p
        End Function
        ''' <summary>
        ''' Mirrors GetClientAssetModelPanel cell for cell and size for size. Only the grid and the
        ''' two buttons come from different _cfg.Fields entries, so a layout change meant for both
        ''' tabs has to be made in both builders.
        ''' </summary>
        Private Function GetClientBadgeLabelPanel() As Panel
            Dim sections As New List(Of ViewSection)

            'Client Badge Label Grid
            sections.Add(New ViewSection With {
                         .HeightSizeType = Windows.Forms.SizeType.Percent,
                         .Height = 100
                         })

            sections(0).AddViewColumn(New ViewColumn With {
                                      .WidthSizeType = Windows.Forms.SizeType.Percent,
                                      .Width = 100,
                                      .Padding = New Windows.Forms.Padding(10, 10, 10, 10)
                                      })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                  .HeightSizeType = Windows.Forms.SizeType.Percent,
                                                  .Height = 100
                                                  })

            ' The badge label grid keeps the same 6-pixel bottom gap above its button strip.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                                                                 .Control = _cfg.Fields.ClientBadgeLabelGrid,
                                                                 .WidthSizeType = Windows.Forms.SizeType.Percent,
                                                                 .Width = 100,
                                                                 .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
                                                                 })

            'Button Row
            sections.Add(New ViewSection With {
                 .HeightSizeType = Windows.Forms.SizeType.Absolute,
                 .Height = 35
                 })

            ' The strip is built as in the asset model panel: a 35-high section holding a 30-high
            ' row.
            sections(1).AddViewColumn(New ViewColumn)
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                                                  .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                                  .Height = 30
                                                  })
            ' This empty leading cell again puts Cancel and Save in the second and third
            ' positions.
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell)

            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                                                                 .Control = _cfg.Fields.ClientBadgeLabelCancelButton,
                                                                 .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                                                 .Width = 100,
                                                                 .Padding = New Windows.Forms.Padding(0, 0, 10, 0)
                                                                 })

            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                                                                 .Control = _cfg.Fields.ClientBadgeLabelSaveButton,
                                                                 .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                                                 .Width = 100,
                                                                 .Padding = New Windows.Forms.Padding(0, 0, 10, 0)
                                                                 })

            'Pass it to the Panel
            Dim p As New Panel(sections, Nothing, Nothing)
            ' This uses the same 1150 by 240 scroll minimum as the asset model panel, because the
            ' two layouts are identical.
            p.AutoScrollMinSize = New Drawing.Size(1150, 240)
            p.AutoScroll = True
            Return p
        End Function

        ''' <summary>
        ''' Adds a toolbar section above the grid, giving three stacked sections. The toolbar has a
        ''' fixed-width column with Select All and Deselect All buttons, then an empty column that
        ''' takes the remaining width. The grid and button strip below it follow the same pattern as
        ''' the other two panels.
        ''' </summary>
        Private Function GetClientAssetTypePanel() As Panel
            Dim sections As New List(Of ViewSection)
            ' Section 0 is the toolbar, with a fixed height of 68 pixels. Its two 29-pixel button
            ' rows add up to 58 of that height.
            sections.Add(New ViewSection With {
              .HeightSizeType = Windows.Forms.SizeType.Absolute,
                         .Height = 68
              })

            ' Section 1 is the grid section. It is added before the toolbar gets any columns, so
            ' the indexes 0 and 1 are settled before either section is filled.
            sections.Add(New ViewSection With {
                         .HeightSizeType = Windows.Forms.SizeType.Percent,
                         .Height = 100
                         })

            ' The button column is 200 pixels wide. The two 160-pixel buttons plus 10 pixels of
            ' left and right padding come to 180, which fits within it.
            sections(0).AddViewColumn(New ViewColumn With {
                                              .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                              .Width = 200,
                                              .Padding = New Windows.Forms.Padding(10, 10, 10, 10)
                                              })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                  .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                                  .Height = 29
                                                  })

            ' Select All goes in row 0 of column 0. The row must exist before ViewRows(0) is read,
            ' and the AddViewRow call just above guarantees this.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                                                                 .Control = _cfg.Fields.ClientAssetType_SelectAllButton,
                                                                 .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                                                 .Width = 160,
                                                                                  .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
                                                                 })
            ' A second row is appended so Deselect All sits beneath Select All in the same column,
            ' not beside it.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                                  .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                                  .Height = 29
                                                  })
            ' ViewRows(1) exists only because of the AddViewRow immediately above. Moving this
            ' line ahead of that call would index a row that has not been added yet.
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                                                                 .Control = _cfg.Fields.ClientAssetType_DeselectAllButton,
                                                                 .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                                                 .Width = 160,
                                                                                  .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
                                                                 })

            ' The second toolbar column is sized in percent. It therefore takes the width left
            ' over after the 200-pixel button column.
            sections(0).AddViewColumn(New ViewColumn With {
                                      .WidthSizeType = Windows.Forms.SizeType.Percent,
                                      .Width = 100,
                                      .Padding = New Windows.Forms.Padding(10, 10, 10, 10)
                                      })

            sections(0).ViewColumns(1).AddViewRow(New ViewRow With {
                                                  .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                                  .Height = 29
                                                  })

            ' This cell holds no control and only fills the toolbar's remaining width at full
            ' percent.
            sections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100
            })

            ' Grid section setup starts here. From this point it follows the single-grid layout
            ' used by the other two panels.
            sections(1).AddViewColumn(New ViewColumn With {
                                      .WidthSizeType = Windows.Forms.SizeType.Percent,
                                      .Width = 100,
                                      .Padding = New Windows.Forms.Padding(10, 10, 10, 10)
                                      })

            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                                                  .HeightSizeType = Windows.Forms.SizeType.Percent,
                                                  .Height = 100
                                                  })

            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                                                                 .Control = _cfg.Fields.ClientAssetTypeGrid,
                                                                 .WidthSizeType = Windows.Forms.SizeType.Percent,
                                                                 .Width = 100,
                                                                 .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
                                                                 })

            ' The button strip is appended third, at index 2. Its sizes match the strips in the
            ' other panels, 35 for the section and 30 for the row.
            sections.Add(New ViewSection With {
                         .HeightSizeType = Windows.Forms.SizeType.Absolute,
                         .Height = 35
                         })

            ' Same pattern as the other strips: a column left at its defaults, one 30-high row,
            ' and an empty leading cell before Cancel and Save.
            sections(2).AddViewColumn(New ViewColumn)
            sections(2).ViewColumns(0).AddViewRow(New ViewRow With {
                                                  .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                                  .Height = 30
                                                  })
            ' Because of this empty first cell, Cancel and Save below are the second and third
            ' cells of the row.
            sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell)

            sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                                                                 .Control = _cfg.Fields.ClientAssetTypeCancelButton,
                                                                 .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                                                 .Width = 100,
                                                                 .Padding = New Windows.Forms.Padding(0, 0, 10, 0)
                                                                 })

            sections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                                                                 .Control = _cfg.Fields.ClientAssetTypeSaveButton,
                                                                 .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                                                 .Width = 100,
                                                                 .Padding = New Windows.Forms.Padding(0, 0, 10, 0)
                                                                 })

            Dim p As New Panel(sections, Nothing, Nothing)
            ' The minimum height of 298 is greater than the 240 used by the other two panels,
            ' because this layout adds the 68-pixel toolbar section above the grid.
            p.AutoScrollMinSize = New Drawing.Size(1150, 298)
            p.AutoScroll = True
            Return p
        End Function
    End Class
End Namespace
