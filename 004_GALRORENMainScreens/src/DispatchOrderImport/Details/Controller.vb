' Wires the screen's tab change, button clicks and invalid-grid events to handlers on
' BusinessLogic in its constructor. It keeps no state, so every instance built adds another set of
' handlers.
Namespace DispatchOrderImport.Details
Public Class Controller

    ''' <summary>
    ''' Fields and BusinessLogic on config must already be created, or the handler wiring fails.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)

        With config

            ' Events - Buttons - Click

            AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged
            AddHandler .Fields.CommitImportButton.Click, AddressOf .BusinessLogic.COMMITIMPORTBUTTON_Click
            AddHandler .Fields.CancelImportButton.Click, AddressOf .BusinessLogic.CANCELIMPORTBUTTON_Click
            AddHandler .Fields.DiscardInvalidRowsButton.Click, AddressOf .BusinessLogic.DiscardInvalidRowsButton_Click
            AddHandler .Fields.ExportDispatchOrderImportButton.Click, AddressOf .BusinessLogic.ExportDispatchOrderImportButton_Click
            AddHandler .Fields.EditDispatchOrderButton.Click, AddressOf .BusinessLogic.EDITDISPATCHORDERBUTTON_Click
            AddHandler .Fields.DispatchOrder_InvalidImportGrid.ButtonClick, AddressOf .BusinessLogic.DispatchOrder_InvalidImportGrid_ButtonClick
            AddHandler .Fields.DispatchOrder_InvalidImportGrid.RowDoubleClick, AddressOf .BusinessLogic.DispatchOrder_InvalidImportGrid_RowDoubleClick

        End With

    End Sub

End Class
End Namespace
'End of Class
