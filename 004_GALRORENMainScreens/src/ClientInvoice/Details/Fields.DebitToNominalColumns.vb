' Holds process-wide handles to the grid columns of several invoice detail grids, one nested
' structure per grid, so that other code in Fields can reach a column by name rather than by
' index. Every member is an auto-implemented Shared property of type GridColumn, so each one reads
' Nothing until some code assigns it, and any later assignment replaces the handle for all
' readers. No methods or order of calls are defined here; code must set a handle before it reads
' one.
Option Explicit On
Option Infer Off
Option Strict On

Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Edits
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Separators
Namespace ClientInvoice.Details
    Partial Public Class Fields
        Implements IFields

        Partial Friend Structure ClientInvoiceDebitLineGrid_Columns

            ''' <summary>
            ''' Partial means these properties merge with any other declaration of
            ''' ClientInvoiceDebitLineGrid_Columns into one structure, so a name declared here must
            ''' not be declared again in another part.
            ''' </summary>
            Public Shared Property PreSeparator135297 As GridColumn
            Public Shared Property LinePriceExcVat As GridColumn
            Public Shared Property EditClientInvoiceDebitLineButton As GridColumn
            Public Shared Property DeleteButton As GridColumn

        End Structure

        ''' <summary>
        ''' Because every member is Shared, instances of this structure carry no data; the structure
        ''' only groups the credit-line grid's columns under one name.
        ''' </summary>
        Friend Structure ClientInvoiceCreditLineGrid_Columns

            ''' <summary>
            ''' The same six COLUMN_ names appear in the credit-line, file, email and
            ''' nominal-breakdown structures, but each is separate storage: assigning
            ''' ClientInvoiceFileGrid_Columns.COLUMN_ISVALID leaves
            ''' ClientInvoiceCreditLineGrid_Columns.COLUMN_ISVALID unchanged.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn
            Public Shared Property ClientInvoiceCreditLineID As GridColumn
            Public Shared Property ClientInvoiceID As GridColumn
            Public Shared Property IsFutureVersion As GridColumn
            Public Shared Property TrafficLightID As GridColumn
            Public Shared Property InvoiceLineNo As GridColumn
            Public Shared Property StatementVersionNo As GridColumn
            Public Shared Property LineTypeName As GridColumn
            Public Shared Property ShortDescription As GridColumn
            Public Shared Property RelatedClientInvoiceSummaryLineNo As GridColumn
            Public Shared Property NCRRef As GridColumn
            Public Shared Property ItemQty As GridColumn
            Public Shared Property ItemPrice As GridColumn
            Public Shared Property PreSeparator135294 As GridColumn
            ''' <summary>
            ''' Visual Basic names are case-insensitive, so this could not sit beside a
            ''' LinePriceExcVat in the same structure; it is distinct from the debit-line property
            ''' only because the two are in different structures.
            ''' </summary>
            Public Shared Property LinePriceExcVAT As GridColumn
            Public Shared Property EditClientInvoiceCreditLineButton As GridColumn
            Public Shared Property DeleteButton As GridColumn

        End Structure

        ''' <summary>
        ''' The file grid's handles, including its own DeleteButton, separate from the DeleteButton
        ''' of the debit-line and credit-line structures.
        ''' </summary>
        Friend Structure ClientInvoiceFileGrid_Columns

            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn
            Public Shared Property ClientInvoiceFileID As GridColumn
            Public Shared Property ClientInvoiceID As GridColumn
            Public Shared Property FileRefID As GridColumn
            Public Shared Property IsClientInvoiceDocument As GridColumn
            Public Shared Property IsInvoice As GridColumn
            Public Shared Property IsStatement As GridColumn
            Public Shared Property FileSubTypeName As GridColumn
            Public Shared Property FileRefFullName As GridColumn
            Public Shared Property LastUpdatedText As GridColumn
            Public Shared Property IsClientVisible As GridColumn
            Public Shared Property ViewFileButton As GridColumn
            Public Shared Property DeleteButton As GridColumn

        End Structure

        ''' <summary>
        ''' Unlike the credit-line and file structures, the email grid's structure declares no
        ''' button columns.
        ''' </summary>
        Friend Structure ClientInvoiceEmailGrid_Columns

            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn
            Public Shared Property ClientInvoiceEmailID As GridColumn
            Public Shared Property ClientInvoiceID As GridColumn
            Public Shared Property TrafficLightID As GridColumn
            Public Shared Property ClientInvoiceEmailTypeName As GridColumn
            Public Shared Property SentText As GridColumn

        End Structure

        Partial Friend Structure ClientInvoiceNominalBreakdownGrid_Columns

            ''' <summary>
            ''' ClientInvoiceNominalBreakdownGrid_Columns is also Partial, so any other declaration
            ''' of the same name adds further members to this structure.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn
            Public Shared Property ClientInvoiceID As GridColumn

        End Structure

    End Class
End Namespace
