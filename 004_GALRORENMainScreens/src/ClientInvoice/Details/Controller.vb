' Connects the client invoice details screen's controls to the handlers that act on them. The
' constructor takes one Configuration object that supplies both sides: `.Fields` holds the
' controls and `.BusinessLogic` holds the handler methods. It subscribes each handler to a control
' event and then keeps no reference to the configuration. From then on, clicks, edits, tab
' changes, grid activity and drops reach the business logic only through these subscriptions.
Namespace ClientInvoice.Details
Public Class Controller

    ''' <summary>
    ''' All wiring happens once, here. Nothing in this file ever removes a handler. Building a
    ''' second Controller on the same configuration would subscribe every handler again, so each
    ''' event would run its handler twice.
    ''' </summary>
    Public Sub New(config As Configuration)

        ' The `With` block evaluates `config` once, so every `.Fields` and `.BusinessLogic` below
        ' refers to the same pair of objects passed in.
        With config
            AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged
            ' Each of the five save buttons gets its own handler, because each saves a different
            ' part of the invoice: the main record, queries, debit lines, credit lines or files.
            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            AddHandler .Fields.ClientInvoiceQuerySaveButton.Click, AddressOf .BusinessLogic.ClientInvoiceQuerySaveButton_Click
            AddHandler .Fields.ClientInvoiceDebitLineSaveButton.Click, AddressOf .BusinessLogic.ClientInvoiceDebitLineSaveButton_Click
            AddHandler .Fields.ClientInvoiceCreditLineSaveButton.Click, AddressOf .BusinessLogic.ClientInvoiceCreditLineSaveButton_Click
            AddHandler .Fields.ClientInvoiceFileSaveButton.Click, AddressOf .BusinessLogic.ClientInvoiceFileSaveButton_Click
            ' The five cancel buttons share this one handler. If cancelling must behave
            ' differently per section, the handler's `sender` argument is the only thing that
            ' tells the buttons apart.
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            AddHandler .Fields.ClientInvoiceQueryCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            AddHandler .Fields.ClientInvoiceDebitLineCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            AddHandler .Fields.ClientInvoiceCreditLineCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            AddHandler .Fields.ClientInvoiceFileCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            AddHandler .Fields.RefreshClientInvoiceLineButton.Click, AddressOf .BusinessLogic.RefreshClientInvoiceLineButton_Click
            ' These are invoice workflow actions, separate from the save and cancel pairs. The
            ' handler names are spelled as they are declared in the business logic and must match
            ' exactly.
            AddHandler .Fields.ClientInvoice_ConfirmedButton.Click, AddressOf .BusinessLogic.ClientInvoice_ConfirmedButton_Click
            AddHandler .Fields.EditClientInvoice_StatementApprovedButton.Click, AddressOf .BusinessLogic.EDITCLIENTINVOICE_STATEMENTAPPROVEDBUTTON_Click
            AddHandler .Fields.ClientInvoice_CancelButton.Click, AddressOf .BusinessLogic.ClientInvoice_CancelButton_Click
            AddHandler .Fields.Main_EditSalesOrderButton.Click, AddressOf .BusinessLogic.MAIN_EDITSALESORDERBUTTON_Click
            AddHandler .Fields.Main_ViewSalesOrderButton.Click, AddressOf .BusinessLogic.MAIN_VIEWSALESORDERBUTTON_Click
            AddHandler .Fields.ClientInvoiceSummaryLine_ExportClientInvoiceSummaryLineButton.Click, AddressOf .BusinessLogic.ClientInvoiceSummaryLine_ExportClientInvoiceSummaryLineButton_Click
            AddHandler .Fields.ClientInvoiceQuery_AddClientInvoiceQueryButton.Click, AddressOf .BusinessLogic.CLIENTINVOICEQUERY_ADDCLIENTINVOICEQUERYBUTTON_Click
            AddHandler .Fields.ClientInvoiceDebitLine_AddClientInvoiceDebitLineButton.Click, AddressOf .BusinessLogic.CLIENTINVOICEDEBITLINE_ADDCLIENTINVOICEDEBITLINEBUTTON_Click
            AddHandler .Fields.ClientInvoiceCreditLine_AddClientInvoiceCreditLineButton.Click, AddressOf .BusinessLogic.CLIENTINVOICECREDITLINE_ADDCLIENTINVOICECREDITLINEBUTTON_Click
            ' The summary line grid gets only button-click and double-click handlers. The query,
            ' debit line, credit line and file grids below each get the same five: button click,
            ' grid changed, leave, row click and double click.
            AddHandler .Fields.ClientInvoiceSummaryLineGrid.ButtonClick, AddressOf .BusinessLogic.ClientInvoiceSummaryLineGrid_ButtonClick
            AddHandler .Fields.ClientInvoiceSummaryLineGrid.RowDoubleClick, AddressOf .BusinessLogic.ClientInvoiceSummaryLineGrid_RowDoubleClick
            AddHandler .Fields.ClientInvoiceQueryGrid.ButtonClick, AddressOf .BusinessLogic.ClientInvoiceQueryGrid_ButtonClick
            AddHandler .Fields.ClientInvoiceQueryGrid.GridChanged, AddressOf .BusinessLogic.ClientInvoiceQueryGrid_GridChanged
            ' `Leave` is reached through a cast to `Control`, so the grid must derive from
            ' `Control`; otherwise this cast throws when the controller is built. The same cast is
            ' used for the other grids and for the file list box.
            AddHandler CType(.Fields.ClientInvoiceQueryGrid, Control).Leave, AddressOf .BusinessLogic.ClientInvoiceQueryGrid_Leave
            AddHandler .Fields.ClientInvoiceQueryGrid.RowClick, AddressOf .BusinessLogic.ClientInvoiceQueryGrid_RowClick
            AddHandler .Fields.ClientInvoiceQueryGrid.RowDoubleClick, AddressOf .BusinessLogic.ClientInvoiceQueryGrid_RowDoubleClick
            AddHandler .Fields.ClientInvoiceDebitLineGrid.ButtonClick, AddressOf .BusinessLogic.ClientInvoiceDebitLineGrid_ButtonClick
            AddHandler .Fields.ClientInvoiceDebitLineGrid.GridChanged, AddressOf .BusinessLogic.ClientInvoiceDebitLineGrid_GridChanged
            AddHandler CType(.Fields.ClientInvoiceDebitLineGrid, Control).Leave, AddressOf .BusinessLogic.ClientInvoiceDebitLineGrid_Leave
            AddHandler .Fields.ClientInvoiceDebitLineGrid.RowClick, AddressOf .BusinessLogic.ClientInvoiceDebitLineGrid_RowClick
            AddHandler .Fields.ClientInvoiceDebitLineGrid.RowDoubleClick, AddressOf .BusinessLogic.ClientInvoiceDebitLineGrid_RowDoubleClick
            AddHandler .Fields.ClientInvoiceCreditLineGrid.ButtonClick, AddressOf .BusinessLogic.ClientInvoiceCreditLineGrid_ButtonClick
            AddHandler .Fields.ClientInvoiceCreditLineGrid.GridChanged, AddressOf .BusinessLogic.ClientInvoiceCreditLineGrid_GridChanged
            AddHandler CType(.Fields.ClientInvoiceCreditLineGrid, Control).Leave, AddressOf .BusinessLogic.ClientInvoiceCreditLineGrid_Leave
            AddHandler .Fields.ClientInvoiceCreditLineGrid.RowClick, AddressOf .BusinessLogic.ClientInvoiceCreditLineGrid_RowClick
            AddHandler .Fields.ClientInvoiceCreditLineGrid.RowDoubleClick, AddressOf .BusinessLogic.ClientInvoiceCreditLineGrid_RowDoubleClick
            AddHandler .Fields.ClientInvoiceFileGrid.ButtonClick, AddressOf .BusinessLogic.ClientInvoiceFileGrid_ButtonClick
            AddHandler .Fields.ClientInvoiceFileGrid.GridChanged, AddressOf .BusinessLogic.ClientInvoiceFileGrid_GridChanged
            AddHandler CType(.Fields.ClientInvoiceFileGrid, Control).Leave, AddressOf .BusinessLogic.ClientInvoiceFileGrid_Leave
            AddHandler .Fields.ClientInvoiceFileGrid.RowClick, AddressOf .BusinessLogic.ClientInvoiceFileGrid_RowClick
            AddHandler .Fields.ClientInvoiceFileGrid.RowDoubleClick, AddressOf .BusinessLogic.ClientInvoiceFileGrid_RowDoubleClick
            ' `TextChanged` fires on every keystroke and also when code assigns `Text`, so these
            ' handlers run while a screen is being filled as well as during user edits.
            AddHandler .Fields.ClientPORefTextBox.TextChanged, AddressOf .BusinessLogic.ClientPORefTextBox_TextChanged
            AddHandler .Fields.IsAccrueToActivityDatesCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsAccrueToActivityDatesCheckBox_ToggleStateChanged
            AddHandler .Fields.SageInvoiceNoTextBox.TextChanged, AddressOf .BusinessLogic.SageInvoiceNoTextBox_TextChanged
            ' Windows Forms raises `DragDrop` only on a control with `AllowDrop` set whose
            ' drag-enter or drag-over handling allowed a drop effect. Without that, this handler
            ' never runs.
            AddHandler CType(.Fields.FileListBox, Control).DragDrop, AddressOf .BusinessLogic.FileListBox_DragDrop
        End With

    End Sub

End Class
End Namespace
