' Builds the layout of an editor screen from nested sections, columns, rows and cells, using
' controls taken from the Configuration passed to the constructor. CreateScreen returns the outer
' screen panel: a fixed-height header with title and subtitle labels, and a content area holding
' the panel built by GetMainPanel. GetMainPanel lays out the photo and video buttons, the grid, a
' separator and the Cancel and Save buttons. Rows and cells are reached by index right after being
' added, so the order of the Add calls decides which element each index refers to.
Imports RalnoRo.WinForms.Controls.Separators
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views

Namespace AssetServiceItem_File.Editor
''' <summary>
''' Each call to CreateScreen builds new sections, columns, rows and cells, but it places the same
''' control instances held in the configuration's Fields.
''' </summary>
Public Class View

#Region "Properties"
    ''' <summary>
    ''' Source of every control placed by this class; set once in the constructor and only read
    ''' afterwards.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
#End Region

#Region "Constructors"
    Public Sub New(config As Configuration)
        _cfg = config
    End Sub
#End Region

#Region "Methods"
    ''' <summary>
    ''' Returns the screen as two stacked sections, header then content. The header height of 88
    ''' fits its contents: 10 top padding + 32 title row + 32 subtitle row + 10 bottom padding = 84,
    ''' which leaves 4 to spare.
    ''' </summary>
    Public Function CreateScreen() As LayoutPanel

        Dim sections As New List(Of ViewSection)
        sections.Add(New ViewSection With {
                     .HeightSizeType = SizeType.Absolute,
                     .Height = 88
                     })

        ' The header column takes its back and fore colours from MAINFORMSV, so the header follows
        ' the application colour.
        sections(0).AddViewColumn(New ViewColumn With {
                                     .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                                     .BackColor = MAINFORMSV.ApplicationColor,
                                     .ForeColor = MAINFORMSV.ForeColor,
                                     .Padding = New Padding(10, 10, 10, 10)
                                     })

        ' Each header row is 32 high and holds one cell at 100 percent width, so its label spans
        ' the full header width inside the padding.
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                         .HeightSizeType = SizeType.Absolute,
                                         .Height = 32
                                         })

        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                                                    .Control = _cfg.Fields.HeaderPanelTitleLabel,
                                                    .WidthSizeType = SizeType.Percent,
                                                    .Width = 100
                                                 })

        ' This row is added second, so it becomes the ViewRows(1) used just below; inserting
        ' another row before it would shift that index.
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                .HeightSizeType = SizeType.Absolute,
                                .Height = 32
                                })

        sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                                                    .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                                                    .WidthSizeType = SizeType.Percent,
                                                    .Width = 100
                                                 })

        ' The content section gets no height settings, unlike the header's absolute 88.
        sections.Add(New ViewSection())
        sections(1).AddViewColumn(New ViewColumn With {
                                    .Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL
                                    })
        ' The main panel is built here, during CreateScreen, and becomes the only cell of the
        ' content row, with 5 pixels of padding left and right.
        sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                                              .ViewCells = New List(Of ViewCell) From {
                                              New ViewCell With {
                                              .Control = GetMainPanel(),
                                              .Padding = New Padding(5, 0, 5, 0)
                                              }
                                              }
                                              })

        Return New LayoutPanel(sections) With {
            .Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL
        }

    End Function

    ''' <summary>
    ''' The first section's 328 height is the sum of its column's contents: 10 top padding + 29 + 29
    ''' + 250 rows + 10 bottom padding. The column is fixed at 700 wide, so the grid's 100 percent
    ''' cell is a share of that fixed width minus padding.
    ''' </summary>
    Private Function GetMainPanel() As Panel

        Dim sections As New List(Of ViewSection)
        sections.Add(New ViewSection With {
                     .HeightSizeType = SizeType.Absolute,
                     .Height = 328
                     })

        sections(0).AddViewColumn(New ViewColumn With {
                                      .WidthSizeType = SizeType.Absolute,
                                      .Width = 700,
                         .Padding = New Padding(10, 10, 10, 10)
                                             })

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                             .HeightSizeType = SizeType.Absolute,
                                             .Height = 29
                                             })

        ' Each button row pairs a 160-wide button with an empty 100 percent cell that fills the
        ' rest of the row; the bottom padding of 6 spaces the button from the next row.
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                                                    .Control = _cfg.Fields.Main_AddPhotoButton,
                                                    .WidthSizeType = SizeType.Absolute,
                                                    .Width = 160,
                             .Padding = New Padding(0, 0, 0, 6)
            })

        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                                                    .WidthSizeType = SizeType.Percent,
                                                    .Width = 100
                                                 })

        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                              .HeightSizeType = SizeType.Absolute,
                                              .Height = 29
                                              })

        sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                                                    .Control = _cfg.Fields.Main_AddVideoButton,
                                                    .WidthSizeType = SizeType.Absolute,
                                                    .Width = 160,
                             .Padding = New Padding(0, 0, 0, 6)
            })

        sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                                                    .WidthSizeType = SizeType.Percent,
                                                    .Width = 100
                                                 })

        ' The 250-high third row becomes ViewRows(2) and holds the grid; changing this height also
        ' means changing the section's 328 so the sum still matches.
        sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                              .HeightSizeType = SizeType.Absolute,
                                              .Height = 250
                                              })

        sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {
                                                    .Control = _cfg.Fields.Grid,
                                                    .WidthSizeType = SizeType.Percent,
                                                    .Width = 100,
                         .Padding = New Padding(0, 0, 0, 6)
                                                 })

        ' The footer height of 55 is the 5-high separator row + the 40-high button row + the
        ' column's 10 bottom padding; the column's top padding is 0.
        sections.Add(New ViewSection With {
                     .HeightSizeType = SizeType.Absolute,
                     .Height = 55
                     })

        sections(1).AddViewColumn(New ViewColumn With {
                                  .Padding = New Padding(5, 0, 5, 10)
                                  })

        sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                                              .HeightSizeType = SizeType.Absolute,
                                              .Height = 5
                                              })

        sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = New Separator})

        sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                                              .HeightSizeType = SizeType.Absolute,
                                              .Height = 40
                                              })

        ' A cell with no control and no size settings is placed before the two buttons, so Cancel
        ' and Save come after it in the row.
        sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell)

        ' Cancel has 10 right padding to leave a gap before Save, and both buttons have 10 top
        ' padding inside the 40-high row.
        sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                                                             .Control = _cfg.Fields.MainCancelButton,
                                                             .WidthSizeType = SizeType.Absolute,
                                                             .Width = 100,
                                                             .Padding = New Padding(0, 10, 10, 0)
                                                             })

        sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {
                                                     .Control = _cfg.Fields.MainSaveButton,
                                                     .WidthSizeType = SizeType.Absolute,
                                                     .Width = 100,
                                                     .Padding = New Padding(0, 10, 0, 0)
                                                     })

        Return New Panel(sections)

    End Function
#End Region

End Class
End Namespace
