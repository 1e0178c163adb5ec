' Works out the modal permissions and validation results for the sales order details screen, and
' builds its State snapshot. SalesOrderFile_RefreshControlPermissions combines data-binder
' dirtiness, file-grid dirtiness and file-grid validity. When dirtiness flips, it locks or unlocks
' the main form, menus, other tabs and action buttons; on every call it recomputes the file Save
' and Cancel buttons. Each grid _IsValid function skips read-only or unbound grids and scans the
' ISVALID column. If no row is flagged but the grid is dirty, the matching _RowIsValid check on
' the current row decides the result. GetState packs field flags and status-ID comparisons into
' one State object.
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Helpers.GeneralHelpers
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Security
Imports Telerik.WinControls.UI

Namespace SalesOrder.Details
Partial Public Class BusinessLogic

#Region " Fields "

#End Region

#Region " Adjust Screen "


	''' <summary>
	'''   Executed when Data has changed
	''' </summary>
	Public Sub SalesOrderFile_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional gridName As String = Nothing)

		Dim dst As Details.Fields = _cfg.Fields

		' Calculate Dirtyness
		Dim isDirty As Boolean = _cfg.DataBinder.IsDirty

		' Unsaved file-grid edits make the screen dirty even when the data binder itself is clean.
		If _cfg.Fields.SalesOrderFileGrid.IsDirty Then
			isDirty = True
		End If

		' Screen validation
		Dim isvalid As Boolean = True

		' Only the file grid's validity is consulted here; the other tabs' validators do not
		' affect the file Save button.
		If Not SalesOrderFileGrid_IsValid() Then
			isvalid = False
		End If

		' Execute Dirtyness
		Static isSet As Boolean
		' A Static local in an instance method is kept per BusinessLogic instance and starts as
		' False. The lock or unlock block below therefore runs only when dirtiness changes, and a
		' first call on a clean screen skips it.
		If isDirty <> isSet Then
			isSet = isDirty

			' While there are unsaved changes, the main form is put into modal mode so the user
			' stays on this screen.
			App.MainForm.IsModal = isDirty

			Dim forceDefaultPermissionType As PermissionType
			Dim forceActionButtonPermissionType As PermissionType

			' A dirty screen disables everything outside the file tab and makes the order action
			' buttons read-only; a clean screen restores Execute on all of them.
			If isDirty Then
				forceDefaultPermissionType = PermissionType.Disabled
				forceActionButtonPermissionType = PermissionType.ReadOnly
			Else
				forceDefaultPermissionType = PermissionType.Execute
				forceActionButtonPermissionType = PermissionType.Execute
			End If

			App.MainForm.SetNonActiveWindows(forceDefaultPermissionType)

			App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = forceDefaultPermissionType
			App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = forceDefaultPermissionType

			' The "SalesOrderFile" tab is excluded so the tab being edited stays usable while
			' every other tab is locked.
			SetScreenTabModalPermissionType("SalesOrderFile", forceDefaultPermissionType)

			dst.SalesOrder_ConfirmButton.ControlPermissions.ModalPermissionType = forceActionButtonPermissionType
			dst.EditSalesOrder_DeliveryButton.ControlPermissions.ModalPermissionType = forceActionButtonPermissionType
			dst.CheckInSalesOrderButton.ControlPermissions.ModalPermissionType = forceActionButtonPermissionType
			dst.CancelSalesOrderButton.ControlPermissions.ModalPermissionType = forceActionButtonPermissionType

			' The interaction type picks which of the file list and the file grid receive the
			' forced permission; any other value leaves both untouched.
			If userInteractionType = UserInteractionType.FileList Then
				dst.FileListBox.ControlPermissions.ModalPermissionType = forceDefaultPermissionType
			ElseIf userInteractionType = UserInteractionType.DataGrid Then
				dst.SalesOrderFileGrid.ControlPermissions.ModalPermissionType = forceDefaultPermissionType
			ElseIf userInteractionType = UserInteractionType.Both Then
				dst.SalesOrderFileGrid.ControlPermissions.ModalPermissionType = forceDefaultPermissionType
				dst.FileListBox.ControlPermissions.ModalPermissionType = forceDefaultPermissionType
			End If

			' The grid's download and view buttons follow the forced permission whatever the
			' interaction type, so files cannot be opened mid-edit.
			Fields.SalesOrderFileGrid_Columns.DownloadFileButton.ControlPermissions.ModalPermissionType = forceDefaultPermissionType
			Fields.SalesOrderFileGrid_Columns.ViewFileButton.ControlPermissions.ModalPermissionType = forceDefaultPermissionType
		End If
		' Execute Validation
		If((isDirty AndAlso isvalid))
			' Save is executable only with pending, valid changes. For example, a dirty grid with
			' one row whose ISVALID is False leaves Save read-only.
			dst.SalesOrderFileSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Execute
		Else
			dst.SalesOrderFileSaveButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
		End If

		' Cancel stays executable when there are changes, or when no SalesOrderID exists yet, so
		' an unsaved new order can still be abandoned.
		If isDirty OrElse Not dst.SalesOrderID.HasValue Then
			dst.SalesOrderFileCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Execute
		Else
			dst.SalesOrderFileCancelButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
		End If

		' The grid is told to apply the modal types set above to its own controls.
		dst.SalesOrderFileGrid.ApplyPermissionType()

	End Sub

	''' <summary>
	''' Sets the given permission type on every tab of the details screen except the one whose key
	''' equals excludeScreenTab. A key that matches none of the eight names applies the type to all
	''' eight tabs.
	''' </summary>
	Friend Sub SetScreenTabModalPermissionType(ByVal excludeScreenTab As String, ByVal permissionType As PermissionType)

		Dim dst As Details.Fields = _cfg.Fields

		If Not excludeScreenTab = "Main" Then
			dst.MainTab.ControlPermissions.ModalPermissionType = permissionType
		End If
		If Not excludeScreenTab = "SalesOrderLine" Then
			dst.SalesOrderLineTab.ControlPermissions.ModalPermissionType = permissionType
		End If
		If Not excludeScreenTab = "SalesOrderTransferLine" Then
			dst.SalesOrderTransferLineTab.ControlPermissions.ModalPermissionType = permissionType
		End If
		If Not excludeScreenTab = "StockLocation_DeliveryPallet" Then
			dst.StockLocation_DeliveryPalletTab.ControlPermissions.ModalPermissionType = permissionType
		End If
		If Not excludeScreenTab = "SalesOrderAssetType" Then
			dst.SalesOrderAssetTypeTab.ControlPermissions.ModalPermissionType = permissionType
		End If
		If Not excludeScreenTab = "InvoiceSettings" Then
			dst.InvoiceSettingsTab.ControlPermissions.ModalPermissionType = permissionType
		End If
		If Not excludeScreenTab = "SalesOrderFile" Then
			dst.SalesOrderFileTab.ControlPermissions.ModalPermissionType = permissionType
		End If
		If Not excludeScreenTab = "AuditTrail" Then
			dst.AuditTrailTab.ControlPermissions.ModalPermissionType = permissionType
		End If


	End Sub

#End Region

#Region " Validation "

	''' <summary>
	''' The main tab is valid only when both a consignment client and a sales order type are set;
	''' either missing returns False.
	''' </summary>
	Public Function Main_IsValid() As Boolean

		Dim dst As Details.Fields = _cfg.Fields

		If Not dst.ConsignmentClientID.HasValue Then
			Return False
		ElseIf Not dst.SalesOrderTypeID.HasValue Then
			Return False
		Else

			Return True
		End If
	End Function


	Public Function InvoiceSettings_IsValid() As Boolean

		Dim dst As Details.Fields = _cfg.Fields

		' Validate Client Invoice Group
		If Not dst.ClientInvoiceGroupTypeIDComboBox.SelectedValue.HasValue Then
			Return False
		Else

			Dim isVisibleInvoiceGroup As Boolean? = dst.IsInvoiceGroup
			' Traced cases: IsInvoiceGroup True with no group selected returns False.
			' IsInvoiceGroup False returns True without checking the group. IsInvoiceGroup Nothing
			' enters this block, but the HasValue test below stops it returning False, so the
			' result is True.
			If Not isVisibleInvoiceGroup.HasValue OrElse isVisibleInvoiceGroup Then
				If Not dst.ClientInvoiceGroupIDComboBox.SelectedValue.HasValue AndAlso isVisibleInvoiceGroup.HasValue Then
					Return False
				End If
			End If
			Return True
		End If

	End Function

	Public Function SalesOrderLineGrid_IsValid() As Boolean

		Dim dst As Details.Fields = _cfg.Fields

		' A read-only grid cannot be edited, so it is reported as valid without inspecting its
		' rows.
		If dst.SalesOrderLineGrid.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly Then
			Return True
		End If

		' Data
		If dst.SalesOrderLineGrid.data Is Nothing Then Return True

		' Only rows whose ISVALID is explicitly False count. A null ISVALID stays Nothing under
		' Not, and Where drops it, so that row is not flagged.
		Dim invalidRows = (From row In dst.SalesOrderLineGrid.data _
		Where Not row.Field(Of system.Nullable(Of Boolean))(Fields.SalesOrderLineGrid_Columns.COLUMN_ISVALID.ColumnName)).Any()
		' With no flagged rows but pending edits, the current row (fetched with CurrentRow(True))
		' decides the result instead of returning True straight away.
		If invalidRows = False AndAlso dst.SalesOrderLineGrid.IsDirty Then
			Return SalesOrderLineGrid_RowIsValid(dst.SalesOrderLineGrid.CurrentRow(True))
		End If

		Return Not invalidRows

	End Function

	Public Function SalesOrderLineGrid_RowIsValid(ByVal row As GridRow) As Boolean

		Dim dst As Details.Fields = _cfg.Fields

		' A missing current row counts as invalid, so a dirty grid with no current row fails
		' validation.
		If row Is Nothing Then Return False

		Dim cellIsDeletedValue As Boolean = CType(row.ValidationValue(Fields.SalesOrderLineGrid_Columns.COLUMN_ISDELETED), Boolean)


		' Any non-null row passes; apart from the null check, no other condition rejects it.
		Return True


	End Function

	Public Function SalesOrderTransferLineGrid_IsValid() As Boolean

		Dim dst As Details.Fields = _cfg.Fields

		' Uses the same pattern as the sales order line grid: read-only or unbound means valid,
		' then ISVALID flags, then the current row when dirty.
		If dst.SalesOrderTransferLineGrid.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly Then
			Return True
		End If

		' Data
		If dst.SalesOrderTransferLineGrid.data Is Nothing Then Return True

		Dim invalidRows = (From row In dst.SalesOrderTransferLineGrid.data _
		Where Not row.Field(Of system.Nullable(Of Boolean))(Fields.SalesOrderTransferLineGrid_Columns.COLUMN_ISVALID.ColumnName)).Any()
		If invalidRows = False AndAlso dst.SalesOrderTransferLineGrid.IsDirty Then
			Return SalesOrderTransferLineGrid_RowIsValid(dst.SalesOrderTransferLineGrid.CurrentRow(True))
		End If

		Return Not invalidRows

	End Function

	Public Function SalesOrderTransferLineGrid_RowIsValid(ByVal row As GridRow) As Boolean

		Dim dst As Details.Fields = _cfg.Fields

		' A null row is invalid; any other row returns True.
		If row Is Nothing Then Return False

		Dim cellIsDeletedValue As Boolean = CType(row.ValidationValue(Fields.SalesOrderTransferLineGrid_Columns.COLUMN_ISDELETED), Boolean)


		Return True


	End Function

	Public Function SalesOrderAssetTypeGrid_IsValid() As Boolean

		Dim dst As Details.Fields = _cfg.Fields

		' Follows the same read-only, unbound, ISVALID and current-row sequence as the other grid
		' validators.
		If dst.SalesOrderAssetTypeGrid.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly Then
			Return True
		End If

		' Data
		If dst.SalesOrderAssetTypeGrid.data Is Nothing Then Return True

		Dim invalidRows = (From row In dst.SalesOrderAssetTypeGrid.data _
		Where Not row.Field(Of system.Nullable(Of Boolean))(Fields.SalesOrderAssetTypeGrid_Columns.COLUMN_ISVALID.ColumnName)).Any()
		If invalidRows = False AndAlso dst.SalesOrderAssetTypeGrid.IsDirty Then
			Return SalesOrderAssetTypeGrid_RowIsValid(dst.SalesOrderAssetTypeGrid.CurrentRow(True))
		End If

		Return Not invalidRows

	End Function

	Public Function SalesOrderAssetTypeGrid_RowIsValid(ByVal row As GridRow) As Boolean

		Dim dst As Details.Fields = _cfg.Fields

		' The only check is for a null row; there is no IsDeleted read here, unlike the other row
		' validators.
		If row Is Nothing Then Return False


		Return True


	End Function

	Public Function SalesOrderFileGrid_IsValid() As Boolean

		Dim dst As Details.Fields = _cfg.Fields

		' This result feeds the Save button decision in SalesOrderFile_RefreshControlPermissions,
		' through the isvalid flag.
		If dst.SalesOrderFileGrid.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly Then
			Return True
		End If

		' Data
		If dst.SalesOrderFileGrid.data Is Nothing Then Return True

		Dim invalidRows = (From row In dst.SalesOrderFileGrid.data _
		Where Not row.Field(Of system.Nullable(Of Boolean))(Fields.SalesOrderFileGrid_Columns.COLUMN_ISVALID.ColumnName)).Any()
		If invalidRows = False AndAlso dst.SalesOrderFileGrid.IsDirty Then
			Return SalesOrderFileGrid_RowIsValid(dst.SalesOrderFileGrid.CurrentRow(True))
		End If

		Return Not invalidRows

	End Function

	Public Function SalesOrderFileGrid_RowIsValid(ByVal row As GridRow) As Boolean

		Dim dst As Details.Fields = _cfg.Fields

		' Without a current row, a dirty file grid is reported invalid, which keeps Save
		' read-only.
		If row Is Nothing Then Return False

		Dim cellIsDeletedValue As Boolean = CType(row.ValidationValue(Fields.SalesOrderFileGrid_Columns.COLUMN_ISDELETED), Boolean)


		Return True


	End Function


#End Region

#Region " State "

	''' <summary>
	''' Builds State from positional Boolean arguments, so their order must match the State
	''' constructor's parameters exactly; swapping two lines would silently swap flags.
	''' </summary>
	Protected Function GetState() As State

		Dim dst As Details.Fields = _cfg.Fields

		' Several entries combine conditions, such as confirmed or incoming only when not THN. The
		' transfer-line entry is True when the cache item is missing or its data is empty. Status
		' checks compare SalesOrderStatusID with fixed IDs, and one entry accepts either 4 or 10.
		Return New State(
				Not dst.SalesOrderID.HasValue _
				, dst.SalesOrderID.HasValue _
				, ExactMatch(dst.HasMissingRepatriationNotification, True) _
				, ExactMatch(dst.HasNoDisposal, True) _
				, ExactMatch(dst.HasNoRepatriation, True) _
				, ExactMatch(dst.HasSalesOrderLine, False) _
				, ExactMatch(dst.HasNoSalesOrderLineImport, True) _
				, Not dst.SalesOrderLoadID.HasValue _
				, ExactMatch(dst.HasSalesOrderTransferLine, False) _
				, SalesOrderTransferLineGrid_DATA.CacheItem Is Nothing OrElse IsEmpty(SalesOrderTransferLineGrid_DATA.CacheItem.Data) _
				, ExactMatch(dst.HasNoSalesOrderTransferLineImport, True) _
				, ExactMatch(dst.HasNoTriageRefurbishment, True) _
				, ExactMatch(dst.HasSalesOrderLineImport, True) _
				, ExactMatch(dst.HasSalesOrderTransferLine, True) _
				, ExactMatch(dst.HasSalesOrderTransferLineImport, True) _
				, ExactMatch(dst.IsCheckedIn, True) _
				, ExactMatch(dst.IsConfirmed, True) AndAlso ExactMatch(dst.IsTHN, False) _
				, ExactMatch(dst.IsIncoming, True) AndAlso ExactMatch(dst.IsTHN, False) _
				, ExactMatch(dst.IsInvalidServiceContractTransfer, True) _
				, ExactMatch(dst.IsChargeableCheckBox.IsChecked, False) _
				, ExactMatch(dst.IsNotCheckedIn, True) _
				, ExactMatch(dst.IsConsignmentClientOwner, False) _
				, ExactMatch(dst.IsIncoming, False) _
				, ExactMatch(dst.IsInvoiceGroup, False) _
				, ExactMatch(dst.IsNonConformingCheckBox.IsChecked, False) _
				, ExactMatch(dst.IsTransfer, False) _
				, ExactMatch(dst.IsOpenTransfer, True) _
				, ExactMatch(dst.IsQuarantineTransferAdd, True) _
				, ExactMatch(dst.IsQuarantineTransferRemove, True) _
				, ExactMatch(dst.IsRepatriationTransfer, True) _
				, ExactMatch(dst.IsTHN, True) _
				, ExactMatch(dst.IsTransfer, True) _
				, ExactMatch(dst.IsTransfer, True) AndAlso ExactMatch(dst.HasSalesOrderTransferLine, False) _
				, ExactMatch(dst.SalesOrderStatusID, 7) _
				, ExactMatch(dst.SalesOrderStatusID, 4) OrElse ExactMatch(dst.SalesOrderStatusID, 10) _
				, ExactMatch(dst.SalesOrderStatusID, 8) _
				, ExactMatch(dst.SalesOrderStatusID, 5) _
				, ExactMatch(dst.SalesOrderStatusID, 2) _
				, ExactMatch(dst.SalesOrderStatusID, 3) _
				, ExactMatch(dst.SalesOrderStatusID, 3) AndAlso ExactMatch(dst.IsTHN, True) _
				, ExactMatch(dst.SalesOrderStatusID, 12) _
				, ExactMatch(dst.SalesOrderStatusID, 1) _
				, ExactMatch(dst.SalesOrderStatusID, 9) _
				, ExactMatch(dst.SalesOrderStatusID, 6) _
				, ExactMatch(dst.SalesOrderStatusID, 11)
			)
	End Function

#End Region

End Class
End Namespace
