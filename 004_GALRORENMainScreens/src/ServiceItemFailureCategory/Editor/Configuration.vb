' Sets up and runs a modal editor for one service item failure category. Initialise stores the
' spawn parameters, sizes and titles the dialog, and checks the user's "Service Contracts"
' permission. It then builds the fields, data binder, business logic, controller and view, passing
' each one this object so they share its state. ShowScreen must follow Initialise: it clears
' cached screen data, refreshes, sets the save button as the dialog's accept button and marks the
' screen initialised. Any exception during setup or refresh sets abort-and-close, and the main
' form is then told of a critical error.
Imports System.Windows.Forms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports Telerik.WinControls.UI

Namespace ServiceItemFailureCategory.Editor
Public Class Configuration
	Inherits RalnoRo.WinForms.Base.Configuration

	Private _view As View
	Private _dataBinder As DataBinder
	Private _businessLogic As BusinessLogic
	Private _controller As Controller

	Public Sub New()
		' Every new Configuration starts with close-on-save on and reset-on-save off.
		IsCloseOnSave = True
		IsResetOnSave = False
	End Sub

	Public Property SpawnParameters As SpawnParameters

	Friend Property IsCloseOnSave As Boolean

	Friend Property IsResetOnSave As Boolean

	Friend Overloads ReadOnly Property Fields As Fields
		Get
			' Casts the base-class field store to this screen's Fields type; it is Nothing until
			' Initialise has created it.
			Return CType(_fields, Fields)
		End Get
	End Property

	Friend Overloads ReadOnly Property BusinessLogic As BusinessLogic
		Get
			Return _businessLogic
		End Get
	End Property

	Friend Overloads ReadOnly Property DataBinder As DataBinder
		Get
			Return _dataBinder
		End Get
	End Property

	Friend Overloads ReadOnly Property Screen As Object
		Get
			' Because Screen is typed Object, the calls made on it (ActiveControl, GetNextControl,
			' SelectNextControl) are bound at run time.
			Return DialogForm
		End Get
	End Property

	Friend Overloads ReadOnly Property IsCancelButtonActive As Boolean
		Get
			Return Screen.ActiveControl.Name = "CancelButton"
		End Get
	End Property

	''' <summary>
	''' Geminination Pattern
	''' </summary>
	Public Overrides Sub Initialise(parameters As ISpawnParameters)
		' The cast throws if the caller passes a different ISpawnParameters implementation.
		Me.SpawnParameters = CType(parameters, SpawnParameters)
		' Set back to False so that the next Refresh rebinds the controls; ShowScreen sets it to
		' True again.
		IsInitialised = False

		' Clears any abort flag left over from an earlier run, so the Finally check below reacts
		' only to failures in this call.
		ClearAbortAndClose()
		DialogWidth = 520
		DialogHeight = 487

		ScreenName = "ServiceItemFailureCategory.Editor"
		ScreenTitle = "Service Step Failure Category"

		' The permission check runs before any component is built, so on AccessDenied the method
		' returns with nothing constructed and skips the Try block.
		Dim PermissionType As PermissionType = WFSV.CurrentUser.SecurityContext.GetPermissionType("Service Contracts", False)
		If PermissionType = PermissionType.AccessDenied Then
			AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Service Contracts"), "You do not have permission to access to this screen", "Initialise")
			Return
		End If


		' Each component is created only once, so a later Initialise reuses them. Controller comes
		' after Fields and BusinessLogic because its constructor subscribes to their members.
		Try
			If _fields Is Nothing Then
				_fields = New Fields(Me)
			End If
			If _dataBinder Is Nothing Then
				_dataBinder = New DataBinder(Me)
			End If
			If _businessLogic Is Nothing Then
				_businessLogic = New BusinessLogic(Me)
			End If
			If _controller Is Nothing Then
				_controller = New Controller(Me)
			End If
			If _view Is Nothing Then
				_view = New View(Me)
			End If

		Catch ex As ScreenDataException
			' A ScreenDataException carries extra parameter text and a user message; any other
			' exception is passed on its own.
			SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			SetAbortAndClose(ex)
		Finally
			' Reports a critical error only when a catch block above or a component constructor
			' has flagged an abort.
			If IsAbortAndClose Then
				MainForm.ScreenCriticalError(Me)
			End If
		End Try

	End Sub

	Public Overrides Sub ApplyInitialPermissions()
		Dim screenFields As Fields = CType(_fields, Fields)
		screenFields.FailureTypeIDComboBox.ControlPermissions.ApplyPermissionType()
		screenFields.FailureTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
		screenFields.IsActiveCheckBox.ControlPermissions.ApplyPermissionType()
		screenFields.IsActiveCheckBox_Label.ControlPermissions.ApplyPermissionType()
		screenFields.IsRepairableCheckBox.ControlPermissions.ApplyPermissionType()
		screenFields.IsRepairableCheckBox_Label.ControlPermissions.ApplyPermissionType()
		screenFields.IsWarrantyCheckBox.ControlPermissions.ApplyPermissionType()
		screenFields.IsWarrantyCheckBox_Label.ControlPermissions.ApplyPermissionType()
		screenFields.WarrantyYearTextBox.ControlPermissions.ApplyPermissionType()
		screenFields.WarrantyYearTextBox_Label.ControlPermissions.ApplyPermissionType()
		screenFields.IsPhotoReqOnNonRepairableFailureCheckBox.ControlPermissions.ApplyPermissionType()
		screenFields.IsPhotoReqOnNonRepairableFailureCheckBox_Label.ControlPermissions.ApplyPermissionType()
		screenFields.FailureCategoryIDComboBox.ControlPermissions.ApplyPermissionType()
		screenFields.FailureCategoryIDComboBox_Label.ControlPermissions.ApplyPermissionType()
		screenFields.IsInvoiceAsMajorRepairCheckBox.ControlPermissions.ApplyPermissionType()
		screenFields.IsInvoiceAsMajorRepairCheckBox_Label.ControlPermissions.ApplyPermissionType()
		screenFields.IsInvoiceAsPaintRepairBossCheckBox.ControlPermissions.ApplyPermissionType()
		screenFields.IsInvoiceAsPaintRepairBossCheckBox_Label.ControlPermissions.ApplyPermissionType()
		screenFields.IsInvoiceAsPaintRepairCannisterCheckBox.ControlPermissions.ApplyPermissionType()
		screenFields.IsInvoiceAsPaintRepairCannisterCheckBox_Label.ControlPermissions.ApplyPermissionType()
		screenFields.MainSaveButton.ControlPermissions.ApplyPermissionType()
		screenFields.MainDeleteButton.ControlPermissions.ApplyPermissionType()
	End Sub

	Public Overrides Sub ShowScreen()
		' this next line bypasses the serious issues we have with the screen drawing datasources 
		'this is beause when the datasource changes for screens that are not reparented it causes massive grief
		'this is not detected so the control is not redrawn.  So we must suppress these on buinding to avoid 
		'the issues. and do it manually below.  feels like a telerik bug but hey its not my job to fix it.
		WFSV.IsSuppressEvents = True
		' The cached items are cleared while events are suppressed, so bound controls do not react
		' to the change; Refresh and SetControlInitialValues fill them afterwards.
		SCREENDATA.CacheItem = Nothing
		SCREENDATA.FailureTypeIDComboBox_CACHEITEM = Nothing
		SCREENDATA.FailureCategoryIDComboBox_CACHEITEM = Nothing
		WFSV.IsSuppressEvents = False

		' IsInitialised is still False here, so this first Refresh always rebinds the controls.
		Refresh()
		' Pressing Enter in the dialog triggers the save button.
		DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
		DataBinder.SetControlInitialValues()
		' Set last, so later Refresh calls skip rebinding unless the binder is dirty or the screen
		' data is invalid.
		IsInitialised = True
	End Sub

	''' <summary>
	''' A very common method sometimes called by external processes
	''' It pure refreshes from datasources, so its a very common landing place
	''' for screens  So use with caution.  common use is just to redraw the screen
	''' </summary>
	Public Overrides Sub Refresh()
		Try
			' Rebinds in three cases: on the first show, when the binder has unsaved changes, or
			' when the screen data is invalid; otherwise the controls keep their current values.
			If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then
				_dataBinder.RefreshControls()
			End If
			IsContentShowing = True
			' Permissions are worked out again as for a new state on every refresh, before the
			' subtitle and the state are refreshed.
			_businessLogic.Main_RefreshControlPermissions(UserInteractionType.NewState, Nothing)
			Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle()
			_businessLogic.RefreshState()
			SelectInitialControl()
			If APSV.IsRefreshMenuCount Then
				MainForm.RefreshMenuItems()
			End If
		Catch ex As ScreenDataException
			SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			SetAbortAndClose(ex)
		Finally
			'if we abort we set the screen to not perform any code at all.
			If IsAbortAndClose AndAlso IsNotValidation Then
				MainForm.ScreenCriticalError(Me)
			End If
		End Try
	End Sub

	Public Overrides Function GetScreenView() As LayoutPanel
		Return _view.CreateScreen()
	End Function

	Public Overrides Sub KeyDown( key As KeyEventArgs )
		_businessLogic.KeyDown(key)
	End Sub

	Public Overrides Sub SelectInitialControl()
		' With no initial control set, focus falls back to the first tab stop on the screen.
		If Not InitialControl Is Nothing Then
			InitialControl.Focus()
			InitialControl.Select()
		Else
			SelectFirstControl()
		End If
	End Sub

	Friend Function GetNextControl(ByVal currentControl As Control,
																	ByVal isForward As Boolean, Optional currentIndex As Integer = 0,
																	   Optional limit As Integer = 50) As Control
		Dim ctl As Control
		' Each recursive call counts one step. After limit steps (50 by default) it returns
		' Nothing, which stops the search if no control in the cycle is a tab stop. For example,
		' if the next two controls are not tab stops and the third is, the depth reaches 3 and the
		' third control is returned.
		currentIndex += 1
		If currentIndex > limit Then
			ctl = Nothing
		Else
			' When the form returns Nothing at the end of the tab order, that Nothing is returned
			' as is, with no wrap.
			ctl = CType(Screen.GetNextControl(ctl:=currentControl, forward:=isForward), Control)
			If Not ctl Is Nothing AndAlso ctl.TabStop = False Then
				ctl = GetNextControl(ctl, isForward, currentIndex, limit)
			End If
		End If
		Return ctl
	End Function

	Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
		' Unlike GetNextControl, this moves focus itself, wraps at the end and includes nested
		' controls.
		Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
	End Sub

	Friend Sub SelectFirstControl()
		' Passing the screen itself as the start control selects its first tab stop.
		Screen.SelectNextControl(Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
		'If  active control is a Transaction Date control set cursor to first position
		If TypeOf Screen.ActiveControl Is NonMaskedTextBox Then
			CType(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
		End If
	End Sub


End Class
End Namespace
