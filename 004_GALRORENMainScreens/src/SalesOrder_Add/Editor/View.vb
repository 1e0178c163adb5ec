' Builds the layout tree for the sales order add editor screen out of controls supplied by the
' configuration's Fields, without creating any of those input controls itself. CreateScreen stacks
' a coloured header section holding title and subtitle labels above a content section, and that
' content section wraps the nested panel produced by GetMainPanel. Layout is nested as sections,
' then columns, then rows, then cells, and every later lookup such as
' sections(0).ViewColumns(0).ViewRows(1) depends on the order of the earlier Add calls. Reordering
' or removing an Add shifts every index used after it.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Helpers

Namespace SalesOrder_Add.Editor
    Public Class View

#Region "Properties"
        ''' <summary>
        ''' Set once in the constructor; only its Fields are read, to place existing controls into
        ''' cells.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
#End Region

#Region "Public Methods"
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' The header section is built first and the content section second, so sections(0) and
        ''' sections(1) below refer to them in that order. The returned panel is tagged with the
        ''' SCREEN_PANEL id.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel

            Dim sections As New List(Of ViewSection)

            sections.Add(New ViewSection() With {
                .HeightSizeType = Windows.Forms.SizeType.AutoSize,
                .Height = 88})

            ' The header column takes its background and text colours from MAINFORMSV, so the
            ' header follows the application's colour settings rather than fixed values.
            sections(0).AddViewColumn(New ViewColumn With {
                .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                .BackColor = MAINFORMSV.ApplicationColor,
                .ForeColor = MAINFORMSV.ForeColor,
                .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})

            ' The first AddViewRow on this column becomes ViewRows(0), used by the next statement.
            ' The second becomes ViewRows(1), which holds the subtitle.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.AutoSize,
                .Height = 32})

            ' A 100 percent width lets the title cell span the whole header row.
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.HeaderPanelTitleLabel,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100})

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.AutoSize,
                .Height = 32})

            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {
                .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100})

            '' Add Content Panel
            sections.Add(New ViewSection())

            ' Unlike the header, the content section and column get no size settings here, only
            ' the CONTENT_PANEL id.
            sections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
            ' The row's cells are given as an array literal converted with ToList. GetMainPanel
            ' runs here, so each CreateScreen call builds a fresh inner panel.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.ViewCells = {
                        New ViewCell() With {
                            .Control = GetMainPanel(),
                            .Padding = New Windows.Forms.Padding(5, 0, 5, 0)
                        }
                    }.ToList})

            Return New LayoutPanel(sections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
        End Function

#End Region

#Region "Private Methods"
        ''' <summary>
        ''' Returns a two-section panel: four label and input rows on top, then a separator and the
        ''' Cancel and Save buttons.
        ''' </summary>
        Private Function GetMainPanel() As RalnoRo.WinForms.Layout.Panels.Panel
            Dim sections As New List(Of ViewSection)

            sections.Add(New ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.AutoSize,
                         .Height = 136})

            ' All four field rows share this single column, so the labels line up above one
            ' another.
            sections(0).AddViewColumn(New ViewColumn With {
                .WidthSizeType = Windows.Forms.SizeType.AutoSize,
                .Width = 500,
                .Padding = New Windows.Forms.Padding(10, 10, 10, 10)
            })

            ' Each field row repeats one pattern: an AutoSize label cell of width 150, then an
            ' input cell at 100 percent that takes the remaining width. Both cells get 6 pixels of
            ' bottom padding to space the rows.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
              .HeightSizeType = Windows.Forms.SizeType.AutoSize,
              .Height = 29
          })
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
              .Control = _cfg.Fields.ConsignmentClientNameTextBox_Label,
              .WidthSizeType = Windows.Forms.SizeType.AutoSize,
              .Width = 150,
              .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
          })
            sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
              .Control = _cfg.Fields.ConsignmentClientNameTextBox,
              .WidthSizeType = Windows.Forms.SizeType.Percent,
              .Width = 100,
              .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
          })

            ' Becomes ViewRows(1) because exactly one row was added to this column before it.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.AutoSize,
                .Height = 29
             })
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {
              .Control = _cfg.Fields.InvalidAssetCountTextBox_Label,
              .WidthSizeType = Windows.Forms.SizeType.AutoSize,
              .Width = 150,
              .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
          })
            sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {
              .Control = _cfg.Fields.InvalidAssetCountTextBox,
              .WidthSizeType = Windows.Forms.SizeType.Percent,
              .Width = 100,
              .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
          })

            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.AutoSize,
                .Height = 29
             })
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {
              .Control = _cfg.Fields.ClientInvoiceGroupTypeIDComboBox_Label,
              .WidthSizeType = Windows.Forms.SizeType.AutoSize,
              .Width = 150,
              .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
          })
            sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {
              .Control = _cfg.Fields.ClientInvoiceGroupTypeIDComboBox,
              .WidthSizeType = Windows.Forms.SizeType.Percent,
              .Width = 100,
              .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
          })

            ' Fourth row, ViewRows(3); the cells below must use index 3 to land in it.
            sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                .HeightSizeType = Windows.Forms.SizeType.AutoSize,
                .Height = 29
             })
            sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell() With {
              .Control = _cfg.Fields.ClientInvoiceGroupIDComboBox_Label,
              .WidthSizeType = Windows.Forms.SizeType.AutoSize,
              .Width = 150,
              .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
          })
            sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell() With {
              .Control = _cfg.Fields.ClientInvoiceGroupIDComboBox,
              .WidthSizeType = Windows.Forms.SizeType.Percent,
              .Width = 100,
              .Padding = New Windows.Forms.Padding(0, 0, 0, 6)
          })


            ' Second section, sections(1): the footer with the separator and the action buttons.
            sections.Add(New ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.AutoSize,
                        .Height = 55})
            sections(1).AddViewColumn(New ViewColumn With {
                .Padding = New Windows.Forms.Padding(5, 0, 5, 10)
            })
            ' A short row sized 5 that holds only the separator line.
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
              .HeightSizeType = Windows.Forms.SizeType.AutoSize,
              .Height = 5
          })
            sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
              .Control = New RalnoRo.WinForms.Controls.Separators.Separator
          })
            sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
              .HeightSizeType = Windows.Forms.SizeType.AutoSize,
              .Height = 40
          })
            ' An empty cell with default sizing comes first, so Cancel and Save are the second and
            ' third cells of this row.
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell())
            ' The right padding of 10 on Cancel keeps a gap before Save, which has no right
            ' padding of its own.
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {
              .Control = _cfg.Fields.MainCancelButton,
              .WidthSizeType = Windows.Forms.SizeType.AutoSize,
              .Width = 100,
              .Padding = New Windows.Forms.Padding(0, 10, 10, 0)
          })
            sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {
              .Control = _cfg.Fields.MainSaveButton,
              .WidthSizeType = Windows.Forms.SizeType.AutoSize,
              .Width = 100,
              .Padding = New Windows.Forms.Padding(0, 10, 0, 0)
          })

            Return New RalnoRo.WinForms.Layout.Panels.Panel(sections)
        End Function

#End Region

    End Class
End Namespace
