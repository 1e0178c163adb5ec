' Builds the client invoice selector screen from nested layout sections, columns, rows and cells,
' filled with controls from the configuration's Fields. CreateScreen stacks a fixed header with
' title and subtitle over a content section whose single cell holds the panel from GetMainPanel.
' That panel puts a search label and box above the grid, then a separator and the Clear and Cancel
' buttons. Apart from the separator, every placed control comes from the shared configuration, so
' those fields must exist before CreateScreen is called.
Option Explicit On
Option Strict On
Option Infer Off
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.UserControl
Imports RalnoRo.WinForms.Layout.Panels
Imports System.ComponentModel
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Separators
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Framework.SubContainers
Namespace ClientInvoice.Selector

    Public Class View

        Private ReadOnly _cfg As Configuration

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Columns and rows are reached by position, so each AddViewColumn or AddViewRow must come
        ''' before the Item(n) call that fills it; reordering the adds would put controls in the
        ''' wrong row.
        ''' </summary>
        Public Function CreateScreen() As LayoutPanel

            Dim sections As New List(Of ViewSection)
            sections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 88})
            With sections
                ' The 88-pixel header holds 10 pixels padding top and bottom plus two 32-pixel
                ' rows, 10+32+32+10 = 84, leaving 4 pixels spare.
                .Item(0).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
                .Item(0).ViewColumns.Item(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
                .Item(0).ViewColumns.Item(0).ViewRows.Item(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
                .Item(0).ViewColumns.Item(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 32})
                .Item(0).ViewColumns.Item(0).ViewRows.Item(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

                .Add(New ViewSection)
                .Item(1).AddViewColumn(New ViewColumn With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
                ' GetMainPanel runs here, so each CreateScreen call builds a new body panel around
                ' the same configured controls.
                .Item(1).ViewColumns.Item(0).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {New ViewCell With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}}})

            End With

            Return New LayoutPanel(sections, Nothing) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

        End Function

        Private Function GetMainPanel() As RalnoRo.WinForms.Layout.Panels.Panel

            Dim sections As New List(Of ViewSection)

            ' Top Section.  Grid
            sections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 299})
            ' Height 299 matches the content: 10 padding + 29 search row + 250 grid row + 10
            ' padding = 299; the column is fixed at 900 pixels wide.
            With sections(0)
                .AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 900, .Padding = New Padding(10, 10, 10, 10)})
                .ViewColumns.Item(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
                ' The label gets a fixed 50 pixels beside the percent-sized text box; both share
                ' the grid's 6-pixel bottom padding.
                .ViewColumns.Item(0).ViewRows.Item(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SearchTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 50, .Padding = New Padding(0, 0, 0, 6)})
                .ViewColumns.Item(0).ViewRows.Item(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.SearchTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
                .ViewColumns.Item(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 250})
                .ViewColumns.Item(0).ViewRows.Item(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.Grid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            End With

            ' Button Section
            sections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 55})
            ' Height 55 = 5-pixel separator row + 40-pixel button row + 10 pixels bottom padding.
            With sections(1)
                .AddViewColumn(New ViewColumn With {.Padding = New Padding(5, 0, 5, 10)})
                .ViewColumns.Item(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 5})
                .ViewColumns.Item(0).ViewRows.Item(0).ViewCells.Add(New ViewCell() With {.Control = New Separator()})
                .ViewColumns.Item(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 40})
                ' This first cell holds no control, so Clear and Cancel are the row's second and
                ' third cells.
                .ViewColumns.Item(0).ViewRows.Item(1).ViewCells.Add(New ViewCell())
                ' The 10-pixel right padding on Clear is what separates it from Cancel.
                .ViewColumns.Item(0).ViewRows.Item(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainClearButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
                .ViewColumns.Item(0).ViewRows.Item(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})
            End With

            Return New RalnoRo.WinForms.Layout.Panels.Panel(sections, Nothing, Nothing)

        End Function

    End Class

End Namespace
