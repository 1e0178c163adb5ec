' Hooks into the asset service item details screen's life cycle to pick the sales order line being
' worked on and load its state into the configuration's Fields. PostInitialise wires the filter
' button and may redirect the line to the last checked-in one; PostShowScreen then opens either
' the editor or the line selector; a text change in the selector applies the filter and opens the
' editor; PostRefresh reloads the line's values and the subtitle. These steps share the Fields
' object, the BusinessLogic handlers and the spawn parameters held by the configuration.
Namespace AssetServiceItem.Details

	Public Class CustomMethods
		Inherits RalnoRo.WinForms.Base.CustomMethods

#Region "Constructors"

		Private ReadOnly _cfg As Configuration

		Friend Sub New(config As Configuration)

			_cfg = config

		End Sub

#End Region

#Region "Methods"

		Friend Function PostInitialise() As GALROREN.Common.Structures.ICustomMethodResult

			With _cfg.Fields
				' Removing before adding keeps a single subscription when PostInitialise runs more
				' than once; without it each run would add another handler and one click would
				' fire the selector several times.
				RemoveHandler .FilterPanelExpandButton.Click, AddressOf _cfg.BusinessLogic.SalesOrderLineIDFilterSelector_Button_Click
				AddHandler .FilterPanelExpandButton.Click, AddressOf _cfg.BusinessLogic.SalesOrderLineIDFilterSelector_Button_Click

				' The last-checked-in lookup runs only when the screen was spawned with a sales
				' order line; otherwise the Fields keep their current line.
				If _cfg.SpawnParameters.SalesOrderLineID IsNot Nothing Then

					Dim cacheItem As GALROREN.Common.DAL.Framework.CacheItem = GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_LastCheckedIn.Get()

					' A failed load, or a result other than exactly one row, stops initialisation
					' and returns an error result instead of success.
					If Not cacheItem.Success Then
						Return New GALROREN.Common.Structures.CustomMethodError(cacheItem, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Custom\AssetServiceItem.Details\CustomMethods.vb", NameOf(PostInitialise))
					End If
					If Not cacheItem.IsSingleRow Then
						Return New GALROREN.Common.Structures.CustomMethodSingleRowDataError(cacheItem, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Custom\AssetServiceItem.Details\CustomMethods.vb", NameOf(PostInitialise))
					End If

					' The column is read as Integer? and unwrapped with .Value, so this line
					' expects the row to carry a value.
					Dim salesOrderLine_LastCheckedInSalesOrderLineID As Integer = cacheItem.Data.Rows(0).Field(Of Integer?)(GALROREN.Common.DAL.Silos.SalesOrderLine_LastCheckedIn.Fields.SALESORDERLINEID).Value

					' True when the spawned line differs from the last checked-in line. Example:
					' spawned 500 with last checked in 480 gives True; spawned 480 gives False and
					' nothing below changes.
					Dim isLastCheckedInSalesOrderLine As Boolean? = If(_cfg.SpawnParameters.SalesOrderLineID Is Nothing,
						Nothing,
						_cfg.SpawnParameters.SalesOrderLineID <> salesOrderLine_LastCheckedInSalesOrderLineID
					)

					Dim isPreCheckInAndNotProcessedRecord As Boolean? =
						isLastCheckedInSalesOrderLine AndAlso
						cacheItem.Data.Rows(0).Field(Of Boolean)(GALROREN.Common.DAL.Silos.SalesOrderLine_LastCheckedIn.Fields.ISTRIAGECHECKINANDPROCESS)

					' The switch happens only when the lines differ, the row is flagged as triage
					' check-in and process, and it has no complete asset service item. Example:
					' spawned 500, last 480, flag True, complete False sets SalesOrderLineID to
					' 480 and logs the mismatch as a handled exception without stopping the
					' screen.
					If isPreCheckInAndNotProcessedRecord And
						Not cacheItem.Data.Rows(0).Field(Of Boolean)(GALROREN.Common.DAL.Silos.SalesOrderLine_LastCheckedIn.Fields.HASCOMPLETEASSETSERVICEITEM) Then
						.SalesOrderLineID = salesOrderLine_LastCheckedInSalesOrderLineID
						My.Forms.MainForm.LogHandledWindowsException(
							"AssetServiceItem.Details - PostInitialise",
							$"SalesOrderLineID Spawn Parameter {_cfg.SpawnParameters.SalesOrderLineID} did not match Last Checked In SalesOrderLineID {salesOrderLine_LastCheckedInSalesOrderLineID}",
							Nothing,
							Nothing
						)
					End If

				End If

			End With

			Return New GALROREN.Common.Structures.CustomMethodSuccess

		End Function

		''' <summary>
		''' Returns Cancel without filtering when no line is selected; otherwise applies the filter
		''' through BusinessLogic and then clicks the edit button, so the editor opens for the
		''' chosen line.
		''' </summary>
		Friend Function SalesOrderLineIDFilterSelector_TextChanged(sender As Object, e As EventArgs) As GALROREN.Common.Structures.ICustomMethodResult

			With _cfg.Fields

				If .SalesOrderLineID Is Nothing Then
					Return New GALROREN.Common.Structures.CustomMethodCancel
				End If

				_cfg.BusinessLogic.FilterButton_Click(sender, e)

				.EditAssetServiceItemButton.ButtonControl.PerformClick()

			End With

			Return New GALROREN.Common.Structures.CustomMethodSuccess

		End Function

		Friend Function PostRefresh() As GALROREN.Common.Structures.ICustomMethodResult

			With _cfg.Fields

				' The lookup uses the current SalesOrderLineID, which PostInitialise or the
				' selector may have changed.
				Dim cacheItem As GALROREN.Common.DAL.Framework.CacheItem = GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_AssetServiceItem.Get(.SalesOrderLineID)

				If Not cacheItem.Success Then
					Return New GALROREN.Common.Structures.CustomMethodError(cacheItem, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Custom\AssetServiceItem.Details\CustomMethods.vb", NameOf(PostRefresh))
				End If

				' Zero or several rows reset each of the same ten fields to Nothing or False, so
				' values from a previously shown line do not carry over.
				If cacheItem.IsSingleRow Then

					.DeliveryPalletStockLocationID = cacheItem.Data.Rows(0).Field(Of Integer?)(GALROREN.Common.DAL.Silos.SalesOrderLine_AssetServiceItem.Fields.DELIVERYPALLETSTOCKLOCATIONID)
					.IsDispatchApproved = cacheItem.Data.Rows(0).Field(Of Boolean)(GALROREN.Common.DAL.Silos.SalesOrderLine_AssetServiceItem.Fields.ISDISPATCHAPPROVED)
					.IsProcessingLocked = cacheItem.Data.Rows(0).Field(Of Boolean)(GALROREN.Common.DAL.Silos.SalesOrderLine_AssetServiceItem.Fields.ISPROCESSINGLOCKED)
					.IsStockLocationRequiredAfterProcessing = cacheItem.Data.Rows(0).Field(Of Boolean)(GALROREN.Common.DAL.Silos.SalesOrderLine_AssetServiceItem.Fields.ISSTOCKLOCATIONREQUIREDAFTERPROCESSING)
					.IsTransferredOrDispatchOrDestructionApproved = cacheItem.Data.Rows(0).Field(Of Boolean)(GALROREN.Common.DAL.Silos.SalesOrderLine_AssetServiceItem.Fields.ISTRANSFERREDORDISPATCHORDESTRUCTIONAPPROVED)
					.NextAssetServiceItemID = cacheItem.Data.Rows(0).Field(Of Integer?)(GALROREN.Common.DAL.Silos.SalesOrderLine_AssetServiceItem.Fields.NEXTASSETSERVICEITEMID)
					.SalesOrderID = cacheItem.Data.Rows(0).Field(Of Integer?)(GALROREN.Common.DAL.Silos.SalesOrderLine_AssetServiceItem.Fields.SALESORDERID)
					.SalesOrderLineText = cacheItem.Data.Rows(0).Field(Of String)(GALROREN.Common.DAL.Silos.SalesOrderLine_AssetServiceItem.Fields.SALESORDERLINETEXT)
					.StockLocationID = cacheItem.Data.Rows(0).Field(Of Integer?)(GALROREN.Common.DAL.Silos.SalesOrderLine_AssetServiceItem.Fields.STOCKLAYERSTOCKLOCATIONID)
					.DeliveryPalletStockLocationName = cacheItem.Data.Rows(0).Field(Of String)(GALROREN.Common.DAL.Silos.SalesOrderLine_AssetServiceItem.Fields.DELIVERYPALLETSTOCKLOCATIONNAME)

				Else

					.DeliveryPalletStockLocationID = Nothing
					.IsDispatchApproved = False
					.IsProcessingLocked = False
					.IsStockLocationRequiredAfterProcessing = False
					.IsTransferredOrDispatchOrDestructionApproved = False
					.NextAssetServiceItemID = Nothing
					.SalesOrderID = Nothing
					.SalesOrderLineText = Nothing
					.StockLocationID = Nothing
					.DeliveryPalletStockLocationName = Nothing

				End If

				' The subtitle is refreshed on both branches, after the fields have been set.
				.HeaderPanelSubTitleLabel.Caption = _cfg.DataBinder.GetScreenSubTitle()

			End With

			Return New GALROREN.Common.Structures.CustomMethodSuccess

		End Function

		Friend Function PostShowScreen() As GALROREN.Common.Structures.ICustomMethodResult

			With _cfg.Fields

				' A screen spawned with a value opens the editor directly; without one the user
				' first picks a line through the selector button.
				If _cfg.SpawnParameters.HasSpawnCallValue Then
					.EditAssetServiceItemButton.ButtonControl.PerformClick()
				Else
					.SalesOrderLineIDFilterSelector_Button.ButtonControl.PerformClick()
				End If

			End With

			Return New GALROREN.Common.Structures.CustomMethodSuccess

		End Function

		''' <summary>
		''' F1, F2 and F3 highlight the matching button; other keys fall through unhandled.
		''' Application.DoEvents processes pending window messages so the highlight is painted
		''' straight away.
		''' </summary>
		Friend Sub KeyDown(e As KeyEventArgs)

			With _cfg.Fields

				Select Case e.KeyCode

					Case Keys.F1

						.EditSalesOrderLine_StockLayerStockLocationIDButton.Highlight()
						Application.DoEvents()

					Case Keys.F2

						.EditAssetServiceItemButton.Highlight()
						Application.DoEvents()

					Case Keys.F3

						.AddAsset_QueryButton.Highlight()
						Application.DoEvents()

				End Select

			End With

		End Sub

#End Region

	End Class

End Namespace
