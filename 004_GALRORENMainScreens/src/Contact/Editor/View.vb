Imports RalnoRo.WinForms.Layout.Views
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Controls

Namespace Contact.Editor
''' <summary>
''' Lays out the contact dialog: a fixed header, the name, job, phone and address details on the
''' left, the recipient flags on the right, the notes filling the rest below them. Delete and
''' Edit Address sit on the left of the buttons, Cancel and Save on the right.
''' </summary>
Public Class View
    ''' <summary>
    ''' Holds Fields, whose controls the layout places. The View creates only the separator and the
    ''' empty filler cells itself.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' The constructor only stores the configuration. Nothing is laid out until CreateScreen is
    ''' called.
    ''' </summary>
    Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Builds the whole dialog: a fixed header section and a content section whose only cell is the
    ''' panel from GetMainPanel. The result is tagged as the screen panel.
    ''' </summary>
    Public Function CreateScreen() As LayoutPanel
        Dim sections As New List(Of ViewSection) From
        {
            New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 88}
        }

        ' Two 32-pixel header rows plus 10 pixels of padding top and bottom.
        With sections(0)
            .AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.HEADER_PANEL, .BackColor = MAINFORMSV.ApplicationColor, .ForeColor = MAINFORMSV.ForeColor, .Padding = New Padding(10, 10, 10, 10)})
            .ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            ' Unlike the conveyor settings header, this one has no user-info cell and no button
            ' row, so the title and subtitle each take the full width of their row.
            .ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
            .ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 32})
            .ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.HeaderPanelSubTitleLabel, .WidthSizeType = SizeType.Percent, .Width = 100})
        End With

        ' The content section has no height set and takes everything below the 88-pixel header.
        sections.Add(New ViewSection)

        With sections(1)
            .AddViewColumn(New ViewColumn() With {.Id = RalnoRo.WinForms.Constants.View.CONTENT_PANEL})
            ' GetMainPanel is called once here. Its panel is the only cell of the content column,
            ' with 5 pixels of padding at each side.
            .ViewColumns(0).AddViewRow(New ViewRow With {.ViewCells = New List(Of ViewCell) From {New ViewCell() With {.Control = GetMainPanel(), .Padding = New Padding(5, 0, 5, 0)}}})
        End With

        ' The header goes first and the content second, matching their top-to-bottom order on
        ' screen.
        Return New LayoutPanel(sections) With {.Id = RalnoRo.WinForms.Constants.View.SCREEN_PANEL}
    End Function

    ''' <summary>
    ''' Two columns of rows of 29 plus 10 pixels of padding, the notes filling the rest, then the
    ''' separator and buttons.
    ''' </summary>
    Private Function GetMainPanel() As Panel
        ' The 310 pixels fit the left column's ten 29-pixel rows, 290, plus 10-pixel top and
        ' bottom padding, 310 exactly. The right column's nine rows need 261 + 20 = 281. Adding a
        ' left-column row means raising this height.
        Dim sections As New List(Of ViewSection) From
        {
            New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 310}
        }

        With sections(0)
            ' Each column takes half the width. Its labels are a fixed 195 pixels, and the
            ' percent-width control takes the rest of that half.
            .AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 50, .Padding = New Padding(10, 10, 10, 10)})
            ' Rows are reached by index, so ViewRows(n) must match the order of the AddViewRow
            ' calls. Inserting a row means renumbering every later index in that column.
            .ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            .ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.TitleIDComboBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 195, .Padding = New Padding(0, 0, 0, 6)})
            .ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.TitleIDComboBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            .ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            .ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.FirstNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 195, .Padding = New Padding(0, 0, 0, 6)})
            .ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.FirstNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            .ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            .ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.LastNameTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 195, .Padding = New Padding(0, 0, 0, 6)})
            .ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.LastNameTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            .ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            .ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.PositionTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 195, .Padding = New Padding(0, 0, 0, 6)})
            .ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.PositionTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            .ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            .ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.DepartmentTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 195, .Padding = New Padding(0, 0, 0, 6)})
            .ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.DepartmentTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            .ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            .ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.EmailAddressTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 195, .Padding = New Padding(0, 0, 0, 6)})
            .ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.EmailAddressTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            .ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            .ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.OfficePhoneTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 195, .Padding = New Padding(0, 0, 0, 6)})
            .ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.OfficePhoneTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            .ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            .ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MobilePhoneTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 195, .Padding = New Padding(0, 0, 0, 6)})
            .ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MobilePhoneTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            .ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            .ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.FaxNoTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 195, .Padding = New Padding(0, 0, 0, 6)})
            .ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.FaxNoTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            .ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            .ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ShortAddressTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 195, .Padding = New Padding(0, 0, 0, 6)})
            ' The short address is the tenth and last left-column row, index 9. With it, the left
            ' column fills the 310-pixel section exactly.
            .ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.ShortAddressTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            ' The second column is added only after the first column's rows, and ViewColumns(1)
            ' refers to it, so this call must stay before any line that uses index 1.
            .AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 50, .Padding = New Padding(10, 10, 10, 10)})
            .ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' The recipient flags use the same 195-pixel labels and 6-pixel bottom padding as the
            ' left column, so the rows of the two columns line up.
            .ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.IsActiveCheckBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 195, .Padding = New Padding(0, 0, 0, 6)})
            .ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.IsActiveCheckBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            .ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            .ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.IsKeyContactCheckBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 195, .Padding = New Padding(0, 0, 0, 6)})
            .ViewColumns(1).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.IsKeyContactCheckBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            .ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            .ViewColumns(1).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.IsInvoiceRecipientCheckBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 195, .Padding = New Padding(0, 0, 0, 6)})
            .ViewColumns(1).ViewRows(2).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.IsInvoiceRecipientCheckBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            .ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            .ViewColumns(1).ViewRows(3).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.IsStatementApprovalRecipientCheckBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 195, .Padding = New Padding(0, 0, 0, 6)})
            .ViewColumns(1).ViewRows(3).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.IsStatementApprovalRecipientCheckBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            .ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            .ViewColumns(1).ViewRows(4).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.IsConsignmentSummaryRecipientCheckBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 195, .Padding = New Padding(0, 0, 0, 6)})
            .ViewColumns(1).ViewRows(4).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.IsConsignmentSummaryRecipientCheckBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            .ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            .ViewColumns(1).ViewRows(5).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.IsForeignAssetRecipientCheckBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 195, .Padding = New Padding(0, 0, 0, 6)})
            .ViewColumns(1).ViewRows(5).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.IsForeignAssetRecipientCheckBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            .ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            .ViewColumns(1).ViewRows(6).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.IsRepatAssetAllOwnerRecipientCheckBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 195, .Padding = New Padding(0, 0, 0, 6)})
            .ViewColumns(1).ViewRows(6).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.IsRepatAssetAllOwnerRecipientCheckBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            .ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            .ViewColumns(1).ViewRows(7).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.IsRepatAssetSuggestedOwnerRecipientCheckBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 195, .Padding = New Padding(0, 0, 0, 6)})
            .ViewColumns(1).ViewRows(7).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.IsRepatAssetSuggestedOwnerRecipientCheckBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
            .ViewColumns(1).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            .ViewColumns(1).ViewRows(8).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.IsWEEECheckBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 195, .Padding = New Padding(0, 0, 0, 6)})
            ' The WEEE flag is the ninth right-column row, index 8. One more row would still fit:
            ' 281 + 29 = 310.
            .ViewColumns(1).ViewRows(8).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.IsWEEECheckBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        End With

        ' The notes section is the only percent-height section here. It takes the dialog height
        ' left between the fixed 310-pixel details and the 55-pixel buttons.
        sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Percent, .Height = 100})
        ' sections(sections.Count - 1) is the section just added, so this block stays correct
        ' however many sections come before it.
        With sections(sections.Count - 1)
            ' The top padding is 0 because the details section above already ends with 10 pixels
            ' of bottom padding.
            .AddViewColumn(New ViewColumn() With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 0, 10, 10)})
            .ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Percent, .Height = 100})
            ' The notes label and text box share one percent-height row, so the text box grows and
            ' shrinks with the dialog.
            .ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.NotesTextBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 195, .Padding = New Padding(0, 0, 0, 6)})
            .ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.NotesTextBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})
        End With

        ' The 55 pixels hold the 5-pixel separator row and the 40-pixel button row, plus the
        ' column's 10-pixel bottom padding.
        sections.Add(New ViewSection() With {.HeightSizeType = SizeType.Absolute, .Height = 55})
        With sections(sections.Count - 1)
            .AddViewColumn(New ViewColumn() With {.Padding = New Padding(5, 0, 5, 10)})
            .ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 5})
            ' The separator is created here rather than taken from Fields, so a new one comes with
            ' every call.
            .ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell() With {.Control = New Separators.Separator()})

            .ViewColumns(0).AddViewRow(New ViewRow() With {.HeightSizeType = SizeType.Absolute, .Height = 40})
            ' Delete and Edit Address go first and Cancel and Save last, with one empty cell
            ' between them. The empty cell takes the free width and splits the buttons to the two
            ' edges.
            .ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainDeleteButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
            .ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.Main_EditAddressButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
            ' This empty cell has no size set, so it takes all the width the four 100-pixel
            ' buttons leave.
            .ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell())
            .ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 10, 0)})
            ' Save has no right padding, unlike the other buttons' 10 pixels, so it meets the
            ' column's 5-pixel edge.
            .ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell() With {.Control = _cfg.Fields.MainSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 10, 0, 0)})
        End With

        ' The panel holds three sections in order: the fixed details, the stretching notes and the
        ' fixed buttons.
        Return New Panel(sections)
    End Function

End Class
End Namespace
