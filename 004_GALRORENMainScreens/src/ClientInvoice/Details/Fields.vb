' Holds the references to a client invoice details screen's controls as plain properties of one
' part of a partial class that implements IFields: header labels, the tab strip and its tabs, and
' save and cancel buttons.
Option Explicit On
Option Strict On

Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs

Namespace ClientInvoice.Details

    Partial Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Being ReadOnly, it can be assigned only in a constructor or initializer of this class,
        ''' including those in its other partial parts.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#Region "Fields"

        ''' <summary>
        ''' Friend scope limits these two to code in the same assembly, unlike the public control
        ''' properties below.
        ''' </summary>
        Friend Property DragDropHelper As ListBoxes.ListBoxDragDropHelper
        Friend Property UpdateErrorList As List(Of String)

        Public Property HeaderPanelTitleLabel As Labels.Label

        Public Property HeaderPanelSubTitleLabel As Labels.Label

        Public Property HeaderPanelUserInfoLabel As Labels.Label

        ''' <summary>
        ''' Nullable, so it can be Nothing when no screen ID is set; callers must check HasValue
        ''' before reading Value.
        ''' </summary>
        Public Property AppScreenID As Integer?

        Public Property Tabs As TabStrip

        Public Property MainTab As Tab

        Public Property ClientInvoiceSummaryLineTab As Tab

        Public Property ClientInvoiceQueryTab As Tab

        Public Property ClientInvoiceDebitLineTab As Tab

        Public Property ClientInvoiceCreditLineTab As Tab

        Public Property ClientInvoiceFileTab As Tab

        Public Property ClientInvoiceEmailTab As Tab

        Public Property ClientInvoiceNominalBreakdownTab As Tab

        Public Property ClientInvoiceJournalTab As Tab

        Public Property AuditTrailTab As Tab

        ''' <summary>
        ''' Save and cancel buttons come in pairs for five areas: main, query, debit line, credit
        ''' line and file.
        ''' </summary>
        Public Property MainSaveButton As Buttons.Button

        Public Property MainCancelButton As Buttons.Button

        Public Property ClientInvoiceQuerySaveButton As Buttons.Button

        Public Property ClientInvoiceQueryCancelButton As Buttons.Button

        Public Property ClientInvoiceDebitLineSaveButton As Buttons.Button

        Public Property ClientInvoiceDebitLineCancelButton As Buttons.Button

        Public Property ClientInvoiceCreditLineSaveButton As Buttons.Button

        Public Property ClientInvoiceCreditLineCancelButton As Buttons.Button

        Public Property ClientInvoiceFileSaveButton As Buttons.Button

        Public Property ClientInvoiceFileCancelButton As Buttons.Button

        Public Property RefreshClientInvoiceLineButton As Buttons.Button

#End Region

    End Class

End Namespace
