' Arranges the client invoice group editor screen. A coloured header holding title and subtitle
' labels sits above a content area, and that area holds a form with two labelled combo boxes, a
' separator line and Cancel and Save buttons. The controls come ready-made from the
' Configuration's Fields, so this class only positions them. CreateScreen builds the outer frame
' and calls GetMainPanel once to fill its single content cell. Layout nests sections, columns,
' rows and cells, each sized in absolute pixels or in percent.
Imports RalnoRo.WinForms.Constants.FieldNames
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Separators
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views

Namespace ClientInvoice_ClientInvoiceGroup.Editor
Public Class View

  Private ReadOnly _cfg As Configuration

  Sub New(ByVal config As Configuration)
    _cfg = config
  End Sub

  Public Function CreateScreen() As LayoutPanel

    Dim sections As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection)

    sections.Add(
      New ViewSection With {
        .HeightSizeType = Windows.Forms.SizeType.Absolute,
        .Height = 88
      }
    )

    ' The header's back and fore colours are read from MAINFORMSV when the screen is built rather
    ' than fixed here.
    sections(0).AddViewColumn(
      New ViewColumn With {
        .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
        .BackColor = MAINFORMSV.ApplicationColor,
        .ForeColor = MAINFORMSV.ForeColor,
        .Padding = New Padding(10, 10, 10, 10)
      }
    )

    ' Rows and cells are reached by index, so each row must be added before the line that indexes
    ' it. Index 0 is the title row and index 1, added below, is the subtitle row.
    sections(0).ViewColumns(0).AddViewRow(
        New ViewRow With {
        .HeightSizeType = Windows.Forms.SizeType.Absolute,
        .Height = 32
      }
    )

    sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
      .Control = _cfg.Fields.HeaderPanelTitleLabel,
      .WidthSizeType = Windows.Forms.SizeType.Percent,
      .Width = 100
      })

    sections(0).ViewColumns(0).AddViewRow(
        New ViewRow With {
        .HeightSizeType = Windows.Forms.SizeType.Absolute,
        .Height = 32
      }
    )

    sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {
      .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
      .WidthSizeType = Windows.Forms.SizeType.Percent,
      .Width = 100
      })

    ' Unlike the header's absolute 88 pixels, this second section sets no height.
    sections.Add(New ViewSection())

    sections(1).AddViewColumn(New ViewColumn() With {
      .Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL
    })

    ' The whole form is one cell, and its 5-pixel left and right padding insets the form from the
    ' screen edges.
    sections(1).ViewColumns(0).AddViewRow(
      New ViewRow() With {
        .ViewCells = {
          New ViewCell() With {
            .Control = GetMainPanel(),
            .Padding = New Padding(5, 0, 5, 0)
          }
        }.ToList
      }
    )

    ' Only the outer panel gets SCREEN_PANEL; the header and content columns carry their own
    ' constant Ids.
    Return New LayoutPanel(sections) With {
      .Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL
    }

  End Function

#Region " Main Panel "

  Private Function GetMainPanel() As Panel

    Dim sections As New List(Of ViewSection)

    ' 78 pixels fits the content exactly: 10 top padding + two 29-pixel rows + 10 bottom padding.
    sections.Add(New ViewSection() With {
      .HeightSizeType = Windows.Forms.SizeType.Absolute,
      .Height = 78
    }
    )

    ' The form column is a fixed 400 pixels. After 10 pixels of padding on each side, 380 remain
    ' for the 110-pixel label plus the combo box.
    sections(0).AddViewColumn(
      New ViewColumn() With {
      .WidthSizeType = Windows.Forms.SizeType.Absolute,
      .Width = 400,
      .Padding = New Padding(10, 10, 10, 10)
      }
    )

    sections(0).ViewColumns(0).AddViewRow(
      New ViewRow() With {
        .HeightSizeType = Windows.Forms.SizeType.Absolute,
        .Height = 29
      }
    )

    ' Each label and combo box has 6 pixels of bottom padding, which leaves 23 of each row's 29
    ' pixels for the control.
    sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
      .Control = _cfg.Fields.ClientIDComboBox_Label,
        .WidthSizeType = Windows.Forms.SizeType.Absolute,
        .Width = 110,
        .Padding = New Padding(0, 0, 0, 6)
      })

    sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
      .Control = _cfg.Fields.ClientIDComboBox,
      .WidthSizeType = Windows.Forms.SizeType.Percent,
      .Width = 100,
      .Padding = New Padding(0, 0, 0, 6)
      })

    sections(0).ViewColumns(0).AddViewRow(
        New ViewRow() With {
        .HeightSizeType = Windows.Forms.SizeType.Absolute,
        .Height = 29
      }
    )

    sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {
      .Control = _cfg.Fields.ClientInvoiceGroupIDComboBox_Label,
        .WidthSizeType = Windows.Forms.SizeType.Absolute,
        .Width = 110,
        .Padding = New Padding(0, 0, 0, 6)
      })

    sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {
      .Control = _cfg.Fields.ClientInvoiceGroupIDComboBox,
      .WidthSizeType = Windows.Forms.SizeType.Percent,
      .Width = 100,
      .Padding = New Padding(0, 0, 0, 6)
      })

    ' 55 pixels covers the 5-pixel separator row, the 40-pixel button row and the column's
    ' 10-pixel bottom padding.
    sections.Add(New ViewSection() With {
      .HeightSizeType = Windows.Forms.SizeType.Absolute,
      .Height = 55
    })

    sections(1).AddViewColumn(New ViewColumn() With {
      .Padding = New Padding(5, 0, 5, 10)
    })

    sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {
      .HeightSizeType = Windows.Forms.SizeType.Absolute,
      .Height = 5
    })

    sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {
      .Control = New Separator
    })

    sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {
      .HeightSizeType = Windows.Forms.SizeType.Absolute,
      .Height = 40
    })

    ' This cell has no control and no width set, so it sits empty ahead of the two fixed-width
    ' buttons.
    sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell)

    ' Cancel is 100 pixels wide, and its 10 pixels of right padding keep it apart from Save.
    sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {
      .Control = _cfg.Fields.MainCancelButton,
      .WidthSizeType = Windows.Forms.SizeType.Absolute,
      .Width = 100,
      .Padding = New Padding(0, 10, 10, 0)
      })

    sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {
      .Control = _cfg.Fields.MainSaveButton,
      .WidthSizeType = Windows.Forms.SizeType.Absolute,
      .Width = 100,
      .Padding = New Padding(0, 10, 0, 0)
      })

    Return New Panel(sections)

  End Function

#End Region

End Class
End Namespace
