' Builds the editor screen for a client price item as a tree of sections, columns, rows and cells,
' placing controls that it reads from the configuration's Fields. CreateScreen stacks two
' sections. The first is a fixed-height header holding a title label and a subtitle label in the
' application colours. The second is a content section whose single cell holds the panel from
' GetMainPanel. That panel lays out six label/input rows in a fixed-width column, then a footer
' with a separator and the Cancel and Save buttons. No controls are created here except the
' separator, so every control must already be available from Fields when CreateScreen runs.
Imports RalnoRo.WinForms

Namespace ClientPriceItem.Editor

''' <summary>
''' Keeps only the configuration between calls; each CreateScreen call builds new section, column,
''' row and cell objects around whatever controls Fields returns at that moment.
''' </summary>
Public Class View

    ''' <summary>
    ''' Source of every field control and label placed on the screen, set once by the constructor.
    ''' </summary>
    Private ReadOnly _cfg As Editor.Configuration

    Public Sub New(config As Editor.Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Returns the whole screen as a LayoutPanel tagged SCREEN_PANEL, made of the header section at
    ''' index 0 and the content section at index 1.
    ''' </summary>
    Public Function CreateScreen() As Layout.Panels.LayoutPanel

        ' The later sections(0) and sections(1) lookups depend on the order of the Add calls
        ' below, so adding a section in front of the header would shift every index that follows.
        Dim sections As New List(Of Layout.Views.ViewSection)

        'header
        sections.Add(New Layout.Views.ViewSection With {
                     .HeightSizeType = SizeType.Absolute,
                     .Height = 88
                     })
        ' The header column carries the HEADER_PANEL id and takes its colours from MAINFORMSV. Its
        ' two 32-high rows plus 10 top and 10 bottom padding come to 84, which fits inside the
        ' 88-high section with 4 to spare.
        sections(0).AddViewColumn(New Layout.Views.ViewColumn With {
                                  .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                                  .BackColor = MAINFORMSV.ApplicationColor,
                                  .ForeColor = MAINFORMSV.ForeColor,
                                  .Padding = New Padding(10, 10, 10, 10)
                                  })
        ' Row 0 of the header holds only the title label, stretched to 100 percent of the row
        ' width.
        sections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {
                                              .HeightSizeType = SizeType.Absolute,
                                              .Height = 32
                                              })
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell With {
                                                             .Control = _cfg.Fields.HeaderPanelTitleLabel,
                                                             .WidthSizeType = SizeType.Percent,
                                                             .Width = 100
                                                             })

        ' Added second, so it is addressed as ViewRows(1) on the next line; it holds the subtitle
        ' label.
        sections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {
                                              .HeightSizeType = SizeType.Absolute,
                                              .Height = 32
                                              })
        sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New Layout.Views.ViewCell With {
                                                             .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                                                             .WidthSizeType = SizeType.Percent,
                                                             .Width = 100
                                                             })


        'content
        sections.Add(New Layout.Views.ViewSection)
        ' Unlike the header, the content section is given no height or size type, and its column
        ' is tagged CONTENT_PANEL.
        sections(1).AddViewColumn(New Layout.Views.ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
        ' The row's cell list is filled inline rather than through ViewCells.Add. GetMainPanel is
        ' called here, so each CreateScreen call builds a new main panel, inset 5 on the left and
        ' right.
        sections(1).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {
                                              .ViewCells = New List(Of Layout.Views.ViewCell) From
                                                           {
                                                               New Layout.Views.ViewCell With {
                                                                   .Control = GetMainPanel(),
                                                                   .Padding = New Padding(5, 0, 5, 0)
                                                                   }
                                                           }
                                              })


        ' The section list is handed to the LayoutPanel constructor fully built; nothing is added
        ' to it after this point.
        Return New Layout.Panels.LayoutPanel(sections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

    End Function

    ''' <summary>
    ''' Builds the form body as two sections: six label/input rows, then a footer holding a
    ''' separator and the two buttons. It returns a plain Panel with no Id, unlike the tagged screen
    ''' panel.
    ''' </summary>
    Private Function GetMainPanel() As Layout.Panels.Panel
        Dim fsections As New List(Of Layout.Views.ViewSection)
        ' The 194 height is exact for the fields below: six rows of 29 give 174, plus 10 top and
        ' 10 bottom column padding gives 194. Adding or removing a row, or changing the row
        ' height, means changing this number as well.
        fsections.Add(New Layout.Views.ViewSection With {
                      .HeightSizeType = SizeType.Absolute,
                      .Height = 194
                      })
        ' Fixed at 400 wide, so the form column does not take the full screen width.
        fsections(0).AddViewColumn(New Layout.Views.ViewColumn With {
                                   .WidthSizeType = SizeType.Absolute,
                                   .Width = 400,
                                   .Padding = New Padding(10, 10, 10, 10)
                                   })
        ' Every field row uses this same 29-high shape. Each row is reached afterwards by its
        ' position (ViewRows(0) to ViewRows(5)), so inserting a row means renumbering every index
        ' after it.
        fsections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {
                                               .HeightSizeType = SizeType.Absolute,
                                               .Height = 29
                                               })
        ' Each row pairs a label cell of fixed width 120 with an input cell at 100 percent. Both
        ' cells have bottom padding 6, which leaves a gap between the 29-high rows.
        fsections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell With {
                                                              .Control = _cfg.Fields.ClientNameTextBox_Label,
                                                              .WidthSizeType = SizeType.Absolute,
                                                              .Width = 120,
                                                              .Padding = New Padding(0, 0, 0, 6)
                                                              })
        fsections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell With {
                                                              .Control = _cfg.Fields.ClientNameTextBox,
                                                              .WidthSizeType = SizeType.Percent,
                                                              .Width = 100,
                                                              .Padding = New Padding(0, 0, 0, 6)
                                                              })

        ' Row 1: invoice line type name.
        fsections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {
                                               .HeightSizeType = SizeType.Absolute,
                                               .Height = 29
                                               })
        fsections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New Layout.Views.ViewCell With {
                                                              .Control = _cfg.Fields.InvoiceLineTypeNameTextBox_Label,
                                                              .WidthSizeType = SizeType.Absolute,
                                                              .Width = 120,
                                                              .Padding = New Padding(0, 0, 0, 6)
                                                              })
        fsections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New Layout.Views.ViewCell With {
                                                              .Control = _cfg.Fields.InvoiceLineTypeNameTextBox,
                                                              .WidthSizeType = SizeType.Percent,
                                                              .Width = 100,
                                                              .Padding = New Padding(0, 0, 0, 6)
                                                              })

        ' Row 2: asset type name.
        fsections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {
                                               .HeightSizeType = SizeType.Absolute,
                                               .Height = 29
                                               })
        fsections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New Layout.Views.ViewCell With {
                                                              .Control = _cfg.Fields.AssetTypeNameTextBox_Label,
                                                              .WidthSizeType = SizeType.Absolute,
                                                              .Width = 120,
                                                              .Padding = New Padding(0, 0, 0, 6)
                                                              })
        fsections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New Layout.Views.ViewCell With {
                                                              .Control = _cfg.Fields.AssetTypeNameTextBox,
                                                              .WidthSizeType = SizeType.Percent,
                                                              .Width = 100,
                                                              .Padding = New Padding(0, 0, 0, 6)
                                                              })

        ' Row 3 is the only row whose input is a date picker rather than a text box.
        fsections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {
                                               .HeightSizeType = SizeType.Absolute,
                                               .Height = 29
                                               })
        fsections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New Layout.Views.ViewCell With {
                                                              .Control = _cfg.Fields.FromDateDatePicker_Label,
                                                              .WidthSizeType = SizeType.Absolute,
                                                              .Width = 120,
                                                              .Padding = New Padding(0, 0, 0, 6)
                                                              })
        fsections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New Layout.Views.ViewCell With {
                                                              .Control = _cfg.Fields.FromDateDatePicker,
                                                              .WidthSizeType = SizeType.Percent,
                                                              .Width = 100,
                                                              .Padding = New Padding(0, 0, 0, 6)
                                                              })

        ' Row 4: increment amount.
        fsections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {
                                               .HeightSizeType = SizeType.Absolute,
                                               .Height = 29
                                               })
        fsections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New Layout.Views.ViewCell With {
                                                              .Control = _cfg.Fields.IncrementAmountTextBox_Label,
                                                              .WidthSizeType = SizeType.Absolute,
                                                              .Width = 120,
                                                              .Padding = New Padding(0, 0, 0, 6)
                                                              })
        fsections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New Layout.Views.ViewCell With {
                                                              .Control = _cfg.Fields.IncrementAmountTextBox,
                                                              .WidthSizeType = SizeType.Percent,
                                                              .Width = 100,
                                                              .Padding = New Padding(0, 0, 0, 6)
                                                              })

        ' Row 5, the last of the six rows that the 194 section height allows for: increment
        ' percent.
        fsections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {
                                               .HeightSizeType = SizeType.Absolute,
                                               .Height = 29
                                               })
        fsections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New Layout.Views.ViewCell With {
                                                              .Control = _cfg.Fields.IncrementPercentTextBox_Label,
                                                              .WidthSizeType = SizeType.Absolute,
                                                              .Width = 120,
                                                              .Padding = New Padding(0, 0, 0, 6)
                                                              })
        fsections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New Layout.Views.ViewCell With {
                                                              .Control = _cfg.Fields.IncrementPercentTextBox,
                                                              .WidthSizeType = SizeType.Percent,
                                                              .Width = 100,
                                                              .Padding = New Padding(0, 0, 0, 6)
                                                              })

        ' The 55 height covers the 5-high separator row and the 40-high button row (45), plus the
        ' column's 10 bottom padding.
        fsections.Add(New Layout.Views.ViewSection With {
                      .HeightSizeType = SizeType.Absolute,
                      .Height = 55
                      })
        ' Column padding is 5 left, 0 top, 5 right and 10 bottom; the bottom 10 is part of the 55
        ' section height.
        fsections(1).AddViewColumn(New Layout.Views.ViewColumn With
                                       {
                                       .Padding = New Padding(5, 0, 5, 10)
                                       })
        fsections(1).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {
                                               .HeightSizeType = SizeType.Absolute,
                                               .Height = 5
                                               })
        ' The separator is the only control created in this class; it is new on every call and
        ' does not come from Fields.
        fsections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell With {.Control = New Controls.Separators.Separator()})
        fsections(1).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow With {
                                               .HeightSizeType = SizeType.Absolute,
                                               .Height = 40
                                               })
        ' This first cell has no control and no size settings, and it comes ahead of the two
        ' 100-wide button cells in the same row.
        fsections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New Layout.Views.ViewCell)
        ' Cancel comes before Save in the row. Its right padding of 10 is what spaces it from the
        ' Save cell, and its top padding of 10 is shared with Save.
        fsections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New Layout.Views.ViewCell With {
                                                              .Control = _cfg.Fields.MainCancelButton,
                                                              .WidthSizeType = SizeType.Absolute,
                                                              .Width = 100,
                                                              .Padding = New Padding(0, 10, 10, 0)
                                                              })
        ' Save has no right padding, so it ends flush with the column's 5 right padding.
        fsections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New Layout.Views.ViewCell With {
                                                              .Control = _cfg.Fields.MainSaveButton,
                                                              .WidthSizeType = SizeType.Absolute,
                                                              .Width = 100,
                                                              .Padding = New Padding(0, 10, 0, 0)
                                                              })

        ' The two sections are passed in index order: form fields at 0, footer at 1.
        Return New Layout.Panels.Panel(fsections)

    End Function

End Class

End Namespace
