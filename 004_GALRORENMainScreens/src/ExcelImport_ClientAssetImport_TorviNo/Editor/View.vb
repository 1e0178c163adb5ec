' Assembles the import dialog as nested layout descriptions rather than placing controls directly:
' CreateScreen builds a two-section screen and calls GetMainPanel to fill the lower content cell.
' Apart from a separator created here, every control comes from the shared Configuration's Fields,
' so those instances must exist before CreateScreen runs. Sections, columns and rows are reached
' by index right after they are added, so each Add must come before the With block that reads it.
Imports GALROREN.Common.Helpers.FileImportHelper
Imports GALROREN.Common.Helpers.FileImportHelper.Base
Imports GALROREN.Common.Helpers.FileImportHelper.Model
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Constants

Namespace ExcelImport_ClientAssetImport_TorviNo.Editor

    ''' <summary>
    ''' Builds the dialog layout for ExcelImport_ClientAssetImport_TorviNo. It has a coloured header
    ''' band with title and subtitle, then a content area holding the progress box, a separator and
    ''' the Cancel and Save buttons.
    ''' </summary>
    Public Class View

        ''' <summary>
        ''' Shared screen configuration; supplies the field controls placed into the layout.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Returns the whole screen panel. The header section is fixed at 88 high, which holds its
        ''' two 32-high rows plus 10 top and 10 bottom padding (32+32+10+10 = 84) with 4 to spare.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel
            'Initialise Controls using existing control definitions
            Dim vl As New List(Of ViewSection)
            vl.Add(New ViewSection() With {
                   .HeightSizeType = SizeType.Absolute,
                   .Height = 88
               })
            With vl(0)
                'Column 0
                .AddViewColumn(New ViewColumn() With {
                        .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                       .BackColor = MAINFORMSV.ApplicationColor,
                        .ForeColor = MAINFORMSV.ForeColor,
                        .Padding = New Padding(10, 10, 10, 10)
                    })
                With .ViewColumns(0)
                    'Row 0
                    .AddViewRow(New ViewRow() With {
                           .HeightSizeType = SizeType.Absolute,
                           .Height = 32
                       })
                    ' Each header row holds one cell spanning 100 percent of the column, so the
                    ' title and subtitle each take a full line.
                    .ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
                    .AddViewRow(New ViewRow() With {
                           .HeightSizeType = SizeType.Absolute,
                           .Height = 32
                       })
                    .ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
                End With
            End With
            ' Unlike the header, the content section has no height size set, so its height is left
            ' to the layout defaults. Its single cell holds the panel from GetMainPanel, inset 5
            ' on the left and right.
            vl.Add(New ViewSection)
            With vl(1)
                .AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
                With .ViewColumns(0)
                    .AddViewRow(New ViewRow With {
                                .ViewCells = New List(Of ViewCell) From {
                                    New ViewCell With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}
                                }
                    })
                End With

            End With
            ' The Id marks this panel as the screen root, alongside the header and content Ids set
            ' on the columns above.
            Dim pnl As New LayoutPanel(vl) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
            Return pnl
        End Function

        ''' <summary>
        ''' Builds the body as two fixed-height sections: the progress text on top, then a separator
        ''' and the button row.
        ''' </summary>
        Private Function GetMainPanel() As Panel
            Dim vl As New List(Of ViewSection)
            ' 49 = the 29-high progress row plus 10 top and 10 bottom column padding.
            vl.Add(New ViewSection() With {
                   .HeightSizeType = SizeType.Absolute,
                   .Height = 49
               })
            With vl(0)
                'Column 0
                .AddViewColumn(New ViewColumn() With {
                        .WidthSizeType = SizeType.Absolute,
                        .Width = 350,
                        .Padding = New Padding(10, 10, 10, 10)
                    })
                With .ViewColumns(0)
                    'Row 0
                    .AddViewRow(New ViewRow() With {
                           .HeightSizeType = SizeType.Absolute,
                           .Height = 29
                       })
                    ' The progress text box fills this 350-wide column, and its 6 bottom padding
                    ' comes out of the 29-high row.
                    .ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ImportProgressTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                End With
            End With

            ' 55 = the 5-high separator row plus the 40-high button row, plus 10 bottom padding on
            ' the column.
            vl.Add(New ViewSection() With {
                   .HeightSizeType = SizeType.Absolute,
                   .Height = 55
              })
            With vl(1)
                'Column 0
                .AddViewColumn(New ViewColumn() With {
                       .Padding = New Padding(5, 0, 5, 10)
                   })
                With .ViewColumns(0)
                    'Row 0
                    .AddViewRow(New ViewRow() With {
                           .HeightSizeType = SizeType.Absolute,
                           .Height = 5
                       })
                    .ViewRows(0).ViewCells.Add(New ViewCell With {.Control = New RalnoRo.WinForms.Controls.Separators.Separator()})
                    'Row 1
                    .AddViewRow(New ViewRow() With {
                           .HeightSizeType = SizeType.Absolute,
                           .Height = 40
                       })
                    ' An empty cell with no control or size comes first in the row, ahead of the
                    ' two 100-wide buttons. Cancel is placed before Save and has 10 right padding
                    ' between them.
                    .ViewRows(1).ViewCells.Add(New ViewCell)
                    .ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
                    .ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})
                End With
            End With
            ' Returned as a plain Panel, which CreateScreen places as the control of the content
            ' cell.
            Return New Panel(vl)
        End Function

    End Class

End Namespace
