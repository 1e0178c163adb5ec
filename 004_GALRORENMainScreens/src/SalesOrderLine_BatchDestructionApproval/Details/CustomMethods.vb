' Backs a batch destruction-approval screen whose handlers share state through `_cfg.Fields`. When
' the screen refreshes or the consignment client changes, the client's import flags are loaded
' into those fields. Before navigating to add lines, the user must set at least one filter. On
' save, the user confirms the number of ticked rows, and then each ticked grid row is approved for
' destruction with the chosen approval date.
Namespace SalesOrderLine_BatchDestructionApproval.Details
Public Class CustomMethods
	Inherits RalnoRo.WinForms.Base.CustomMethods
	''' <summary>
	''' Holds the filter controls and the derived values `ClientID`, `HasDestructionApprovalImport`
	''' and `HasNoDestructionApprovalImport`, which the refresh and client-change handlers both
	''' write.
	''' </summary>
	Private ReadOnly _cfg As Configuration
	Friend Sub New(config As Configuration)
		_cfg = config
	End Sub

	''' <summary>
	''' Runs the same lookup as the client-change handler below, so after a refresh the client
	''' fields agree with the combo box; a change to one method must be copied to the other.
	''' </summary>
	Friend Function PostRefresh() As GALROREN.Common.Structures.ICustomMethodResult
		With _cfg.Fields
			'Get Client ID
			If .ConsignmentClientIDFilterComboBox.SelectedValue.HasValue Then
				Dim cacheItem_8 = GALROREN.Common.Helpers.APSV.DataLayer.Client_ImportCount.Get(.ConsignmentClientIDFilterComboBox.SelectedValue)
				' A failed lookup returns before any field is assigned, so the previous client's
				' ID and flags stay in place.
				If cacheItem_8.Success = False Then Return New GALROREN.Common.Structures.CustomMethodError(cacheItem_8)
				' `Rows(0)` is only read once this check has passed.
				If cacheItem_8.IsSingleRow = False Then Return New GALROREN.Common.Structures.CustomMethodSingleRowDataError(cacheItem_8)

				.ClientID = cacheItem_8.Data.Rows(0).Field(Of Integer)(GALROREN.Common.DAL.Silos.Client_ImportCount.Fields.CLIENTID)
				.HasDestructionApprovalImport = cacheItem_8.Data.Rows(0).Field(Of Boolean)(GALROREN.Common.DAL.Silos.Client_ImportCount.Fields.HASDESTRUCTIONAPPROVALIMPORT)
				.HasNoDestructionApprovalImport = cacheItem_8.Data.Rows(0).Field(Of Boolean)(GALROREN.Common.DAL.Silos.Client_ImportCount.Fields.HASNODESTRUCTIONAPPROVALIMPORT)
			Else
				' With no client selected, the ID is cleared and both flags reset to False, so no
				' value from an earlier client remains.
				.ClientID = Nothing
				.HasDestructionApprovalImport = False
				.HasNoDestructionApprovalImport = False
			End If
		End With

		Return New GALROREN.Common.Structures.CustomMethodSuccess
	End Function
	
	''' <summary>
	''' Fires when the consignment client selection changes and refreshes `ClientID` and both import
	''' flags from the lookup.
	''' </summary>
	Friend Function ConsignmentClientIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs) As GALROREN.Common.Structures.ICustomMethodResult
		With _cfg.Fields
			'Get Client ID
			If .ConsignmentClientIDFilterComboBox.SelectedValue.HasValue Then
				Dim cacheItem_8 = GALROREN.Common.Helpers.APSV.DataLayer.Client_ImportCount.Get(.ConsignmentClientIDFilterComboBox.SelectedValue)
				If cacheItem_8.Success = False Then Return New GALROREN.Common.Structures.CustomMethodError(cacheItem_8)
				If cacheItem_8.IsSingleRow = False Then Return New GALROREN.Common.Structures.CustomMethodSingleRowDataError(cacheItem_8)

				.ClientID = cacheItem_8.Data.Rows(0).Field(Of Integer)(GALROREN.Common.DAL.Silos.Client_ImportCount.Fields.CLIENTID)
				.HasDestructionApprovalImport = cacheItem_8.Data.Rows(0).Field(Of Boolean)(GALROREN.Common.DAL.Silos.Client_ImportCount.Fields.HASDESTRUCTIONAPPROVALIMPORT)
				.HasNoDestructionApprovalImport = cacheItem_8.Data.Rows(0).Field(Of Boolean)(GALROREN.Common.DAL.Silos.Client_ImportCount.Fields.HASNODESTRUCTIONAPPROVALIMPORT)
			Else
				.ClientID = Nothing
				.HasDestructionApprovalImport = False
				.HasNoDestructionApprovalImport = False
			End If
		End With

		Return New GALROREN.Common.Structures.CustomMethodSuccess
	End Function
	Friend Function MAIN_ADDSALESORDERLINE_BATCHDESTRUCTIONAPPROVALBUTTON_PreNav(sender As Object, e As EventArgs) As GALROREN.Common.Structures.ICustomMethodResult
		With _cfg.Fields
			' The nested checks reject navigation only when all six filters are empty; for
			' example, text in the stock cage box alone lets navigation succeed.
			If .AssetModelIDFilterComboBox.SelectedValue Is Nothing Then
				If .CriticalFailureCategoryIDFilterComboBox.SelectedValue Is Nothing AndAlso .HandlingUnitStockLocationNameFilterTextBox.Value Is Nothing AndAlso .StockCageStockLocationNameFilterTextBox.Value Is Nothing Then
					If .AssetStatusIDFilterComboBox.SelectedValue Is Nothing AndAlso .ServiceContractIDFilterComboBox.SelectedValue Is Nothing Then
						Return New GALROREN.Common.Structures.CustomMethodValidation("Please select at least one of Handling Unit, Stock Cage, Asset Status, Model, Service Contract or Critical Failure Category")
					End If
				End If
			End If
		End With

		Return New GALROREN.Common.Structures.CustomMethodSuccess
	End Function
	
	Friend Function Main_PreSave(ByVal sender As Object, ByVal e As System.EventArgs) As GALROREN.Common.Structures.ICustomMethodResult
		' Counts the rows whose `IsSelected` column is True; for example, three ticked rows
		' produce "approve 3 Asset(s)".
		Dim selectedCount = Common.Helpers.GeneralHelpers.Filter(_cfg.Fields.Grid.Data, Fields.Grid_Columns.IsSelected.ColumnName, True).Rows.Count

		Select Case RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowYesNo(String.Format("Are you sure you want to approve {0} Asset(s) for destruction?", selectedCount))
			' Only Yes lets the save continue; any other answer returns a cancel result.
			Case DialogResult.Yes
				Return New common.Structures.CustomMethodSuccess
			Case Else
				Return New common.Structures.CustomMethodCancel
		End Select
	End Function

	''' <summary>
	''' Called once per grid row during save and returns that row's procedure result.
	''' </summary>
	Friend Function Grid_GridSave(row As System.Data.DataRow) As GALROREN.Common.DAL.Framework.ProcResult

		With _cfg.Fields
			If row.Field(Of Boolean)(GALROREN.Common.DAL.Silos.SalesOrderLine_DestructionApprovalList.Fields.ISSELECTED) = True Then
				' The leading parameters are left empty by the blank commas; only the approval
				' date from the filter date picker and the row's sales order line ID are passed.
				Return GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_ApproveAllForDestruction.Execute(,,,,,,,,,,, .DestructionApprovedDateFilterDatePicker.Value, row.Field(Of Integer?)(GALROREN.Common.DAL.Silos.SalesOrderLine_DestructionList.Fields.SALESORDERLINEID))
			Else
				Return New GALROREN.Common.DAL.Framework.ProcResult
			End If
		End With

	End Function
End Class
End Namespace
