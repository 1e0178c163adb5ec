' Handles the client details screen's events: tab switches, opening an address editor dialog,
' opening the service contract list, adding a contact, and bulk select or deselect on two checkbox
' grids. Every handler reaches screen state through the Configuration given to the constructor,
' reading and writing its Fields bindings and DataBinder and calling back into its BusinessLogic.
' Dialog handlers use the returned ScreenResult to decide whether to copy values back or reload.
' The grid handlers flag each toggled row as changed. They then mark the grid dirty and recompute
' its control permissions only when some row carries that flag.
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Helpers
Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms.Base
Imports GALROREN.Common
Imports GALROREN.Common.Enums
Imports GALROREN.Main.Screens.Address.Editor
Imports GALROREN.Main.Screens.Contact.Editor
Imports GALROREN.Main.Screens.ServiceContract.List

Namespace Client.Details

	Partial Public Class BusinessLogic
		''' <summary>
		''' Screen configuration that owns Fields, DataBinder, BusinessLogic and Refresh, and that
		''' every handler here goes through.
		''' </summary>
		Private ReadOnly _cfg As Configuration
		Private _currentState As State

		Sub New(ByVal config As Configuration)
			_cfg = config
		End Sub

		Friend ReadOnly Property CurrentState As State
			Get
				Return _currentState
			End Get
		End Property

		''' <summary>
		''' Reloads the screen through the configuration on every tab switch.
		''' </summary>
		Friend Sub TabChanged(sender As Object, e As EventArgs)
			_cfg.Refresh()
		End Sub

		Public Sub MAIN_EDITADDRESSBUTTON_Click(sender As Object, e As EventArgs)

			Dim bindings As Fields = _cfg.Fields

			' Opens the address editor modally, seeded with the current main address ID; its
			' Fields are read back as editor bindings.
			Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(Address.Editor.Configuration), New Address.Editor.SpawnParameters() With {.AddressID = _cfg.Fields.MainAddressID})
			Dim resultBindings As Address.Editor.Fields = result.Fields
			' On any result other than Cancel the new ID is copied back and the ID-changed handler
			' runs. The screen is marked dirty because the new ID is not yet saved, and
			' permissions are recomputed with no interaction type.
			If result.Result <> DialogResult.Cancel Then
				bindings.MainAddressID = resultBindings.AddressID
				_cfg.BusinessLogic.MainAddressID_TextChanged(sender, e)
				_cfg.DataBinder.IsDirty = True
				_cfg.BusinessLogic.Main_RefreshControlPermissions(UserInteractionType.None, Nothing)
			End If
			bindings = Nothing

		End Sub

		Public Sub MAIN_VIEWSERVICECONTRACTBUTTON_Click(sender As Object, e As EventArgs)

			Dim bindings As Fields = _cfg.Fields

			' Opens the service contract list for this client as a separate screen rather than a
			' dialog.
			App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.ServiceContract.List.Configuration), New GALROREN.Main.Screens.ServiceContract.List.SpawnParameters() With {.ClientID = _cfg.Fields.ClientID}, False)

		End Sub


		Public Sub CONTACT_ADDCONTACTBUTTON_Click(sender As Object, e As EventArgs)

			Dim bindings As Fields = _cfg.Fields

			Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(Contact.Editor.Configuration), New Contact.Editor.SpawnParameters() With {.ClientID = _cfg.Fields.ClientID})
			' Reloading is skipped while there are unsaved edits, so a refresh cannot overwrite
			' them. Otherwise it reloads when the dialog was not cancelled or its result reports
			' row-version validation.
			If Not _cfg.DataBinder.IsDirty Then
				If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
					_cfg.Refresh()
				End If
			End If

		End Sub

		''' <summary>
		''' Selects every row, touching only rows not yet selected. For example, with 5 rows of
		''' which 2 are selected, 3 rows get IsSelected and the changed flag set.
		''' </summary>
		Public Sub ClientInvoiceLineType_SelectAllButton_Click(sender As Object, e As EventArgs)
			Dim bindings As Fields = _cfg.Fields

			MousePointerHelper.ShowUIHourGlass()
			If IsNotEmpty(bindings.ClientInvoiceLineTypeGrid.Data) Then
				For Each row As DataRow In bindings.ClientInvoiceLineTypeGrid.Data.Rows
					If Not row.Field(Of Boolean)(Fields.ClientInvoiceLineTypeGrid_Columns.IsSelected.ColumnName) Then
						row.SetField(Of Boolean)(Fields.ClientInvoiceLineTypeGrid_Columns.IsSelected.ColumnName, True)
						row.SetField(Of Boolean)(Fields.ClientInvoiceLineTypeGrid_Columns.COLUMN_HASCHANGED.ColumnName, True)
					End If
				Next row
				' The count covers every row with the changed flag, including rows flagged
				' earlier, so the grid is marked dirty even if this click toggled nothing.
				If Filter(bindings.ClientInvoiceLineTypeGrid.Data, Fields.ClientInvoiceLineTypeGrid_Columns.COLUMN_HASCHANGED.ColumnName, True).Rows.Count > 0 Then
					bindings.ClientInvoiceLineTypeGrid.IsDirty = True
					_cfg.BusinessLogic.ClientInvoiceLineType_RefreshControlPermissions(UserInteractionType.Changed, bindings.ClientInvoiceLineTypeGrid.Name)
				End If
			End If
			MousePointerHelper.HideUIHourGlass()
			bindings = Nothing
		End Sub


		''' <summary>
		''' Clears every selected row, flagging each one cleared; rows already clear are left
		''' unflagged.
		''' </summary>
		Public Sub ClientInvoiceLineType_DeselectAllButton_Click(sender As Object, e As EventArgs)
			Dim bindings As Fields = _cfg.Fields
			MousePointerHelper.ShowUIHourGlass()
			If IsNotEmpty(bindings.ClientInvoiceLineTypeGrid.Data) Then
				For Each row As DataRow In bindings.ClientInvoiceLineTypeGrid.Data.Rows
					If row.Field(Of Boolean)(Fields.ClientInvoiceLineTypeGrid_Columns.IsSelected.ColumnName) Then
						row.SetField(Of Boolean)(Fields.ClientInvoiceLineTypeGrid_Columns.IsSelected.ColumnName, False)
						row.SetField(Of Boolean)(Fields.ClientInvoiceLineTypeGrid_Columns.COLUMN_HASCHANGED.ColumnName, True)
					End If
				Next row
				If Filter(bindings.ClientInvoiceLineTypeGrid.Data, Fields.ClientInvoiceLineTypeGrid_Columns.COLUMN_HASCHANGED.ColumnName, True).Rows.Count > 0 Then
					bindings.ClientInvoiceLineTypeGrid.IsDirty = True
					_cfg.BusinessLogic.ClientInvoiceLineType_RefreshControlPermissions(UserInteractionType.Changed, bindings.ClientInvoiceLineTypeGrid.Name)
				End If
			End If
			MousePointerHelper.HideUIHourGlass()
			bindings = Nothing
		End Sub

		''' <summary>
		''' Same select-all pass as the invoice line type grid, applied to the asset type grid and
		''' its permission refresh.
		''' </summary>
		Public Sub ClientAssetType_SelectAllButton_Click(sender As Object, e As EventArgs)
			Dim bindings As Fields = _cfg.Fields

			MousePointerHelper.ShowUIHourGlass()
			If IsNotEmpty(bindings.ClientAssetTypeGrid.Data) Then
				For Each row As DataRow In bindings.ClientAssetTypeGrid.Data.Rows
					If Not row.Field(Of Boolean)(Fields.ClientAssetTypeGrid_Columns.IsSelected.ColumnName) Then
						row.SetField(Of Boolean)(Fields.ClientAssetTypeGrid_Columns.IsSelected.ColumnName, True)
						row.SetField(Of Boolean)(Fields.ClientAssetTypeGrid_Columns.COLUMN_HASCHANGED.ColumnName, True)
					End If
				Next row
				If Filter(bindings.ClientAssetTypeGrid.Data, Fields.ClientAssetTypeGrid_Columns.COLUMN_HASCHANGED.ColumnName, True).Rows.Count > 0 Then
					bindings.ClientAssetTypeGrid.IsDirty = True
					_cfg.BusinessLogic.ClientAssetType_RefreshControlPermissions(UserInteractionType.Changed, bindings.ClientAssetTypeGrid.Name)
				End If
			End If
			MousePointerHelper.HideUIHourGlass()
			bindings = Nothing

		End Sub

		''' <summary>
		''' Clears selection on the asset type grid. Rows that were selected get the changed flag,
		''' and the grid is marked dirty when any flagged row exists.
		''' </summary>
		Public Sub ClientAssetType_DeselectAllButton_Click(sender As Object, e As EventArgs)
			Dim bindings As Fields = _cfg.Fields

			MousePointerHelper.ShowUIHourGlass()
			If IsNotEmpty(bindings.ClientAssetTypeGrid.Data) Then
				For Each row As DataRow In bindings.ClientAssetTypeGrid.Data.Rows
					If row.Field(Of Boolean)(Fields.ClientAssetTypeGrid_Columns.IsSelected.ColumnName) Then
						row.SetField(Of Boolean)(Fields.ClientAssetTypeGrid_Columns.IsSelected.ColumnName, False)
						row.SetField(Of Boolean)(Fields.ClientAssetTypeGrid_Columns.COLUMN_HASCHANGED.ColumnName, True)
					End If
				Next row
				If Filter(bindings.ClientAssetTypeGrid.Data, Fields.ClientAssetTypeGrid_Columns.COLUMN_HASCHANGED.ColumnName, True).Rows.Count > 0 Then
					bindings.ClientAssetTypeGrid.IsDirty = True
					_cfg.BusinessLogic.ClientAssetType_RefreshControlPermissions(UserInteractionType.Changed, bindings.ClientAssetTypeGrid.Name)
				End If
			End If
			MousePointerHelper.HideUIHourGlass()
			bindings = Nothing

		End Sub

	End Class
End Namespace
