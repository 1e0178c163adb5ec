' Sets up and drives a dialog for adding or editing one asset type/model line of a dispatch order.
' Initialise checks the user's permission, then builds Fields, DataBinder, BusinessLogic,
' Controller and View, each of which is handed this configuration as the hub they share.
' ShowScreen clears cached data and calls Refresh. Refresh reloads controls through the DataBinder
' and reapplies permissions and state through BusinessLogic. IsInitialised separates the first
' load from later refreshes, and abort flags set in either step send the screen to
' MainForm.ScreenCriticalError.
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Base
Imports GALROREN.Common.Interfaces.DAL.Delegates

Namespace DispatchOrderAssetType.Editor
Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration


#Region "Screen Members"

	''' <summary>
	''' Save behaviour defaults: close the dialog after a save rather than reset it. Both flags are
	''' Friend, so code in this namespace can change them.
	''' </summary>
	Public Sub New()

		IsCloseOnSave = True
		IsResetOnSave = False
	End Sub

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

	Private _SpawnParameters As SpawnParameters
	Public Property SpawnParameters As SpawnParameters
		Get
			Return _SpawnParameters
		End Get
		Set(value As SpawnParameters)
			_SpawnParameters = value
		End Set
	End Property

	Friend Property IsCloseOnSave As Boolean
	Friend Property IsResetOnSave As Boolean

#End Region

#Region "Properties"

    Friend ReadOnly Property Screen As Object
        Get
            Return DialogForm
        End Get
    End Property

    Friend ReadOnly Property BusinessLogic As BusinessLogic
        Get
            Return _businessLogic
        End Get
    End Property

    Friend ReadOnly Property DataBinder As DataBinder
        Get
            Return _dataBinder
        End Get
    End Property

    ''' <summary>
    ''' Shadows the base member so that callers get this screen's own Fields type, with its named
    ''' controls.
    ''' </summary>
    Friend Shadows ReadOnly Property Fields As Fields
        Get
            Return _fields
        End Get
    End Property

    ' Property to check whether the active control is the cancel button.
    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            Return Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property

#End Region

#Region "Main methods"

    Public Overrides Sub Initialise(parameters As ISpawnParameters)

        SpawnParameters = parameters

		' IsInitialised is cleared so that the first Refresh loads every control from the spawn
		' parameters. Any abort state left from an earlier run is also cleared.
		IsInitialised = False
		ClearAbortAndClose()

		DialogWidth = 520
		DialogHeight = 284

		ScreenName = "DispatchOrderAssetType.Editor"
		ScreenTitle = "Asset Type / Model"

		' Check user permission
		Dim Permission = WFSV.CurrentUser.SecurityContext.GetPermissionType("Dispatch Order Detail")
		' A denied permission stops here, before any screen object is created.
		If Permission = Security.PermissionType.Denied Then

			AccessDenied("User has Access Denied permission for {0} Security Group",
								 "You do not have permission to access to this screen", "Initialise")
			Exit Sub

		End If

		Try

			' Create the base objects
            If _fields Is Nothing Then _fields = New Fields(Me)
            ' Order matters: the Controller constructor attaches handlers to controls in Fields
            ' and to methods on BusinessLogic, so both must already exist. The Nothing checks
            ' reuse existing objects on a repeated Initialise, so handlers are not attached twice.
            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            If _controller Is Nothing Then _controller = New Controller(Me)
            If _view Is Nothing Then _view = New View(Me)

        Catch ex As Common.Structures.ScreenDataException
			' Data-load failures carry their own message, parameter text and user message. Any
			' other exception is recorded with those left empty.
			SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing,
											 "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\DispatchOrderAssetType\DispatchOrderAssetType.Editor\Configuration.vb",
											 NameOf(Initialise))

		Catch ex As Exception

			SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing,
											 "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\DispatchOrderAssetType\DispatchOrderAssetType.Editor\Configuration.vb",
											 NameOf(Initialise))

		Finally

			If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)

		End Try

    End Sub

	Public Overrides Sub ApplyInitialPermissions()

		Dim Fields = Me.Fields

		Fields.AssetTypeIDComboBox.ControlPermissions.ApplyPermissionType()
		Fields.AssetTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
		Fields.MaxAssetCountTextBox.ControlPermissions.ApplyPermissionType()
		Fields.MaxAssetCountTextBox_Label.ControlPermissions.ApplyPermissionType()
		Fields.AssetModelIDComboBox.ControlPermissions.ApplyPermissionType()
		Fields.AssetModelIDComboBox_Label.ControlPermissions.ApplyPermissionType()
		Fields.MainSaveButton.ControlPermissions.ApplyPermissionType()
		Fields.MainDeleteButton.ControlPermissions.ApplyPermissionType()

	End Sub

	Public Overrides Sub ShowScreen()

		' Events are suppressed so that no handler reacts while the cached record and list data
		' are cleared.
		WFSV.IsSuppressEvents = True
		SCREENDATA.CacheItem = Nothing
		SCREENDATA.AssetTypeIDComboBox_CACHEITEM = Nothing
		SCREENDATA.AssetModelIDComboBox_CACHEITEM = Nothing
		WFSV.IsSuppressEvents = False

		' IsInitialised is still False here, so this Refresh always reloads the controls. Setting
		' it True afterwards means later refreshes reload only when the data is dirty or invalid.
		Me.Refresh()

		' Pressing Enter in the dialog triggers the save button.
		DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
		DataBinder.SetControlInitialValues()
		IsInitialised = True

    End Sub

	Public Overrides Sub Refresh()

		Try

			' Controls are reloaded on the first pass, when edits are pending, or when the cached
			' data is no longer valid. Otherwise only permissions, state and focus are refreshed.
			If Not IsInitialised OrElse DataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then

				DataBinder.RefreshControls()

			End If

			IsContentShowing = True

			BusinessLogic.Main_RefreshControlPermissions(UserInteractionType.Initialise)
			BusinessLogic.RefreshState()
			SelectInitialControl()
			If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

		Catch ex As Common.Structures.ScreenDataException
			SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing,
											 "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\DispatchOrderAssetType\DispatchOrderAssetType.Editor\Configuration.vb",
											 NameOf(Refresh))

		Catch ex As Exception

			SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing,
											 "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\DispatchOrderAssetType\DispatchOrderAssetType.Editor\Configuration.vb",
											 NameOf(Refresh))

		Finally

			' An abort escalates to a critical error only when it is not a validation failure.
			If IsAbortAndClose AndAlso
			   IsNotValidation Then MainForm.ScreenCriticalError(Me)

		End Try

    End Sub

	Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel

		Return _view.CreateScreen

	End Function

	Public Overrides Sub KeyDown(key As KeyEventArgs)

		_businessLogic.KeyDown(key)

	End Sub

	Public Overrides Sub SelectInitialControl()

		If InitialControl IsNot Nothing Then
			InitialControl.Focus()
			InitialControl.Select()
		Else
			SelectFirstControl()
		End If

	End Sub

	''' <summary>
	''' Walks the tab order from currentControl, recursing past controls whose TabStop is off, and
	''' returns Nothing when no further control exists. currentIndex counts the calls and limit caps
	''' them. Starting from the default 0, the call that would inspect the 51st candidate sees 51
	''' &gt; 50 and returns Nothing, which ends the search if no tab-stop control is ever found.
	''' </summary>
	Friend Function GetNextControl(currentControl As Control, isForward As Boolean,
		   Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control

		currentIndex += 1

		If currentIndex > limit Then

			Return Nothing

		End If

		Dim NextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

		If NextControl IsNot Nothing AndAlso
		 Not NextControl.TabStop Then

			Return GetNextControl(NextControl, isForward, currentIndex, limit)

		Else

			Return NextControl

		End If

	End Function

	Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)

		Screen.SelectNextControl(ctl:=currentControl, forward:=isForward,
								 tabStopOnly:=True, nested:=True, wrap:=True)

	End Sub

	Friend Sub SelectFirstControl()

        ' Starting from the form itself selects its first tab-stop control, searching nested
        ' containers and wrapping around. A NonMaskedTextBox that lands there has its selection
        ' reset.
        Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
        If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
            CType(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
        End If

    End Sub

#End Region

End Class
End Namespace
