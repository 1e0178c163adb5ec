Option Explicit On
Option Strict On

Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Tabs

Namespace ClientInvoice.Details

    Partial Public Class Fields
        Implements IFields

        ''' <summary>
        ''' ReadOnly, so only a constructor of this class can set it. Other members can read it but
        ''' not replace it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#Region "Fields"

        Friend Property DragDropHelper As ListBoxes.ListBoxDragDropHelper
        ''' <summary>
        ''' Friend and not on IFields, so only code in this assembly holding a concrete Fields can
        ''' reach it. It stays Nothing until a list is assigned.
        ''' </summary>
        Friend Property UpdateErrorList As List(Of String)

        ''' <summary>
        ''' The three header labels are public but not on IFields, so callers using the interface
        ''' cannot see them.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As Labels.Label

        Public Property HeaderPanelSubTitleLabel As Labels.Label

        Public Property HeaderPanelUserInfoLabel As Labels.Label

        ''' <summary>
        ''' Nullable, so Nothing means no screen ID is set. Check HasValue before reading Value.
        ''' </summary>
        Public Property AppScreenID As Integer? Implements IFields.AppScreenID

        ''' <summary>
        ''' Each control property here is an auto-property that is Nothing until assigned.
        ''' </summary>
        Public Property Tabs As TabStrip Implements IFields.Tabs

        Public Property MainTab As Tab Implements IFields.MainTab

        Public Property ClientInvoiceSummaryLineTab As Tab Implements IFields.ClientInvoiceSummaryLineTab

        Public Property ClientInvoiceQueryTab As Tab Implements IFields.ClientInvoiceQueryTab

        Public Property ClientInvoiceDebitLineTab As Tab Implements IFields.ClientInvoiceDebitLineTab

        Public Property ClientInvoiceCreditLineTab As Tab Implements IFields.ClientInvoiceCreditLineTab

        Public Property ClientInvoiceFileTab As Tab Implements IFields.ClientInvoiceFileTab

        Public Property ClientInvoiceEmailTab As Tab Implements IFields.ClientInvoiceEmailTab

        Public Property ClientInvoiceNominalBreakdownTab As Tab Implements IFields.ClientInvoiceNominalBreakdownTab

        Public Property ClientInvoiceJournalTab As Tab Implements IFields.ClientInvoiceJournalTab

        Public Property AuditTrailTab As Tab Implements IFields.AuditTrailTab

        Public Property MainSaveButton As Buttons.Button Implements IFields.MainSaveButton

        Public Property MainCancelButton As Buttons.Button Implements IFields.MainCancelButton

        Public Property ClientInvoiceQuerySaveButton As Buttons.Button Implements IFields.ClientInvoiceQuerySaveButton

        Public Property ClientInvoiceQueryCancelButton As Buttons.Button Implements IFields.ClientInvoiceQueryCancelButton

        Public Property ClientInvoiceDebitLineSaveButton As Buttons.Button Implements IFields.ClientInvoiceDebitLineSaveButton

        Public Property ClientInvoiceDebitLineCancelButton As Buttons.Button Implements IFields.ClientInvoiceDebitLineCancelButton

        Public Property ClientInvoiceCreditLineSaveButton As Buttons.Button Implements IFields.ClientInvoiceCreditLineSaveButton

        Public Property ClientInvoiceCreditLineCancelButton As Buttons.Button Implements IFields.ClientInvoiceCreditLineCancelButton

        Public Property ClientInvoiceFileSaveButton As Buttons.Button Implements IFields.ClientInvoiceFileSaveButton

        Public Property ClientInvoiceFileCancelButton As Buttons.Button Implements IFields.ClientInvoiceFileCancelButton

        Public Property RefreshClientInvoiceLineButton As Buttons.Button Implements IFields.RefreshClientInvoiceLineButton

#End Region

    End Class

End Namespace
