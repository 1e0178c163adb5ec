Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Controls

Namespace ClientPriceReview.Editor
''' <summary>
''' The Price Review editor's layout: header, the review's fields with the notes filling the rest, then
''' the separator and the Delete / Close / Save buttons. Follows ClientPriceReview/List/View.vb and the
''' other Editor views.
''' </summary>
Public Class View
    ''' <summary>
    ''' Holds the configuration whose Fields supply every control this view places. The separator in
    ''' the button section is the only control this class creates itself.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Builds two sections: a fixed header, then a content section whose single column holds the
    ''' panel from GetMainPanel. There is no filter column and no tab dock here, so no tab has to be
    ''' selected once the screen is built.
    ''' </summary>
    Public Function CreateScreen() As LayoutPanel
        Dim sections As New List(Of ViewSection) From
        {
            New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 88}
        }

        ' Two 32-pixel header rows plus 10 pixels of padding top and bottom.
        With sections(0)
            .AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
            ' The sizes are Absolute rather than AutoSize, so each header row stays exactly 32
            ' high. ViewRows(0) refers to the row just added, so the order of the Add calls
            ' decides which index each row has.
            .ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            .ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            .ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            .ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
        End With

        ' This section is added second, so sections(1) below refers to it.
        sections.Add(New ViewSection)

        With sections(1)
            .AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
            ' Leaves 5 pixels on the left and right of the main panel.
            .ViewColumns(0).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}}})
        End With

        ' Uses the same SCREEN_PANEL id that the List and Details views give their screens.
        Return New LayoutPanel(sections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
    End Function

    ''' <summary>
    ''' The rows of 29 come first; the last row takes the remaining height. Below them are the
    ''' separator and the buttons.
    ''' </summary>
    Private Function GetMainPanel() As Panel
        ' This percent section takes whatever height is left after the 55 high absolute button
        ' section added further down.
        Dim sections As New List(Of ViewSection) From
        {
            New ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100}
        }

        With sections(0)
            .AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})

            ' Each field row has a 195 wide label, and the control takes the rest of the width.
            ' The bottom padding of 6 leaves 29 - 6 = 23 pixels for the control itself.
            .ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            .ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ClientIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 195, .Padding = New Padding(0, 0, 0, 6)})
            .ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ClientIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            .ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            .ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.PriceReviewDateDatePicker_Label, .WidthSizeType = SizeType.Absolute, .Width = 195, .Padding = New Padding(0, 0, 0, 6)})
            .ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.PriceReviewDateDatePicker, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            .ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            .ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.PriceReviewCompletedByUIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 195, .Padding = New Padding(0, 0, 0, 6)})
            .ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.PriceReviewCompletedByUIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            .ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            .ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.NextPriceReviewDueDateDatePicker_Label, .WidthSizeType = SizeType.Absolute, .Width = 195, .Padding = New Padding(0, 0, 0, 6)})
            .ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.NextPriceReviewDueDateDatePicker, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' This is the only percent row, so the notes get the height left over after the four
            ' 29 high rows (116 pixels) and the column's 10 + 10 padding.
            .ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100})
            .ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.NotesTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 195, .Padding = New Padding(0, 0, 0, 6)})
            .ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.NotesTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        End With

        ' 55 = 5 for the separator row + 40 for the button row + 10 of bottom padding on the
        ' column below.
        sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 55})
        ' sections.Count - 1 is the section just added, here sections(1).
        With sections(sections.Count - 1)
            .AddViewColumn(New ViewColumn() With {.Padding = New Padding(5, 0, 5, 10)})
            .ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 5})
            .ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = New Separators.Separator()})

            .ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 40})
            ' The top padding of 10 leaves 30 pixels of the 40 high row for each button. Delete
            ' sits alone on the left.
            .ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainDeleteButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
            ' This empty cell has no width set and fills the gap, which pushes Cancel and Save to
            ' the right edge.
            .ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell())
            .ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
            ' Save is the last cell, so it has no right padding and meets the column's 5 pixel
            ' padding directly.
            .ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})
        End With

        ' Unlike the filter panels in the other views, no stacked height is passed here.
        Return New Panel(sections)
    End Function

End Class
End Namespace
