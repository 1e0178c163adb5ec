' Event and save handlers for a details screen that applies one foreign asset decision to a set of
' grid rows. Main_PreSave checks the selection and asks for confirmation in a prompt that flags
' mixed asset types, mixed action texts or missing service contracts. It then calls the data
' layer's clear procedure and stores the chosen decision. Grid_GridSave writes the decision for
' one row. Main_PostSave clears the decision combo box and opens a review list screen using the
' stored decision. The filter handlers copy changed selections into the shared Fields object and
' pass them to BusinessLogic.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Helpers
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework
Imports RalnoRo
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.Enums
Imports GALROREN.Common.Interfaces
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Controls.Grids
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_ForeignAssetOriginatorDetail
Imports GALROREN.Common.Helpers.FileHelpers
Imports GALROREN.Common.Helpers.GeneralHelpers
Imports GALROREN.Common.Extensions
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_ForeignAssetDecisionInProgressList
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_ForeignAssetRecoveryDetail
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_ForeignAssetDecision
Namespace SalesOrderLine_ForeignAssetDecisionInProgress.Details

	Public Class CustomMethods
		Inherits RalnoRo.WinForms.Base.CustomMethods

		Private ReadOnly _cfg As Configuration

		Friend Sub New(config As Configuration)
			_cfg = config
		End Sub

		''' <summary>
		''' When the grid is dirty, only rows whose ISSELECTED is True count. Otherwise every row of
		''' Grid.Data counts. With no rows, the save stops with a validation message before any
		''' prompt or data call.
		''' </summary>
		Friend Function Main_PreSave(sender As Object, e As EventArgs) As ICustomMethodResult

			Dim flds = _cfg.Fields
			Dim selectedAssets = flds.Grid.Data

			If flds.Grid.IsDirty Then
				selectedAssets = Helpers.GeneralHelpers.Filter(selectedAssets, SalesOrderLine_ForeignAssetDecisionInProgressList.Fields.ISSELECTED, True)
			End If

			If selectedAssets.Rows.Count = 0 Then Return New CustomMethodValidation("* No Asset(s) have been selected")

			Dim msg As String = String.Format("Are you sure you want to apply Foreign Asset Decision '{0}'",
														flds.ForeignAssetDecisionIDComboBox.SelectedText)

			If flds.SuggestedOwnerClientIDComboBox.SelectedValue IsNot Nothing Then
				msg += String.Format(", Suggested Owner '{0}',", flds.SuggestedOwnerClientIDComboBox.SelectedText)
			End If

			' Example: decision 'A', suggested owner 'B' and three rows give "Are you sure you
			' want to apply Foreign Asset Decision 'A', Suggested Owner 'B', to 3 Asset(s)?". Any
			' warnings below are appended on new lines.
			msg += String.Format(" to {0} Asset(s)?", selectedAssets.Rows.Count)

			Dim isReturnedToOurBranch = If(flds.ForeignAssetDecisionIDComboBox.SelectedValue Is Nothing, Nothing, flds.ForeignAssetDecisionIDComboBox.SelectedValue = 1)
			Dim isRecoveredByServiceContract = isReturnedToOurBranch AndAlso flds.ServiceContractIDComboBox.SelectedValue Is Nothing

			If isRecoveredByServiceContract Is Nothing OrElse isRecoveredByServiceContract Then
				' Together with the outer test, this warning needs the derived flag to be true and
				' at least one selected row without a SERVICECONTRACTID.
				If selectedAssets.HasNullValue(Of Integer?)(SalesOrderLine_ForeignAssetDecisionInProgressList.Fields.SERVICECONTRACTID) AndAlso Not isRecoveredByServiceContract Is Nothing Then
					msg += String.Format("{0} * Some Asset(s) do not have a Service Contract", vbNewLine)
				End If
			End If

			' Mixed asset types or action texts only add warnings to the prompt. They never block
			' the save.
			If selectedAssets.DistinctValues(Of Integer)(SalesOrderLine_ForeignAssetDecisionInProgressList.Fields.ASSETTYPEID).Count > 1 Then
				msg += String.Format("{0} * More than one Asset Type has been selected", vbNewLine)
			End If

			If selectedAssets.DistinctValues(Of Integer)(SalesOrderLine_ForeignAssetDecisionInProgressList.Fields.FOREIGNASSETACTIONTEXTID).Count > 1 Then
				msg += String.Format("{0} * More than one Action Text has been selected", vbNewLine)
			End If

			' Any answer other than Yes cancels before any data-layer call is made.
			If MessageBoxHelper.ShowYesNo(msg, False) <> Windows.Forms.DialogResult.Yes Then Return New CustomMethodCancel

			Dim result As ProcResult = APSV.DataLayer.SalesOrderLine_ClearLastForeignAssetDecisionByUID.Execute

			If result.Success = False Then
				Return New CustomMethodError(result, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Custom\SalesOrderLine_ForeignAssetDecisionInProgress.Details\CustomMethods.vb", "Main_PreSave")
			End If

			' Main_PostSave clears the decision combo box before it opens the review screen.
			' ViewSalesOrderLine_ForeignAssetDecision therefore reads the decision from this
			' field.
			flds.PrevForeignAssetDecisionID = flds.ForeignAssetDecisionIDComboBox.SelectedValue

			Return New CustomMethodSuccess

		End Function

		''' <summary>
		''' The service contract comes from the combo box when one is chosen. Otherwise, if the
		''' decision value is 1, the row's own SERVICECONTRACTID is used. Any other case passes
		''' Nothing. Example: no contract chosen, decision 1 and a row contract of 42 saves 42.
		''' </summary>
		Friend Function Grid_GridSave(row As DataRow) As ProcResult

			Dim flds = _cfg.Fields

			Dim salesOrderLineID = row.Field(Of Integer?)(SalesOrderLine_ForeignAssetDecisionInProgressList.Fields.SALESORDERLINEID)
			Dim serviceContractID As Integer? = Nothing

			If flds.ServiceContractIDComboBox.SelectedValue IsNot Nothing Then
				serviceContractID = flds.ServiceContractIDComboBox.SelectedValue
			Else

				Dim fldServiceContractIDComboBox = flds.ForeignAssetDecisionIDComboBox.SelectedValue
				Dim isReturnedToOurBranch = If(fldServiceContractIDComboBox Is Nothing, Nothing, fldServiceContractIDComboBox = 1)
				If isReturnedToOurBranch Then
					serviceContractID = row.Field(Of Integer?)(SalesOrderLine_ForeignAssetDecisionInProgressList.Fields.SERVICECONTRACTID)
				End If

			End If

			Return APSV.DataLayer.SalesOrderLine_ForeignAssetDecision.Execute(Nothing, Nothing, Nothing, Nothing,
																	flds.ForeignAssetDecisionIDComboBox.SelectedValue,
																	salesOrderLineID,
																	serviceContractID,
																	flds.SuggestedOwnerClientIDComboBox.SelectedValue,
																	Nothing)

		End Function

		Friend Function Main_PostSave(sender As Object, e As EventArgs, isTabSuccess As Boolean) As ICustomMethodResult

			Dim flds = _cfg.Fields

			' A grid error cancels here and leaves the decision selection in place. Without an
			' error, the selection is cleared and the review screen opens, and a failed result
			' from that is returned unchanged.
			If flds.Grid.HasError() Then Return New CustomMethodCancel

			flds.ForeignAssetDecisionIDComboBox.SelectedValue = Nothing

			Dim result = _cfg.CustomMethods.ViewSalesOrderLine_ForeignAssetDecision(Nothing, Nothing)

			If Not result.Success Then Return result

			Return New CustomMethodSuccess

		End Function

		''' <summary>
		''' ExactMatch against the stored Fields value skips the BusinessLogic handler when the
		''' selection did not really change. The three filter handlers below follow the same
		''' pattern.
		''' </summary>
		Friend Function AssetTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs) As ICustomMethodResult

			Dim flds = _cfg.Fields

			If ExactMatch(flds.AssetTypeIDFilterComboBox.SelectedValue, flds.AssetTypeID) Then Return New CustomMethodSuccess

			flds.AssetTypeID = flds.AssetTypeIDFilterComboBox.SelectedValue
			_cfg.BusinessLogic.AssetTypeID_TextChanged(Nothing, Nothing)
			Return New CustomMethodSuccess

		End Function

		Friend Function AssetModelIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs) As ICustomMethodResult

			Dim flds = _cfg.Fields

			If ExactMatch(flds.AssetModelIDFilterComboBox.SelectedValue, flds.AssetModelID) Then Return New CustomMethodSuccess

			flds.AssetModelID = flds.AssetModelIDFilterComboBox.SelectedValue
			_cfg.BusinessLogic.AssetModelID_TextChanged(Nothing, Nothing)
			Return New CustomMethodSuccess

		End Function

		Friend Function ForeignAssetActionTextIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs) As ICustomMethodResult

			Dim flds = _cfg.Fields

			If ExactMatch(flds.ForeignAssetActionTextIDFilterComboBox.SelectedValue, flds.ForeignAssetActionTextID) Then Return New CustomMethodSuccess

			flds.ForeignAssetActionTextID = flds.ForeignAssetActionTextIDFilterComboBox.SelectedValue
			_cfg.BusinessLogic.ForeignAssetActionTextID_TextChanged(Nothing, Nothing)
			Return New CustomMethodSuccess

		End Function

		Friend Function CompositeBadgeLabelClientIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs) As ICustomMethodResult

			Dim flds = _cfg.Fields

			If ExactMatch(flds.CompositeBadgeLabelClientIDFilterComboBox.SelectedValue, flds.CompositeBadgeLabelClientID) Then Return New CustomMethodSuccess

			flds.CompositeBadgeLabelClientID = flds.CompositeBadgeLabelClientIDFilterComboBox.SelectedValue
			_cfg.BusinessLogic.CompositeBadgeLabelClientID_TextChanged(Nothing, Nothing)
			Return New CustomMethodSuccess

		End Function

  ''' <summary>
  ''' Unlike a service contract change, a decision change also rebinds the grid after refreshing its
  ''' state.
  ''' </summary>
  Friend Function ForeignAssetDecisionIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs) As ICustomMethodResult

    Dim flds = _cfg.Fields

    _cfg.BusinessLogic.RefreshState_Grid()
    _cfg.DataBinder.Refresh_Grid()

    Return New CustomMethodSuccess

  End Function

		Friend Function ServiceContractIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs) As ICustomMethodResult

			Dim flds = _cfg.Fields

			_cfg.BusinessLogic.RefreshState_Grid()

			Return New CustomMethodSuccess

		End Function

		Friend Function Grid_CellValueChanged(sender As Object, column As GridColumn, row As GridRow) As ICustomMethodResult

			' The full state refresh runs only while the decision combo box uses state-based
			' permissions.
			If _cfg.Fields.ForeignAssetDecisionIDComboBox.ControlPermissions.StatePermissionType = PermissionType.State Then _cfg.BusinessLogic.RefreshState()

			Return New CustomMethodSuccess

		End Function

		Friend Function Grid_ViewActionTextButton_Click(sender As Object, row As GridRow) As ICustomMethodResult

			Dim flds = _cfg.Fields

			MessageBoxHelper.ShowOK(CStr(row.Value(Fields.Grid_Columns.ForeignAssetActionText)), False)

			Return New CustomMethodSuccess

		End Function

		Friend Function HideScreenWindow(sender As Object, e As EventArgs) As ICustomMethodResult

			Dim flds = _cfg.Fields

			_cfg.IsFilterButtonClicked = False

			Return New CustomMethodSuccess

		End Function

  Friend Function ViewSalesOrderLine_ForeignAssetDecision(sender As Object, e As EventArgs) As ICustomMethodResult

    Dim flds = _cfg.Fields

    ' The review list is opened prefiltered by the current type and model filters, the consignment
    ' client, the system date, the current user and the stored decision, limited to last
    ' decisions.
    RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(Screens.SalesOrderLine_ForeignAssetDecisionReview.List.Configuration),
                                                      New Screens.SalesOrderLine_ForeignAssetDecisionReview.List.SpawnParameters With {.AssetModelID = _cfg.Fields.AssetModelIDFilterComboBox.SelectedValue, .AssetTypeID = _cfg.Fields.AssetTypeIDFilterComboBox.SelectedValue, .ConsignmentClientID = _cfg.Fields.ConsignmentClientID, .ForeignAssetDecisionDate = APSV.SysDate, .ForeignAssetDecisionByUID = RalnoRo.WinForms.Settings.WFSV.CurrentUser.UserID, .ForeignAssetDecisionID = _cfg.Fields.PrevForeignAssetDecisionID, .IsLastForeignAssetDecision = True},
                                                      False)

    Return New CustomMethodSuccess

  End Function

End Class

End Namespace
