' Builds the layout for the import screen from the controls created in Fields. CreateScreen stacks
' a fixed-height header section, holding the title and subtitle, above a content section. That
' section's single cell holds the panel from GetMainPanel. The panel has a status row with the
' label and the read-only status box, followed by a button bar with a separator over Close and
' Save. Each call creates new layout objects but places the same Fields control instances into
' them.
Namespace ExcelImport_UndoRepatAssetAction.Editor
Public Class View
    
#Region "Private Variables"

    Private ReadOnly _cfg As Configuration

#End Region

#Region "Constructors"

    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

#End Region

    ''' <summary>
    ''' Section order sets the vertical order: index 0 is the header and index 1 is the content. The
    ''' columns are tagged HEADER_PANEL and CONTENT_PANEL, and the whole panel is tagged
    ''' SCREEN_PANEL.
    ''' </summary>
    Public Function CreateScreen() As RalnoRo.WinForms.Layout.Panels.LayoutPanel

        Dim sections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)
        sections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection())
        sections(0).HeightSizeType = System.Windows.Forms.SizeType.Absolute
        ' A height of 88 covers two 32-high rows plus 10 top and 10 bottom padding: 32 + 32 + 20 =
        ' 84, which leaves 4 spare.
        sections(0).Height = 88
        sections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn)
        sections(0).ViewColumns(0).Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL
        ' The header back and fore colours are read from MAINFORMSV each time the screen is built.
        sections(0).ViewColumns(0).BackColor = MAINFORMSV.ApplicationColor
        sections(0).ViewColumns(0).ForeColor = MAINFORMSV.ForeColor
        sections(0).ViewColumns(0).Padding = New System.Windows.Forms.Padding(10, 10, 10, 10)
        sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow())
        sections(0).ViewColumns(0).ViewRows(0).HeightSizeType = System.Windows.Forms.SizeType.Absolute
        sections(0).ViewColumns(0).ViewRows(0).Height = 32
        ' A percent width of 100 lets each header label span the full column inside its padding.
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100})
        sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow())
        sections(0).ViewColumns(0).ViewRows(1).HeightSizeType = System.Windows.Forms.SizeType.Absolute
        sections(0).ViewColumns(0).ViewRows(1).Height = 32
        sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100})

        ' This section sets no height type, unlike the fixed 88 header, so its size is left to the
        ' layout panel's defaults.
        sections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection())
        sections(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn)
        sections(1).ViewColumns(0).Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL
        ' GetMainPanel is called here, so the status row and button bar are built as part of
        ' CreateScreen; the 5-pixel side padding insets them from the column edges.
        sections(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.ViewCells = {
                                                                                                  New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = GetMainPanel(),
                                                                                                                                                         .Padding = New Padding(5, 0, 5, 0)}
                                                                                                                            }.ToList()
                                                            })


        Dim layoutPanel As New RalnoRo.WinForms.Layout.Panels.LayoutPanel(sections, Nothing) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

        Return layoutPanel

    End Function

    ''' <summary>
    ''' Both sections use absolute heights, so the status row and the button bar keep a fixed size
    ''' whatever size the screen is.
    ''' </summary>
    Private Function GetMainPanel() As RalnoRo.WinForms.Layout.Panels.Panel

        Dim sections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)

        ' Progress Bar Section
        sections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 49})
        ' The column is fixed at 400 wide. After 10 padding on each side, 380 remains: the label
        ' cell takes 55, and the status box, at 100 percent, gets the other 325.
        sections(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = System.Windows.Forms.SizeType.Absolute,
                                                                                          .Width = 400,
                                                                                          .Padding = New System.Windows.Forms.Padding(10, 10, 10, 10)})
        ' The 29-high row plus the column's 10 top and 10 bottom padding fills the section's 49.
        sections(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 29})
        ' Both cells get the same 6-pixel bottom padding, so the label and the box stay level.
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ImportProgressTextBox_Label,
                                                                                                                    .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 55, .Padding = New Padding(0, 0, 0, 6)})
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.ImportProgressTextBox,
                                                                                                                    .WidthSizeType = System.Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        ' Button Bar
        sections.Add(New RalnoRo.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 55})
        ' The bar's height of 55 equals the 5-high separator row, plus the 40-high button row,
        ' plus the column's 10 bottom padding.
        sections(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.Padding = New Padding(5, 0, 5, 10)})
        sections(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 5})
        sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = New RalnoRo.WinForms.Controls.Separators.Separator})
        sections(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = System.Windows.Forms.SizeType.Absolute, .Height = 40})
        ' An empty cell comes before the two buttons, so Close and Save sit after it at the end of
        ' the row.
        sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell())
        ' Close has 10 right padding to space it from Save. The 10 top padding places each 29-high
        ' button within the 40-high row, since 10 + 29 = 39.
        sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.MainCancelButton,
                                                                                                                    .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
        sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.MainSaveButton,
                                                                                                                    .WidthSizeType = System.Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})

        Dim mainPanel As New RalnoRo.WinForms.Layout.Panels.Panel(sections, Nothing, Nothing)

        Return mainPanel

    End Function

End Class
End Namespace
