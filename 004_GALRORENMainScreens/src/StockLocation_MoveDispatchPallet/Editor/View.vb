' Builds the editor's screen layout from a Configuration whose Fields hold the controls that
' already exist. The view only places those controls and creates nothing itself except the
' separator line. CreateScreen stacks a fixed-height header section above a content section, and
' the content section's single cell holds the panel that GetMainPanel returns. That inner panel
' stacks four label-and-text-box rows above a row with the separator and the cancel and save
' buttons. Because CreateScreen reads the Fields controls, the Configuration passed to the
' constructor must have them populated before CreateScreen runs.
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Constants.View
Imports RalnoRo.WinForms.Controls.Separators

Namespace StockLocation_MoveDispatchPallet.Editor
Public Class View
  ''' <summary>
  ''' Source of every control placed on the screen; it is ReadOnly, so it stays the configuration
  ''' given at construction and is read again on each CreateScreen call.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

#Region " Constructors "

  Public Sub New(config As Configuration)
    _cfg = config
  End Sub

#End Region

#Region " Internal Methods "

  ''' <summary>
  ''' Each call builds new sections and a new inner panel around the same Fields controls, and
  ''' returns the whole tree as one LayoutPanel.
  ''' </summary>
  Public Function CreateScreen() As LayoutPanel
    Dim sections As New List(Of ViewSection) From {
      New ViewSection With {
        .HeightSizeType = SizeType.Absolute,
        .Height = 88 'wants to be 86 but it creates fractions of pixels that cause it to enlarge one size more than intended.  So 88 is the equivalent size with no fraction, doesn't effect the sizing though
      }
    }

    ' The header column has 10 pixels of padding on every side, so its two 32-pixel rows plus 10
    ' top and 10 bottom fill 84 of the section's 88 pixels.
    sections(0).AddViewColumn(
      New ViewColumn With {
        .Id = HEADER_PANEL,
        .BackColor = MAINFORMSV.ApplicationColor,
        .ForeColor = MAINFORMSV.ForeColor,
        .Padding = New Padding(10, 10, 10, 10)
      }
    )

    ' Rows are reached by index, so each AddViewRow must run before the ViewRows(n) call that
    ' fills it, and rows must be added in this order for the indexes to match.
    sections(0).ViewColumns(0).AddViewRow(
      New ViewRow With {
        .HeightSizeType = SizeType.Absolute,
        .Height = 32
      }
    )
    sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
      New ViewCell With {
        .Control = _cfg.Fields.HeaderPanelTitleLabel,
        .WidthSizeType = SizeType.Percent,
        .Width = 100
      }
    )

    sections(0).ViewColumns(0).AddViewRow(
      New ViewRow With {
        .HeightSizeType = SizeType.Absolute,
        .Height = 32
      }
    )
    sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(
      New ViewCell With {
        .Control = _cfg.Fields.HeaderPanelSubTitleLabel,
        .WidthSizeType = SizeType.Percent,
        .Width = 100
      }
    )

    ' Added with no height settings, unlike the 88-pixel header, so this section takes its height
    ' from the layout library's defaults.
    sections.Add(New ViewSection())

    sections(1).AddViewColumn(
      New ViewColumn With {
        .Id = CONTENT_PANEL
      }
    )

    sections(1).ViewColumns(0).AddViewRow(
      New ViewRow With {
        .ViewCells = New List(Of ViewCell) From {
          New ViewCell With {
            .Control = CType(GetMainPanel(), Control),
            .Padding = New Padding(5, 0, 5, 0)
          }
        }
      }
    )

    Return New LayoutPanel(sections, Nothing) With {
      .Id = SCREEN_PANEL
    }
  End Function

#End Region

#Region " Private Functions "

  ''' <summary>
  ''' The form body is a 136-pixel section of fields above a 55-pixel section holding the separator
  ''' and the buttons.
  ''' </summary>
  Private Function GetMainPanel() As Panel
    Dim sections As New List(Of ViewSection) From {
      New ViewSection With {
        .HeightSizeType = SizeType.Absolute,
        .Height = 136
      }
    }

    ' A fixed 400-pixel column with 10 pixels of padding on each side leaves 380 pixels for each
    ' row's 150-pixel label and its text box.
    sections(0).AddViewColumn(
      New ViewColumn With {
        .WidthSizeType = SizeType.Absolute,
        .Width = 400,
        .Padding = New Padding(10, 10, 10, 10)
      }
    )

    ' Four rows of 29 pixels give 116, and adding 10 top and 10 bottom padding makes exactly the
    ' section's 136.
    sections(0).ViewColumns(0).AddViewRow(
      New ViewRow With {
        .HeightSizeType = SizeType.Absolute,
        .Height = 29
      }
    )
    ' Bottom padding of 6 leaves each label and text box 23 of the row's 29 pixels, which creates
    ' the gap between rows.
    sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
      New ViewCell With {
        .Control = _cfg.Fields.StockLocationNameTextBox_Label,
        .WidthSizeType = SizeType.Absolute,
        .Width = 150,
        .Padding = New Padding(0, 0, 0, 6)
      }
    )
    sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(
      New ViewCell With {
        .Control = _cfg.Fields.StockLocationNameTextBox,
        .WidthSizeType = SizeType.Percent,
        .Width = 100,
        .Padding = New Padding(0, 0, 0, 6)
      }
    )

    sections(0).ViewColumns(0).AddViewRow(
      New ViewRow With {
        .HeightSizeType = SizeType.Absolute,
        .Height = 29
      }
    )
    sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(
      New ViewCell With {
        .Control = _cfg.Fields.CurrentLocationNameTextBox_Label,
        .WidthSizeType = SizeType.Absolute,
        .Width = 150,
        .Padding = New Padding(0, 0, 0, 6)
      }
    )
    sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(
      New ViewCell With {
        .Control = _cfg.Fields.CurrentLocationNameTextBox,
        .WidthSizeType = SizeType.Percent,
        .Width = 100,
        .Padding = New Padding(0, 0, 0, 6)
      }
    )

    sections(0).ViewColumns(0).AddViewRow(
      New ViewRow With {
        .HeightSizeType = SizeType.Absolute,
        .Height = 29
      }
    )
    sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(
      New ViewCell With {
        .Control = _cfg.Fields.CurrentParentStockLocationNameTextBox_Label,
        .WidthSizeType = SizeType.Absolute,
        .Width = 150,
        .Padding = New Padding(0, 0, 0, 6)
      }
    )
    sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(
      New ViewCell With {
        .Control = _cfg.Fields.CurrentParentStockLocationNameTextBox,
        .WidthSizeType = SizeType.Percent,
        .Width = 100,
        .Padding = New Padding(0, 0, 0, 6)
      }
    )

    sections(0).ViewColumns(0).AddViewRow(
      New ViewRow With {
        .HeightSizeType = SizeType.Absolute,
        .Height = 29
      }
    )
    sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(
      New ViewCell With {
        .Control = _cfg.Fields.ParentStockLocationNameTextBox_Label,
        .WidthSizeType = SizeType.Absolute,
        .Width = 150,
        .Padding = New Padding(0, 0, 0, 6)
      }
    )
    sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(
      New ViewCell With {
        .Control = _cfg.Fields.ParentStockLocationNameTextBox,
        .WidthSizeType = SizeType.Percent,
        .Width = 100,
        .Padding = New Padding(0, 0, 0, 6)
      }
    )

    ' A 5-pixel separator row, a 40-pixel button row and the column's 10-pixel bottom padding add
    ' up to this 55.
    sections.Add(
      New ViewSection With {
        .HeightSizeType = SizeType.Absolute,
        .Height = 55
      }
    )

    sections(1).AddViewColumn(
      New ViewColumn With {
        .Padding = New Padding(5, 0, 5, 10)
      }
    )

    sections(1).ViewColumns(0).AddViewRow(
      New ViewRow With {
        .HeightSizeType = SizeType.Absolute,
        .Height = 5
      }
    )
    sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(
      New ViewCell With {
        .Control = New Separator()
      }
    )

    sections(1).ViewColumns(0).AddViewRow(
      New ViewRow With {
        .HeightSizeType = SizeType.Absolute,
        .Height = 40
      }
    )
    ' An empty cell with no width settings, placed before the two 100-pixel buttons, takes the
    ' leftover width so the buttons sit at the row's right end.
    sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell())
    ' Right padding of 10 keeps a gap between Cancel and Save, and top padding of 10 on both
    ' leaves each button 30 of the row's 40 pixels.
    sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(
      New ViewCell With {
        .Control = _cfg.Fields.MainCancelButton,
        .WidthSizeType = SizeType.Absolute,
        .Width = 100,
        .Padding = New Padding(0, 10, 10, 0)
      }
    )
    sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(
      New ViewCell With {
        .Control = _cfg.Fields.MainSaveButton,
        .WidthSizeType = SizeType.Absolute,
        .Width = 100,
        .Padding = New Padding(0, 10, 0, 0)
      }
    )

    Return New Panel(sections)
  End Function

#End Region

End Class
End Namespace
