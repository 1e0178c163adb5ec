Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common

Namespace ServiceContract.Details
	Partial Public Class BusinessLogic
#Region "Control Event Methods"

		''' <summary>
		''' Any toggle marks the screen dirty before refreshing. The refresh reads that flag, so the
		''' first toggle is enough to lock other windows, menus and tabs.
		''' </summary>
		Public Sub IsSIMRecoveryAtDestructionCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As System.EventArgs)
			Try
				Dim fields As Fields = _cfg.Fields
				' This must come before the refresh call. Otherwise the refresh would still see
				' the old clean state and skip the lock.
				_cfg.DataBinder.IsDirty = True
				ServiceContract_CheckIn_RefreshControlPermissions(UserInteractionType.Click)
			Catch ex As Structures.ScreenDataException
				' ScreenDataException is caught before Exception so that its parameter text and
				' user message reach SetAbortAndClose.
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				' Runs after either catch and after normal completion. ScreenCriticalError is
				' called only when IsAbortAndClose is set.
				If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		''' <summary>
		''' Same pattern as the SIM recovery toggle: mark dirty, then refresh the check-in tab.
		''' </summary>
		Public Sub IsUseCase4CheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As System.EventArgs)
			Try
				Dim fields As Fields = _cfg.Fields
				_cfg.DataBinder.IsDirty = True
				ServiceContract_CheckIn_RefreshControlPermissions(UserInteractionType.Click)
			Catch ex As Structures.ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		''' <summary>
		''' Dropping files marks the screen dirty and refreshes the file tab with
		''' UserInteractionType.Click. Of the two targets, that locks the file grid and not the list
		''' box.
		''' </summary>
		Public Sub FileListBox_DragDrop(ByVal sender As Object, ByVal e As System.EventArgs)
			Try
				Dim fields As Fields = _cfg.Fields
				_cfg.DataBinder.IsDirty = True
				ServiceContractFile_RefreshControlPermissions(UserInteractionType.Click)
			Catch ex As Structures.ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub


#End Region

#Region "Permission Code"

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
#Disable Warning BC42106 ' Function 'ToBoolean' doesn't return a value on all code paths
		''' <summary>
		''' Refreshes the Main tab. lastIsDirty is a Static local, so each BusinessLogic instance
		''' keeps its own copy for this method, starting at False. The lock block runs only when the
		''' dirty state differs from the last one this method saw, so a first call on a clean screen
		''' changes no menus or tabs. Save and Cancel are recalculated on every call.
		''' </summary>
		Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
			Static lastIsDirty As Boolean
			' set reference to includes once, but only use if needed
			Dim fields As Fields = _cfg.Fields
			' get variables to get around immutable input parameters
			Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
			' set default return variables
			Dim isValid As Boolean = True
			' verify data to determine if the save button should be enabled
			If Not Main_IsValid() Then
				' Validity only decides Save below. It never triggers the lock block, which
				' compares the dirty state alone.
				isValid = False
			End If
			' only process if there is a change (dirty state or valid state)
			If isDirty <> lastIsDirty Then
				' get last (current) dirty state
				lastIsDirty = isDirty
				' set main from IsDirty
				App.MainForm.IsModal = isDirty
				' set permission types
				Dim nonActiveScreenPermissionType As PermissionType
				Dim currentScreenPermissionType As PermissionType
				' While dirty, other windows, both menus and every other tab become Hidden, and
				' this tab's action buttons become ReadOnly. When clean, they all return to
				' Enabled. Both states are applied only on a change of dirty state.
				If isDirty Then
					nonActiveScreenPermissionType = PermissionType.Hidden
					currentScreenPermissionType = PermissionType.ReadOnly
				Else
					nonActiveScreenPermissionType = PermissionType.Enabled
					currentScreenPermissionType = PermissionType.Enabled
				End If
				' set main menu permissions
				App.MainForm.SetNonActiveWindows(nonActiveScreenPermissionType)
				' set LeftMenu permission
				App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = nonActiveScreenPermissionType
				' set TopMenu permission
				App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = nonActiveScreenPermissionType
				' set non-activated screen tab permission types
				SetScreenTabModalPermissionType("Main", nonActiveScreenPermissionType)
				' set top menu permissions
				fields.DeleteButton.ControlPermissions.ModalPermissionType = currentScreenPermissionType
				fields.ConfirmServiceContractButton.ControlPermissions.ModalPermissionType = currentScreenPermissionType
				fields.ExportServiceItemReportButton.ControlPermissions.ModalPermissionType = currentScreenPermissionType
				' These two view buttons are set only on Main and are locked with the other action
				' buttons.
				fields.Main_ViewServiceContractAssignmentButton.ControlPermissions.ModalPermissionType = currentScreenPermissionType
				fields.Main_ViewAssetButton.ControlPermissions.ModalPermissionType = currentScreenPermissionType
			End If
			' set main save button function
			If isDirty AndAlso isValid Then
				fields.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
			Else
				fields.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
			End If
			' set main cancel button function
			If IsDirty OrElse fields.ServiceContractID.HasValue = False Then
				' Reached when the local isDirty is set, or when ServiceContractID has no value
				' yet, as for a new contract. VB names are case-insensitive, so IsDirty in the
				' condition above is that same local.
				fields.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
			Else
				fields.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
			End If
			' clear fields object variable
			fields = Nothing
		End Sub



		''' <summary>
		''' Refreshes the check-in tab. Only the data binder's dirty flag counts here. isValid is
		''' never set to False, so Save is enabled whenever the screen is dirty. Both toggle
		''' handlers call this method, so a toggle locks the other tabs from the check-in tab's
		''' point of view.
		''' </summary>
		Public Sub ServiceContract_CheckIn_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
			Static lastIsDirty As Boolean
			' set reference to includes once, but only use if needed
			Dim fields As Fields = _cfg.Fields
			' get variables to get around immutable input parameters
			Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
			' set default return variables
			Dim isValid As Boolean = True
			' only process if there is a change (dirty state or valid state)
			If isDirty <> lastIsDirty Then
				' get last (current) dirty state
				lastIsDirty = isDirty
				' set main from IsDirty
				App.MainForm.IsModal = isDirty
				' set permission types
				Dim nonActiveScreenPermissionType As PermissionType
				Dim currentScreenPermissionType As PermissionType
				If isDirty Then
					nonActiveScreenPermissionType = PermissionType.Hidden
					currentScreenPermissionType = PermissionType.ReadOnly
				Else
					nonActiveScreenPermissionType = PermissionType.Enabled
					currentScreenPermissionType = PermissionType.Enabled
				End If
				' set main menu permissions
				App.MainForm.SetNonActiveWindows(nonActiveScreenPermissionType)
				' set LeftMenu permission
				App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = nonActiveScreenPermissionType
				' set TopMenu permission
				App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = nonActiveScreenPermissionType
				' set non-activated screen tab permission types
				SetScreenTabModalPermissionType("ServiceContract_CheckIn", nonActiveScreenPermissionType)
				' set top menu permissions
				fields.DeleteButton.ControlPermissions.ModalPermissionType = currentScreenPermissionType
				fields.ConfirmServiceContractButton.ControlPermissions.ModalPermissionType = currentScreenPermissionType
				fields.ExportServiceItemReportButton.ControlPermissions.ModalPermissionType = currentScreenPermissionType
			End If
			' set main save button function
			If isDirty AndAlso isValid Then
				fields.ServiceContract_CheckInSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
			Else
				fields.ServiceContract_CheckInSaveButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
			End If
			' set main cancel button function
			If IsDirty OrElse fields.ServiceContractID.HasValue = False Then
				fields.ServiceContract_CheckInCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
			Else
				fields.ServiceContract_CheckInCancelButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
			End If
			' clear fields object variable
			fields = Nothing
		End Sub


		''' <summary>
		''' Refreshes the model tab. The tab counts as dirty if the data binder or
		''' ServiceContractModelGrid is dirty, and Save also needs that grid to be valid. The grid's
		''' ApplyPermissionType runs on every call, after Save and Cancel are set.
		''' </summary>
		Public Sub ServiceContractModel_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
			Static lastIsDirty As Boolean
			' set reference to includes once, but only use if needed
			Dim fields As Fields = _cfg.Fields
			' get variables to get around immutable input parameters
			Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
			' is grid dirty
			If _cfg.Fields.ServiceContractModelGrid.IsDirty Then isDirty = True
			' set default return variables
			Dim isValid As Boolean = True
			' verify data to determine if the save button should be enabled
			If Not ServiceContractModelGrid_IsValid() Then
				isValid = False
			End If
			' only process if there is a change (dirty state or valid state)
			If isDirty <> lastIsDirty Then
				' get last (current) dirty state
				lastIsDirty = isDirty
				' set main from IsDirty
				App.MainForm.IsModal = isDirty
				' set permission types
				Dim nonActiveScreenPermissionType As PermissionType
				Dim currentScreenPermissionType As PermissionType
				If isDirty Then
					nonActiveScreenPermissionType = PermissionType.Hidden
					currentScreenPermissionType = PermissionType.ReadOnly
				Else
					nonActiveScreenPermissionType = PermissionType.Enabled
					currentScreenPermissionType = PermissionType.Enabled
				End If
				' set main menu permissions
				App.MainForm.SetNonActiveWindows(nonActiveScreenPermissionType)
				' set LeftMenu permission
				App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = nonActiveScreenPermissionType
				' set TopMenu permission
				App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = nonActiveScreenPermissionType
				' set non-activated screen tab permission types
				SetScreenTabModalPermissionType("ServiceContractModel", nonActiveScreenPermissionType)
				' set top menu permissions
				fields.DeleteButton.ControlPermissions.ModalPermissionType = currentScreenPermissionType
				fields.ConfirmServiceContractButton.ControlPermissions.ModalPermissionType = currentScreenPermissionType
				fields.ExportServiceItemReportButton.ControlPermissions.ModalPermissionType = currentScreenPermissionType
			End If
			' set main save button function
			If isDirty AndAlso isValid Then
				fields.ServiceContractModelSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
			Else
				fields.ServiceContractModelSaveButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
			End If
			' set main cancel button function
			If IsDirty OrElse fields.ServiceContractID.HasValue = False Then
				fields.ServiceContractModelCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
			Else
				fields.ServiceContractModelCancelButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
			End If
			' set the grid permission type according to the selected screen tab(current screen tab)
			fields.ServiceContractModelGrid.ApplyPermissionType()
			' clear fields object variable
			fields = Nothing
		End Sub

		''' <summary>
		''' Refreshes the model group tab with the same dirty and validity rules, based on
		''' ModelGroupGrid. The IsActive filter follows the non-active type, so it is Hidden while
		''' this tab has unsaved changes.
		''' </summary>
		Public Sub ModelGroup_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
			Static lastIsDirty As Boolean
			' set reference to includes once, but only use if needed
			Dim fields As Fields = _cfg.Fields
			' get variables to get around immutable input parameters
			Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
			' is grid dirty
			If _cfg.Fields.ModelGroupGrid.IsDirty Then isDirty = True
			' set default return variables
			Dim isValid As Boolean = True
			' verify data to determine if the save button should be enabled
			If Not ModelGroupGrid_IsValid() Then
				isValid = False
			End If
			' only process if there is a change (dirty state or valid state)
			If isDirty <> lastIsDirty Then
				' get last (current) dirty state
				lastIsDirty = isDirty
				' set main from IsDirty
				App.MainForm.IsModal = isDirty
				' set permission types
				Dim nonActiveScreenPermissionType As PermissionType
				Dim currentScreenPermissionType As PermissionType
				If isDirty Then
					nonActiveScreenPermissionType = PermissionType.Hidden
					currentScreenPermissionType = PermissionType.ReadOnly
				Else
					nonActiveScreenPermissionType = PermissionType.Enabled
					currentScreenPermissionType = PermissionType.Enabled
				End If
				' set main menu permissions
				App.MainForm.SetNonActiveWindows(nonActiveScreenPermissionType)
				' set LeftMenu permission
				App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = nonActiveScreenPermissionType
				' set TopMenu permission
				App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = nonActiveScreenPermissionType
				' set non-activated screen tab permission types
				SetScreenTabModalPermissionType("ModelGroup", nonActiveScreenPermissionType)
				' set the filter control permission type for all filters (current screen tab)
				fields.ModelGroup_IsActiveFilterCheckBox.ControlPermissions.ModalPermissionType = nonActiveScreenPermissionType
				' set top menu permissions
				fields.DeleteButton.ControlPermissions.ModalPermissionType = currentScreenPermissionType
				fields.ConfirmServiceContractButton.ControlPermissions.ModalPermissionType = currentScreenPermissionType
				fields.ExportServiceItemReportButton.ControlPermissions.ModalPermissionType = currentScreenPermissionType
			End If
			' set main save button function
			If isDirty AndAlso isValid Then
				fields.ModelGroupSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
			Else
				fields.ModelGroupSaveButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
			End If
			' set main cancel button function
			If IsDirty OrElse fields.ServiceContractID.HasValue = False Then
				fields.ModelGroupCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
			Else
				fields.ModelGroupCancelButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
			End If
			' set the grid permission type according to the selected screen tab (current screen tab)
			fields.ModelGroupGrid.ApplyPermissionType()
			' clear fields object variable
			fields = Nothing
		End Sub

		''' <summary>
		''' Refreshes the model group item tab with the same rules, based on ModelGroupItemGrid. The
		''' ModelGroupID filter is Hidden while this tab has unsaved changes.
		''' </summary>
		Public Sub ModelGroupItem_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
			Static lastIsDirty As Boolean
			' set reference to includes once, but only use if needed
			Dim fields As Fields = _cfg.Fields
			' get variables to get around immutable input parameters
			Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
			' is grid dirty
			If _cfg.Fields.ModelGroupItemGrid.IsDirty Then isDirty = True
			' set default return variables
			Dim isValid As Boolean = True
			' verify data to determine if the save button should be enabled
			If Not ModelGroupItemGrid_IsValid() Then
				isValid = False
			End If
			' only process if there is a change (dirty state or valid state)
			If isDirty <> lastIsDirty Then
				' get last (current) dirty state
				lastIsDirty = isDirty
				' set main from IsDirty
				App.MainForm.IsModal = isDirty
				' set permission types
				Dim nonActiveScreenPermissionType As PermissionType
				Dim currentScreenPermissionType As PermissionType
				If isDirty Then
					nonActiveScreenPermissionType = PermissionType.Hidden
					currentScreenPermissionType = PermissionType.ReadOnly
				Else
					nonActiveScreenPermissionType = PermissionType.Enabled
					currentScreenPermissionType = PermissionType.Enabled
				End If
				' set main menu permissions
				App.MainForm.SetNonActiveWindows(nonActiveScreenPermissionType)
				' set LeftMenu permission
				App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = nonActiveScreenPermissionType
				' set TopMenu permission
				App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = nonActiveScreenPermissionType
				' set non-activated screen tab permission types
				SetScreenTabModalPermissionType("ModelGroupItem", nonActiveScreenPermissionType)
				' set the filter control permission type for all filters (current screen tab)
				fields.ModelGroupItem_ModelGroupIDFilterComboBox.ControlPermissions.ModalPermissionType = nonActiveScreenPermissionType
				' set top menu permissions
				fields.DeleteButton.ControlPermissions.ModalPermissionType = currentScreenPermissionType
				fields.ConfirmServiceContractButton.ControlPermissions.ModalPermissionType = currentScreenPermissionType
				fields.ExportServiceItemReportButton.ControlPermissions.ModalPermissionType = currentScreenPermissionType
			End If
			' set main save button function
			If isDirty AndAlso isValid Then
				fields.ModelGroupItemSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
			Else
				fields.ModelGroupItemSaveButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
			End If
			' set main cancel button function
			If IsDirty OrElse fields.ServiceContractID.HasValue = False Then
				fields.ModelGroupItemCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
			Else
				fields.ModelGroupItemCancelButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
			End If
			' set the grid permission type according to the selected screen tab (current screen tab)
			fields.ModelGroupItemGrid.ApplyPermissionType()
			' clear fields object variable
			fields = Nothing
		End Sub

		''' <summary>
		''' Refreshes the service item tab with the same rules, based on ServiceItemGrid. Both
		''' filters and the grid's row buttons are Hidden while dirty, while the add and copy
		''' buttons only become ReadOnly.
		''' </summary>
		Public Sub ServiceItem_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
			Static lastIsDirty As Boolean
			' set reference to includes once, but only use if needed
			Dim fields As Fields = _cfg.Fields
			' get variables to get around immutable input parameters
			Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
			' is grid dirty
			If _cfg.Fields.ServiceItemGrid.IsDirty Then isDirty = True
			' set default return variables
			Dim isValid As Boolean = True
			' verify data to determine if the save button should be enabled
			If Not ServiceItemGrid_IsValid() Then
				isValid = False
			End If
			' only process if there is a change (dirty state or valid state)
			If isDirty <> lastIsDirty Then
				' get last (current) dirty state
				lastIsDirty = isDirty
				' set main from IsDirty
				App.MainForm.IsModal = isDirty
				' set permission types
				Dim nonActiveScreenPermissionType As PermissionType
				Dim currentScreenPermissionType As PermissionType
				If isDirty Then
					nonActiveScreenPermissionType = PermissionType.Hidden
					currentScreenPermissionType = PermissionType.ReadOnly
				Else
					nonActiveScreenPermissionType = PermissionType.Enabled
					currentScreenPermissionType = PermissionType.Enabled
				End If
				' set main menu permissions
				App.MainForm.SetNonActiveWindows(nonActiveScreenPermissionType)
				' set LeftMenu permission
				App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = nonActiveScreenPermissionType
				' set TopMenu permission
				App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = nonActiveScreenPermissionType
				' set non-activated screen tab permission types
				SetScreenTabModalPermissionType("ServiceItem", nonActiveScreenPermissionType)
				' set the filter control permission type for all filters (current screen tab)
				fields.ServiceItem_ServiceItemTypeIDFilterComboBox.ControlPermissions.ModalPermissionType = nonActiveScreenPermissionType
				fields.ServiceItem_IsActiveFilterCheckBox.ControlPermissions.ModalPermissionType = nonActiveScreenPermissionType
				' set top menu permissions
				fields.DeleteButton.ControlPermissions.ModalPermissionType = currentScreenPermissionType
				fields.ConfirmServiceContractButton.ControlPermissions.ModalPermissionType = currentScreenPermissionType
				fields.ExportServiceItemReportButton.ControlPermissions.ModalPermissionType = currentScreenPermissionType
				' Add and copy follow the current-tab type, so they stay visible but ReadOnly
				' while dirty.
				fields.ServiceItem_AddServiceItemButton.ControlPermissions.ModalPermissionType = currentScreenPermissionType
				fields.ServiceItem_EditServiceItem_CopyButton.ControlPermissions.ModalPermissionType = currentScreenPermissionType
				' set grid column permissions
				Fields.ServiceItemGrid_Columns.AddServiceItemFailureCategoryButton.ControlPermissions.ModalPermissionType = nonActiveScreenPermissionType
				' Row buttons use the non-active type, so they are Hidden while dirty, including
				' the one on the child rows. Fields here is the local fields variable, because
				' names are case-insensitive.
				Fields.ServiceItemGrid_Columns.EditServiceItemButton.ControlPermissions.ModalPermissionType = nonActiveScreenPermissionType
				Fields.ServiceItemGrid_Columns.Child.EditServiceItemFailureCategoryButton.ControlPermissions.ModalPermissionType = nonActiveScreenPermissionType
			End If
			' set main save button function
			If isDirty AndAlso isValid Then
				fields.ServiceItemSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
			Else
				fields.ServiceItemSaveButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
			End If
			' set main cancel button function
			If IsDirty OrElse fields.ServiceContractID.HasValue = False Then
				fields.ServiceItemCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
			Else
				fields.ServiceItemCancelButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
			End If
			' set the grid permission type according to the selected screen tab (current screen tab)
			fields.ServiceItemGrid.ApplyPermissionType()
			' clear fields object variable
			fields = Nothing
		End Sub

		''' <summary>
		''' Refreshes the file tab. The tab is dirty if the data binder or ServiceContractFileGrid
		''' is dirty, and Save also needs the grid to be valid. userInteractionType decides whether
		''' the grid, the file list box or both are locked.
		''' </summary>
		Public Sub ServiceContractFile_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
			Static lastIsDirty As Boolean
			' set reference to includes once, but only use if needed
			Dim fields As Fields = _cfg.Fields
			' get variables to get around immutable input parameters
			Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
			' is grid dirty
			If _cfg.Fields.ServiceContractFileGrid.IsDirty Then isDirty = True
			' set default return variables
			Dim isValid As Boolean = True
			' verify data to determine if the save button should be enabled
			If Not ServiceContractFileGrid_IsValid() Then
				isValid = False
			End If
			' only process if there is a change (dirty state or valid state)
			If isDirty <> lastIsDirty Then
				' get last (current) dirty state
				lastIsDirty = isDirty
				' set main from IsDirty
				App.MainForm.IsModal = isDirty
				' set permission types
				Dim nonActiveScreenPermissionType As PermissionType
				Dim currentScreenPermissionType As PermissionType
				If isDirty Then
					nonActiveScreenPermissionType = PermissionType.Hidden
					currentScreenPermissionType = PermissionType.ReadOnly
				Else
					nonActiveScreenPermissionType = PermissionType.Enabled
					currentScreenPermissionType = PermissionType.Enabled
				End If
				' set main menu permissions
				App.MainForm.SetNonActiveWindows(nonActiveScreenPermissionType)
				' set LeftMenu permission
				App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = nonActiveScreenPermissionType
				' set TopMenu permission
				App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = nonActiveScreenPermissionType
				' set non-activated screen tab permission types
				SetScreenTabModalPermissionType("ServiceContractFile", nonActiveScreenPermissionType)
				' set top menu permissions
				fields.DeleteButton.ControlPermissions.ModalPermissionType = currentScreenPermissionType
				fields.ConfirmServiceContractButton.ControlPermissions.ModalPermissionType = currentScreenPermissionType
				fields.ExportServiceItemReportButton.ControlPermissions.ModalPermissionType = currentScreenPermissionType
				' set grid column permissions
				Select Case userInteractionType
					' Drag locks only the file list box, Click only the grid, and DragAndClick
					' both. Any other value leaves both with their current permission.
					Case UserInteractionType.Drag
						fields.FileListBox.ControlPermissions.ModalPermissionType = nonActiveScreenPermissionType
					Case UserInteractionType.Click
						fields.ServiceContractFileGrid.ControlPermissions.ModalPermissionType = nonActiveScreenPermissionType
					Case UserInteractionType.DragAndClick
						fields.ServiceContractFileGrid.ControlPermissions.ModalPermissionType = nonActiveScreenPermissionType
						fields.FileListBox.ControlPermissions.ModalPermissionType = nonActiveScreenPermissionType
				End Select
				' Unlike the grid and list box, the open-file column button follows the dirty
				' state for every interaction type. Fields here is the local fields variable,
				' because names are case-insensitive.
				Fields.ServiceContractFileGrid_Columns.ExtOpenFileButton.ControlPermissions.ModalPermissionType = nonActiveScreenPermissionType
			End If
			' set main save button function
			If isDirty AndAlso isValid Then
				fields.ServiceContractFileSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
			Else
				fields.ServiceContractFileSaveButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
			End If
			' set main cancel button function
			If IsDirty OrElse fields.ServiceContractID.HasValue = False Then
				fields.ServiceContractFileCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
			Else
				fields.ServiceContractFileCancelButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
			End If
			' set the grid permission type according to the selected screen tab (current screen tab)
			fields.ServiceContractFileGrid.ApplyPermissionType()
			' clear fields object variable
			fields = Nothing
		End Sub


		''' <summary>
		''' Sets every tab except the one whose name equals excludeScreenTab, so the tab being
		''' edited stays usable. The name must equal one of the literals below. Any other name
		''' excludes nothing, so the calling tab gets the same permission as the rest.
		''' </summary>
		Friend Sub SetScreenTabModalPermissionType(ByVal excludeScreenTab As String, ByVal permissionType As PermissionType)
			Dim fields As Fields = _cfg.Fields
			If excludeScreenTab <> "Main" Then fields.MainTab.ControlPermissions.ModalPermissionType = permissionType
			If excludeScreenTab <> "ServiceContract_CheckIn" Then fields.ServiceContract_CheckInTab.ControlPermissions.ModalPermissionType = permissionType
			If excludeScreenTab <> "ServiceContractModel" Then fields.ServiceContractModelTab.ControlPermissions.ModalPermissionType = permissionType
			If excludeScreenTab <> "ModelGroup" Then fields.ModelGroupTab.ControlPermissions.ModalPermissionType = permissionType
			If excludeScreenTab <> "ModelGroupItem" Then fields.ModelGroupItemTab.ControlPermissions.ModalPermissionType = permissionType
			If excludeScreenTab <> "ServiceItem" Then fields.ServiceItemTab.ControlPermissions.ModalPermissionType = permissionType
			If excludeScreenTab <> "ServiceContractItem" Then fields.ServiceContractItemTab.ControlPermissions.ModalPermissionType = permissionType
			If excludeScreenTab <> "ServiceContractFile" Then fields.ServiceContractFileTab.ControlPermissions.ModalPermissionType = permissionType
			fields = Nothing
		End Sub

		''' <summary>
		''' Save on Main requires an asset type, a client, a service type and a name value. For the
		''' name, only Nothing is rejected, so any other value passes this check.
		''' </summary>
		Public Function Main_IsValid() As Boolean
			' set reference to includes once, but only use if needed
			Dim fields As Fields = _cfg.Fields
			If fields.AssetTypeID.HasValue = False Then Return False
			If fields.ClientID.HasValue = False Then Return False
			If fields.ServiceTypeID.HasValue = False Then Return False
			If fields.ServiceContractNameTextBox.Value Is Nothing Then Return False
			' valid if this point is reached
			Return True
		End Function

#End Region

	End Class
End Namespace
