' Holds GridColumn references for three grids, each in its own Friend structure: invoice summary
' lines, invoice queries and invoice debit lines. Every member is Shared, so each property has one
' value for the whole assembly, not one per structure instance. A property reads as Nothing until
' some code assigns it. Each structure lists the same six row-state columns first, then identifier
' columns, then named data columns.
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Interfaces

Namespace ClientInvoice.Details

    Partial Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Column set for the invoice summary line grid. Friend limits it to this assembly, and no
        ''' instance is needed because every member is Shared.
        ''' </summary>
        Friend Structure ClientInvoiceSummaryLineGrid_Columns

            ''' <summary>
            ''' All three structures repeat these six COLUMN_ members with identical names, so a
            ''' change to the row-state set usually has to be made in each one.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            ''' <summary>
            ''' Key and lookup identifier columns for a summary line, kept apart from the data
            ''' columns that follow.
            ''' </summary>
            Public Shared Property AssetTypeID As GridColumn
            Public Shared Property ClientID As GridColumn
            Public Shared Property ClientInvoiceID As GridColumn
            Public Shared Property HazardousBatteryConsignmentClientID As GridColumn
            Public Shared Property InvoiceLineTypeID As GridColumn
            Public Shared Property TrafficLightID As GridColumn

            Public Shared Property InvoiceLineNo As GridColumn
            Public Shared Property InvoiceLineTypeName As GridColumn
            Public Shared Property AssetTypeName As GridColumn
            Public Shared Property HazardousBatteryConsignmentClientName As GridColumn
            Public Shared Property ItemQty As GridColumn
            ''' <summary>
            ''' The separator entries sit between data columns in declaration order. The numbers in
            ''' their names are kept as they stand.
            ''' </summary>
            Public Shared Property PreSeparator133542 As GridColumn
            Public Shared Property TotalPriceExcVAT As GridColumn
            Public Shared Property PreSeparator136171 As GridColumn
            Public Shared Property ClientInvoiceLineStatusName As GridColumn
            Public Shared Property GridDropdownButton As GridColumn

        End Structure

        ''' <summary>
        ''' Column set for the invoice query grid. It reuses the ClientInvoiceID and TrafficLightID
        ''' names, but each structure holds its own separate shared value.
        ''' </summary>
        Friend Structure ClientInvoiceQueryGrid_Columns

            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            Public Shared Property ClientInvoiceID As GridColumn
            Public Shared Property ClientInvoiceQueryID As GridColumn
            Public Shared Property TrafficLightID As GridColumn

            Public Shared Property QueryNo As GridColumn
            Public Shared Property StatementVersionNo As GridColumn
            Public Shared Property QueryByText As GridColumn
            Public Shared Property AddedDateTime As GridColumn
            Public Shared Property QueryShortNotes As GridColumn
            Public Shared Property QueryClosedByUserDisplayName As GridColumn
            Public Shared Property QueryClosedDateTime As GridColumn
            Public Shared Property QueryClosedShortNotes As GridColumn
            Public Shared Property ClientInvoiceQueryFileCount As GridColumn
            Public Shared Property PreSeparator135469 As GridColumn
            Public Shared Property ClientInvoiceQueryStatusName As GridColumn
            ''' <summary>
            ''' The last three members are button columns, for editing files, editing the query and
            ''' deleting.
            ''' </summary>
            Public Shared Property EditFilesButton As GridColumn
            Public Shared Property EditClientInvoiceQueryButton As GridColumn
            Public Shared Property DeleteButton As GridColumn

        End Structure

        Partial Friend Structure ClientInvoiceDebitLineGrid_Columns

            ''' <summary>
            ''' The debit line structure is declared Partial. Any other Partial declaration with the
            ''' same name is merged into this one structure by the compiler.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            Public Shared Property ClientInvoiceDebitLineID As GridColumn
            Public Shared Property ClientInvoiceID As GridColumn
            ''' <summary>
            ''' IsFutureVersion is placed among the identifier columns here rather than with the
            ''' data columns below.
            ''' </summary>
            Public Shared Property IsFutureVersion As GridColumn
            Public Shared Property TrafficLightID As GridColumn

            Public Shared Property InvoiceLineNo As GridColumn
            Public Shared Property StatementVersionNo As GridColumn
            Public Shared Property LineTypeName As GridColumn
            Public Shared Property ShortDescription As GridColumn
            Public Shared Property ItemQty As GridColumn
            Public Shared Property ItemPrice As GridColumn

        End Structure

    End Class

End Namespace
