' Loads and saves the fields of the sales-order-line check-in photo editor. RefreshControls clears
' every field on the first refresh, then fills each one either from the cached sales order line,
' when a line ID is known, or from the asset and its asset-status records, when only an asset is
' known. Main_PreSave checks the layer count before Main_Save sends the file reference, the line
' ID and the two location names to the check-in data-layer call. All three methods read and write
' the shared configuration's Fields object, and IsDirty is cleared after a refresh and after a
' successful save.
Imports GALROREN.Main.Screens.SalesOrderLine_CheckInPhoto.Editor.ControlExtensions
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Enums
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers
Imports GALROREN.Common.Framework.Editor
Imports GALROREN.Common.Helpers.ReportHelper
Imports RalnoRo.Reporting.Reporting

Namespace SalesOrderLine_CheckInPhoto.Editor
Public Class DataBinder
 
	Inherits ViewBinder
	
	''' <summary>
	''' Shared configuration; its Fields, CustomMethods and flags are read and written by every
	''' method here.
	''' </summary>
	Private ReadOnly _cfg As Configuration
	''' <summary>
	''' Only ever set to False in this class: by the constructor, at the end of RefreshControls and
	''' after a successful save.
	''' </summary>
	Public Property IsDirty As Boolean

	''' <summary>
	''' Only stores the configuration; no data is read until RefreshControls runs.
	''' </summary>
	Public Sub New(configuration As Configuration)
		IsDirty = False
		_cfg = configuration
		IsDirty = False
	End Sub


	Private Sub LoadScreenData()
	End Sub

	''' <summary>
	''' Fills the editor's fields in a fixed order, because later lines test values
	''' (SalesOrderLineID, AssetID, the status IDs) that earlier lines set.
	''' </summary>
	Public Overrides Sub RefreshControls()
		With _cfg.Fields
			' Events are suppressed so that the assignments below do not fire control handlers;
			' both exit paths (the abort return and the end of the method) turn suppression back
			' off.
			WFSV.IsSuppressEvents = True

			' On the first refresh every field and control is reset, so the conditional loads
			' below start from empty values.
			If Not _cfg.IsInitialised Then
				.AssetID = Nothing
				.FileRefID = Nothing
				.StockCageStockLocationName_IsInternal = False
				.SuggestedStockCageStockLocationID = Nothing

				.AssetSerialNoTextBox.Value = Nothing
				.ReturnReasonNameTextBox.Value = Nothing
				.StockCageStockLocationNameTextBox.Value = Nothing
				.StockLayerStockLocationNameTextBox.Value = Nothing
				.HasCheckInPhotoCheckBox.IsChecked = False
				.LayerCountTextBox.Value = Nothing
				.SuggestedParentStockLocationFullNameTextBox.Value = Nothing
				.SuggestedStockCageStockLocationNameTextBox.Value = Nothing
				.ConsignmentClientID = Nothing
				.IsGasRegulator = False
				.LocationID = Nothing
				.SalesOrderID = Nothing
				.SalesOrderLineID = Nothing
				.AssetNonPhotoStatusID = Nothing
				.AssetStatusID = Nothing
				.WorkflowTypeTrafficLightID = Nothing
				.CriticalFailureCategoryNameTextBox.Value = Nothing
				.AssetModelNameTextBox.Value = Nothing
				.AssetTypeNameTextBox.Value = Nothing
				.ConsignmentClientNameTextBox.Value = Nothing
				.ModelGroupNameTextBox.Value = Nothing
				.OwnerClientNameTextBox.Value = Nothing
				.ServiceContractFullRefTextBox.Value = Nothing
				.WorkflowTypeNameTextBox.Value = Nothing
				.AssetNonPhotoStatusName = Nothing
				.AssetNonPhotoStatusTrafficLightID = Nothing
				.AssetStatusTrafficLightID = Nothing
				.PrevAssetStatusName = Nothing
				.AssetStatusNameTextBox.Value = Nothing
			End If

			Call LoadScreenData()
			' The abort flag is checked only after LoadScreenData; suppression is lifted before
			' leaving so the form stays responsive.
			If _cfg.IsAbortAndClose Then
				WFSV.IsSuppressEvents = False
				Exit Sub
			End If


			' With a line ID, each value comes from SCREENDATA.CacheItem rather than from a fresh
			' data-layer query.
			If .SalesOrderLineID IsNot Nothing Then .AssetID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.SalesOrderLine.Fields.ASSETID, True)
			If .SalesOrderLineID IsNot Nothing Then .AssetSerialNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.SalesOrderLine.Fields.ASSETSERIALNO, True)
			' With no line ID but a typed serial number, the serial's Validated custom method is
			' called directly (with Nothing as event args), and any message it returns is shown.
			If .SalesOrderLineID Is Nothing AndAlso .AssetSerialNoTextBox.Value IsNot Nothing Then
				_cfg.CustomMethodResult = _cfg.CustomMethods.AssetSerialNoTextBox_Validated(.AssetSerialNoTextBox, Nothing)
				If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
			End If

			If .SalesOrderLineID IsNot Nothing Then .ReturnReasonNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.SalesOrderLine.Fields.RETURNREASONNAME, True)
			If .SalesOrderLineID IsNot Nothing Then .StockCageStockLocationNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.SalesOrderLine.Fields.STOCKCAGESTOCKLOCATIONNAME, True)
			' Same pattern for the stock cage name: without a line ID, the typed value is run
			' through its Validated custom method.
			If .SalesOrderLineID Is Nothing AndAlso .StockCageStockLocationNameTextBox.Value IsNot Nothing Then
				_cfg.CustomMethodResult = _cfg.CustomMethods.StockCageStockLocationNameTextBox_Validated(.StockCageStockLocationNameTextBox, Nothing)
				If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
			End If

			If .SalesOrderLineID IsNot Nothing Then .StockLayerStockLocationNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.SalesOrderLine.Fields.STOCKLAYERSTOCKLOCATIONNAME, True)
			' Together with the next line, this clears the checkbox on the first refresh whether
			' or not a line ID exists; later refreshes leave it as the user set it.
			If .SalesOrderLineID IsNot Nothing AndAlso Not _cfg.IsInitialised Then .HasCheckInPhotoCheckBox.IsChecked = False
			If .SalesOrderLineID Is Nothing AndAlso Not _cfg.IsInitialised Then .HasCheckInPhotoCheckBox.IsChecked = False
			If .SalesOrderLineID IsNot Nothing Then .ConsignmentClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.SalesOrderLine.Fields.CONSIGNMENTCLIENTID, True)
			' Without a line ID, each asset-derived value is fetched by its own Asset.Get(AssetID)
			' call; nothing is loaded when AssetID is Nothing.
			If .SalesOrderLineID Is Nothing AndAlso .AssetID IsNot Nothing Then .ConsignmentClientID = APSV.DataLayer.Asset.Get(.AssetID).GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.Asset.Fields.CONSIGNMENTCLIENTID, True)
			If .SalesOrderLineID IsNot Nothing Then .IsGasRegulator = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.SalesOrderLine.Fields.ISGASREGULATOR, True)
			If .SalesOrderLineID Is Nothing AndAlso .AssetID IsNot Nothing Then .IsGasRegulator = APSV.DataLayer.Asset.Get(.AssetID).GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.Asset.Fields.ISGASREGULATOR, True)
			If .SalesOrderLineID IsNot Nothing Then .LocationID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.SalesOrderLine.Fields.LOCATIONID, True)
			If .SalesOrderLineID Is Nothing AndAlso .AssetID IsNot Nothing Then .LocationID = APSV.DataLayer.Asset.Get(.AssetID).GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.Asset.Fields.LOCATIONID, True)
			' SalesOrderID is read here, before the next lines can assign SalesOrderLineID.
			If .SalesOrderLineID IsNot Nothing Then .SalesOrderID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.SalesOrderLine.Fields.SALESORDERID, True)
			If .SalesOrderLineID Is Nothing AndAlso .AssetID IsNot Nothing Then .SalesOrderID = APSV.DataLayer.Asset.Get(.AssetID).GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.Asset.Fields.SALESORDERID, True)
			If .SalesOrderLineID Is Nothing AndAlso .AssetID IsNot Nothing Then .SalesOrderLineID = APSV.DataLayer.Asset.Get(.AssetID).GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.Asset.Fields.SALESORDERLINEID, True)
			If .SalesOrderLineID Is Nothing AndAlso .AssetID IsNot Nothing Then .AssetNonPhotoStatusID = APSV.DataLayer.Asset.Get(.AssetID).GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.Asset.Fields.PROVISIONALSTATUSID, True)
			If .SalesOrderLineID Is Nothing AndAlso .AssetID IsNot Nothing Then .AssetStatusID = APSV.DataLayer.Asset.Get(.AssetID).GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.Asset.Fields.ASSETSTATUSID, True)
			If .SalesOrderLineID Is Nothing AndAlso .AssetID IsNot Nothing Then .WorkflowTypeTrafficLightID = APSV.DataLayer.Asset.Get(.AssetID).GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.Asset.Fields.WORKFLOWTYPETRAFFICLIGHTID, True)

			' Critical failure category comes from the cached line when a line ID is known,
			' otherwise from the asset.
			If .SalesOrderLineID IsNot Nothing Then .CriticalFailureCategoryNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.SalesOrderLine.Fields.CRITICALFAILURECATEGORYNAME, True)
			If .SalesOrderLineID Is Nothing AndAlso .AssetID IsNot Nothing Then .CriticalFailureCategoryNameTextBox.Value = APSV.DataLayer.Asset.Get(.AssetID).GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.Asset.Fields.CRITICALFAILURECATEGORYNAME, True)
			If .SalesOrderLineID Is Nothing AndAlso .AssetID IsNot Nothing Then .AssetModelNameTextBox.Value = APSV.DataLayer.Asset.Get(.AssetID).GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.Asset.Fields.ASSETMODELNAME, True)
			If .SalesOrderLineID Is Nothing AndAlso .AssetID IsNot Nothing Then .AssetTypeNameTextBox.Value = APSV.DataLayer.Asset.Get(.AssetID).GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.Asset.Fields.ASSETTYPENAME, True)
			If .SalesOrderLineID Is Nothing AndAlso .AssetID IsNot Nothing Then .ConsignmentClientNameTextBox.Value = APSV.DataLayer.Asset.Get(.AssetID).GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.Asset.Fields.CONSIGNMENTCLIENTNAME, True)
			If .SalesOrderLineID Is Nothing AndAlso .AssetID IsNot Nothing Then .ModelGroupNameTextBox.Value = APSV.DataLayer.Asset.Get(.AssetID).GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.Asset.Fields.MODELGROUPNAME, True)
			If .SalesOrderLineID Is Nothing AndAlso .AssetID IsNot Nothing Then .OwnerClientNameTextBox.Value = APSV.DataLayer.Asset.Get(.AssetID).GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.Asset.Fields.OWNERCLIENTNAME, True)
			If .SalesOrderLineID Is Nothing AndAlso .AssetID IsNot Nothing Then .ServiceContractFullRefTextBox.Value = APSV.DataLayer.Asset.Get(.AssetID).GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.Asset.Fields.SERVICECONTRACTFULLNAME, True)
			If .SalesOrderLineID Is Nothing AndAlso .AssetID IsNot Nothing Then .WorkflowTypeNameTextBox.Value = APSV.DataLayer.Asset.Get(.AssetID).GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.Asset.Fields.WORKFLOWTYPENAME, True)

			' AssetStatus.Get is called with the status ID and seven False arguments; one call
			' reads the name and another the traffic light of the non-photo status.
			If .SalesOrderLineID Is Nothing AndAlso .AssetNonPhotoStatusID IsNot Nothing Then .AssetNonPhotoStatusName = APSV.DataLayer.AssetStatus.Get(.AssetNonPhotoStatusID, False, False, False, False, False, False, False).GetSingleValue(Of String)(AssetStatus.Fields.ASSETSTATUSNAME, True)
			If .SalesOrderLineID Is Nothing AndAlso .AssetNonPhotoStatusID IsNot Nothing Then .AssetNonPhotoStatusTrafficLightID = APSV.DataLayer.AssetStatus.Get(.AssetNonPhotoStatusID, False, False, False, False, False, False, False).GetSingleValue(Of Integer?)(AssetStatus.Fields.TRAFFICLIGHTID, True)
			' The asset's current status supplies its traffic light and is also kept as
			' PrevAssetStatusName.
			If .SalesOrderLineID Is Nothing AndAlso .AssetStatusID IsNot Nothing Then .AssetStatusTrafficLightID = APSV.DataLayer.AssetStatus.Get(.AssetStatusID, False, False, False, False, False, False, False).GetSingleValue(Of Integer?)(AssetStatus.Fields.TRAFFICLIGHTID, True)
			If .SalesOrderLineID Is Nothing AndAlso .AssetStatusID IsNot Nothing Then .PrevAssetStatusName = APSV.DataLayer.AssetStatus.Get(.AssetStatusID, False, False, False, False, False, False, False).GetSingleValue(Of String)(AssetStatus.Fields.ASSETSTATUSNAME, True)

			' The displayed status name follows the same rule as the other fields: cached line
			' value when a line ID exists, else the name looked up from AssetStatusID.
			If .SalesOrderLineID IsNot Nothing Then .AssetStatusNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.SalesOrderLine.Fields.ASSETSTATUSNAME, True)
			If .SalesOrderLineID Is Nothing AndAlso .AssetStatusID IsNot Nothing Then .AssetStatusNameTextBox.Value = APSV.DataLayer.AssetStatus.Get(.AssetStatusID, False, False, False, False, False, False, False).GetSingleValue(Of String)(AssetStatus.Fields.ASSETSTATUSNAME, True)


			WFSV.IsSuppressEvents = False
			' Values loaded by code do not count as user edits, so the dirty flag is cleared.
			IsDirty = False
		End With
	End Sub

	Public Overrides Sub SetControlInitialValues()
	End Sub

	''' <summary>
	''' Gathers one message per failed rule, shows them together and returns True only when none
	''' failed. An empty layer count passes; with MinValue 1 and a value of 0, the user sees "* No
	''' of Layers is less than the minimum value (1)" and False is returned.
	''' </summary>
	Public Overrides Function Main_PreSave() As Boolean
		With _cfg.Fields
			Dim m As New List(Of String)
			If .LayerCountTextBox.Value IsNot Nothing AndAlso (.LayerCountTextBox.Value < .LayerCountTextBox.MinValue) Then m.Add($"* No of Layers is less than the minimum value ({.LayerCountTextBox.MinValue})")
			If m.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbNewLine, m), False)
			Return m.Count = 0
		End With
	End Function

	''' <summary>
	''' Sends FileRefID, SalesOrderLineID and the cage and layer location names in one call and
	''' returns that call's Success flag.
	''' </summary>
	Public Overrides Function Main_Save() As Boolean
		With _cfg.Fields
			Dim result = APSV.DataLayer.SalesOrderLine_CheckInPhoto.Execute(
				.FileRefID,
				.SalesOrderLineID,
				.StockCageStockLocationNameTextBox.Value,
				.StockLayerStockLocationNameTextBox.Value
			)
			If result.Success
				' On success the line ID is replaced by the call's ReturnValue, so later refreshes
				' read the saved line.
				.SalesOrderLineID = result.ReturnValue
				IsDirty = False
			Else
				' Only non-validation failures are logged; the user error message is shown for
				' every failure.
				If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
				MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
			End If
			' Copied after both success and failure, so the configuration always reflects the last
			' save's row-version outcome.
			_cfg.HasRowVersionValidation = result.HasRowVersionValidation
			Return result.Success
		End With
	End Function
	
End Class
End Namespace
