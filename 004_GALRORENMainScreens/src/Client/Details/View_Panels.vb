' Builds the invoice-settings panel for the client details view by placing controls already held
' in _cfg.Fields into a tree of sections, columns, rows and cells from the RalnoRo layout library.
' The top section, sized by percentage, has a 400-wide column of eight label-and-control rows and
' a 300-wide column for the footer text. A 35-high bottom section holds the Cancel and Save
' buttons. The finished list of sections goes to a Panel that scrolls once it is smaller than its
' minimum size.
Namespace Client.Details

    Partial Public Class View

        ''' <summary>
        ''' Each call creates a new layout tree, but the cells only refer to the controls in
        ''' _cfg.Fields. Every ViewColumns and ViewRows index below is positional and must match the
        ''' order in which the items were added. Inserting a row therefore means renumbering every
        ''' index after it.
        ''' </summary>
        Private Function GetInvoiceSettingsPanel() As RalnoRo.WinForms.Layout.Panels.Panel

            ' Section 0 is the only one sized by percentage, because section 1 is added later with
            ' an absolute height of 35.
            Dim lstSection As New List(Of RalnoRo.WinForms.Layout.Views.ViewSection) From
                {
                New RalnoRo.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100}
                }
            ' Column 0 is the settings form: 400 wide, with 10 padding on every side.
            lstSection(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 400, .Padding = New Padding(10, 10, 10, 10)})

            ' Every form row uses the same pattern. The row is 29 high, the label cell is a fixed
            ' 230 wide and the control cell takes 100 percent of the width left in the row. Both
            ' cells have 6 bottom padding, so rows are spaced without changing the row height.
            lstSection(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            lstSection(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.DefaultClientInvoiceGroupTypeIDComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 230, .Padding = New Padding(0, 0, 0, 6)})
            lstSection(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.DefaultClientInvoiceGroupTypeIDComboBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' This is row index 1. The index in the next two lines must stay equal to the number
            ' of rows added before it.
            lstSection(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            lstSection(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.InvoiceFrequencyIDComboBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 230, .Padding = New Padding(0, 0, 0, 6)})
            lstSection(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.InvoiceFrequencyIDComboBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            lstSection(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            lstSection(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.IsInvoiceByInvoiceTypeCheckBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 230, .Padding = New Padding(0, 0, 0, 6)})
            lstSection(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.IsInvoiceByInvoiceTypeCheckBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            lstSection(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            lstSection(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.IsPORefReqCheckBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 230, .Padding = New Padding(0, 0, 0, 6)})
            lstSection(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.IsPORefReqCheckBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' Row 4 keeps the same 29-high, 230/100-percent pattern, only written across several
            ' lines.
            lstSection(0).ViewColumns(0).AddViewRow(
                New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            lstSection(0).ViewColumns(0).ViewRows(4).ViewCells.Add(
                New RalnoRo.WinForms.Layout.Views.ViewCell() _
                With {.Control = _cfg.Fields.AccountManagerUIDComboBox_Label,
                      .WidthSizeType = Windows.Forms.SizeType.Absolute,
                      .Width = 230,
                      .Padding = New Padding(0, 0, 0, 6)})
            lstSection(0).ViewColumns(0).ViewRows(4).ViewCells.Add(
                New RalnoRo.WinForms.Layout.Views.ViewCell() _
                With {.Control = _cfg.Fields.AccountManagerUIDComboBox,
                      .WidthSizeType = Windows.Forms.SizeType.Percent,
                      .Width = 100,
                      .Padding = New Padding(0, 0, 0, 6)})

            ' Rows 5 to 7 continue the pattern. The last index used is 7, so column 0 holds eight
            ' rows, 8 × 29 = 232 high.
            lstSection(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            lstSection(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.StatementApprovalWarningDaysTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 230, .Padding = New Padding(0, 0, 0, 6)})
            lstSection(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.StatementApprovalWarningDaysTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            lstSection(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            lstSection(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.StatementApprovalFinalLimitDaysTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 230, .Padding = New Padding(0, 0, 0, 6)})
            lstSection(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.StatementApprovalFinalLimitDaysTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            lstSection(0).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
            lstSection(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.CreditDaysTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 230, .Padding = New Padding(0, 0, 0, 6)})
            lstSection(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.CreditDaysTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' Column 1 sits beside the form column. It is 300 wide and padded like column 0.
            lstSection(0).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn() With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 300, .Padding = New Padding(10, 10, 10, 10)})
            ' The single row's height of 232 equals the eight 29-high rows in column 0. This keeps
            ' the footer text box as tall as the form beside it. If a form row is added or
            ' removed, this height no longer matches.
            lstSection(0).ViewColumns(1).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 232})
            ' The label here is 110 wide instead of 230, leaving the footer text box the rest of
            ' the 300-wide column.
            lstSection(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.InvoiceFooterTextTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 110, .Padding = New Padding(0, 0, 0, 6)})
            lstSection(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.InvoiceFooterTextTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' Section 1 is the button strip. It is a fixed 35 high, and its single row is 30 high,
            ' so 5 of the section's height is left unused by the row.
            lstSection.Add(New RalnoRo.WinForms.Layout.Views.ViewSection() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 35})
            ' This column is created with no size settings, so it takes the library's defaults.
            lstSection(1).AddViewColumn(New RalnoRo.WinForms.Layout.Views.ViewColumn())
            lstSection(1).ViewColumns(0).AddViewRow(New RalnoRo.WinForms.Layout.Views.ViewRow() With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 30})
            ' This cell has no control and no size settings. It only occupies the row space ahead
            ' of the two 100-wide buttons that follow it.
            lstSection(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell())
            ' Cancel is added before Save, so it appears first in the row. Both buttons have 10
            ' right padding, which separates them from each other and from the edge.
            lstSection(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.InvoiceSettingsCancelButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
            lstSection(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New RalnoRo.WinForms.Layout.Views.ViewCell() With {.Control = _cfg.Fields.InvoiceSettingsSaveButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})

            ' The panel is built from the finished list, so every section and cell must already be
            ' added before this line.
            Dim panel As New RalnoRo.WinForms.Layout.Panels.Panel(lstSection)
            ' The minimum scroll size is set before AutoScroll is turned on. Scroll bars appear
            ' once the panel's visible area is smaller than 1150 by 447.
            panel.AutoScrollMinSize = New Size(1150, 447)
            panel.AutoScroll = True

            ' The caller gets a new panel each time and is responsible for placing it.
            Return panel
        End Function

    End Class

End Namespace
