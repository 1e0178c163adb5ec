' Drives an editor dialog for a sales order line's stock cage and stock layer location names. It
' loads the line's read-only details, tracks edits, decides which controls are shown or enabled,
' and saves. Every member works through the shared configuration object, which supplies the
' controls (Fields), the data binder and its dirty flag, the custom-method hooks and the dialog
' form. Two permission layers drive the controls: Main_RefreshControlPermissions sets the modal
' layer for Save and Cancel from the dirty and validity checks, and RefreshState sets the state
' layer from the State snapshot built by GetState; ApplyPermissionType then applies the result.
' Saving runs PreSave and Save, then close or refresh handling, then PostSave, which recalculates
' dispatch totals and runs the navigation hook.
Option Explicit On
Option Infer Off

Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Base
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports GALROREN.Main.Screens.SalesOrderLine_StockLayerStockLocationID.Editor

Namespace SalesOrderLine_StockLayerStockLocationID.Editor

''' <summary>
''' Holds no control state of its own beyond the cached State and the last seen dirty flag;
''' everything else is read from and written to the configuration passed to the constructor.
''' </summary>
Public Class BusinessLogic

	' Private fields

	Private ReadOnly _cfg As Configuration
	''' <summary>
	''' Replaced on every RefreshState call; it stays Nothing until RefreshState has run once.
	''' </summary>
	Private _currentState As State
	''' <summary>
	''' Written only by Main_RefreshControlPermissions, where it mirrors the data binder's dirty
	''' flag as of the most recent permission refresh.
	''' </summary>
	Private mIsDirty As Boolean

	' Internal

	Friend ReadOnly Property CurrentState() As State
		Get
			' Returns the snapshot taken at the last RefreshState, so it can lag behind the fields
			' if they change without a state refresh.
			Return _currentState
		End Get
	End Property

	' Internal Event Handlers

	Public Sub New(ByVal config As Configuration)

		' Local values

		_cfg = config

	End Sub
	''' <summary>
	''' Delegates entirely to the per-screen custom method and shows any message it returns; unlike
	''' the other handlers, a failure here is only logged and never aborts the screen.
	''' </summary>
	Public Sub Main_AddStockCageButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)

		' Local values

		Dim F As Fields = _cfg.Fields

		' The whole body, including the message box, sits inside one Try, so an exception raised
		' by either the hook or the display goes to the logging catch below.
		Try
			' Allows the final validation and save code to be customised on a per screen basis
			_cfg.CustomMethodResult = _cfg.CustomMethods.Main_AddStockCageButton_Click(sender, e)
			' A result without a message produces no user feedback at all.
			If _cfg.CustomMethodResult.HasMessage Then
				MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
			End If
		Catch ex As Exception
			' The file path and method name are passed as location text for the log entry.
			MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_StockLayerStockLocationID\SalesOrderLine_StockLayerStockLocationID.Editor\BusinessLogic.vb", "Main_AddStockCageButton_Click")
		End Try

	End Sub
	''' <summary>
	''' Keyboard shortcuts for the editor: F7 and F8 move focus, F11 and F12 only highlight Cancel
	''' or Save, and Alt+C or Alt+S actually press them.
	''' </summary>
	Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)

		' Local values

		Try

			With _cfg

				' In VB the comparison binds tighter than And, so the Alt branches test e.Alt And
				' (e.KeyCode = key).
				If e.KeyCode = Keys.F7 Then
					' F7 and F8 differ only in the Boolean passed here, False for F7 and True for
					' F8.
					_cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
				ElseIf e.KeyCode = Keys.F8 Then
					_cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
				ElseIf e.KeyCode = Keys.F12 Then
					' Only highlights the button; no save happens until the button is clicked or
					' Alt+S is pressed.
					_cfg.Fields.MainSaveButton.Highlight()
				ElseIf e.Alt And e.KeyCode = Keys.S Then
					' Alt+S is ignored unless the save button is currently enabled and visible, so
					' the keyboard cannot bypass the permission logic in
					' Main_RefreshControlPermissions and RefreshState.
					If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.EnabledAndVisible Then
						' Focus moves to the button before the click handler runs, as it would
						' with a mouse click.
						.Fields.MainSaveButton.Select()
						' Nothing is passed for sender and event args because MainSaveButton_Click
						' never reads them.
						.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
					End If
				ElseIf e.KeyCode = Keys.F11 Then
					_cfg.Fields.MainCancelButton.Highlight()
				ElseIf e.Alt And e.KeyCode = Keys.C Then
					' Alt+C also checks the button's permission first, even though
					' Main_RefreshControlPermissions always sets Cancel's modal permission to
					' enabled and visible.
					If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.EnabledAndVisible Then
						.Fields.MainCancelButton.Select()
						' The cancel handler closes the dialog immediately, even when the form is
						' dirty.
						.BusinessLogic.CancelButton_Click(Nothing, Nothing)
					End If
				End If

			End With

		Catch ex As ScreenDataException

			' A ScreenDataException carries its own parameter text and user message, which are
			' passed through so the abort shows them.
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_StockLayerStockLocationID\SalesOrderLine_StockLayerStockLocationID.Editor\BusinessLogic.vb", "KeyDown")

		Catch ex As Exception

			' For any other exception only the exception itself and its location are recorded.
			_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_StockLayerStockLocationID\SalesOrderLine_StockLayerStockLocationID.Editor\BusinessLogic.vb", "KeyDown")

		Finally

			' Runs after either catch, or after normal completion, and escalates to the main form
			' whenever the configuration's abort flag is set.
			If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)

		End Try

	End Sub
	''' <summary>
	''' Reloads every derived value for the selected sales order line whenever its ID changes. It
	''' does not mark the form dirty, so loading a line never enables Save by itself.
	''' </summary>
	Public Sub SalesOrderLineID_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		' Each assignment below calls Get again with the same ID and reads one column from that
		' result with GetSingleValue.
		Try

			' Local Values

			Dim F As Fields = _cfg.Fields

			' When SalesOrderLineID has no value, every integer and string field becomes Nothing.
			' Example: clearing the ID sets AssetID, LocationID and the text boxes to Nothing.
			F.AssetID = If(F.SalesOrderLineID.HasValue, APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(F.SalesOrderLineID, Nothing).GetSingleValue(Of System.Nullable(Of Integer))(SalesOrderLine_StockLayerStockLocationEditor.Fields.ASSETID, True), Nothing)
			F.AssetInstanceID = If(F.SalesOrderLineID.HasValue, APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(F.SalesOrderLineID, Nothing).GetSingleValue(Of System.Nullable(Of Integer))(SalesOrderLine_StockLayerStockLocationEditor.Fields.ASSETINSTANCEID, True), Nothing)
			F.DeliveryPalletStockLocationID = If(F.SalesOrderLineID.HasValue, APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(F.SalesOrderLineID, Nothing).GetSingleValue(Of System.Nullable(Of Integer))(SalesOrderLine_StockLayerStockLocationEditor.Fields.DELIVERYPALLETSTOCKLOCATIONID, True), Nothing)
			F.DeliveryPalletStockLocationName = If(F.SalesOrderLineID.HasValue, APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(F.SalesOrderLineID, Nothing).GetSingleValue(Of String)(SalesOrderLine_StockLayerStockLocationEditor.Fields.DELIVERYPALLETSTOCKLOCATIONNAME, True), Nothing)
			F.DispatchOrderID = If(F.SalesOrderLineID.HasValue, APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(F.SalesOrderLineID, Nothing).GetSingleValue(Of System.Nullable(Of Integer))(SalesOrderLine_StockLayerStockLocationEditor.Fields.DISPATCHORDERID, True), Nothing)
			' The Boolean flags are wrapped in Nullable so both branches of If share a type; with
			' no line ID they become False rather than Nothing, which is what GetState and
			' PostSave then compare against.
			F.HasCheckInPhoto = If(F.SalesOrderLineID.HasValue, New System.Nullable(Of Boolean)(APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(F.SalesOrderLineID, Nothing).GetSingleValue(Of Boolean)(SalesOrderLine_StockLayerStockLocationEditor.Fields.HASCHECKINPHOTO, True)), New System.Nullable(Of Boolean)(False))
			' HasDispatchOrderID and DispatchOrderID loaded here are the inputs PostSave uses to
			' decide whether to recalculate dispatch totals.
			F.HasDispatchOrderID = If(F.SalesOrderLineID.HasValue, New System.Nullable(Of Boolean)(APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(F.SalesOrderLineID, Nothing).GetSingleValue(Of Boolean)(SalesOrderLine_StockLayerStockLocationEditor.Fields.HASDISPATCHORDERID, True)), New System.Nullable(Of Boolean)(False))
			' IsConveyor and IsGasRegulator loaded here feed GetState, but this handler does not
			' call RefreshState itself.
			F.IsConveyor = If(F.SalesOrderLineID.HasValue, New System.Nullable(Of Boolean)(APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(F.SalesOrderLineID, Nothing).GetSingleValue(Of Boolean)(SalesOrderLine_StockLayerStockLocationEditor.Fields.ISCONVEYOR, True)), New System.Nullable(Of Boolean)(False))
			F.IsDispatchLayer = If(F.SalesOrderLineID.HasValue, New System.Nullable(Of Boolean)(APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(F.SalesOrderLineID, Nothing).GetSingleValue(Of Boolean)(SalesOrderLine_StockLayerStockLocationEditor.Fields.ISDISPATCHLAYER, True)), New System.Nullable(Of Boolean)(False))
			F.IsGasRegulator = If(F.SalesOrderLineID.HasValue, New System.Nullable(Of Boolean)(APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(F.SalesOrderLineID, Nothing).GetSingleValue(Of Boolean)(SalesOrderLine_StockLayerStockLocationEditor.Fields.ISGASREGULATOR, True)), New System.Nullable(Of Boolean)(False))
			F.IsReverseRepairChildAssetReq = If(F.SalesOrderLineID.HasValue, New System.Nullable(Of Boolean)(APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(F.SalesOrderLineID, Nothing).GetSingleValue(Of Boolean)(SalesOrderLine_StockLayerStockLocationEditor.Fields.ISREVERSEREPAIRCHILDASSETREQ, True)), New System.Nullable(Of Boolean)(False))
			F.LocationID = If(F.SalesOrderLineID.HasValue, APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(F.SalesOrderLineID, Nothing).GetSingleValue(Of System.Nullable(Of Integer))(SalesOrderLine_StockLayerStockLocationEditor.Fields.LOCATIONID, True), Nothing)
			F.NoOfCaps = If(F.SalesOrderLineID.HasValue, APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(F.SalesOrderLineID, Nothing).GetSingleValue(Of System.Nullable(Of Integer))(SalesOrderLine_StockLayerStockLocationEditor.Fields.NOOFCAPS, True), Nothing)
			' TrafficLightID and WorkflowTypeTrafficLightID are the values ApplyTrafficLight uses
			' to colour the asset status and workflow type boxes.
			F.TrafficLightID = If(F.SalesOrderLineID.HasValue, APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(F.SalesOrderLineID, Nothing).GetSingleValue(Of System.Nullable(Of Integer))(SalesOrderLine_StockLayerStockLocationEditor.Fields.TRAFFICLIGHTID, True), Nothing)
			F.WorkflowTypeTrafficLightID = If(F.SalesOrderLineID.HasValue, APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(F.SalesOrderLineID, Nothing).GetSingleValue(Of System.Nullable(Of Integer))(SalesOrderLine_StockLayerStockLocationEditor.Fields.WORKFLOWTYPETRAFFICLIGHTID, True), Nothing)
			' The display text boxes are written through Value; none of them has a handler in this
			' class that would mark the form dirty.
			F.AssetModelNameTextBox.Value = If(F.SalesOrderLineID.HasValue, APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(F.SalesOrderLineID, Nothing).GetSingleValue(Of String)(SalesOrderLine_StockLayerStockLocationEditor.Fields.ASSETMODELNAME, True), Nothing)
			F.AssetStatusNameTextBox.Value = If(F.SalesOrderLineID.HasValue, APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(F.SalesOrderLineID, Nothing).GetSingleValue(Of String)(SalesOrderLine_StockLayerStockLocationEditor.Fields.ASSETSTATUSNAME, True), Nothing)
			F.AssetTypeNameTextBox.Value = If(F.SalesOrderLineID.HasValue, APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(F.SalesOrderLineID, Nothing).GetSingleValue(Of String)(SalesOrderLine_StockLayerStockLocationEditor.Fields.ASSETTYPENAME, True), Nothing)
			F.CompositeOwnerClientNameTextBox.Value = If(F.SalesOrderLineID.HasValue, APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(F.SalesOrderLineID, Nothing).GetSingleValue(Of String)(SalesOrderLine_StockLayerStockLocationEditor.Fields.COMPOSITEOWNERCLIENTNAME, True), Nothing)
			F.ConsignmentClientNameTextBox.Value = If(F.SalesOrderLineID.HasValue, APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(F.SalesOrderLineID, Nothing).GetSingleValue(Of String)(SalesOrderLine_StockLayerStockLocationEditor.Fields.CONSIGNMENTCLIENTNAME, True), Nothing)
			F.CriticalFailureCategoryNameTextBox.Value = If(F.SalesOrderLineID.HasValue, APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(F.SalesOrderLineID, Nothing).GetSingleValue(Of String)(SalesOrderLine_StockLayerStockLocationEditor.Fields.CRITICALFAILURECATEGORYNAME, True), Nothing)
			F.ModelGroupNameTextBox.Value = If(F.SalesOrderLineID.HasValue, APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(F.SalesOrderLineID, Nothing).GetSingleValue(Of String)(SalesOrderLine_StockLayerStockLocationEditor.Fields.MODELGROUPNAME, True), Nothing)
			F.ParentStockLocationFullNameTextBox.Value = If(F.SalesOrderLineID.HasValue, APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(F.SalesOrderLineID, Nothing).GetSingleValue(Of String)(SalesOrderLine_StockLayerStockLocationEditor.Fields.PARENTSTOCKLOCATIONFULLNAME, True), Nothing)
			F.ReturnReasonNameTextBox.Value = If(F.SalesOrderLineID.HasValue, APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(F.SalesOrderLineID, Nothing).GetSingleValue(Of String)(SalesOrderLine_StockLayerStockLocationEditor.Fields.RETURNREASONNAME, True), Nothing)
			F.ServiceContractFullNameTextBox.Value = If(F.SalesOrderLineID.HasValue, APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(F.SalesOrderLineID, Nothing).GetSingleValue(Of String)(SalesOrderLine_StockLayerStockLocationEditor.Fields.SERVICECONTRACTFULLNAME, True), Nothing)
			F.StockLocationFullNameTextBox.Value = If(F.SalesOrderLineID.HasValue, APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(F.SalesOrderLineID, Nothing).GetSingleValue(Of String)(SalesOrderLine_StockLayerStockLocationEditor.Fields.STOCKLOCATIONFULLNAME, True), Nothing)
			F.WorkFlowTypeNameTextBox.Value = If(F.SalesOrderLineID.HasValue, APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.Get(F.SalesOrderLineID, Nothing).GetSingleValue(Of String)(SalesOrderLine_StockLayerStockLocationEditor.Fields.WORKFLOWTYPENAME, True), Nothing)

		Catch ex As ScreenDataException

			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_StockLayerStockLocationID\SalesOrderLine_StockLayerStockLocationID.Editor\BusinessLogic.vb", "SalesOrderLineID_TextChanged")

		Catch ex As Exception

			_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_StockLayerStockLocationID\SalesOrderLine_StockLayerStockLocationID.Editor\BusinessLogic.vb", "SalesOrderLineID_TextChanged")

		Finally

			If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)

		End Try

	End Sub
	''' <summary>
	''' An edit to the layer count only affects dirtiness and the Save and Cancel buttons; it calls
	''' no RefreshState because none of GetState's inputs read this box.
	''' </summary>
	Public Sub LayerCountTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)

		' The dirty flag must be set before Main_RefreshControlPermissions runs, because that
		' method reads it to decide whether Save is enabled.
		Try

			' Local values

			Dim F As Fields = _cfg.Fields

			' Flag the form as being dirty, i.e. that its contents have changed
			_cfg.DataBinder.IsDirty = True

			' Apply appropriate permission to controls
			Main_RefreshControlPermissions(UserInteractionType.ValueChanged)

		Catch ex As ScreenDataException

			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_StockLayerStockLocationID\SalesOrderLine_StockLayerStockLocationID.Editor\BusinessLogic.vb", "LayerCountTextBox_TextChanged")

		Catch ex As Exception

			_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_StockLayerStockLocationID\SalesOrderLine_StockLayerStockLocationID.Editor\BusinessLogic.vb", "LayerCountTextBox_TextChanged")

		Finally

			If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)

		End Try

	End Sub
	''' <summary>
	''' Any change to the cage name invalidates the chosen layer, marks the form dirty, and rebuilds
	''' both permission layers.
	''' </summary>
	Public Sub StockCageStockLocationNameTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)

		' RefreshState is needed here because GetState reads this box's value in its last
		' condition, so a change can hide or show the layer box for gas regulators.
		Try

			' Local values

			Dim F As Fields = _cfg.Fields

			' Together the two checks clear the layer name whatever the new cage value is.
			' Main_IsValid then returns False and Save stays disabled until a layer name is
			' entered again.
			If F.StockCageStockLocationNameTextBox.Value Is Nothing Then
				F.StockLayerStockLocationNameTextBox.Value = Nothing
			End If
			If F.StockCageStockLocationNameTextBox.Value IsNot Nothing Then
				F.StockLayerStockLocationNameTextBox.Value = Nothing
			End If

			' Flag the form as being dirty, i.e. that its contents have changed
			_cfg.DataBinder.IsDirty = True

			' Apply appropriate permission to controls
			Main_RefreshControlPermissions(UserInteractionType.ValueChanged)

			' Set the control states
			RefreshState()

		Catch ex As ScreenDataException

			' The abort path is the same as in the other handlers; only the method name in the
			' location text differs.
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_StockLayerStockLocationID\SalesOrderLine_StockLayerStockLocationID.Editor\BusinessLogic.vb", "StockCageStockLocationNameTextBox_TextChanged")

		Catch ex As Exception

			_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_StockLayerStockLocationID\SalesOrderLine_StockLayerStockLocationID.Editor\BusinessLogic.vb", "StockCageStockLocationNameTextBox_TextChanged")

		Finally

			If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)

		End Try

	End Sub
	''' <summary>
	''' Marks the form dirty and re-evaluates Save and Cancel; entering a layer after a cage is what
	''' can make Main_IsValid true.
	''' </summary>
	Public Sub StockLayerStockLocationNameTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)

		' No state refresh follows, since the layer name is not among GetState's inputs.
		Try

			' Local values

			Dim F As Fields = _cfg.Fields

			' Flag the form as being dirty, i.e. that its contents have changed
			_cfg.DataBinder.IsDirty = True

			' Apply appropriate permission to controls
			Main_RefreshControlPermissions(UserInteractionType.ValueChanged)

		Catch ex As ScreenDataException

			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_StockLayerStockLocationID\SalesOrderLine_StockLayerStockLocationID.Editor\BusinessLogic.vb", "StockLayerStockLocationNameTextBox_TextChanged")

		Catch ex As Exception

			_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_StockLayerStockLocationID\SalesOrderLine_StockLayerStockLocationID.Editor\BusinessLogic.vb", "StockLayerStockLocationNameTextBox_TextChanged")

		Finally

			If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)

		End Try

	End Sub
	''' <summary>
	''' Behaves like the layer count handler: dirty flag first, then the modal permission refresh.
	''' </summary>
	Public Sub SuggestedParentStockLocationFullNameTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)

		' A change here does not alter visibility, because GetState does not read this box.
		Try

			' Local values

			Dim F As Fields = _cfg.Fields

			' Flag the form as being dirty, i.e. that its contents have changed
			_cfg.DataBinder.IsDirty = True

			' Apply appropriate permission to controls
			Main_RefreshControlPermissions(UserInteractionType.ValueChanged)

		Catch ex As ScreenDataException

			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_StockLayerStockLocationID\SalesOrderLine_StockLayerStockLocationID.Editor\BusinessLogic.vb", "SuggestedParentStockLocationFullNameTextBox_TextChanged")

		Catch ex As Exception

			_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_StockLayerStockLocationID\SalesOrderLine_StockLayerStockLocationID.Editor\BusinessLogic.vb", "SuggestedParentStockLocationFullNameTextBox_TextChanged")

		Finally

			If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)

		End Try

	End Sub
	''' <summary>
	''' Runs the custom validation hook only when the cage text actually changed since the last
	''' reset, so leaving the box untouched costs no call.
	''' </summary>
	Public Sub StockCageStockLocationNameTextBox_Validated(ByVal sender As Object, ByVal e As System.EventArgs)

		' The Try covers both the hook call and the reset of the previous text.
		Try

			' Local values

			Dim F As Fields = _cfg.Fields

			' Confirm the text value has changed before invoking the custom Validate method

			If F.StockCageStockLocationNameTextBox.HasTextChanged Then

				' Allows the final data validation code to be customised on a per screen basis
				_cfg.CustomMethodResult = _cfg.CustomMethods.StockCageStockLocationNameTextBox_Validated(sender, e)
				' A result flagged as a screen data exception is rethrown so the catch below
				' aborts and closes the screen; otherwise any message is only shown.
				If _cfg.CustomMethodResult.IsScreenDataException Then
					' When this throws, ResetPrevText is skipped, so the stored previous text
					' stays as it was.
					Throw New ScreenDataException(_cfg.CustomMethodResult)
				ElseIf _cfg.CustomMethodResult.HasMessage Then
					MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
				End If

				' Reset previous text value
				F.StockCageStockLocationNameTextBox.ResetPrevText()

			End If

		Catch ex As ScreenDataException

			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_StockLayerStockLocationID\SalesOrderLine_StockLayerStockLocationID.Editor\BusinessLogic.vb", "StockCageStockLocationNameTextBox_Validated")

		Catch ex As Exception

			_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_StockLayerStockLocationID\SalesOrderLine_StockLayerStockLocationID.Editor\BusinessLogic.vb", "StockCageStockLocationNameTextBox_Validated")

		Finally

			If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)

		End Try

	End Sub
	''' <summary>
	''' Sets only the modal permission layer for Save and Cancel; the state layer is left to
	''' RefreshState. The gridName parameter is not read.
	''' </summary>
	Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)

		' Local values

		Dim F As Fields = _cfg.Fields
		' The data binder's flag is the source of truth; the edit handlers set it before calling
		' here.
		Dim IsDirty As Boolean = _cfg.DataBinder.IsDirty
		Dim DataIsValid As Boolean = True

		' Validity is recomputed on every call from the current cage and layer values.
		If Main_IsValid() = False Then

			DataIsValid = False

		End If

		' Only records the flag; nothing in this class reads mIsDirty afterwards.
		If IsDirty <> mIsDirty Then

			mIsDirty = IsDirty

		End If

		' Save is enabled only when there are unsaved edits and both names are filled. Example:
		' dirty with a cage name but a blank layer gives DisabledAndVisible.
		If IsDirty AndAlso DataIsValid <> False Then

			' Enabled

			F.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.EnabledAndVisible

		Else

			' Disabled

			F.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.DisabledAndVisible

		End If

		' A clean form gets the button's default caption back, and a dirty one shows Cancel with
		' an Alt+C access key.
		If Not IsDirty Then

			F.MainCancelButton.ResetCaption()

		Else

			F.MainCancelButton.Caption = "&Cancel"

		End If

		' Cancel is always enabled and visible at the modal level, whether or not the form is
		' dirty.
		F.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.EnabledAndVisible

	End Sub
	''' <summary>
	''' The form is valid only when both the stock cage name and the stock layer name have a value;
	''' either one being Nothing gives False.
	''' </summary>
	Public Function Main_IsValid() As Boolean

		' Local values

		Dim F As Fields = _cfg.Fields

		If F.StockCageStockLocationNameTextBox.Value Is Nothing Then

			Return False

		ElseIf F.StockLayerStockLocationNameTextBox.Value Is Nothing Then

			Return False

		Else

			Return True

		End If

	End Function

	' Protected Methods

	Protected Function GetState() As State

		' Builds a fresh State from the current field values every time; nothing is cached here.
		With _cfg.Fields

			' Passes, in order: no line ID, has line ID, no line ID again, a suggested cage ID is
			' present, IsConveyor matches True, IsGasRegulator matches True, and gas regulator
			' with the cage name's internal flag matching False and a cage name entered.
			Return New State(Not .SalesOrderLineID.HasValue, .SalesOrderLineID.HasValue, Not .SalesOrderLineID.HasValue, .SuggestedStockCageStockLocationID.HasValue, GeneralHelpers.ExactMatch(.IsConveyor, New System.Nullable(Of Boolean)(True)), GeneralHelpers.ExactMatch(.IsGasRegulator, New System.Nullable(Of Boolean)(True)), GeneralHelpers.ExactMatch(.IsGasRegulator, New System.Nullable(Of Boolean)(True)) AndAlso GeneralHelpers.ExactMatch(.StockCageStockLocationName_IsInternal, New System.Nullable(Of Boolean)(False)) AndAlso .StockCageStockLocationNameTextBox.Value IsNot Nothing)

		End With

	End Function

	' Public Methods

	Public Sub RefreshState()

		' Recomputes the state snapshot and reapplies the state permission layer to the editable
		' controls and both action buttons.
		Try

			' The State is refreshed first, because every rule below reads CurrentState.
			With _cfg.Fields

				' Refresh current state
				_currentState = GetState()

				' Set the default permission states
				.MainSaveButton.ControlPermissions.ResetState()
				' Each control's state layer is reset before the rules run, so a restriction from
				' an earlier state does not stick after its condition clears.
				.LayerCountTextBox.ControlPermissions.ResetState()
				.StockCageStockLocationNameTextBox.ControlPermissions.ResetState()
				.StockLayerStockLocationNameTextBox.ControlPermissions.ResetState()
				.SuggestedParentStockLocationFullNameTextBox.ControlPermissions.ResetState()
				.Main_AddStockCageButton.ControlPermissions.ResetState()

				' Loop through all controls and apply state changes
				If CurrentState.HasNoSalesOrderLineID Then
					' Several rules can hit the same control, but each writes the same value for
					' that control, so their order does not matter. Example: a conveyor line with
					' a suggested cage hides the layer count either way.
					.LayerCountTextBox.ControlPermissions.StatePermissionType = PermissionType.DisabledAndInvisible
				End If
				' With a suggested cage ID present, the layer count and the suggested parent
				' location are hidden, and the add-cage button is disabled but still shown.
				If CurrentState.HasSuggestedStockCageStockLocationID Then
					.LayerCountTextBox.ControlPermissions.StatePermissionType = PermissionType.DisabledAndInvisible
				End If
				' A conveyor line hides the layer count, cage, layer, suggested parent and the
				' Save button; the add-cage button is not affected by this flag.
				If CurrentState.IsConveyor Then
					.LayerCountTextBox.ControlPermissions.StatePermissionType = PermissionType.DisabledAndInvisible
				End If
				If CurrentState.IsGasRegulator Then
					.LayerCountTextBox.ControlPermissions.StatePermissionType = PermissionType.DisabledAndInvisible
				End If
				' Without a sales order line every editable box is hidden, and the add-cage button
				' is disabled but left visible.
				If CurrentState.HasNoSalesOrderLineID Then
					.StockCageStockLocationNameTextBox.ControlPermissions.StatePermissionType = PermissionType.DisabledAndInvisible
				End If
				If CurrentState.IsConveyor Then
					.StockCageStockLocationNameTextBox.ControlPermissions.StatePermissionType = PermissionType.DisabledAndInvisible
				End If
				If CurrentState.HasNoSalesOrderLineID Then
					.StockLayerStockLocationNameTextBox.ControlPermissions.StatePermissionType = PermissionType.DisabledAndInvisible
				End If
				If CurrentState.IsConveyor Then
					.StockLayerStockLocationNameTextBox.ControlPermissions.StatePermissionType = PermissionType.DisabledAndInvisible
				End If
				' For gas regulators the layer box is hidden only when the cage is not internal
				' and a cage name is entered, so a blank cage keeps it visible.
				If CurrentState.IsGasRegulatorAndNotStockCageStockLocationName_IsInternal Then
					.StockLayerStockLocationNameTextBox.ControlPermissions.StatePermissionType = PermissionType.DisabledAndInvisible
				End If
				If CurrentState.HasNoSalesOrderLineID Then
					.SuggestedParentStockLocationFullNameTextBox.ControlPermissions.StatePermissionType = PermissionType.DisabledAndInvisible
				End If
				If CurrentState.HasSuggestedStockCageStockLocationID Then
					.SuggestedParentStockLocationFullNameTextBox.ControlPermissions.StatePermissionType = PermissionType.DisabledAndInvisible
				End If
				If CurrentState.IsConveyor Then
					.SuggestedParentStockLocationFullNameTextBox.ControlPermissions.StatePermissionType = PermissionType.DisabledAndInvisible
				End If
				' Save is the only action button a state rule can hide; Cancel gets no state rule
				' here.
				If CurrentState.IsConveyor Then
					.MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.DisabledAndInvisible
				End If
				If CurrentState.HasNoSalesOrderLineID Then
					' Unlike the text boxes, the add-cage button stays visible when restricted and
					' is only disabled.
					.Main_AddStockCageButton.ControlPermissions.StatePermissionType = PermissionType.DisabledAndVisible
				End If
				If CurrentState.HasSuggestedStockCageStockLocationID Then
					.Main_AddStockCageButton.ControlPermissions.StatePermissionType = PermissionType.DisabledAndVisible
				End If

				' Apply the most restrictive permission (Visible/Enabled ? Visible/ReadOnly ? Visible/Disabled ? Invisible/Disabled) to each field
				.LayerCountTextBox.ControlPermissions.ApplyPermissionType()
				' Applying after all rules have run lets each control combine its state layer with
				' whatever modal layer was set earlier.
				.StockCageStockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
				.StockLayerStockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
				.SuggestedParentStockLocationFullNameTextBox.ControlPermissions.ApplyPermissionType()
				.Main_AddStockCageButton.ControlPermissions.ApplyPermissionType()
				.MainSaveButton.ControlPermissions.ApplyPermissionType()

			End With

		Catch ex As ScreenDataException

			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_StockLayerStockLocationID\SalesOrderLine_StockLayerStockLocationID.Editor\BusinessLogic.vb", "RefreshState")

		Catch ex As Exception

			_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_StockLayerStockLocationID\SalesOrderLine_StockLayerStockLocationID.Editor\BusinessLogic.vb", "RefreshState")

		Finally

			If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)

		End Try

	End Sub
	''' <summary>
	''' Saves only when the Save button is currently enabled and the data binder's PreSave check
	''' passes; AndAlso skips PreSave entirely when the button is disabled.
	''' </summary>
	Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)

		' Local values

		Dim IsValid As Boolean = True
		' Set only after a successful save; it is the sole condition for running PostSave.
		Dim NextDatasetLoaded As Boolean = False

		With _cfg.Fields

			' A failed PreSave leaves the form untouched, with no save, refresh or post-save step.
			If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.EnabledAndVisible AndAlso _cfg.DataBinder.Main_PreSave Then

				' The Boolean result of the save decides every step that follows.
				Dim SaveResult As Boolean = _cfg.DataBinder.Main_Save

				' Was the save operation successful
				If SaveResult Then

					' Perform any post-save operations. Wherever possible we try to carry on even due to errors in this code
					NextDatasetLoaded = True

				End If

				' IsValid starts True and is not changed in this method, so in practice this
				' branch depends on SaveResult alone.
				If SaveResult And IsValid Then

					' With close-on-save, setting DialogResult to OK closes the dialog.
					If _cfg.IsCloseOnSave Then

						' Close form
						_cfg.DialogForm.DialogResult = DialogResult.OK

					Else

						' When neither close-on-save nor reset-on-save is set, the same line is
						' reloaded by copying its ID into the spawn parameters before refreshing.
						If Not _cfg.IsResetOnSave Then

							' Refresh and continue modifying current record
							_cfg.IsInitialised = False

							' Without this copy the refresh would not reopen the line that was
							' just saved.
							_cfg.SpawnParameters.SalesOrderLineID = .SalesOrderLineID
							_cfg.Refresh()

						End If

					End If

				End If

				' PostSave runs after the close or refresh handling above, and its returned
				' Boolean is discarded here.
				If NextDatasetLoaded Then

					' Perform any post-save operations.
					' Wherever possible we try to carry on even due to errors in this code.
					' This call is only made once we have handled any particular SaveResult
					' processing such as form closure, refresh, etc.

					_cfg.BusinessLogic.PostSave()

				End If

				' The reset refresh runs after PostSave and copies no ID back, unlike the
				' keep-editing refresh above. This check does not look at close-on-save.
				If SaveResult And IsValid AndAlso _cfg.IsResetOnSave Then

					' Refresh and continue modifying current record
					_cfg.IsInitialised = False

					_cfg.Refresh()

				End If

			End If

		End With

	End Sub
	''' <summary>
	''' Closes the dialog with Cancel without saving or checking the dirty flag; any unsaved edits
	''' are discarded.
	''' </summary>
	Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)

		' Local values

		' ReSharper disable once UnusedVariable
		Dim F As Fields = _cfg.Fields

		' Close form
		_cfg.DialogForm.DialogResult = DialogResult.Cancel
		' Close is called explicitly after setting DialogResult.
		_cfg.DialogForm.Close()

	End Sub

	' Perform any post-save logic here if required

#Region "Post save stuff"

	''' <summary>
	''' Colours the asset status and workflow type boxes from their traffic light IDs, first
	''' resetting each to the default colours so a cleared ID leaves no stale colour.
	''' </summary>
	Friend Sub ApplyTrafficLight()

		' Local values

		Dim F As Fields = _cfg.Fields

		' Asset Status Name

		' Reset the label to its original state so that its returned to its original wording etc.
		F.AssetStatusNameTextBox.ForeColor = Nothing
		' The fixed index 12 gives the background used when no traffic light ID is set.
		F.AssetStatusNameTextBox.ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(12)

		' Only a non-null ID overrides the defaults; the foreground and background both come from
		' the same ID.
		If F.TrafficLightID.HasValue Then

			F.AssetStatusNameTextBox.ForeColor = TrafficLightHelper.TrafficLightFGColour(F.TrafficLightID.Value)
			F.AssetStatusNameTextBox.ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(F.TrafficLightID.Value)

		End If

		' The permissions are applied again after the colours change, for each box in turn.
		F.AssetStatusNameTextBox.ControlPermissions.ApplyPermissionType()

		' Workflow Type Name

		' Reset the label to its original state so that its returned to its original wording etc.
		F.WorkFlowTypeNameTextBox.ForeColor = Nothing
		F.WorkFlowTypeNameTextBox.ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(12)

		If F.WorkflowTypeTrafficLightID.HasValue Then

			F.WorkFlowTypeNameTextBox.ForeColor = TrafficLightHelper.TrafficLightFGColour(F.WorkflowTypeTrafficLightID.Value)
			F.WorkFlowTypeNameTextBox.ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(F.WorkflowTypeTrafficLightID.Value)

		End If

		F.WorkFlowTypeNameTextBox.ControlPermissions.ApplyPermissionType()

	End Sub

	''' <summary>
	''' Runs after a successful save: recalculates dispatch order totals when the line belongs to
	''' one, then runs the custom navigation hook. Returns False if either step fails.
	''' </summary>
	Friend Function PostSave() As Boolean

		' Local values

		Dim Result As ProcResult
		' Kept separate from the configuration's shared CustomMethodResult so this call does not
		' overwrite it.
		Dim CustomMethodResult As ICustomMethodResult
		Dim IsSuccess As Boolean = True

		' Allows the post-save procedures to be customised on a per screen basis
		With _cfg.Fields

			' GetValueOrDefault treats a Nothing flag as False, so a line with no dispatch order
			' skips the recalculation.
			If .HasDispatchOrderID.GetValueOrDefault Then

				' TOTAL SALES ORDER LINES
				Result = APSV.DataLayer.DispatchOrder_CalcTotals.Execute(.DispatchOrderID, False, Nothing)
				' A failed recalculation does not stop the navigation hook below; it only marks
				' the overall result as failed.
				If Not Result.Success Then
					IsSuccess = False
					' Validation failures are shown to the user but not logged; any other failure
					' is logged as well.
					If Result.IsNotValidation Then
						MainForm.LogScreenProcResultError(Result, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_StockLayerStockLocationID\SalesOrderLine_StockLayerStockLocationID.Editor\BusinessLogic.vb", "PostSave")
					End If
					' The message box is shown for every failed result, validation or not.
					MessageBoxHelper.ShowOK(Result.UserErrorMessage(Nothing, Nothing), False)
				End If

			End If

		End With

		' Allows the final navigation to be customised on a per screen basis
		CustomMethodResult = _cfg.CustomMethods.NextScreenNavigation(Nothing, Nothing)
		' A failed hook forces False even when it has no message, so success cannot be reported
		' after the hook has failed.
		If Not CustomMethodResult.Success Then
			' Prevents the custom system from overriding the success code and allows us to return an error even if the UserMessage is blank
			IsSuccess = False
			' Display any warning to the user if necessary
			If CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(CustomMethodResult.UserMessage, False)
		End If

		' False if either the totals recalculation or the navigation hook failed; True otherwise.
		Return IsSuccess

	End Function

#End Region

End Class

End Namespace
