Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Controls

Namespace About.Editor
''' <summary>
''' Lays out the About dialog: a fixed header, the program and version, the database filling the
''' rest, then Close.
''' </summary>
Public Class View
    ''' <summary>
    ''' Gives access to the Fields instance whose controls are placed. The cells take those controls
    ''' directly, so they must exist before CreateScreen runs.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Builds the outer layout in two sections. The second gets no size settings here and holds the
    ''' panel that GetMainPanel builds during this call.
    ''' </summary>
    Public Function CreateScreen() As LayoutPanel
        Dim sections As New List(Of ViewSection) From
        {
            New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 88}
        }

        ' Two 32-pixel header rows plus 10 pixels of padding top and bottom.
        With sections(0)
            ' The header column takes its Id from the library constants and its colours from
            ' MAINFORMSV, so the header follows the main form's application colour.
            .AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
            .ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            .ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            .ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            ' Both header cells are Percent 100, so each label spans the full header width inside
            ' the 10-pixel padding.
            .ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
        End With

        sections.Add(New ViewSection)

        With sections(1)
            .AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
            ' The main panel sits in a single cell with 5 pixels of padding on the left and right,
            ' inside the CONTENT_PANEL column.
            .ViewColumns(0).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}}})
        End With

        Return New LayoutPanel(sections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
    End Function

    ''' <summary>
    ''' The rows of 29 come first; the last row takes the remaining height. Below them are the
    ''' separator and the buttons.
    ''' </summary>
    Private Function GetMainPanel() As Panel
        ' The field section is Percent 100 while the button section below is Absolute 55, so the
        ' fields get the height left after the buttons.
        Dim sections As New List(Of ViewSection) From
        {
            New ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100}
        }

        With sections(0)
            .AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})

            ' The two fixed rows come first, at 29 each and 58 together. Each cell's 6-pixel
            ' bottom padding leaves 23 for the 23-high text boxes.
            .ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            .ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.DisplayNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 195, .Padding = New Padding(0, 0, 0, 6)})
            .ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.DisplayNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            .ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            .ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.VersionTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 195, .Padding = New Padding(0, 0, 0, 6)})
            .ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.VersionTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' Percent 100 makes this row take what the fixed rows leave. In a 200-high section,
            ' that is 200 - 20 padding - 58 = 122 pixels for the database text.
            .ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100})
            .ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.DatabaseTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 195, .Padding = New Padding(0, 0, 0, 6)})
            .ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.DatabaseTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        End With

        ' 55 = 5 for the separator row + 40 for the button row + 10 of bottom padding on the
        ' column.
        sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 55})
        With sections(1)
            .AddViewColumn(New ViewColumn() With {.Padding = New Padding(5, 0, 5, 10)})
            .ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 5})
            .ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = New Separators.Separator()})

            .ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 40})
            ' An empty cell ahead of the button, so Close is the last cell in the row.
            .ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell())
            ' Close is 100 wide. Its 10-pixel top padding leaves 30 of the 40-high row for the
            ' 29-high button.
            .ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})
        End With

        Return New Panel(sections)
    End Function

End Class
End Namespace
