' Builds the selector screen's layout tree from controls already held in the configuration's
' Fields; it creates only the separator itself. CreateScreen produces a header section with title
' and subtitle rows above a content section. GetMainPanel fills that content cell with a search
' row, the grid, a separator and the Clear and Cancel buttons. Columns and rows are reached by
' position, so each AddViewColumn and AddViewRow must run before the index that reads it.
Option Explicit On
Option Strict On

Imports RalnoRo.WinForms


Namespace SalesOrderLine_Processing.Selector
    Public Class View

        ''' <summary>
        ''' Supplies every field control placed on the screen; it is set once in the constructor.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Returns a new LayoutPanel tagged with the screen panel Id on each call. Sections are
        ''' indexed by the order they are added: 0 for the header and 1 for the content.
        ''' </summary>
        Public Function CreateScreen() As Layout.Panels.LayoutPanel

            Dim viewSections As New List(Of Layout.Views.ViewSection)


            viewSections.Add(New Layout.Views.ViewSection() With {
            .HeightSizeType = Windows.Forms.SizeType.AutoSize,
            .Height = 88
        })

            ' The header column carries the header panel Id, takes its colours from MAINFORMSV and
            ' has 10 pixels of padding on every side.
            viewSections(0).AddViewColumn(New Layout.Views.ViewColumn() With {
                .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
                .BackColor = MAINFORMSV.ApplicationColor,
                .ForeColor = MAINFORMSV.ForeColor,
                .Padding = New Padding(10, 10, 10, 10)
            })

            viewSections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow() With {
                .HeightSizeType = Windows.Forms.SizeType.AutoSize,
                .Height = 32
            })

            viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.HeaderPanelTitleLabel,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100
            })

            ' This second header row is read below as ViewRows(1) only because it is added after
            ' the title row.
            viewSections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow() With {
                .HeightSizeType = Windows.Forms.SizeType.AutoSize,
                .Height = 32
            })

            viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
                .WidthSizeType = Windows.Forms.SizeType.Percent,
                .Width = 100
            })

            ' The content section keeps default sizing. Its single row is built inline with one
            ' cell holding the panel from GetMainPanel, padded 5 pixels left and right.
            viewSections.Add(New Layout.Views.ViewSection())
            viewSections(1).AddViewColumn(New Layout.Views.ViewColumn() With {
        .Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL
    })


            viewSections(1).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow() With {
        .ViewCells = New List(Of Layout.Views.ViewCell) From
            {
                New Layout.Views.ViewCell() With {
                    .Control = GetMainPanel(),
                    .Padding = New Padding(5, 0, 5, 0)
                }
            }
    })

            Return New Layout.Panels.LayoutPanel(viewSections) With {
    .Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL
}

        End Function

        ''' <summary>
        ''' Builds the body as two sections. Section 0 holds the search label and box in row 0 and
        ''' the grid in row 1. Section 1 holds a separator in row 0 and the button row in row 1.
        ''' </summary>
        Private Function GetMainPanel() As Layout.Panels.Panel

            Dim viewSections As New List(Of Layout.Views.ViewSection)

            viewSections.Add(New Layout.Views.ViewSection() With {
    .HeightSizeType = Windows.Forms.SizeType.AutoSize,
    .Height = 299
})

            viewSections(0).AddViewColumn(New Layout.Views.ViewColumn() With {
    .WidthSizeType = Windows.Forms.SizeType.AutoSize,
    .Width = 973,
    .Padding = New Padding(10, 10, 10, 10)
})


            viewSections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow() With {
    .HeightSizeType = Windows.Forms.SizeType.AutoSize,
    .Height = 29
})

            viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell() With {
    .Control = _cfg.Fields.SearchTextBox_Label,
    .WidthSizeType = Windows.Forms.SizeType.AutoSize,
    .Width = 70,
    .Padding = New Padding(0, 0, 0, 6)
})

            ' The label sits in an auto-sized cell and the text box in a 100 percent cell, both
            ' with 6 pixels of bottom padding.
            viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell() With {
    .Control = _cfg.Fields.SearchTextBox,
    .WidthSizeType = Windows.Forms.SizeType.Percent,
    .Width = 100,
    .Padding = New Padding(0, 0, 0, 6)
})



            viewSections(0).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow() With {
    .HeightSizeType = Windows.Forms.SizeType.AutoSize,
    .Height = 250
})

            viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New Layout.Views.ViewCell() With {
    .Control = _cfg.Fields.Grid,
    .WidthSizeType = Windows.Forms.SizeType.Percent,
    .Width = 100,
    .Padding = New Padding(0, 0, 0, 6)
})


            ' The footer section is a separate section, so its rows are indexed from 0 again under
            ' viewSections(1).
            viewSections.Add(New Layout.Views.ViewSection() With {
                .HeightSizeType = Windows.Forms.SizeType.AutoSize,
                .Height = 55
            })
            viewSections(1).AddViewColumn(New Layout.Views.ViewColumn() With {
                    .Padding = New Padding(5, 0, 5, 10)
                })

            viewSections(1).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow() With {
                    .HeightSizeType = Windows.Forms.SizeType.AutoSize,
                    .Height = 5
                })

            viewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New Layout.Views.ViewCell() With {
                .Control = New Controls.Separators.Separator
            })

            viewSections(1).ViewColumns(0).AddViewRow(New Layout.Views.ViewRow() With {
                .HeightSizeType = Windows.Forms.SizeType.AutoSize,
                .Height = 40
            })

            ' An empty cell with no control is added first, so the Clear and Cancel buttons take
            ' the second and third cells of the row.
            viewSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New Layout.Views.ViewCell())

            ' Both buttons use absolute 100-pixel cells. Clear has 10 pixels of right padding that
            ' Cancel lacks, which leaves a gap between the two.
            viewSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New Layout.Views.ViewCell() With {
.Control = _cfg.Fields.MainClearButton,
.WidthSizeType = Windows.Forms.SizeType.Absolute,
.Width = 100,
.Padding = New Padding(0, 10, 10, 0)
})

            viewSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New Layout.Views.ViewCell() With {
    .Control = _cfg.Fields.MainCancelButton,
    .WidthSizeType = Windows.Forms.SizeType.Absolute,
    .Width = 100,
    .Padding = New Padding(0, 10, 0, 0)
})


            Return New Layout.Panels.Panel(viewSections)

        End Function

    End Class
End Namespace
