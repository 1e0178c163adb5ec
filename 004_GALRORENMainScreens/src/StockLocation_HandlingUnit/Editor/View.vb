' Builds the layout of the handling unit editor dialog out of controls that already exist in the
' configuration's Fields. CreateScreen stacks a fixed-height header with a title and subtitle over
' a content section, and that content section holds the panel returned by GetMainPanel.
' GetMainPanel lays out five label/input rows, then a separator and the Cancel and Save buttons.
' Rows and cells are reached by index right after being added, so each AddViewColumn or AddViewRow
' must run before the ViewColumns(n) or ViewRows(n) access that follows it.
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Separators
Imports RalnoRo.WinForms.Extensions
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views

Namespace StockLocation_HandlingUnit.Editor
    Public Class View

        ''' <summary>
        ''' Supplies every label, input and button placed in the layout; this class only positions
        ''' them and creates nothing but the separator and an empty cell.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub


        ''' <summary>
        ''' Each call builds a new section list and calls GetMainPanel again, wrapping the same
        ''' _cfg.Fields control instances in a LayoutPanel tagged SCREEN_PANEL.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel

            Dim Sections As New List(Of ViewSection)

            ' The header height fits its content: two 32-pixel rows plus the column's 10-pixel top
            ' and bottom padding come to 84 of the 88 pixels.
            Sections.Add(New ViewSection With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 88})
            
            ' The Id marks this column as the header panel, and it takes its colours from the
            ' application settings.
            Sections(0).AddViewColumn(New ViewColumn With {
                .Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL,
               .BackColor = MAINFORMSV.ApplicationColor,
               .ForeColor = MAINFORMSV.ForeColor,
               .Padding = New Padding(10, 10, 10, 10)
            })
            
            ' Rows are indexed in the order they are added, so ViewRows(0) is the title row and
            ' ViewRows(1) is the subtitle row.
            Sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 32})
            Sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})

            Sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 32})
            Sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100})

            ' Main Content Panel
            Sections.Add(New ViewSection)
            Sections(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
            ' This row gets its cell list through the initializer instead of ViewCells.Add, and
            ' the main panel is built at this point.
            Sections(1).ViewColumns(0).AddViewRow(New ViewRow With {
                .ViewCells = New List(Of ViewCell) From {
                    New ViewCell With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}
                }
            })

            Return New LayoutPanel(Sections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

        End Function

        ' Panel containing the controls in the upper section of the dialog
        Private Function GetMainPanel() As Panel

            Dim Sections As New List(Of ViewSection)

            ' The 165-pixel height is exact: five 29-pixel rows make 145, plus 10 pixels of column
            ' padding at the top and bottom. Adding a field row means raising this height.
            Sections.Add(New ViewSection With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 165})

            ' Inside the 600-pixel column, each label cell is fixed at 150 pixels and each input
            ' cell takes 100 percent of the width left in its row.
            Sections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 600, .Padding = New Padding(10, 10, 10, 10)})

            Sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            ' The 6-pixel bottom padding on every cell leaves 23 of the row's 29 pixels for the
            ' control, which keeps the rows visibly apart.
            Sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.LocationNameTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            Sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.LocationNameTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            Sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            Sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ParentStockLocationNameTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            Sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ParentStockLocationNameTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            Sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            Sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.IsInternalCheckBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            Sections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.IsInternalCheckBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            Sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            Sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ConsignmentClientNameTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            Sections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ConsignmentClientNameTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            Sections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            Sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HandlingUnitCountTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            Sections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HandlingUnitCountTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
           
            'Separator
            Sections.Add(New ViewSection With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 55})
            Sections(1).AddViewColumn(New ViewColumn With {.Padding = New Padding(5, 0, 5, 10)})
            Sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 5})
            Sections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = New Separator})
            Sections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 40})
            ' This empty cell has no control and no width setting, and it comes first in the row,
            ' ahead of the two fixed 100-pixel buttons.
            Sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell())
            ' The 10-pixel right padding puts a gap between Cancel and Save, and both buttons
            ' share a 10-pixel top padding below the separator.
            Sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
            Sections(1).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})


            Return New Panel(Sections)

        End Function

    End Class

End Namespace
