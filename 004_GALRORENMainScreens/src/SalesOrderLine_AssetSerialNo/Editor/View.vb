' Builds the editor's layout as nested lists of sections, columns, rows and cells, wrapped in a
' LayoutPanel. CreateScreen makes an 88-pixel header holding the title and subtitle labels, and a
' content section hosting the panel from GetMainPanel. Every control comes from _cfg.Fields, so
' the instances DataBinder updates are the ones displayed. The indexes such as scrSections(1) and
' ViewRows(1) depend on the order of the Add calls, so reordering them changes what each index
' refers to.
Imports System.Windows.Forms
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Constants

Namespace SalesOrderLine_AssetSerialNo.Editor
  Public Class View

    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
      _cfg = config
    End Sub

    Public Function CreateScreen() As LayoutPanel

      Dim scrSections As New List(Of ViewSection)

      'Header Section
      scrSections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 88})

      ' Header colours come from MAINFORMSV; the 10-pixel padding on all sides surrounds the two
      ' label rows.
      scrSections(0).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
      ' Two 32-pixel rows plus 10 pixels of top and bottom padding use 84 of the header's 88
      ' pixels.
      scrSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
      scrSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

      scrSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
      scrSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

      'Content Section Panel
      scrSections.Add(New ViewSection())
      ' Unlike the header, this section is given no height settings.
      scrSections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
      scrSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}}})

      Return New LayoutPanel(scrSections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

    End Function

    Private Function GetMainPanel() As Panels.Panel

      Dim scrSections As New List(Of ViewSection)

      ' 49 pixels fits the 29-pixel row plus 10 pixels of top and bottom padding.
      scrSections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 49})
      ' The input column is fixed at 300 pixels, and inside it the label takes 100 pixels while
      ' the text box is sized by percent.
      scrSections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 300, .Padding = New Padding(10, 10, 10, 10)})
      scrSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
      scrSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.NewAssetSerialNoTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
      scrSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.NewAssetSerialNoTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

      ' 55 pixels covers the 5-pixel separator row, the 40-pixel button row and the column's
      ' 10-pixel bottom padding.
      scrSections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 55})
      scrSections(1).AddViewColumn(New ViewColumn With {.Padding = New Padding(5, 0, 5, 10)})
      scrSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 5})
      scrSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = New Controls.Separators.Separator()})
      scrSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 40})
      ' This empty cell has no size settings and sits before the two 100-pixel buttons.
      scrSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell)
      ' Cells fill left to right, so Close appears before Save, with 10 pixels of right padding
      ' between them.
      scrSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
      scrSections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})

      Return New Panels.Panel(scrSections)

    End Function

  End Class
End Namespace
