' Builds the layout tree for the import editor screen out of nested sections, columns, rows and
' cells. It places controls taken from the configuration's Fields object rather than creating its
' own, apart from the separator. CreateScreen makes a fixed-height coloured header holding a title
' and a subtitle. Below it is a content section whose single cell holds the panel built by
' GetMainPanel. That panel stacks a progress text box above a separator and a row with Cancel and
' Save buttons. Each row and cell is reached by index right after it is added, so every index
' depends on the order of the Add calls above it.
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Separators
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views

Namespace ExcelImport_ClientSIMIMEI.Editor

  Public Class View

    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
      Me._cfg = config
    End Sub

    Public Function CreateScreen() As LayoutPanel
      Dim viewSections As New List(Of ViewSection)
      With viewSections
        ' The 88-pixel header fits its content: 10 top padding + 32 + 32 + 10 bottom padding = 84,
        ' leaving 4 pixels spare.
        .Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 88})
      End With

      viewSections(0).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
      viewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
      viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = Me._cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
      viewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
      viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = Me._cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

      ' Content Panel
      viewSections.Add(New ViewSection())
      viewSections(1).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
      ' The content row is built inline with its cell list, and GetMainPanel creates a new panel
      ' on each CreateScreen call.
      viewSections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}}})

      Return New LayoutPanel(viewSections, Nothing) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
    End Function

    Private Function GetMainPanel() As Panel
      Dim viewSections As New List(Of ViewSection)
      With viewSections
        ' 49 pixels holds the column's 10 + 10 vertical padding plus the 29-pixel progress row.
        .Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 49})
      End With

      viewSections(0).AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Absolute, .Width = 400, .Padding = New Padding(10, 10, 10, 10)})
      viewSections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
      viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = Me._cfg.Fields.ImportProgressTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      ' 55 pixels matches the 5-pixel separator row, the 40-pixel button row and the column's
      ' 10-pixel bottom padding.
      viewSections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 55})

      viewSections(1).AddViewColumn(New ViewColumn() With {.Padding = New Padding(5, 0, 5, 10)})
      viewSections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 5})
      viewSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = New Separator()})

      viewSections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 40})
      ' This cell has no control or size set and is added ahead of the two 100-pixel button cells,
      ' so Cancel and Save become the second and third cells of the row.
      viewSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell())

      viewSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = Me._cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
      viewSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = Me._cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})

      Return New Panel(viewSections, Nothing, Nothing)
    End Function

  End Class

End Namespace
