' Builds the layout for an import editor screen: a fixed-height header holding a title and a
' subtitle label, above a content section that hosts a nested panel with a progress text box, a
' separator and Cancel/Save buttons. CreateScreen assembles the outer sections, columns, rows and
' cells, and calls GetMainPanel to build the inner panel that goes into the content cell. Both
' methods take their controls from the configuration's Fields, so those controls must exist before
' CreateScreen runs. Every indexed lookup such as ViewColumns(0).ViewRows(1) depends on the
' matching AddViewColumn or AddViewRow call having run first.
#Region " Imports "

Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Controls.LayoutEditors
Imports RalnoRo.WinForms.Controls.Separators
Imports RalnoRo.WinForms.Controls
Imports Telerik.WinControls.UI
Imports GALROREN.Main.MAINFORMSV
Imports System.Drawing
#End Region

Namespace ExcelImport_DispatchOrder.Editor
  Public Class View
    ''' <summary>
    ''' Configuration supplied by the owning screen; only its Fields are read here, to place
    ''' existing controls into cells.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#Region " Constructor "

    Sub New(config As Configuration)
      _cfg = config
    End Sub

#End Region

#Region " CreateScreen "

    ''' <summary>
    ''' Returns the whole screen as a two-section LayoutPanel tagged with the screen-panel id.
    ''' </summary>
    Public Function CreateScreen() As LayoutPanel

      ' Two 32-pixel rows plus 10-pixel top and bottom column padding use 84 of this section's 88
      ' pixels.
      Dim sections As New List(Of ViewSection) From {
        New ViewSection With {
            .HeightSizeType = Windows.Forms.SizeType.Absolute,
            .Height = 88
          }
        }

      '--------------------------------------------------------------------------------------------------
      'HEADER PANEL - SECTION 1
      '--------------------------------------------------------------------------------------------------

      'HEADER PANEL - COLUMN 1
      sections(0).AddViewColumn(New ViewColumn With {
                                  .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                                  .BackColor = MAINFORMSV.ApplicationColor,
                                  .ForeColor = MAINFORMSV.ForeColor,
                                  .Padding = New Padding(10, 10, 10, 10)})

      'HEADER PANEL - COLUMN 1 - ROW 1

      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
        .HeightSizeType = Windows.Forms.SizeType.Absolute,
        .Height = 32})

      ' The title label fills the full width of the first header row.
      With sections(0).ViewColumns(0).ViewRows(0).ViewCells
        .Add(New ViewCell With {
             .Control = _cfg.Fields.HeaderPanelTitleLabel,
             .WidthSizeType = Windows.Forms.SizeType.Percent,
             .Width = 100
             })
      End With

      'HEADER PANEL - COLUMN 1 - ROW 2

      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
        .HeightSizeType = Windows.Forms.SizeType.Absolute,
        .Height = 32})

      ' The subtitle sits in the second row, so this row must be added before ViewRows(1) is
      ' indexed.
      With sections(0).ViewColumns(0).ViewRows(1).ViewCells
        .Add(New ViewCell With {
             .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
             .WidthSizeType = Windows.Forms.SizeType.Percent,
             .Width = 100
             })
      End With

      ' Screen Class Container Panel - SECTION 2

      sections.Add(New ViewSection())

      ' This second section sets no height, so it takes the ViewSection default.
      sections(1).AddViewColumn(New ViewColumn With {
                                  .Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL
                                  })

      'CONTENT PANEL - COLUMN 1
      'ROW 1
      sections(1).ViewColumns(0).AddViewRow(New ViewRow())
      ' Assigns a new ViewCells list instead of adding to the existing one, so this row holds only
      ' the main panel's cell.
      With sections(1).ViewColumns(0).ViewRows(0)
        .ViewCells = New List(Of ViewCell) From {
          New ViewCell With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}
        }
      End With

      ' Create the Layout
      Return New LayoutPanel(sections) With {
        .Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL
      }
    End Function

#End Region

#Region " Main panel "
    ''' <summary>
    ''' Builds the inner panel: a 600-pixel-wide progress area above a strip holding a separator and
    ''' the buttons.
    ''' </summary>
    Private Function GetMainPanel() As RalnoRo.WinForms.Layout.Panels.Panel

      ' The section height of 49 is exactly the column's 10 + 10 vertical padding plus the
      ' 29-pixel row below.
      Dim sections As New List(Of ViewSection) From {
          New ViewSection With {
            .HeightSizeType = Windows.Forms.SizeType.Absolute,
            .Height = 49
          }
        }

      '-------------------------------------------------------------------------------------------------
      'Progress PANEL - SECTION 1


      'CONTENT PANEL - COLUMN 1 - ROW 1
      sections(0).AddViewColumn(New ViewColumn With {
                                  .WidthSizeType = Windows.Forms.SizeType.Absolute,
                                  .Width = 600,
                                  .Padding = New Padding(10, 10, 10, 10)}) ' sections 0, column 0
      sections(0).ViewColumns(0).AddViewRow(New ViewRow With {
                                              .HeightSizeType = Windows.Forms.SizeType.Absolute,
                                              .Height = 29})         'section 0, column 0, row 0

      With sections(0).ViewColumns(0).ViewRows(0).ViewCells             'section 0, column0, row 0, cell 0
        ' The 6-pixel bottom padding leaves the text box 23 of the row's 29 pixels.
        .Add(New ViewCell With {
               .Control = _cfg.Fields.ImportProgressTextBox,
               .WidthSizeType = Windows.Forms.SizeType.Percent,
               .Width = 100,
               .Padding = New Padding(0, 0, 0, 6)})

      End With

      ' Screen Class Container Panel - SECTION 2

      sections.Add(New ViewSection With {
        .HeightSizeType = Windows.Forms.SizeType.Absolute,
        .Height = 55
      })

      ' This section's 55 pixels are the 5-pixel separator row, the 40-pixel button row and the
      ' column's 10-pixel bottom padding.
      sections(1).AddViewColumn(New ViewColumn With {
                                  .Padding = New Padding(5, 0, 5, 10)
                                  })

      sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
        .HeightSizeType = Windows.Forms.SizeType.Absolute,
        .Height = 5
        })

      sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {
                                                             .Control = New Separator
                                                             })

      sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
        .HeightSizeType = Windows.Forms.SizeType.Absolute,
        .Height = 40
        })

      ' This cell goes in ahead of both buttons, so they become the second and third cells of the
      ' row; it sets no width, so it takes the ViewCell default.
      sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell)

      'CONTENT PANEL - COLUMN 1 - ROW 2
      With sections(1).ViewColumns(0).ViewRows(1).ViewCells
        ' The 10-pixel right padding keeps a gap between Cancel and the Save button that follows.
        .Add(New ViewCell With {
             .Control = _cfg.Fields.MainCancelButton,
             .WidthSizeType = Windows.Forms.SizeType.Absolute,
             .Width = 100,
             .Padding = New Padding(0, 10, 10, 0)
             })
        .Add(New ViewCell With {
             .Control = _cfg.Fields.MainSaveButton,
             .WidthSizeType = Windows.Forms.SizeType.Absolute,
             .Width = 100,
             .Padding = New Padding(0, 10, 0, 0)
             })
      End With

      ' Create the Layout
      Return New RalnoRo.WinForms.Layout.Panels.Panel(sections)

    End Function

#End Region

  End Class
End Namespace
