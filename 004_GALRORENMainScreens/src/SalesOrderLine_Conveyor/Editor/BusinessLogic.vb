' Runs the screen logic for editing one sales order line on a conveyor, behind a dialog whose
' controls, data binder, custom methods and flags all live in the shared Configuration object.
' Choosing a sales order line loads its stock-layer details into fields and controls, and then
' calls the handlers that set the required-field label asterisks. Edits mark the binder dirty and
' call Main_RefreshControlPermissions, which uses Main_IsValid to show or hide Save. RefreshState
' turns a State snapshot into enabled, disabled or hidden controls. The handlers share one
' pattern: a failure sets the configuration's abort flag, and the Finally block then calls
' MainForm.ScreenCriticalError.
Option Explicit On
Option Compare Binary
Option Strict Off
Option Infer On

Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Structs

Imports RalnoRo.WinForms.Base

Imports GALROREN.Common
Imports GALROREN.Common.CacheItems
Imports GALROREN.Common.Constants
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Imports System.Windows.Forms

Namespace SalesOrderLine_Conveyor.Editor
	''' <summary>
	''' Holds no data of its own beyond the configuration and the last computed State, so every
	''' handler reads and writes the screen through _cfg.Fields and _cfg.DataBinder.
	''' </summary>
	Public Class BusinessLogic

#Region "Contructors"

		''' <summary>
		''' Shared hub for the screen: fields, data binder, custom methods, dialog form, spawn
		''' parameters and the abort, close-on-save and reset-on-save flags are all reached through
		''' it.
		''' </summary>
		Private ReadOnly _cfg As Configuration
		''' <summary>
		''' Set only by RefreshState from GetState and read back through the CurrentState property,
		''' which RefreshState itself uses to apply its permission rules.
		''' </summary>
		Private _currentState As State

		''' <summary>
		''' Keeps the configuration passed in; nothing else is set up here, so _currentState stays
		''' at its default until RefreshState runs.
		''' </summary>
		Public Sub New(config As Configuration)
			_cfg = config
		End Sub

#End Region

#Region "Custom Actions"

		''' <summary>
		''' Hands the click to the custom method and shows any message it returns; unlike the other
		''' handlers, a failure is only logged, and the screen is not flagged for abort.
		''' </summary>
		Public Sub Main_AddStockCageButton_Click(sender As Object, e As EventArgs)
			Dim fields = _cfg.Fields

			Try
				' The result is stored on the configuration, so later code can read the outcome of
				' the most recent custom method call.
				_cfg.CustomMethodResult = _cfg.CustomMethods.Main_AddStockCageButton_Click(sender, e)
				If _cfg.CustomMethodResult.HasMessage Then
					MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
				End If

			Catch ex As Exception
				' The method name passed last records which handler failed; the exception is
				' swallowed after logging and the screen stays open.
				MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_Conveyor\SalesOrderLine_Conveyor.Editor\BusinessLogic.vb", "Main_AddStockCageButton_Click")
			End Try
		End Sub

#End Region

#Region "Keyboard / Form Shortcuts"

		''' <summary>
		''' Keyboard shortcuts for the dialog: F7 and F8 move focus, F12 and F11 highlight Save and
		''' Cancel, and Alt+S and Alt+C run them. Each branch exits at once, so only one shortcut
		''' acts per key press, and keys that match no branch fall through untouched.
		''' </summary>
		Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
			Try

			With _cfg
				If e.KeyCode = System.Windows.Forms.Keys.F7 Then
					' Moves focus on from the active control; F8 makes the same call with the
					' extra True argument.
					_cfg.SelectNextControl(_cfg.Screen.ActiveControl)
					Exit Sub
				ElseIf e.KeyCode = System.Windows.Forms.Keys.F8 Then
					_cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
					Exit Sub
				ElseIf e.KeyCode = System.Windows.Forms.Keys.F12 Then
					' F12 only highlights the Save button and does not save; Alt+S is the shortcut
					' that actually saves.
					_cfg.Fields.MainSaveButton.Highlight()
					Exit Sub
				ElseIf e.Alt And e.KeyCode = System.Windows.Forms.Keys.S Then
					' The save runs only while the button's current permission is Enabled, which
					' keeps the shortcut from going round Main_RefreshControlPermissions hiding
					' Save for a clean or invalid screen.
					If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
						' Selecting the button first moves focus off the control being edited, so
						' that control's WinForms validation events run before the save reads its
						' value.
						_cfg.Fields.MainSaveButton.Select()
						' Calls the same handler as a button click, with no sender or event args;
						' MainSaveButton_Click checks the permission again itself.
						_cfg.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
					End If
					Exit Sub
				ElseIf e.KeyCode = System.Windows.Forms.Keys.F11 Then
					_cfg.Fields.MainCancelButton.Highlight()
					Exit Sub
				ElseIf e.Alt And e.KeyCode = System.Windows.Forms.Keys.C Then
					If _cfg.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
						_cfg.Fields.MainCancelButton.Select()
						_cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
					End If
					Exit Sub
				End If
			End With

			Catch ex As ScreenDataException
				' A ScreenDataException carries its own parameter text and user message into the
				' abort call; any other exception is passed on without them.
				_cfg.SetAbortAndClose(ex, , ex.ParameterText, ex.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_Conveyor\SalesOrderLine_Conveyor.Editor\BusinessLogic.vb", "KeyDown")

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_Conveyor\SalesOrderLine_Conveyor.Editor\BusinessLogic.vb", "KeyDown")

			Finally
				' Checks the shared abort flag whatever set it, so a flag raised during this call,
				' or left over from an earlier one, still reaches the critical-error path.
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If

			End Try
		End Sub

#End Region

#Region "Data Updated Actions"

		''' <summary>
		''' Reloads every dependent field and display control from the stock-layer lookup for the
		''' chosen sales order line. When SalesOrderLineID is Nothing, each target is cleared
		''' instead, so no value from a previous line is left behind.
		''' </summary>
		Public Sub SalesOrderLineID_TextChanged(sender As Object, e As EventArgs)
			Try

				With _cfg.Fields
					If .SalesOrderLineID Is Nothing Then
						.AssetID = Nothing
					Else
						' Each field makes its own Get call with the same SalesOrderLineID and
						' reads one column from it with GetSingleValue, typed to match the target:
						' Integer? for IDs, Boolean for flags, String for names.
						.AssetID = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID).GetSingleValue(Of Integer?)(SalesOrderLine_StockLayerStockLocationEditor.Fields.ASSETID)
					End If

					If .SalesOrderLineID Is Nothing Then
						.AssetInstanceID = Nothing
					Else
						.AssetInstanceID = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID).GetSingleValue(Of Integer?)(SalesOrderLine_StockLayerStockLocationEditor.Fields.ASSETINSTANCEID)
					End If

					If .SalesOrderLineID Is Nothing Then
						.DeliveryPalletStockLocationID = Nothing
					Else
						.DeliveryPalletStockLocationID = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID).GetSingleValue(Of Integer?)(SalesOrderLine_StockLayerStockLocationEditor.Fields.DELIVERYPALLETSTOCKLOCATIONID)
					End If

					If .SalesOrderLineID Is Nothing Then
						.HasCheckInPhoto = Nothing
					Else
						.HasCheckInPhoto = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID).GetSingleValue(Of Boolean)(SalesOrderLine_StockLayerStockLocationEditor.Fields.HASCHECKINPHOTO)
					End If

					If .SalesOrderLineID Is Nothing Then
						.IsCleanAtCheckInReq = Nothing
					Else
						.IsCleanAtCheckInReq = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID).GetSingleValue(Of Boolean)(SalesOrderLine_StockLayerStockLocationEditor.Fields.ISCLEANATCHECKINREQ)
					End If
					' Runs right after the flag is set so that the Cleaned? label shows or drops
					' its required asterisk for the newly loaded line.
					_cfg.BusinessLogic.IsCleanAtCheckInReq_TextChanged(sender, e)

					If .SalesOrderLineID Is Nothing Then
						.IsConveyor = Nothing
					Else
						.IsConveyor = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID).GetSingleValue(Of Boolean)(SalesOrderLine_StockLayerStockLocationEditor.Fields.ISCONVEYOR)
					End If

					If .SalesOrderLineID Is Nothing Then
						.IsNoOfCapsReq = Nothing
					Else
						.IsNoOfCapsReq = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID).GetSingleValue(Of Boolean)(SalesOrderLine_StockLayerStockLocationEditor.Fields.ISNOOFCAPSREQ)
					End If
					' Runs after IsNoOfCapsReq is loaded, so the No of Caps label's asterisk
					' matches the new flag before NoOfCapsTextBox is filled further down.
					_cfg.BusinessLogic.IsNoOfCapsReq_TextChanged(sender, e)

					If .SalesOrderLineID Is Nothing Then
						.IsRepairAtCheckInReq = Nothing
					Else
						.IsRepairAtCheckInReq = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID).GetSingleValue(Of Boolean)(SalesOrderLine_StockLayerStockLocationEditor.Fields.ISREPAIRATCHECKINREQ)
					End If
					' Updates the Non-Separation Repair label the same way, right after its flag
					' is loaded.
					_cfg.BusinessLogic.IsRepairAtCheckInReq_TextChanged(sender, e)

					If .SalesOrderLineID Is Nothing Then
						.IsReverseRepairChildAssetReq = Nothing
					Else
						.IsReverseRepairChildAssetReq = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID).GetSingleValue(Of Boolean)(SalesOrderLine_StockLayerStockLocationEditor.Fields.ISREVERSEREPAIRCHILDASSETREQ)
					End If

					If .SalesOrderLineID Is Nothing Then
						.IsReverseRepairReq = Nothing
					Else
						.IsReverseRepairReq = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID).GetSingleValue(Of Boolean)(SalesOrderLine_StockLayerStockLocationEditor.Fields.ISREVERSEREPAIRREQ)
					End If
					' Updates the Reverse Repair label the same way, right after its flag is
					' loaded.
					_cfg.BusinessLogic.IsReverseRepairReq_TextChanged(sender, e)

					If .SalesOrderLineID Is Nothing Then
						.LocationID = Nothing
					Else
						.LocationID = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID).GetSingleValue(Of Integer?)(SalesOrderLine_StockLayerStockLocationEditor.Fields.LOCATIONID)
					End If

					If .SalesOrderLineID Is Nothing Then
						.TrafficLightID = Nothing
					Else
						.TrafficLightID = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID).GetSingleValue(Of Integer?)(SalesOrderLine_StockLayerStockLocationEditor.Fields.TRAFFICLIGHTID)
					End If

					If .SalesOrderLineID Is Nothing Then
						.WorkflowTypeTrafficLightID = Nothing
					Else
						.WorkflowTypeTrafficLightID = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID).GetSingleValue(Of Integer?)(SalesOrderLine_StockLayerStockLocationEditor.Fields.WORKFLOWTYPETRAFFICLIGHTID)
					End If

					If .SalesOrderLineID Is Nothing Then
						.WorkReqAtCheckInYNAnswerID_IsYes = Nothing
					Else
						.WorkReqAtCheckInYNAnswerID_IsYes = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID).GetSingleValue(Of Boolean)(SalesOrderLine_StockLayerStockLocationEditor.Fields.WORKREQATCHECKINYNANSWERID_ISYES)
					End If

					If .SalesOrderLineID Is Nothing Then
						.PrevNoOfCaps = Nothing
					Else
						' PrevNoOfCaps is read from the same NOOFCAPS column that later fills
						' NoOfCapsTextBox; GetState tests whether it is present, and RefreshState
						' uses that to enable the caps box.
						.PrevNoOfCaps = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID).GetSingleValue(Of Integer?)(SalesOrderLine_StockLayerStockLocationEditor.Fields.NOOFCAPS)
					End If

					If .SalesOrderLineID Is Nothing Then
						.AssetModelNameTextBox.Value = Nothing
					Else
						.AssetModelNameTextBox.Value = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID).GetSingleValue(Of String)(SalesOrderLine_StockLayerStockLocationEditor.Fields.ASSETMODELNAME)
					End If

					If .SalesOrderLineID Is Nothing Then
						.AssetStatusNameTextBox.Value = Nothing
					Else
						.AssetStatusNameTextBox.Value = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID).GetSingleValue(Of String)(SalesOrderLine_StockLayerStockLocationEditor.Fields.ASSETSTATUSNAME)
					End If

					If .SalesOrderLineID Is Nothing Then
						.AssetTypeNameTextBox.Value = Nothing
					Else
						.AssetTypeNameTextBox.Value = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID).GetSingleValue(Of String)(SalesOrderLine_StockLayerStockLocationEditor.Fields.ASSETTYPENAME)
					End If

					If .SalesOrderLineID Is Nothing Then
						.CleanAtCheckInYNAnswerIDComboBox.SelectedValue = Nothing
					Else
						' The combo boxes are set through SelectedValue with the stored ID, so the
						' matching answer item is the one selected.
						.CleanAtCheckInYNAnswerIDComboBox.SelectedValue = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID).GetSingleValue(Of Integer?)(SalesOrderLine_StockLayerStockLocationEditor.Fields.CLEANATCHECKINYNANSWERID)
					End If

					If .SalesOrderLineID Is Nothing Then
						.CompositeOwnerClientNameTextBox.Value = Nothing
					Else
						.CompositeOwnerClientNameTextBox.Value = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID).GetSingleValue(Of String)(SalesOrderLine_StockLayerStockLocationEditor.Fields.COMPOSITEOWNERCLIENTNAME)
					End If

					If .SalesOrderLineID Is Nothing Then
						.ConsignmentClientNameTextBox.Value = Nothing
					Else
						.ConsignmentClientNameTextBox.Value = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID).GetSingleValue(Of String)(SalesOrderLine_StockLayerStockLocationEditor.Fields.CONSIGNMENTCLIENTNAME)
					End If

					If .SalesOrderLineID Is Nothing Then
						.CriticalFailureCategoryNameTextBox.Value = Nothing
					Else
						.CriticalFailureCategoryNameTextBox.Value = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID).GetSingleValue(Of String)(SalesOrderLine_StockLayerStockLocationEditor.Fields.CRITICALFAILURECATEGORYNAME)
					End If

					If .SalesOrderLineID Is Nothing Then
						.ModelGroupNameTextBox.Value = Nothing
					Else
						.ModelGroupNameTextBox.Value = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID).GetSingleValue(Of String)(SalesOrderLine_StockLayerStockLocationEditor.Fields.MODELGROUPNAME)
					End If

					If .SalesOrderLineID Is Nothing Then
						.NoOfCapsTextBox.Value = Nothing
					Else
						.NoOfCapsTextBox.Value = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID).GetSingleValue(Of Integer?)(SalesOrderLine_StockLayerStockLocationEditor.Fields.NOOFCAPS)
					End If
					' Calling the handler directly marks the data binder dirty and refreshes the
					' Save and Cancel permissions after the caps value has been loaded.
					_cfg.BusinessLogic.NoOfCapsTextBox_TextChanged(sender, e)		' RIPPLE: After NoOfCaps Updated

					If .SalesOrderLineID Is Nothing Then
						.RepairAtCheckInYNAnswerIDComboBox.SelectedValue = Nothing
					Else
						.RepairAtCheckInYNAnswerIDComboBox.SelectedValue = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID).GetSingleValue(Of Integer?)(SalesOrderLine_StockLayerStockLocationEditor.Fields.REPAIRATCHECKINYNANSWERID)
					End If

					If .SalesOrderLineID Is Nothing Then
						.ReturnReasonNameTextBox.Value = Nothing
					Else
						.ReturnReasonNameTextBox.Value = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID).GetSingleValue(Of String)(SalesOrderLine_StockLayerStockLocationEditor.Fields.RETURNREASONNAME)
					End If

					If .SalesOrderLineID Is Nothing Then
						.ReverseRepairYNAnswerIDComboBox.SelectedValue = Nothing
					Else
						.ReverseRepairYNAnswerIDComboBox.SelectedValue = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID).GetSingleValue(Of Integer?)(SalesOrderLine_StockLayerStockLocationEditor.Fields.REVERSEREPAIRYNANSWERID)
					End If

					If .SalesOrderLineID Is Nothing Then
						.ServiceContractFullNameTextBox.Value = Nothing
					Else
						.ServiceContractFullNameTextBox.Value = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID).GetSingleValue(Of String)(SalesOrderLine_StockLayerStockLocationEditor.Fields.SERVICECONTRACTFULLNAME)
					End If

					If .SalesOrderLineID Is Nothing Then
						.WorkFlowTypeNameTextBox.Value = Nothing
					Else
						.WorkFlowTypeNameTextBox.Value = APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(.SalesOrderLineID).GetSingleValue(Of String)(SalesOrderLine_StockLayerStockLocationEditor.Fields.WORKFLOWTYPENAME)
					End If

				End With

			Catch ex As ScreenDataException
				' Errors from any of the lookups above end up here; fields set before the failure
				' keep their new values.
				_cfg.SetAbortAndClose(ex, , ex.ParameterText, ex.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_Conveyor\SalesOrderLine_Conveyor.Editor\BusinessLogic.vb", "SalesOrderLineID_TextChanged")

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_Conveyor\SalesOrderLine_Conveyor.Editor\BusinessLogic.vb", "SalesOrderLineID_TextChanged")

			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If

			End Try
		End Sub

		''' <summary>
		''' Edit handler shared in form by the text and combo controls: it marks the binder dirty
		''' and re-runs the permission refresh, so Save can appear once the screen is both dirty and
		''' valid.
		''' </summary>
		Public Sub AssetSerialNoTextBox_TextChanged(sender As Object, e As EventArgs)
			Dim fields = _cfg.Fields

			Try
				' Set before the refresh, because Main_RefreshControlPermissions reads IsDirty to
				' decide whether Save is shown and how Cancel is captioned.
				_cfg.DataBinder.IsDirty = True

				' FieldDataEntry is passed as the interaction type, and the optional grid name is
				' left out.
				Main_RefreshControlPermissions(UserInteractionType.FieldDataEntry)

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, , ex.ParameterText, ex.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_Conveyor\SalesOrderLine_Conveyor.Editor\BusinessLogic.vb", "AssetSerialNoTextBox_TextChanged")

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_Conveyor\SalesOrderLine_Conveyor.Editor\BusinessLogic.vb", "AssetSerialNoTextBox_TextChanged")

			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If

			End Try
		End Sub

		''' <summary>
		''' Same dirty-and-refresh steps as the serial number box, here for the layer count.
		''' </summary>
		Public Sub LayerCountTextBox_TextChanged(sender As Object, e As EventArgs)
			Dim fields = _cfg.Fields

			Try
				_cfg.DataBinder.IsDirty = True

				Main_RefreshControlPermissions(UserInteractionType.FieldDataEntry)

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, , ex.ParameterText, ex.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_Conveyor\SalesOrderLine_Conveyor.Editor\BusinessLogic.vb", "LayerCountTextBox_TextChanged")

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_Conveyor\SalesOrderLine_Conveyor.Editor\BusinessLogic.vb", "LayerCountTextBox_TextChanged")

			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If

			End Try
		End Sub

		''' <summary>
		''' Same dirty-and-refresh steps; a non-empty value here is one of the two values
		''' Main_IsValid always requires.
		''' </summary>
		Public Sub StockCageStockLocationNameTextBox_TextChanged(sender As Object, e As EventArgs)
			Dim fields = _cfg.Fields

			Try
				_cfg.DataBinder.IsDirty = True

				Main_RefreshControlPermissions(UserInteractionType.FieldDataEntry)

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, , ex.ParameterText, ex.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_Conveyor\SalesOrderLine_Conveyor.Editor\BusinessLogic.vb", "StockCageStockLocationNameTextBox_TextChanged")

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_Conveyor\SalesOrderLine_Conveyor.Editor\BusinessLogic.vb", "StockCageStockLocationNameTextBox_TextChanged")

			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If

			End Try
		End Sub

		''' <summary>
		''' Same dirty-and-refresh steps; this is the second value Main_IsValid always requires.
		''' </summary>
		Public Sub StockLayerStockLocationNameTextBox_TextChanged(sender As Object, e As EventArgs)
			Dim fields = _cfg.Fields

			Try
				_cfg.DataBinder.IsDirty = True

				Main_RefreshControlPermissions(UserInteractionType.FieldDataEntry)

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, , ex.ParameterText, ex.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_Conveyor\SalesOrderLine_Conveyor.Editor\BusinessLogic.vb", "StockLayerStockLocationNameTextBox_TextChanged")

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_Conveyor\SalesOrderLine_Conveyor.Editor\BusinessLogic.vb", "StockLayerStockLocationNameTextBox_TextChanged")

			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If

			End Try
		End Sub

		''' <summary>
		''' Same dirty-and-refresh steps for the suggested parent location box.
		''' </summary>
		Public Sub SuggestedParentStockLocationFullNameTextBox_TextChanged(sender As Object, e As EventArgs)
			Dim fields = _cfg.Fields

			Try
				_cfg.DataBinder.IsDirty = True

				Main_RefreshControlPermissions(UserInteractionType.FieldDataEntry)

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, , ex.ParameterText, ex.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_Conveyor\SalesOrderLine_Conveyor.Editor\BusinessLogic.vb", "SuggestedParentStockLocationFullNameTextBox_TextChanged")

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_Conveyor\SalesOrderLine_Conveyor.Editor\BusinessLogic.vb", "SuggestedParentStockLocationFullNameTextBox_TextChanged")

			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If

			End Try
		End Sub

		''' <summary>
		''' Sets the Cleaned? label to end in an asterisk when cleaning is required, and without one
		''' otherwise.
		''' </summary>
		Public Sub IsCleanAtCheckInReq_TextChanged(sender As Object, e As EventArgs)
			Try

				With _cfg.Fields
					' The flag is compared with True, so both False and Nothing fall to the
					' caption with no asterisk.
					If .IsCleanAtCheckInReq = True Then
						.CleanAtCheckInYNAnswerIDComboBox_Label.Caption = "Cleaned?: *"
					Else
						.CleanAtCheckInYNAnswerIDComboBox_Label.Caption = "Cleaned?: "
					End If
				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, , ex.ParameterText, ex.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_Conveyor\SalesOrderLine_Conveyor.Editor\BusinessLogic.vb", "IsCleanAtCheckInReq_TextChanged")

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_Conveyor\SalesOrderLine_Conveyor.Editor\BusinessLogic.vb", "IsCleanAtCheckInReq_TextChanged")

			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If

			End Try
		End Sub

		''' <summary>
		''' Same caption rule for the No of Caps Replaced label: an asterisk only when IsNoOfCapsReq
		''' is True.
		''' </summary>
		Public Sub IsNoOfCapsReq_TextChanged(sender As Object, e As EventArgs)
			Try

				With _cfg.Fields
					If .IsNoOfCapsReq = True Then
						.NoOfCapsTextBox_Label.Caption = "No of Caps Replaced: *"
					Else
						.NoOfCapsTextBox_Label.Caption = "No of Caps Replaced: "
					End If
				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, , ex.ParameterText, ex.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_Conveyor\SalesOrderLine_Conveyor.Editor\BusinessLogic.vb", "IsNoOfCapsReq_TextChanged")

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_Conveyor\SalesOrderLine_Conveyor.Editor\BusinessLogic.vb", "IsNoOfCapsReq_TextChanged")

			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If

			End Try
		End Sub

		''' <summary>
		''' Same caption rule for the Non-Separation Repair label, driven by IsRepairAtCheckInReq.
		''' </summary>
		Public Sub IsRepairAtCheckInReq_TextChanged(sender As Object, e As EventArgs)
			Try

				With _cfg.Fields
					If .IsRepairAtCheckInReq = True Then
						.RepairAtCheckInYNAnswerIDComboBox_Label.Caption = "Non-Separation Repair?: *"
					Else
						.RepairAtCheckInYNAnswerIDComboBox_Label.Caption = "Non-Separation Repair?: "
					End If
				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, , ex.ParameterText, ex.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_Conveyor\SalesOrderLine_Conveyor.Editor\BusinessLogic.vb", "IsRepairAtCheckInReq_TextChanged")

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_Conveyor\SalesOrderLine_Conveyor.Editor\BusinessLogic.vb", "IsRepairAtCheckInReq_TextChanged")

			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If

			End Try
		End Sub

		''' <summary>
		''' Same caption rule for the Reverse Repair label, driven by IsReverseRepairReq.
		''' </summary>
		Public Sub IsReverseRepairReq_TextChanged(sender As Object, e As EventArgs)
			Try

				With _cfg.Fields
					If .IsReverseRepairReq = True Then
						.ReverseRepairYNAnswerIDComboBox_Label.Caption = "Reverse Repair?: *"
					Else
						.ReverseRepairYNAnswerIDComboBox_Label.Caption = "Reverse Repair?: "
					End If
				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, , ex.ParameterText, ex.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_Conveyor\SalesOrderLine_Conveyor.Editor\BusinessLogic.vb", "IsReverseRepairReq_TextChanged")

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_Conveyor\SalesOrderLine_Conveyor.Editor\BusinessLogic.vb", "IsReverseRepairReq_TextChanged")

			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If

			End Try
		End Sub

		''' <summary>
		''' A new answer choice marks the screen dirty and re-checks validity, which can make Save
		''' appear once a required answer is given.
		''' </summary>
		Public Sub CleanAtCheckInYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
			Dim fields = _cfg.Fields

			Try
				_cfg.DataBinder.IsDirty = True

				Main_RefreshControlPermissions(UserInteractionType.FieldDataEntry)

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, , ex.ParameterText, ex.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_Conveyor\SalesOrderLine_Conveyor.Editor\BusinessLogic.vb", "CleanAtCheckInYNAnswerIDComboBox_SelectedValueChanged")

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_Conveyor\SalesOrderLine_Conveyor.Editor\BusinessLogic.vb", "CleanAtCheckInYNAnswerIDComboBox_SelectedValueChanged")

			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If

			End Try
		End Sub

		''' <summary>
		''' Also called directly from SalesOrderLineID_TextChanged after a line is loaded, not only
		''' on user typing.
		''' </summary>
		Public Sub NoOfCapsTextBox_TextChanged(sender As Object, e As EventArgs)
			Dim fields = _cfg.Fields

			Try
				_cfg.DataBinder.IsDirty = True

				Main_RefreshControlPermissions(UserInteractionType.FieldDataEntry)

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, , ex.ParameterText, ex.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_Conveyor\SalesOrderLine_Conveyor.Editor\BusinessLogic.vb", "NoOfCapsTextBox_TextChanged")

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_Conveyor\SalesOrderLine_Conveyor.Editor\BusinessLogic.vb", "NoOfCapsTextBox_TextChanged")

			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If

			End Try
		End Sub

		''' <summary>
		''' Same dirty-and-refresh steps for the repair answer combo box.
		''' </summary>
		Public Sub RepairAtCheckInYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
			Dim fields = _cfg.Fields

			Try
				_cfg.DataBinder.IsDirty = True

				Main_RefreshControlPermissions(UserInteractionType.FieldDataEntry)

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, , ex.ParameterText, ex.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_Conveyor\SalesOrderLine_Conveyor.Editor\BusinessLogic.vb", "RepairAtCheckInYNAnswerIDComboBox_SelectedValueChanged")

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_Conveyor\SalesOrderLine_Conveyor.Editor\BusinessLogic.vb", "RepairAtCheckInYNAnswerIDComboBox_SelectedValueChanged")

			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If

			End Try
		End Sub

		''' <summary>
		''' Same dirty-and-refresh steps for the reverse repair answer combo box.
		''' </summary>
		Public Sub ReverseRepairYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
			Dim fields = _cfg.Fields

			Try
				_cfg.DataBinder.IsDirty = True

				Main_RefreshControlPermissions(UserInteractionType.FieldDataEntry)

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, , ex.ParameterText, ex.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_Conveyor\SalesOrderLine_Conveyor.Editor\BusinessLogic.vb", "ReverseRepairYNAnswerIDComboBox_SelectedValueChanged")

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_Conveyor\SalesOrderLine_Conveyor.Editor\BusinessLogic.vb", "ReverseRepairYNAnswerIDComboBox_SelectedValueChanged")

			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If

			End Try
		End Sub

#End Region

#Region "Data Validating Actions"

		''' <summary>
		''' Runs the custom check only when the serial number text differs from its previous value,
		''' so leaving the box unchanged does nothing.
		''' </summary>
		Public Sub AssetSerialNoTextBox_Validated(sender As Object, e As EventArgs)
			Dim fields = _cfg.Fields

			Try
				If fields.AssetSerialNoTextBox.HasTextChanged Then
					' The custom method decides the outcome; it can ask for a screen abort, return
					' a message, or neither.
					_cfg.CustomMethodResult = _cfg.CustomMethods.AssetSerialNoTextBox_Validated(sender, e)

					' Turning the result into a thrown ScreenDataException sends it to the catch
					' below, which aborts the screen; ResetPrevText is then skipped.
					If _cfg.CustomMethodResult.IsScreenDataException Then
						Throw New ScreenDataException(_cfg.CustomMethodResult)
					End If

					If _cfg.CustomMethodResult.HasMessage Then
						MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
					End If

					' Records the current text as the new baseline, so the next Validated call
					' skips the check until the text changes again.
					fields.AssetSerialNoTextBox.ResetPrevText()
				End If

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, , ex.ParameterText, ex.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_Conveyor\SalesOrderLine_Conveyor.Editor\BusinessLogic.vb", "AssetSerialNoTextBox_Validated")

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_Conveyor\SalesOrderLine_Conveyor.Editor\BusinessLogic.vb", "AssetSerialNoTextBox_Validated")

			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If

			End Try
		End Sub

#End Region

#Region "Control Permissions"

		''' <summary>
		''' Works out the modal permissions of Save and Cancel from the binder's dirty flag and
		''' Main_IsValid. Save is Enabled only when the screen is both dirty and valid, and Hidden
		''' otherwise; Cancel is always Enabled, and only its caption tracks the dirty flag.
		''' </summary>
		Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
			' A Static local persists between calls on this instance, keeping the dirty value seen
			' on the previous refresh; this method only updates it.
			Static _Main_IsDirty As Boolean

			With _cfg.Fields
				Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
				Dim isValid As Boolean = True

				' Validity is checked on every call, even when the screen is clean, although it
				' only affects Save when isDirty is True.
				If Not Main_IsValid() Then isValid = False

				If isDirty <> _Main_IsDirty Then
					' Update and response if required
					_Main_IsDirty = isDirty
				End If

				' Example: dirty with both stock location names filled in and no required answer
				' missing gives Enabled; a clean screen gives Hidden whatever the field values
				' are.
				If isDirty AndAlso isValid <> False Then
					.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
				End If

				' A clean screen restores the button's own caption; a dirty one shows "&Cancel".
				If Not isDirty Then
					.MainCancelButton.ResetCaption()
				Else
					.MainCancelButton.Caption = "&Cancel"
				End If

				.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
			End With
		End Sub

		''' <summary>
		''' Returns False when either stock location name is empty, or when a check-in answer whose
		''' flag is True is still blank; otherwise True.
		''' </summary>
		Public Function Main_IsValid() As Boolean
			With _cfg.Fields
				If .StockCageStockLocationNameTextBox.Value Is Nothing Then Return False
				If .StockLayerStockLocationNameTextBox.Value Is Nothing Then Return False

				' The outer test also lets a Nothing flag through, but the inner test then needs
				' the flag to be non-Nothing, so in effect only a True flag makes the answer
				' mandatory.
				If .IsCleanAtCheckInReq = True OrElse .IsCleanAtCheckInReq Is Nothing Then
					' Example: IsCleanAtCheckInReq True and no Cleaned? answer selected returns
					' False; the same blank answer with the flag Nothing or False passes.
					If .CleanAtCheckInYNAnswerIDComboBox.SelectedValue Is Nothing AndAlso Not .IsCleanAtCheckInReq Is Nothing Then
						Return False
					End If
				End If
				' With NoOfCaps required, an empty caps box blocks the save; a value of 0 is not
				' Nothing and passes this check.
				If .IsNoOfCapsReq = True OrElse .IsNoOfCapsReq Is Nothing Then
					If .NoOfCapsTextBox.Value Is Nothing AndAlso Not .IsNoOfCapsReq Is Nothing Then
						Return False
					End If
				End If
				' Same required-answer rule for the non-separation repair answer.
				If .IsRepairAtCheckInReq = True OrElse .IsRepairAtCheckInReq Is Nothing Then
					If .RepairAtCheckInYNAnswerIDComboBox.SelectedValue Is Nothing AndAlso Not .IsRepairAtCheckInReq Is Nothing Then
						Return False
					End If
				End If
				' Same required-answer rule for the reverse repair answer.
				If .IsReverseRepairReq = True OrElse .IsReverseRepairReq Is Nothing Then
					If .ReverseRepairYNAnswerIDComboBox.SelectedValue Is Nothing AndAlso Not .IsReverseRepairReq Is Nothing Then
						Return False
					End If
				End If
			End With

			' Reached only when every mandatory value checked above is present.
			Return True
		End Function

#End Region

#Region "Control States"

		''' <summary>
		''' Builds a State snapshot from the current field values; RefreshState reads it back
		''' through CurrentState to choose each control's state permission.
		''' </summary>
		Protected Function GetState() As State
			With _cfg.Fields
				' Positional arguments: the SalesOrderLineID presence tests (given both ways),
				' whether PrevNoOfCaps and SuggestedStockCageStockLocationID are set, and the four
				' requirement flags, each compared exactly with False through
				' GeneralHelpers.ExactMatch.
				Return New State(.SalesOrderLineID Is Nothing,
				.SalesOrderLineID IsNot Nothing,
				.SalesOrderLineID Is Nothing,
				.PrevNoOfCaps IsNot Nothing,
				.SalesOrderLineID IsNot Nothing,
				.SuggestedStockCageStockLocationID IsNot Nothing,
				GeneralHelpers.ExactMatch(.IsCleanAtCheckInReq, False),
				GeneralHelpers.ExactMatch(.IsNoOfCapsReq, False),
				GeneralHelpers.ExactMatch(.IsRepairAtCheckInReq, False),
				GeneralHelpers.ExactMatch(.IsReverseRepairReq, False)
				)
			End With
		End Function

		''' <summary>
		''' Recomputes the state and re-applies control permissions in three passes: reset each
		''' control's state, set state permissions from the rules, then apply the combined
		''' permission. Rules touching the same control run in order, so a later match overwrites an
		''' earlier one.
		''' </summary>
		Public Sub RefreshState()
			Dim fields = _cfg.Fields

			Try
				' Stored before the rules run, because the rules read it back through the
				' CurrentState property.
				_currentState = GetState()

				' Reset state & control permission
				fields.MainSaveButton.ControlPermissions.ResetState()
				' Resetting first clears any state permission left from a previous refresh, so a
				' rule that no longer matches does not leave its control disabled or hidden.
				fields.AssetSerialNoTextBox.ControlPermissions.ResetState()
				fields.LayerCountTextBox.ControlPermissions.ResetState()
				fields.StockCageStockLocationNameTextBox.ControlPermissions.ResetState()
				fields.StockLayerStockLocationNameTextBox.ControlPermissions.ResetState()
				fields.SuggestedParentStockLocationFullNameTextBox.ControlPermissions.ResetState()
				fields.CleanAtCheckInYNAnswerIDComboBox.ControlPermissions.ResetState()
				fields.NoOfCapsTextBox.ControlPermissions.ResetState()
				fields.RepairAtCheckInYNAnswerIDComboBox.ControlPermissions.ResetState()
				fields.ReverseRepairYNAnswerIDComboBox.ControlPermissions.ResetState()
				fields.Main_AddStockCageButton.ControlPermissions.ResetState()

				' Apply ControlState(s)
				If currentState.HasSalesOrderLineID Then
					' Once a line is chosen, the serial number box is disabled for the rest of the
					' edit.
					fields.AssetSerialNoTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
				End If

				' Each requirement flag that is exactly False hides its answer control; a Nothing
				' flag does not hide it.
				If currentState.IsNotCleanAtCheckInReq Then
					fields.CleanAtCheckInYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Hidden
				End If

				' Three rules target the caps box, and the last match wins. Example: a line with
				' PrevNoOfCaps of 3 and IsNoOfCapsReq False is first enabled and then hidden; with
				' the flag True it stays Enabled.
				If currentState.HasNoSalesOrderLineID Then
					fields.NoOfCapsTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
				End If

				' Overrides the Disabled set above when a previous caps count was loaded.
				If currentState.HasPrevNoOfCaps Then
					fields.NoOfCapsTextBox.ControlPermissions.StatePermissionType = PermissionType.Enabled
				End If

				' Runs after the Enabled rule, so Hidden wins whenever caps are marked as not
				' required.
				If currentState.IsNotNoOfCapsReq Then
					fields.NoOfCapsTextBox.ControlPermissions.StatePermissionType = PermissionType.Hidden
				End If

				If currentState.IsNotRepairAtCheckInReq Then
					fields.RepairAtCheckInYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Hidden
				End If

				If currentState.IsNotReverseRepairReq Then
					fields.ReverseRepairYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Hidden
				End If

				' Layer count is disabled either with no line chosen or when a suggested stock
				' cage already exists; either condition alone is enough.
				If currentState.HasNoSalesOrderLineID Then
					fields.LayerCountTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
				End If

				' The suggested parent location box and the add stock cage button below follow the
				' same pattern: blocked with no line chosen or when a suggested cage exists.
				If currentState.HasSuggestedStockCageStockLocationID Then
					fields.LayerCountTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
				End If

				If currentState.HasNoSalesOrderLineID Then
					fields.StockCageStockLocationNameTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
				End If

				If currentState.HasNoSalesOrderLineID Then
					fields.StockLayerStockLocationNameTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
				End If

				If currentState.HasNoSalesOrderLineID Then
					fields.SuggestedParentStockLocationFullNameTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
				End If

				If currentState.HasSuggestedStockCageStockLocationID Then
					fields.SuggestedParentStockLocationFullNameTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
				End If

				' The add stock cage button is hidden, not just disabled, in both cases.
				If currentState.HasNoSalesOrderLineID Then
					fields.Main_AddStockCageButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
				End If

				' With a suggested cage location set, adding another cage is not offered.
				If currentState.HasSuggestedStockCageStockLocationID Then
					fields.Main_AddStockCageButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
				End If


				' Final check
				fields.AssetSerialNoTextBox.ControlPermissions.ApplyPermissionType()
				' Applies the combined permissions in one pass once every rule has run, so
				' intermediate overwrites never reach the screen.
				fields.LayerCountTextBox.ControlPermissions.ApplyPermissionType()
				fields.StockCageStockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
				fields.StockLayerStockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
				fields.SuggestedParentStockLocationFullNameTextBox.ControlPermissions.ApplyPermissionType()
				fields.CleanAtCheckInYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
				fields.NoOfCapsTextBox.ControlPermissions.ApplyPermissionType()
				fields.RepairAtCheckInYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
				fields.ReverseRepairYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
				fields.Main_AddStockCageButton.ControlPermissions.ApplyPermissionType()
				' Save gets no state rule, but re-applying it here combines its reset state with
				' the modal permission set by Main_RefreshControlPermissions.
				fields.MainSaveButton.ControlPermissions.ApplyPermissionType()

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, , ex.ParameterText, ex.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_Conveyor\SalesOrderLine_Conveyor.Editor\BusinessLogic.vb", "RefreshState")

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_Conveyor\SalesOrderLine_Conveyor.Editor\BusinessLogic.vb", "RefreshState")

			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If

			End Try
		End Sub

#End Region

#Region "Save Handlers"

		''' <summary>
		''' Saves through the data binder and then closes, reloads or resets the dialog according to
		''' the configuration flags. PostSave runs after any successful save, and a reset-on-save
		''' refresh waits until after PostSave.
		''' </summary>
		Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
			' Always True here, so the later hasRecordBeenSaved And hasSaveBeenActioned checks
			' depend on the save result alone.
			Dim hasSaveBeenActioned As Boolean = True
			Dim hasRecordBeenSaved As Boolean
			hasRecordBeenSaved = False
			With _cfg.Fields
				' The same Enabled check that guards the Alt+S shortcut; a click that arrives
				' while Save is hidden or disabled does nothing.
				If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then			' Check that the save control has not been disabled by custom or other code
					' A False result from Main_PreSave stops the save with no further action in
					' this method.
					If _cfg.DataBinder.Main_PreSave Then
						' Main_Save reports whether the record was written; every later step
						' depends on this value.
						hasRecordBeenSaved = _cfg.DataBinder.Main_Save
						If hasRecordBeenSaved Then
							hasRecordBeenSaved = True
						End If
						If hasRecordBeenSaved And hasSaveBeenActioned Then
							' Close-on-save ends the dialog with OK; PostSave below still runs
							' before the handler returns.
							If _cfg.IsCloseOnSave Then
								_cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.OK
							Else
								' Reset-on-save is left for the block after PostSave, so nothing
								' happens on this branch.
								If _cfg.IsResetOnSave Then
									' Nothing needed in reset case
								Else
									' Setup new parameters and IsInitialised to False so that the Refresh method will process a "Main" initialisation
									_cfg.IsInitialised = False
									' Passing the saved SalesOrderLineID as a spawn parameter
									' makes the Refresh below reload the same line in a fresh Main
									' initialisation.
									_cfg.SpawnParameters.SalesOrderLineID = .SalesOrderLineID
									' Needs IsInitialised set to False first, as the line above
									' does, so that Refresh re-runs the initialisation.
									_cfg.Refresh()
								End If
							End If
						End If
						If hasRecordBeenSaved Then
							' Runs custom next-screen navigation only after a successful save.
							_cfg.BusinessLogic.PostSave()
						End If
						If hasRecordBeenSaved And hasSaveBeenActioned Then
							' Reset happens after PostSave, so navigation sees the saved field
							' values before Refresh clears them.
							If _cfg.IsResetOnSave Then
								_cfg.IsInitialised = False
								_cfg.Refresh()
							End If
						End If
					End If
				End If
			End With
		End Sub

#End Region

#Region "Cancel Handlers"

		''' <summary>
		''' Closes the dialog as cancelled; no dirty check or prompt is made here.
		''' </summary>
		Public Sub CancelButton_Click(sender As Object, e As EventArgs)
			With _cfg.Fields
				' Setting DialogResult on a modal WinForms dialog closes it and returns Cancel to
				' the caller.
				_cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.Cancel
			End With
		End Sub

#End Region

#Region "Methods"

		''' <summary>
		''' Colours the asset status and workflow type boxes from their traffic light IDs, starting
		''' from a default foreground and a fixed background index 12 whenever the ID is Nothing.
		''' </summary>
		Friend Sub ApplyTrafficLight()
			With _cfg.Fields
				' New Color is Color.Empty, which clears any colour left over from a previously
				' loaded line before the new one is applied.
				.AssetStatusNameTextBox.ForeColor = New Color
				.AssetStatusNameTextBox.ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(12)
				' Example: a line with TrafficLightID Nothing keeps the index 12 background; any
				' other ID replaces both colours with that ID's colours.
				If .TrafficLightID IsNot Nothing Then
					.AssetStatusNameTextBox.ForeColor = TrafficLightHelper.TrafficLightFGColour(.TrafficLightID)
					.AssetStatusNameTextBox.ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(.TrafficLightID)
				End If
				' Re-applies the permission type after the colour change so the read-only colours
				' take effect on the control.
				.AssetStatusNameTextBox.ControlPermissions.ApplyPermissionType()
				' The workflow type box follows the same default-then-override steps, using
				' WorkflowTypeTrafficLightID.
				.WorkFlowTypeNameTextBox.ForeColor = New Color
				.WorkFlowTypeNameTextBox.ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(12)
				If .WorkflowTypeTrafficLightID IsNot Nothing Then
					.WorkFlowTypeNameTextBox.ForeColor = TrafficLightHelper.TrafficLightFGColour(.WorkflowTypeTrafficLightID)
					.WorkFlowTypeNameTextBox.ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(.WorkflowTypeTrafficLightID)
				End If
				.WorkFlowTypeNameTextBox.ControlPermissions.ApplyPermissionType()
			End With
		End Sub

		''' <summary>
		''' Asks the custom methods for next-screen navigation and returns True unless that call
		''' reports failure.
		''' </summary>
		Friend Function PostSave() As Boolean
			With _cfg.Fields
				Dim isSuccess As Boolean = True

				Dim iCustomMethodResult As ICustomMethodResult
				' Passes no sender or event args, because this runs after a save rather than from
				' a control event.
				iCustomMethodResult = _cfg.CustomMethods.NextScreenNavigation(Nothing, Nothing)

				' On failure the result's message, if any, is shown before False is returned; with
				' no message, the failure is silent.
				If iCustomMethodResult.Success = False Then
					isSuccess = False
					If iCustomMethodResult.HasMessage Then
						MessageBoxHelper.ShowOK(iCustomMethodResult.UserMessage, False)
					End If
				End If

				' True when navigation succeeded or returned no failure.
				Return isSuccess
			End With

		End Function

#End Region

#Region "Properties"

		''' <summary>
		''' Returns the State from the most recent RefreshState; before the first refresh, it is the
		''' field's default value.
		''' </summary>
		Friend ReadOnly Property CurrentState() As State
			Get
				Return _currentState
			End Get
		End Property
#End Region

	End Class

End Namespace
