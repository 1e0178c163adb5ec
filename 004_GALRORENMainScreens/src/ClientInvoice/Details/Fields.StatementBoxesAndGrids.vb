' Holds the statement text boxes, their captions and the grids of a client invoice details screen,
' and exposes each one through a read-write property of the partial Fields class. Each property
' reads and writes its own private backing field directly, with no validation, conversion or
' change notification, so a getter returns whatever its setter last stored. Every field starts as
' Nothing until something assigns it, so callers must set a control before reading it. The class
' is declared Partial, so its other declarations join this one in a single Fields type that
' implements IFields.
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.Labels

Namespace ClientInvoice.Details
    Partial Public Class Fields
        Implements IFields

#Region "Backing Fields"


#Region "Backing Fields - Tab 1 - Coded Items"
        ''' <summary>
        ''' The contact name box has no companion _Label field, unlike each of the three statement
        ''' text boxes that follow.
        ''' </summary>
        Private _StatementApprovedContactNameTextBox As NonMaskedTextBox
        ''' <summary>
        ''' A caption is paired with its box only by the _Label suffix on the name; nothing in this
        ''' class links the two objects.
        ''' </summary>
        Private _StatementApprovedTextTextBox_Label As Label
        Private _StatementApprovedTextTextBox As NonMaskedTextBox

        Private _StatementCancelledTextTextBox_Label As Label
        Private _StatementCancelledTextTextBox As NonMaskedTextBox

        Private _StatementConfirmedTextTextBox_Label As Label
        Private _StatementConfirmedTextTextBox As NonMaskedTextBox
#End Region

        ''' <summary>
        ''' These eight grid fields sit outside the Tab 1 region; like the controls above, each
        ''' stays Nothing until its property setter runs.
        ''' </summary>
        Private _ClientInvoiceSummaryLineGrid As Grid
        Private _ClientInvoiceQueryGrid As Grid
        Private _ClientInvoiceDebitLineGrid As Grid
        Private _ClientInvoiceCreditLineGrid As Grid
        Private _ClientInvoiceFileGrid As Grid
        Private _ClientInvoiceEmailGrid As Grid
        Private _ClientInvoiceNominalBreakdownGrid As Grid
        Private _ClientInvoiceJournalGrid As Grid
#End Region

#Region "Property Directives"
        ''' <summary>
        ''' Both accessors go straight to the backing field, so assigning Nothing is accepted and
        ''' later reads then return Nothing.
        ''' </summary>
        Public Property StatementApprovedContactNameTextBox As NonMaskedTextBox
            Get
                Return _StatementApprovedContactNameTextBox
            End Get
            Set(value As NonMaskedTextBox)
                _StatementApprovedContactNameTextBox = value
            End Set
        End Property

        ''' <summary>
        ''' Storing a label here does not attach it to StatementApprovedTextTextBox; whoever assigns
        ''' both properties decides how they relate.
        ''' </summary>
        Public Property StatementApprovedTextTextBox_Label As Label
            Get
                Return _StatementApprovedTextTextBox_Label
            End Get
            Set(value As Label)
                _StatementApprovedTextTextBox_Label = value
            End Set
        End Property

        Public Property StatementApprovedTextTextBox As NonMaskedTextBox
            Get
                Return _StatementApprovedTextTextBox
            End Get
            Set(value As NonMaskedTextBox)
                _StatementApprovedTextTextBox = value
            End Set
        End Property

        ''' <summary>
        ''' The cancelled caption and its box are separate properties, so setting one leaves the
        ''' other unchanged.
        ''' </summary>
        Public Property StatementCancelledTextTextBox_Label As Label
            Get
                Return _StatementCancelledTextTextBox_Label
            End Get
            Set(value As Label)
                _StatementCancelledTextTextBox_Label = value
            End Set
        End Property

        Public Property StatementCancelledTextTextBox As NonMaskedTextBox
            Get
                Return _StatementCancelledTextTextBox
            End Get
            Set(value As NonMaskedTextBox)
                _StatementCancelledTextTextBox = value
            End Set
        End Property

        Public Property StatementConfirmedTextTextBox_Label As Label
            Get
                Return _StatementConfirmedTextTextBox_Label
            End Get
            Set(value As Label)
                _StatementConfirmedTextTextBox_Label = value
            End Set
        End Property

        ''' <summary>
        ''' As with the approved and cancelled boxes, replacing this box leaves its caption property
        ''' pointing at whatever label was stored before.
        ''' </summary>
        Public Property StatementConfirmedTextTextBox As NonMaskedTextBox
            Get
                Return _StatementConfirmedTextTextBox
            End Get
            Set(value As NonMaskedTextBox)
                _StatementConfirmedTextTextBox = value
            End Set
        End Property

        ''' <summary>
        ''' Each grid property from here on follows the same pattern: the setter swaps the stored
        ''' reference and does nothing else with the grid it replaces.
        ''' </summary>
        Public Property ClientInvoiceSummaryLineGrid As Grid
            Get
                Return _ClientInvoiceSummaryLineGrid
            End Get
            Set(value As Grid)
                _ClientInvoiceSummaryLineGrid = value
            End Set
        End Property

        Public Property ClientInvoiceQueryGrid As Grid
            Get
                Return _ClientInvoiceQueryGrid
            End Get
            Set(value As Grid)
                _ClientInvoiceQueryGrid = value
            End Set
        End Property

        Public Property ClientInvoiceDebitLineGrid As Grid
            Get
                Return _ClientInvoiceDebitLineGrid
            End Get
            Set(value As Grid)
                _ClientInvoiceDebitLineGrid = value
            End Set
        End Property

        Public Property ClientInvoiceCreditLineGrid As Grid
            Get
                Return _ClientInvoiceCreditLineGrid
            End Get
            Set(value As Grid)
                _ClientInvoiceCreditLineGrid = value
            End Set
        End Property

        Public Property ClientInvoiceFileGrid As Grid
            Get
                Return _ClientInvoiceFileGrid
            End Get
            Set(value As Grid)
                _ClientInvoiceFileGrid = value
            End Set
        End Property

        Public Property ClientInvoiceEmailGrid As Grid
            Get
                Return _ClientInvoiceEmailGrid
            End Get
            Set(value As Grid)
                _ClientInvoiceEmailGrid = value
            End Set
        End Property

        Public Property ClientInvoiceNominalBreakdownGrid As Grid
            Get
                Return _ClientInvoiceNominalBreakdownGrid
            End Get
            Set(value As Grid)
                _ClientInvoiceNominalBreakdownGrid = value
            End Set
        End Property

        ''' <summary>
        ''' Like the other setters, this one overwrites the earlier reference without disposing of
        ''' or detaching the old grid, so that cleanup is left to the caller.
        ''' </summary>
        Public Property ClientInvoiceJournalGrid As Grid
            Get
                Return _ClientInvoiceJournalGrid
            End Get
            Set(value As Grid)
                _ClientInvoiceJournalGrid = value
            End Set
        End Property

#End Region
    End Class
End Namespace
