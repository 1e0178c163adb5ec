' Sets up and drives a dialog that shows an asset's current type and lets the user choose a new
' one. Initialise checks permission, then builds Fields, DataBinder, BusinessLogic, Controller and
' View, and each of them holds this object to reach the others. ShowScreen clears the SCREENDATA
' caches and calls Refresh. Refresh reloads the controls through DataBinder, applies permissions
' and state through BusinessLogic, and sets focus. Failures in Initialise or Refresh go to
' SetAbortAndClose and then to MainForm.ScreenCriticalError.
Imports RalnoRo.WinForms.Base
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Settings
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports System.Windows.Forms
Imports GALROREN.Common.DAL.Silos.Asset_Editor

Namespace Asset_TypeUpdate.Editor
	Public Class Configuration
		Inherits RalnoRo.WinForms.Base.Configuration
		Private _view As View
		Private _dataBinder As DataBinder
		Private _businessLogic As BusinessLogic
		Private _controller As Controller
		Private _SpawnParameters As SpawnParameters

#Region "Public Properties"
		Public Property SpawnParameters() As SpawnParameters
			Get
				Return _SpawnParameters
			End Get
			Set
				_SpawnParameters = Value
			End Set
		End Property

		Friend Property IsCloseOnSave As Boolean = True
		Friend Property IsResetOnSave As Boolean = False
#End Region

#Region "Friend Properties"
		Friend ReadOnly Property Screen
			Get
				Return DialogForm
			End Get
		End Property

		Friend ReadOnly Property BusinessLogic() As BusinessLogic
			Get
				Return _businessLogic
			End Get
		End Property

		Friend ReadOnly Property DataBinder() As DataBinder
			Get
				Return _dataBinder
			End Get
		End Property

		Friend ReadOnly Property Fields() As Fields
			Get
				Return DirectCast(_fields, Fields)
			End Get
		End Property

		''' <summary>
		''' True when the focused control is the close button. This depends on Fields naming
		''' MainCancelButton "CancelButton", so renaming it there breaks this check.
		''' </summary>
		Friend ReadOnly Property IsCancelButtonActive() As Boolean
			Get
				Return Screen.ActiveControl.Name = "CancelButton"
			End Get
		End Property
#End Region

#Region "Initialise"
		Public Overrides Sub Initialise(spawnParams As ISpawnParameters)
			Me.SpawnParameters = DirectCast(spawnParams, SpawnParameters)
			MyBase.Initialise(Me.SpawnParameters)
			' Reset after the base call so that the first Refresh reaches
			' DataBinder.RefreshControls with IsInitialised False, which clears the fields and
			' takes AssetID from the spawn parameters.
			IsInitialised = False
			ClearAbortAndClose()
			'Change these values to set the form size for the screen. Also need to change Main.vb
			DialogWidth = 420
			DialogHeight = 255

			ScreenName = "Asset_TypeUpdate.Editor"
			ScreenTitle = "Change Asset Type"
			' This is the same "Asset Type Update" group that Fields gives the save button, inputs
			' and labels. A Denied user gets AccessDenied, and no helper objects are built.
			If WFSV.CurrentUser.SecurityContext.GetPermissionType("Asset Type Update", False) = PermissionType.Denied Then
				AccessDenied($"User has Access Denied permission for {"Asset Type Update"} Security Group", "You do not have permission to access to this screen")
				Exit Sub
			End If

			Try
				' Creation order matters: the Controller constructor hooks Fields controls to
				' BusinessLogic methods, so both must already exist. The Is Nothing guards keep
				' existing objects if Initialise runs again.
				If _fields Is Nothing Then _fields = New Fields(Me)
				If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
				If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
				If _controller Is Nothing Then _controller = New Controller(Me)
				If _view Is Nothing Then _view = New View(Me)
			Catch e As Common.Structures.ScreenDataException
				SetAbortAndClose(e, e.Message, e.ParameterText, e.UserErrorMessage)
			Catch e As Exception
				SetAbortAndClose(e)
			Finally
				' ClearAbortAndClose ran earlier, so the flag here reflects the catch blocks
				' above.
				If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
			End Try
		End Sub
#End Region

#Region "Apply Initial Permissions"
		Public Overrides Sub ApplyInitialPermissions()
			With Fields
				.AssetTypeNameTextBox.ControlPermissions.ApplyPermissionType()
				.AssetTypeNameTextBox_Label.ControlPermissions.ApplyPermissionType()
				.NewAssetTypeIDComboBox.ControlPermissions.ApplyPermissionType()
				.NewAssetTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
				.MainSaveButton.ControlPermissions.ApplyPermissionType()
			End With
		End Sub
#End Region

#Region "Show Screen"
		''' <summary>
		''' Both cache items are cleared so that IsValid returns False and Refresh reloads from the
		''' data layer. When this follows Initialise, IsInitialised is still False, so that reload
		''' also resets the fields.
		''' </summary>
		Public Overrides Sub ShowScreen()
			WFSV.IsSuppressEvents = True
			CacheItem = Nothing
			NewAssetTypeIDComboBox_CACHEITEM = Nothing

			WFSV.IsSuppressEvents = False
			Refresh()
			DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
			DataBinder.SetControlInitialValues()
			' Indicate the screen has been initialised.
			IsInitialised = True
		End Sub

#End Region

#Region "Refresh"
		Public Overrides Sub Refresh()
			Try
				' Controls are reloaded on first show, after unsaved changes, or when IsValid
				' finds a cache item missing or expired; otherwise the current values stay.
				If Not IsInitialised OrElse DataBinder.IsDirty OrElse Not IsValid() Then DataBinder.RefreshControls()
				IsContentShowing = True
				BusinessLogic.Main_RefreshControlPermissions(UserInteractionType.Normal, Nothing)
				Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle()
				BusinessLogic.RefreshState()

				SelectInitialControl()

				If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
			Catch e As Common.Structures.ScreenDataException
				SetAbortAndClose(e, e.Message, e.ParameterText, e.UserErrorMessage)
			Catch e As Exception
				SetAbortAndClose(e)
			Finally
				' Unlike Initialise, a critical error is reported only when IsNotValidation is
				' also set.
				If IsAbortAndClose AndAlso IsNotValidation Then MainForm.ScreenCriticalError(Me)
			End Try
		End Sub
#End Region

#Region "GetScreenView"
		Public Overrides Function GetScreenView() As LayoutPanel
			Return _view.CreateScreen()
		End Function
#End Region

#Region "Key Press"
		Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
			_businessLogic.KeyDown(key)
		End Sub

#End Region

#Region "Set Focus"
		Public Overrides Sub SelectInitialControl()
			If InitialControl IsNot Nothing Then
				InitialControl.Focus()
				InitialControl.Select()
			Else
				SelectFirstControl()
			End If
		End Sub

		''' <summary>
		''' Walks the tab order recursively and skips controls whose TabStop is False. Example: if
		''' the next two controls are not tab stops, calls run at index 1, 2 and 3 and return the
		''' third control. A chain longer than limit returns Nothing.
		''' </summary>
		Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control

			currentIndex += 1
			If currentIndex > limit Then
				GetNextControl = Nothing
			Else
				Dim result As Control = Screen.GetNextControl(currentControl, isForward)
				If result IsNot Nothing AndAlso Not result.TabStop Then
					result = GetNextControl(result, isForward, currentIndex, limit)
				End If
				GetNextControl = result
			End If
		End Function

		Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
			Screen.SelectNextControl(currentControl, isForward, True, True, True)
		End Sub

		''' <summary>
		''' Selects the first tab-stop control inside the dialog and, for a NonMaskedTextBox, resets
		''' its selection.
		''' </summary>
		Friend Sub SelectFirstControl()
			Screen.SelectNextControl(Screen, True, True, True, True)
			If TypeOf Screen.ActiveControl Is NonMaskedTextBox Then
				CType(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
			End If
		End Sub
#End Region

	End Class

End Namespace
