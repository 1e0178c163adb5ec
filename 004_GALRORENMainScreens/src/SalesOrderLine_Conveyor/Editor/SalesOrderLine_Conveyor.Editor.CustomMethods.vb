' Drives the conveyor check-in editor screen: PostInitialise wires Enter keys to move focus or
' save, and for an existing asset re-runs validation and the stock cage suggestion. Validating a
' serial number looks the asset up and lets the user choose when there are several matches. It
' then fills the sales order line and the work answers and loads the suggested stock cage, which
' the add-cage button can create and label. All methods share state through _cfg.Fields and return
' ICustomMethodResult objects, and a failed Success stops the calling chain. NextScreenNavigation
' picks the dialog opened after saving.
Imports C = RalnoRo.WinForms.Constants
Imports RalnoRo.Reporting
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Models
Imports RalnoRo.WinForms.PrintHelper
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Reports.StockLocationLabel.Custom
Imports GALROREN.Common.Structures
Imports Sil = GALROREN.Common.DAL.Silos

Namespace SalesOrderLine_Conveyor.Editor
	Public Class CustomMethods : Inherits RalnoRo.WinForms.Base.CustomMethods

		''' <summary>
		''' Screen configuration that gives access to fields, business logic, data binder and spawn
		''' parameters; it is set once in the constructor.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		Friend Sub New(config As Configuration)
			_cfg = config
		End Sub

		Friend Function PostInitialise() As ICustomMethodResult

			With _cfg.Fields
				' Each handler is removed before it is added, so repeated initialisation leaves a
				' single subscription rather than firing SendTabKeyPress twice.
				RemoveHandler .AssetSerialNoTextBox.EnterKeyPressed, AddressOf MainForm.SendTabKeyPress
				AddHandler .AssetSerialNoTextBox.EnterKeyPressed, AddressOf MainForm.SendTabKeyPress

				RemoveHandler .NoOfCapsTextBox.EnterKeyPressed, AddressOf MainForm.SendTabKeyPress
				AddHandler .NoOfCapsTextBox.EnterKeyPressed, AddressOf MainForm.SendTabKeyPress

				RemoveHandler .StockCageStockLocationNameTextBox.EnterKeyPressed, AddressOf MainForm.SendTabKeyPress
				AddHandler .StockCageStockLocationNameTextBox.EnterKeyPressed, AddressOf MainForm.SendTabKeyPress

				' Enter on the last field, the layer location, saves instead of tabbing.
				RemoveHandler .StockLayerStockLocationNameTextBox.EnterKeyPressed, AddressOf SaveButtonClick
				AddHandler .StockLayerStockLocationNameTextBox.EnterKeyPressed, AddressOf SaveButtonClick

				' Without an asset the suggestion boxes are blanked. Otherwise validation and then
				' suggestion run in order, and the first failing result is returned unchanged.
				If .AssetID Is Nothing Then
					.SuggestedStockCageStockLocationNameTextBox.Value = Nothing
					.SuggestedParentStockLocationFullNameTextBox.Value = Nothing
				Else
					Dim result As ICustomMethodResult = AssetSerialNoTextBox_Validated(Nothing, Nothing)
					If Not result.Success Then Return result
					result = SetSuggestedStockLocationName(Nothing, Nothing)
					If Not result.Success Then Return result
				End If

			End With

			Return New CustomMethodSuccess

		End Function

		Friend Function AssetSerialNoTextBox_Validated(sender As Object, e As EventArgs) As ICustomMethodResult

			Dim isAssetValid As Boolean

			With _cfg.Fields
				If .SalesOrderLineID Is Nothing AndAlso Not .AssetSerialNoTextBox.Value Is Nothing Then ' Only required for new Records

					Dim searchResult As CacheItem = APSV.DataLayer.Asset_SimpleSearch.Get(.AssetSerialNoTextBox.Value)
					If Not searchResult.Success Then Return New CustomMethodError(searchResult)
					' An empty search result means the serial is unknown, and it is returned as a
					' validation message rather than an error.
					If searchResult.IsEmpty Then Return New CustomMethodValidation(String.Format("'{0}' has not been checked in", .AssetSerialNoTextBox.Value))
					Dim rowsDT As DataTable
					' With several matches, the selector dialog picks one AssetID and the search
					' rows are filtered to that ID. Exactly one row must remain, or a single-row
					' error is returned. Cancelling the dialog cancels validation.
					If Not searchResult.IsSingleRow Then
						Dim screenResult As ScreenResult = App.MainForm.OpenDialog(GetType(Asset.Selector.Configuration), New Asset.Selector.SpawnParameters With
						{.Search = _cfg.Fields.AssetSerialNoTextBox.Value})
						Dim selectorFields As Asset.Selector.Fields = CType(screenResult.Fields, Asset.Selector.Fields)
						If Not screenResult.Result = DialogResult.Cancel Then
							_cfg.Fields.AssetID = selectorFields.AssetID
						Else
							Return New CustomMethodCancel
						End If

						rowsDT = GeneralHelpers.Filter(searchResult.Data, Sil.Asset_SimpleSearch.Fields.ASSETID, _cfg.Fields.AssetID)
						' GoTo skips the assignment below, so rowsDT keeps the filtered single
						' row.
						If GeneralHelpers.IsSingleRow(rowsDT) Then GoTo ContinueHere
						Return New CustomMethodSingleRowDataError(searchResult)
					End If

					rowsDT = searchResult.Data

ContinueHere:

					' The checks run in order, and destroyed wins over in-stock. An asset that is
					' neither is reported as not checked in, and only the in-stock branch can make
					' the asset valid.
					If rowsDT.Rows(0).Field(Of Boolean)(Sil.Asset_SimpleSearch.Fields.ISDESTROYED) Then
						MessageBoxHelper.ShowOK(String.Format("'{0}' has been destroyed", .AssetSerialNoTextBox.Value), False)

					ElseIf rowsDT.Rows(0).Field(Of Boolean)(Sil.Asset_SimpleSearch.Fields.ISINSTOCK) Then
						isAssetValid = True
						' The sales order line comes from the search row, and the business logic
						' is notified of it before the IsConveyor and check-in flags below are
						' read.
						.SalesOrderLineID = rowsDT.Rows(0).Field(Of Integer?)(Sil.Asset_SimpleSearch.Fields.SALESORDERLINEID)

						_cfg.BusinessLogic.SalesOrderLineID_TextChanged(sender, e)

						' Only an explicit False rejects the asset; a Nothing IsConveyor passes.
						If Not .IsConveyor Is Nothing AndAlso Not .IsConveyor Then
							MessageBoxHelper.ShowOK(String.Format("'{0}' is not on the conveyor", .AssetSerialNoTextBox.Value), False)
							isAssetValid = False
						End If

						' Because the last clause excludes Nothing, each of these three tests
						' reduces to: the flag is True and the work-required answer is not Yes.
						' For example, IsCleanAtCheckInReq = True with that answer not Yes selects
						' ID 5, while False or Nothing leaves the combo alone.
						If (.IsCleanAtCheckInReq Is Nothing OrElse .IsCleanAtCheckInReq) AndAlso Not .WorkReqAtCheckInYNAnswerID_IsYes AndAlso Not .IsCleanAtCheckInReq Is Nothing Then
							.CleanAtCheckInYNAnswerIDComboBox.SelectedValue = 5
						End If

						If (.IsRepairAtCheckInReq Is Nothing OrElse .IsRepairAtCheckInReq) AndAlso Not .WorkReqAtCheckInYNAnswerID_IsYes AndAlso Not .IsRepairAtCheckInReq Is Nothing Then
							.RepairAtCheckInYNAnswerIDComboBox.SelectedValue = 5
						End If

						If (.IsReverseRepairReq Is Nothing OrElse .IsReverseRepairReq) AndAlso Not .WorkReqAtCheckInYNAnswerID_IsYes AndAlso Not .IsReverseRepairReq Is Nothing Then
							.ReverseRepairYNAnswerIDComboBox.SelectedValue = 5
						End If

						Dim suggestResult As ICustomMethodResult = SetSuggestedStockLocationName(Nothing, Nothing)
						If Not suggestResult.Success Then Return suggestResult

						' Each status box is coloured from its traffic light ID, and permissions
						' are reapplied after the colours change.
						If Not .TrafficLightID Is Nothing Then
							.AssetStatusNameTextBox.ForeColor = TrafficLightHelper.TrafficLightFGColour(.TrafficLightID)
							.AssetStatusNameTextBox.ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(.TrafficLightID)
							.AssetStatusNameTextBox.ControlPermissions.ApplyPermissionType()
						End If

						If Not .WorkflowTypeTrafficLightID Is Nothing Then
							.WorkFlowTypeNameTextBox.ForeColor = TrafficLightHelper.TrafficLightFGColour(.WorkflowTypeTrafficLightID)
							.WorkFlowTypeNameTextBox.ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(.WorkflowTypeTrafficLightID)
							.WorkFlowTypeNameTextBox.ControlPermissions.ApplyPermissionType()
						End If

					Else
						MessageBoxHelper.ShowOK(String.Format("'{0}' has not been checked in", .AssetSerialNoTextBox.Value), False)
					End If

					' A rejected asset has its line, serial and suggestions cleared, and the
					' business logic is notified again of the cleared line.
					If Not isAssetValid Then
						.SalesOrderLineID = Nothing
						.AssetSerialNoTextBox.Value = Nothing
						.SuggestedStockCageStockLocationNameTextBox.Value = Nothing
						.SuggestedParentStockLocationFullNameTextBox.Value = Nothing
						_cfg.BusinessLogic.SalesOrderLineID_TextChanged(sender, e)
					End If
				End If
			End With

			' Runs on every path that reaches here, including skipped lookups and rejected assets,
			' so state reflects the final values and the lookup's field changes are not counted as
			' unsaved edits.
			_cfg.BusinessLogic.RefreshState()
			_cfg.DataBinder.IsDirty = False
			_cfg.BusinessLogic.Main_RefreshControlPermissions(C.UserInteractionType.Saved)

			Return New CustomMethodSuccess

		End Function

		Private Function SetSuggestedStockLocationName(sender As Object, e As EventArgs) As ICustomMethodResult

			With _cfg.Fields
				' HasCheckInPhoto goes through CBool, so Nothing is passed as False.
				Dim suggestionResult As CacheItem = APSV.DataLayer.StockLocation_SuggestedStockCageByAssetID.Get(.AssetID, CBool(.HasCheckInPhoto))
				If Not suggestionResult.Success Then Return New CustomMethodError(suggestionResult)
				' Zero rows clears the suggestion, more than one row is an error, and exactly one
				' row fills the cage ID, name, parent location and layer count.
				If Not suggestionResult.IsEmpty AndAlso Not suggestionResult.IsSingleRow Then Return New CustomMethodSingleRowDataError(suggestionResult)

				If Not suggestionResult.IsEmpty Then
					.SuggestedStockCageStockLocationID = suggestionResult.Data.Rows(0).Field(Of Integer?)(Sil.StockLocation_SuggestedStockCageByAssetID.Fields.STOCKCAGESTOCKLOCATIONID)
					.SuggestedStockCageStockLocationNameTextBox.Value = suggestionResult.Data.Rows(0).Field(Of String)(Sil.StockLocation_SuggestedStockCageByAssetID.Fields.STOCKCAGESTOCKLOCATIONNAME)
					.SuggestedParentStockLocationFullNameTextBox.Value = suggestionResult.Data.Rows(0).Field(Of String)(Sil.StockLocation_SuggestedStockCageByAssetID.Fields.PARENTSTOCKLOCATIONFULLNAME)
					.LayerCountTextBox.Value = suggestionResult.Data.Rows(0).Field(Of Integer?)(Sil.StockLocation_SuggestedStockCageByAssetID.Fields.LAYERCOUNT)
				Else
					.SuggestedStockCageStockLocationID = Nothing
					.SuggestedStockCageStockLocationNameTextBox.Value = Nothing
					.SuggestedParentStockLocationFullNameTextBox.Value = Nothing
					.LayerCountTextBox.Value = Nothing
				End If

				_cfg.BusinessLogic.RefreshState()

				Return New CustomMethodSuccess
			End With

		End Function

		Friend Function Main_AddStockCageButton_Click(sender As Object, e As EventArgs) As ICustomMethodResult

			With _cfg.Fields

				Dim msg As String = Nothing

				' This acts only when no cage is suggested. Parent location and layer count must
				' both be entered, and each missing one adds a line to the prompt; with both
				' missing, two bullet lines show and the click is cancelled.
				If .SuggestedStockCageStockLocationID Is Nothing Then
					If .SuggestedParentStockLocationFullNameTextBox.Value Is Nothing Then
						msg = String.Format("* 'Stock Location/Handling Unit'{0}", vbCrLf)
					End If
					If .LayerCountTextBox.Value Is Nothing Then
						msg &= "* 'No of Layers'"
					End If
					If Not msg Is Nothing Then
						msg = String.Format("Please enter the following information for the new Stock Cage:{0}", vbCrLf) & msg
						MessageBoxHelper.ShowOK(msg, False)
						Return New CustomMethodCancel
					End If

					' Generation runs first and the suggestion is then reloaded whatever the
					' outcome, so a cage that now exists, whether newly created or an existing
					' clash, appears as the suggestion.
					Dim generateResult As ProcResult = APSV.DataLayer.StockLocation_GenerateStockCage.Execute(.AssetID, , , , , CBool(.HasCheckInPhoto), .LayerCountTextBox.Value, .LocationID, .SuggestedParentStockLocationFullNameTextBox.Value)
					Dim suggestResult As ICustomMethodResult = SetSuggestedStockLocationName(sender, e)
					If Not suggestResult.Success Then Return suggestResult
					If Not generateResult.Success Then
						' A duplicate-key error on the stock location index is split by whether
						' the refreshed lookup found a cage: none gives a retry message, and one
						' points the user at that suggestion.
						If generateResult.ErrorMessage.Contains("Cannot insert duplicate key row in object 'dbo.StockLocation' with unique index 'IX_StockLocation'") Then
							If .SuggestedStockCageStockLocationID Is Nothing Then
								msg = String.Format("{0} creating a new Stock Cage. Please try again", "An error occurred while")
								Return New CustomMethodError(msg)
							Else
								msg = "An existing Stock Cage was found which matches your requirements. Please use this Suggested Stock Cage instead"
								Return New CustomMethodError(msg)
							End If
						Else
							Return New CustomMethodError(generateResult)
						End If
					End If

					' A label is printed only when generation succeeded and the refreshed lookup
					' returned a cage ID.
					If Not .SuggestedStockCageStockLocationID Is Nothing Then
						PrintReport(New GALROREN.Common.Reports.StockLocationLabel.Custom.Report(.SuggestedStockCageStockLocationID))
					End If
				End If

			End With

			Return New CustomMethodSuccess

		End Function

		Private Sub SaveButtonClick(sender As Object, e As KeyEventArgs)
			With _cfg.Fields
				' Saves only when the binder reports unsaved changes; otherwise Enter does
				' nothing.
				If _cfg.DataBinder.IsDirty Then
					.MainSaveButton.ButtonControl.PerformClick()
				End If
			End With
		End Sub

		Friend Function NextScreenNavigation(sender As Object, e As KeyEventArgs) As ICustomMethodResult

			With _cfg.Fields
				' The first case is a required reverse-repair child asset, and the second is a
				' reverse repair answer of ID 4, which also sets IsFromConveyor. Both open the
				' check-in editor with this asset instance as the parent. Otherwise, unless the
				' screen was opened to close on save, a fresh conveyor editor opens, and with
				' IsCloseOnSave set no navigation is assigned.
				If .IsReverseRepairChildAssetReq Then
					MainForm.NextScreenNavigation =
							New NavigationItem With
							{.ConfigurationType = GetType(SalesOrderLine_CheckIn.Editor.Configuration),
							 .SpawnParameters =
									 New SalesOrderLine_CheckIn.Editor.SpawnParameters With
									 {.DeliveryPalletStockLocationID = _cfg.Fields.DeliveryPalletStockLocationID,
										.ReverseRepairParentAssetInstanceID = _cfg.Fields.AssetInstanceID,
										.IsCloseOnSave = True},
									.IsDialog = True}
				ElseIf .ReverseRepairYNAnswerIDComboBox.SelectedValue = 4 Then
					MainForm.NextScreenNavigation =
							New NavigationItem With
							{.ConfigurationType = GetType(SalesOrderLine_CheckIn.Editor.Configuration),
							 .SpawnParameters =
									 New SalesOrderLine_CheckIn.Editor.SpawnParameters With
									 {.DeliveryPalletStockLocationID = _cfg.Fields.DeliveryPalletStockLocationID,
										.ReverseRepairParentAssetInstanceID = _cfg.Fields.AssetInstanceID,
										.IsCloseOnSave = True, .IsFromConveyor = True},
									.IsDialog = True}
				ElseIf Not _cfg.SpawnParameters.IsCloseOnSave Then
					MainForm.NextScreenNavigation =
							New NavigationItem With
							{.ConfigurationType = GetType(Configuration),
							 .SpawnParameters = New SpawnParameters,
								.IsDialog = True}
				End If
			End With

			Return New CustomMethodSuccess

		End Function

	End Class 'CustomMethods
End Namespace
