' Declares shared GridColumn slots for two grids as structures nested in the partial Fields class,
' so each column is reached by name without an instance. Because they are Shared, each slot holds
' one column per process for every Fields instance, and none has an initializer, so each reads
' Nothing until code assigns it.
Imports RalnoRo.WinForms.Controls.Grids


Namespace ClientInvoice.Details
    Partial Public Class Fields
        Implements RalnoRo.WinForms.Interfaces.IFields


        Partial Friend Structure ClientInvoiceNominalBreakdownGrid_Columns
            ''' <summary>
            ''' Backing fields for the explicit properties below, which only read and write them
            ''' with no checks.
            ''' </summary>
            Private Shared _ClientInvoiceNominalBreakdownID As GridColumn
            Private Shared _NominalFullName As GridColumn
            Private Shared _TotalExcVAT As GridColumn

            Public Shared Property ClientInvoiceNominalBreakdownID As GridColumn
                Get
                    Return _ClientInvoiceNominalBreakdownID
                End Get
                Set(value As GridColumn)
                    _ClientInvoiceNominalBreakdownID = value
                End Set
            End Property

            Public Shared Property NominalFullName As GridColumn
                Get
                    Return _NominalFullName
                End Get
                Set(value As GridColumn)
                    _NominalFullName = value
                End Set
            End Property

            Public Shared Property TotalExcVAT As GridColumn
                Get
                    Return _TotalExcVAT
                End Get
                Set(value As GridColumn)
                    _TotalExcVAT = value
                End Set
            End Property

        End Structure

        ''' <summary>
        ''' Auto-implemented shared properties behave the same as the explicit backing-field form
        ''' used in the structure above.
        ''' </summary>
        Friend Structure ClientInvoiceJournalGrid_Columns
            ''' <summary>
            ''' The six COLUMN_ slots for row state and errors are kept apart from the data columns
            ''' that follow.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn

            ''' <summary>
            ''' This NominalFullName is a separate slot from the one in the breakdown structure, so
            ''' assigning one leaves the other unchanged.
            ''' </summary>
            Public Shared Property ClientInvoiceID As GridColumn
            Public Shared Property ClientInvoiceJournalID As GridColumn
            Public Shared Property NominalFullName As GridColumn
            Public Shared Property CreditAmtExcVAT As GridColumn
            Public Shared Property DebitAmtExcVAT As GridColumn
            Public Shared Property JournalDate As GridColumn
        End Structure

    End Class


End Namespace
