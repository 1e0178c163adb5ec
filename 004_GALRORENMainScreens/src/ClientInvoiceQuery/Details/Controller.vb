' Wires the content controls' events in Fields to handler methods on the Configuration's
' BusinessLogic, all in its constructor; it keeps no reference to the configuration afterwards.
Imports RalnoRo.WinForms.Controls

Namespace ClientInvoiceQuery.Details
	Public Class Controller

		''' <summary>
		''' Requires config.Fields and config.BusinessLogic to be built already, as
		''' Configuration.Initialise does before creating the Controller; each construction adds
		''' another set of subscriptions.
		''' </summary>
		Sub New(config As Configuration)

			With config

				AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
				AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
				AddHandler .Fields.EditClientInvoiceButton.Click, AddressOf .BusinessLogic.EDITCLIENTINVOICEBUTTON_Click
				AddHandler .fields.ClientInvoiceQueryFileGrid.ButtonClick, AddressOf .BusinessLogic.ClientInvoiceQueryFileGrid_ButtonClick
				AddHandler .fields.ClientInvoiceQueryFileGrid.GridChanged, AddressOf .BusinessLogic.ClientInvoiceQueryFileGrid_GridChanged
				AddHandler .fields.ClientInvoiceQueryFileGrid.Leave, AddressOf .BusinessLogic.ClientInvoiceQueryFileGrid_Leave
				AddHandler .fields.ClientInvoiceQueryFileGrid.RowClick, AddressOf .BusinessLogic.ClientInvoiceQueryFileGrid_RowClick
				AddHandler .fields.ClientInvoiceQueryFileGrid.RowDoubleClick, AddressOf .BusinessLogic.ClientInvoiceQueryFileGrid_RowDoubleClick
				AddHandler .fields.FileListBox.DragDrop, AddressOf .BusinessLogic.FileListBox_DragDrop

			End With

		End Sub

	End Class
End Namespace
