' Builds the lane editor screen as nested sections, columns, rows and cells, placing controls that
' a Configuration object supplies. CreateScreen puts a fixed 88-pixel header with title and
' subtitle labels above a content section. That section's single cell holds the panel built by
' GetMainPanel, which lays out six 29-pixel rows of labels and checkboxes and then a bottom
' section with a separator and the Cancel and Save buttons. Every label, checkbox, text box and
' button comes from _cfg.Fields, so those fields must be ready before CreateScreen is called.
Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls
Imports GALROREN.Main.Themes

Namespace ConveyorLane.Editor
Public Class View
    ''' <summary>
    ''' Set once by the constructor; its Fields supply each control this view places, so every
    ''' layout built by this instance uses the same control objects.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Rows are reached by index through ViewColumns(0).ViewRows(n) in the order they were added,
    ''' so each AddViewRow must come before cells are added at that index; reordering these steps
    ''' would put cells in the wrong row or index past the end of the list.
    ''' </summary>
    Public Function CreateScreen() As LayoutPanel
        Dim sections As New List(Of ViewSection) From
        {
            New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 88}
        }

        With sections(0)
            .AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
            ' The two 32-pixel rows plus the column's 10-pixel top and bottom padding come to 84
            ' of the section's 88 pixels.
            .ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            .ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            .ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            .ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
        End With

        ' Added with no height settings, unlike the fixed header section above it.
        sections.Add(New ViewSection)

        'Middle screen panel
        With sections(1)
            .AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
            ' GetMainPanel runs on every call to CreateScreen, so two screens built from one View
            ' would share the same control instances from _cfg.Fields.
            .ViewColumns(0).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}}})
        End With

        Return New LayoutPanel(sections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
    End Function

    Private Function GetMainPanel() As Panel
        ' Height 194 is six rows of 29 pixels (174) plus the column's 10-pixel top and bottom
        ' padding (20).
        Dim sections As New List(Of ViewSection) From
        {
            New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 194}
        }

        With sections(0)
            ' Inside the 10-pixel side padding, 480 of the 500 pixels are left for cells; in rows
            ' two to five the fixed cells total 195 + 60 + 20 + 180 = 455, so only the last cell,
            ' set to 100 percent, has no fixed width.
            .AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Absolute, .Width = 500, .Padding = New Padding(10, 10, 10, 10)})

            'LblX Row . Row #1
            .ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' Each label cell is 195 pixels wide so the controls in every row start at the same
            ' left edge; the 6-pixel bottom padding is repeated on each field cell.
            .ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.LaneNoTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 195, .Padding = New Padding(0, 0, 0, 6)})
            .ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.LaneNoTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            'Next Row . Row #2
            .ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            .ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.IsErrorCheckBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 195, .Padding = New Padding(0, 0, 0, 6)})
            .ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.IsErrorCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 60, .Padding = New Padding(0, 0, 0, 6)})
            ' A cell with no Control, used only as a 20-pixel gap between the left and right
            ' label/checkbox pairs.
            .ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.WidthSizeType = SizeType.Absolute, .Width = 20})
            ' The right-hand label gets 15 more pixels of left padding on top of the 20-pixel gap
            ' before it.
            .ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.IsForeignAssetOrUnknownCheckBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 180, .Padding = New Padding(15, 0, 0, 6)})
            .ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.IsForeignAssetOrUnknownCheckBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            'Next Row . Row #3
            .ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            .ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.IsWorkReqAtCheckInCheckBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 195, .Padding = New Padding(0, 0, 0, 6)})
            .ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.IsWorkReqAtCheckInCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 60, .Padding = New Padding(0, 0, 0, 6)})
            .ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.WidthSizeType = SizeType.Absolute, .Width = 20})
            .ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.IsQuarantineOrStorageCheckBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 180, .Padding = New Padding(15, 0, 0, 6)})
            .ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.IsQuarantineOrStorageCheckBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            'Next Row . Row #4
            .ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            .ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.IsOtherOutputCheckBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 195, .Padding = New Padding(0, 0, 0, 6)})
            .ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.IsOtherOutputCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 60, .Padding = New Padding(0, 0, 0, 6)})
            .ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell() With {.WidthSizeType = SizeType.Absolute, .Width = 20})
            .ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.IsDisposalCheckBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 180, .Padding = New Padding(15, 0, 0, 6)})
            .ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.IsDisposalCheckBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            'Next Row . Row #5
            .ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            .ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.IsOtherOwnerCheckBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 195, .Padding = New Padding(0, 0, 0, 6)})
            .ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.IsOtherOwnerCheckBox, .WidthSizeType = SizeType.Absolute, .Width = 60, .Padding = New Padding(0, 0, 0, 6)})
            .ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell() With {.WidthSizeType = SizeType.Absolute, .Width = 20})
            .ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.IsTriageRefubishmentCheckBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 180, .Padding = New Padding(15, 0, 0, 6)})
            .ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.IsTriageRefubishmentCheckBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            'Next Row . Row #6
            .ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' The last row has a single pair, so its checkbox takes the 100-percent width instead
            ' of the fixed 60 used in rows two to five.
            .ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.IsUnknownOwnerCheckBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 195, .Padding = New Padding(0, 0, 0, 6)})
            .ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.IsUnknownOwnerCheckBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

        End With

        'Bottom panel to contain the separator and buttons panel
        sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 55})
        ' Height 55 is the 5-pixel separator row plus the 40-pixel button row (45), plus the
        ' column's 10-pixel bottom padding.
        With sections(1)
            .AddViewColumn(New ViewColumn() With {.Padding = New Padding(5, 0, 5, 10)})
            .ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 5})
            .ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = New Separators.Separator()})

            .ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 40})
            ' This unsized, empty cell is the only cell in the row without a width, and it comes
            ' before the two fixed 100-pixel buttons, which follow in Cancel then Save order.
            .ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell())
            ' The Cancel cell's 10-pixel right padding keeps a gap between the two buttons, and
            ' both buttons get 10 pixels of top padding within the 40-pixel row.
            .ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
            .ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})
        End With

        ' Returns a plain Panel rather than a LayoutPanel with an Id, because it is used only as
        ' the control of a cell inside CreateScreen's content section.
        Return New Panel(sections)
    End Function

End Class
End Namespace
