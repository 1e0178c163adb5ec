' Builds the two layout panels for the client invoice tabs in the View class: one around the
' invoice line type grid and one around the invoice group grid. Each function fills a list of
' ViewSection objects stacked top to bottom. These are a fixed-height header of filter and
' selection controls, a grid section sized by percent, and a fixed-height footer with Cancel and
' Save buttons. Every control placed here comes from _cfg.Fields, so these functions only arrange
' controls that the rest of the class holds. Sections, columns and rows are reached by list index,
' so each must be added before its index is used.
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Controls
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Views
Imports GALROREN.Common

Namespace Client.Details
    Partial Public Class View

        ''' <summary>
        ''' Returns a new panel on each call. The grid section is the only one given a percent
        ''' height, so it takes the height left by the 68-pixel header and the 35-pixel footer.
        ''' </summary>
        Private Function GetClientInvoiceLineTypePanel() As RalnoRo.WinForms.Layout.Panels.Panel
            Dim invoiceLineTypeGridSections As New List(Of ViewSection) From {
                New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 68},
                New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100}
            }

            ' ViewColumns and ViewRows indexes follow the order of the AddViewColumn and
            ' AddViewRow calls. This column therefore becomes ViewColumns(0), and each row must be
            ' added before its ViewRows index is used.
            invoiceLineTypeGridSections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 200, .Padding = New Padding(10, 10, 10, 10)})
            invoiceLineTypeGridSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            invoiceLineTypeGridSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientInvoiceLineType_SelectAllButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 0, 6)})
            invoiceLineTypeGridSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            invoiceLineTypeGridSections(0).ViewColumns(0).ViewRows(1).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientInvoiceLineType_DeselectAllButton, .WidthSizeType = SizeType.Absolute, .Width = 160, .Padding = New Padding(0, 0, 0, 6)})

            ' This column holds one empty cell and is the header's only percent-width column. It
            ' sits between the 200-pixel button column and the 500-pixel filter column and takes
            ' up the width they leave.
            invoiceLineTypeGridSections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            invoiceLineTypeGridSections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            invoiceLineTypeGridSections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {.WidthSizeType = SizeType.Percent, .Width = 100})

            invoiceLineTypeGridSections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 500, .Padding = New Padding(10, 10, 10, 10)})
            invoiceLineTypeGridSections(0).ViewColumns(2).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            ' Inside the 500-pixel column the label gets a fixed 150 pixels and the check box
            ' takes the rest of the row.
            invoiceLineTypeGridSections(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientInvoiceLineType_IsSelectedFilterCheckBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            invoiceLineTypeGridSections(0).ViewColumns(2).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientInvoiceLineType_IsSelectedFilterCheckBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' The grid's column, row and cell are all percent 100, so the grid fills the middle
            ' section apart from the 10-pixel column padding.
            invoiceLineTypeGridSections(1).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            invoiceLineTypeGridSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
            invoiceLineTypeGridSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientInvoiceLineTypeGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' The footer is appended after the list initializer, so it becomes index 2 only
            ' because the two initial sections already exist. This Add must stay before the lines
            ' that index section 2.
            invoiceLineTypeGridSections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 35})
            invoiceLineTypeGridSections(2).AddViewColumn(New ViewColumn)
            invoiceLineTypeGridSections(2).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 30})
            ' The empty cell comes first in the row, ahead of the two 100-pixel buttons, and
            ' carries no control. Its width, like the plain column above, is left to the library
            ' defaults.
            invoiceLineTypeGridSections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell())
            invoiceLineTypeGridSections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientInvoiceLineTypeCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
            invoiceLineTypeGridSections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientInvoiceLineTypeSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})


            ' AutoScroll with an AutoScrollMinSize of 1150 by 298 makes the panel scroll instead
            ' of shrinking its layout when the host area is smaller than that.
            Return New RalnoRo.WinForms.Layout.Panels.Panel(invoiceLineTypeGridSections) With {.AutoScrollMinSize = New Drawing.Size(1150, 298), .AutoScroll = True}
        End Function

        ''' <summary>
        ''' Uses the same three-section arrangement as the line type panel. The header has no
        ''' selection buttons, only the active filter, so its fixed height drops from 68 to 39.
        ''' </summary>
        Private Function GetClientInvoiceGroupPanel() As RalnoRo.WinForms.Layout.Panels.Panel
            Dim invoiceLineTypeGridSections As New List(Of ViewSection) From {
                New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 39},
                New ViewSection With {.HeightSizeType = SizeType.Percent, .Height = 100}
            }

            ' Without a button column, header column 0 is the percent-width spacer, and the
            ' 500-pixel filter column becomes ViewColumns(1).
            invoiceLineTypeGridSections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            invoiceLineTypeGridSections(0).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            invoiceLineTypeGridSections(0).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.WidthSizeType = SizeType.Percent, .Width = 100})

            invoiceLineTypeGridSections(0).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Absolute, .Width = 500, .Padding = New Padding(10, 10, 10, 10)})
            invoiceLineTypeGridSections(0).ViewColumns(1).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 29})
            invoiceLineTypeGridSections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientInvoiceGroup_IsActiveFilterCheckBox_Label, .WidthSizeType = SizeType.Absolute, .Width = 150, .Padding = New Padding(0, 0, 0, 6)})
            invoiceLineTypeGridSections(0).ViewColumns(1).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientInvoiceGroup_IsActiveFilterCheckBox, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            invoiceLineTypeGridSections(1).AddViewColumn(New ViewColumn With {.WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(10, 10, 10, 10)})
            invoiceLineTypeGridSections(1).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Percent, .Height = 100})
            invoiceLineTypeGridSections(1).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientInvoiceGroupGrid, .WidthSizeType = SizeType.Percent, .Width = 100, .Padding = New Padding(0, 0, 0, 6)})

            ' The footer matches the line type panel's: an empty leading cell, then Cancel and
            ' Save at 100 pixels each with 10 pixels of right padding.
            invoiceLineTypeGridSections.Add(New ViewSection With {.HeightSizeType = SizeType.Absolute, .Height = 35})
            invoiceLineTypeGridSections(2).AddViewColumn(New ViewColumn)
            invoiceLineTypeGridSections(2).ViewColumns(0).AddViewRow(New ViewRow With {.HeightSizeType = SizeType.Absolute, .Height = 30})
            invoiceLineTypeGridSections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell())
            invoiceLineTypeGridSections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientInvoiceGroupCancelButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})
            invoiceLineTypeGridSections(2).ViewColumns(0).ViewRows(0).ViewCells.Add(New ViewCell With {.Control = _cfg.Fields.ClientInvoiceGroupSaveButton, .WidthSizeType = SizeType.Absolute, .Width = 100, .Padding = New Padding(0, 0, 10, 0)})

            ' The minimum height of 269 is 29 below the line type panel's 298. That is the same 29
            ' by which the 39-pixel header is shorter than the 68-pixel one, while the minimum
            ' width stays 1150.
            Return New RalnoRo.WinForms.Layout.Panels.Panel(invoiceLineTypeGridSections) With {.AutoScrollMinSize = New Drawing.Size(1150, 269), .AutoScroll = True}
        End Function
    End Class
End Namespace
