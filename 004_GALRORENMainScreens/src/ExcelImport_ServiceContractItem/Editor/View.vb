' Builds the service contract item import dialog as a LayoutPanel of sections, columns, rows and
' cells. An 88 px header holds the title and subtitle labels. Below it, the content column tagged
' CONTENT_PANEL holds one panel from GetMainPanel: a progress text box, a separator and a
' right-hand pair of Close and Save buttons, all taken from the configuration's Fields.
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views

Namespace ExcelImport_ServiceContractItem.Editor
''' <summary>
''' Lays out the service contract item import screen: a fixed header above a content area with the
''' progress box and the Cancel/Save row. The controls come from the configuration, so this class
''' only places them.
''' </summary>
Public Class View
    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

    Public Function CreateScreen() As LayoutPanel

        ' The header's two 32 px rows total 64 px, and the column adds 10 px of padding on each
        ' side.
        Dim sections = New List(Of ViewSection) From {
            New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 88}
        }

        sections(0).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        sections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
        sections(0).ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
        sections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})

        sections.Add(New ViewSection())
        sections(1).AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
        ' The main panel sits 5 px in from the left and right edges.
        sections(1).ViewColumns(0).AddViewRow(New ViewRow() With {.ViewCells = New List(Of ViewCell) From {
                                            New ViewCell() With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}
                                        }})

        Return New LayoutPanel(sections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}

    End Function

    ''' <summary>
    ''' Builds two fixed-height sections: 49 px for the progress box, from a 29 px row plus 20 px of
    ''' vertical padding, and 55 px for the buttons.
    ''' </summary>
    Private Function GetMainPanel() As RalnoRo.WinForms.Layout.Panels.Panel

        Dim sections = New List(Of ViewSection) From {
            New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 49}
        }

        With sections(0)
            ' The column is a fixed 300 px, so after 10 px of padding on each side the 100% text
            ' box gets 280 px.
            .AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Absolute, .Width = 300, .Padding = New Padding(10, 10, 10, 10)})
            With .ViewColumns(0)
                .AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
                .ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ImportProgressTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            End With
        End With

        ' The 55 px height covers a 5 px separator row, a 40 px button row and 10 px of bottom
        ' padding.
        sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 55})
        sections(1).AddViewColumn(New ViewColumn() With {.Padding = New Padding(5, 0, 5, 10)})
        With sections(1).ViewColumns(0)
            .AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 5})
            .ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = New RalnoRo.WinForms.Controls.Separators.Separator})
            .AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 40})
            ' The empty cell has no width set and sits before the two 100 px buttons in the row.
            .ViewRows(1).ViewCells.Add(New ViewCell)
            ' The 10 px right padding separates Close from Save, and the 10 px top padding lowers
            ' both buttons within the 40 px row.
            .ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
            .ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})
        End With

        Return New RalnoRo.WinForms.Layout.Panels.Panel(sections)

    End Function

End Class
End Namespace
