' Builds the audit-trail tab of the sales-order details view as a layout panel, placing controls
' already held in _cfg.Fields into a grid of sections, columns, rows and cells. A fixed-width left
' column stacks eleven rows of 29 pixels: six status rows of label and text box, a separator, and
' four report rows that pair a label and text box with two buttons. A percent-width right column
' holds only an empty cell, so extra window width goes there rather than stretching the left
' column. No events are wired here; the method only arranges the controls and returns the
' scrollable panel.
Imports RalnoRo.WinForms.Layout.Views
Imports GALROREN.Common
Imports RalnoRo.WinForms.Layout.Panels
Imports Telerik.WinControls.UI
Imports GALROREN.Main.Tools
Imports RalnoRo.WinForms.Layout.Dialogs
Imports GALROREN.Main.Services
Imports RalnoRo.WinForms.Controls.Extensions.Telerik
Imports GALROREN.Main.Resources
Imports RalnoRo.WinForms

Namespace SalesOrder.Details
Partial Public Class View

#Region "Tab Panels"
    ''' <summary>
    ''' Creates a fresh layout tree and a new Panel each time it is called, taking every control
    ''' from _cfg.Fields as that object stands at the moment of the call.
    ''' </summary>
    Private Function GetAuditTrailPanel() As Panel

        ' Only one section is ever added, so every later access goes through viewSections(0). A
        ' percent height of 100 lets that section take the panel's full height.
        Dim viewSections As New List(Of ViewSection)
        viewSections.Add(New ViewSection With {.HeightSizeType = System.Windows.Forms.SizeType.Percent, .Height = 100})
        ' The left column is fixed at 680 pixels with 10 pixels of padding on each side, and the
        ' fixed cells below are sized to fit within it. For example, the report rows use 280 + 120
        ' + 120 = 520 pixels of absolute width plus 12 pixels of button padding, leaving the rest
        ' to their percent-width text box.
        viewSections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 680, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})
        ' Rows are addressed by position in ViewRows, so each AddViewRow must run before the cells
        ' that use its index. Inserting a row anywhere means renumbering every later ViewRows(n),
        ' or cells land in the wrong row. All eleven rows share the same absolute 29-pixel height,
        ' and the cells use a 6-pixel bottom padding to leave a gap between rows.
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
        viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AddedTextTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)}) 'Added
        viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AddedTextTextBox, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)}) 'Added
        ' This percent-100 empty cell absorbs the width left after the 150 + 160 = 310 fixed
        ' pixels, keeping the label and text box pinned to the left instead of stretching.
        viewSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100}) 'space
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
        viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ConfirmedTextTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)}) 'Confirmed 
        viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ConfirmedTextTextBox, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)}) 'Confirmed 
        viewSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100}) 'space
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
        viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ActualDeliveryTextTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)}) 'ActualDelivery
        viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ActualDeliveryTextTextBox, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)}) 'ActualDelivery
        ' Only row 2 carries an extra button here, and its 6-pixel left padding separates it from
        ' the text box. With it, the fixed width in this row grows to 150 + 160 + 165 = 475 pixels
        ' before the spacer takes the remainder.
        viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AuditTrail_UndoDeliveryButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 165, .Padding = New Windows.Forms.Padding(6, 0, 0, 6)})
        viewSections(0).ViewColumns(0).ViewRows(2).ViewCells.Add(New ViewCell With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100}) 'space
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
        viewSections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CheckedInTextTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)}) 'CheckedIn
        viewSections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CheckedInTextTextBox, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)}) 'CheckedIn
        viewSections(0).ViewColumns(0).ViewRows(3).ViewCells.Add(New ViewCell With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100}) 'space
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
        viewSections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CancelledTextTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)}) 'Cancelled
        viewSections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.CancelledTextTextBox, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)}) 'Cancelled
        viewSections(0).ViewColumns(0).ViewRows(4).ViewCells.Add(New ViewCell With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100}) 'space
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
        viewSections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.LastUpdatedTextTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 150, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)}) 'LastUpdated
        viewSections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.LastUpdatedTextTextBox, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 160, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)}) 'LastUpdated
        viewSections(0).ViewColumns(0).ViewRows(5).ViewCells.Add(New ViewCell With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100}) 'space
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
        ' The separator is the only cell in row 6 and is percent width, so it spans the whole row.
        viewSections(0).ViewColumns(0).ViewRows(6).ViewCells.Add(New ViewCell With {.Control = New RalnoRo.WinForms.Controls.Separators.Separator, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)}) 'separator
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
        ' From here on the label cells widen from 150 to 280 pixels, so the four report rows line
        ' up with each other but not with the status rows above.
        viewSections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.DisposalReportSentTextTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 280, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)}) 'DisposalReportSent
        ' Unlike the status rows, here the text box itself is percent width and there is no spacer
        ' cell. It takes whatever width remains after the label and the two 120-pixel buttons, so
        ' the buttons end at the column's right edge.
        viewSections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.DisposalReportSentTextTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)}) 'DisposalReportSent
        ' Each report row ends with two buttons in the same order, send first and export second,
        ' and rows 8 to 10 repeat this pattern with their own controls.
        viewSections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AuditTrail_SendDispsoalServiceSummaryButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 120, .Padding = New Windows.Forms.Padding(6, 0, 0, 6)})
        viewSections(0).ViewColumns(0).ViewRows(7).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AuditTrail_ExportSalesOrder_DisposalButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 120, .Padding = New Windows.Forms.Padding(6, 0, 0, 6)})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
        viewSections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.TriageConsignmentReportSentTextTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 280, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)}) 'TriageConsignmentReportSent
        viewSections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.TriageConsignmentReportSentTextTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)}) 'TriageConsignmentReportSent
        viewSections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AuditTrail_SendTriageConsignmentServiceSummaryButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 120, .Padding = New Windows.Forms.Padding(6, 0, 0, 6)})
        viewSections(0).ViewColumns(0).ViewRows(8).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AuditTrail_ExportSalesOrder_TriageConsignmentButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 120, .Padding = New Windows.Forms.Padding(6, 0, 0, 6)})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
        viewSections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.TriageOriginatorReportSentTextTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 280, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)}) 'TriageOriginatorReportSent
        viewSections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.TriageOriginatorReportSentTextTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)}) 'TriageOriginatorReportSent
        viewSections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AuditTrail_SendTriageOriginatorServiceSummaryButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 120, .Padding = New Windows.Forms.Padding(6, 0, 0, 6)})
        viewSections(0).ViewColumns(0).ViewRows(9).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AuditTrail_ExportSalesOrder_TriageOriginatorButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 120, .Padding = New Windows.Forms.Padding(6, 0, 0, 6)})
        viewSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Absolute, .Height = 29})
        viewSections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.RepatriationReportSentTextTextBox_Label, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 280, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)}) 'RepatriationReportSent
        viewSections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.RepatriationReportSentTextTextBox, .WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(0, 0, 0, 6)}) 'RepatriationReportSent
        viewSections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AuditTrail_SendRepatriationServiceSummaryButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 120, .Padding = New Windows.Forms.Padding(6, 0, 0, 6)})
        viewSections(0).ViewColumns(0).ViewRows(10).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.AuditTrail_ExportSalesOrder_RepatriationButton, .WidthSizeType = Windows.Forms.SizeType.Absolute, .Width = 120, .Padding = New Windows.Forms.Padding(6, 0, 0, 6)})

        ' The second column is added to the same section. Its percent width of 100 makes it take
        ' all width not used by the 680-pixel left column.
        viewSections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100, .Padding = New Windows.Forms.Padding(10, 10, 10, 10)})
        ' A single full-height row with one empty cell keeps this column blank. It exists only to
        ' absorb spare width and height.
        viewSections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = Windows.Forms.SizeType.Percent, .Height = 100})
        viewSections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {.WidthSizeType = Windows.Forms.SizeType.Percent, .Width = 100}) 'space
        ' The two trailing constructor arguments are left out, so the Panel uses its own defaults
        ' for them.
        Dim auditTrailPanel As New Panel(viewSections, , )
        ' Scrollbars appear once the visible area drops below 1150 by 447 pixels, so the fixed
        ' left column and its contents stay reachable in a small window instead of being clipped.
        ' The eleven rows need 11 × 29 = 319 pixels plus 20 pixels of column padding, which fits
        ' within that minimum height.
        auditTrailPanel.AutoScrollMinSize = New Drawing.Size(1150, 447)
        auditTrailPanel.AutoScroll = True
        Return auditTrailPanel
    End Function

#End Region

End Class
End Namespace
