' Sets up and refreshes the import dialog, and owns the Fields, CustomMethods, DataBinder,
' BusinessLogic, Controller and View objects, each of which reads back through this instance.
' Initialise runs first and builds those collaborators. ShowScreen then clears the cached row,
' calls Refresh and marks the screen initialised. Refresh reloads controls while IsInitialised is
' False or the binder is dirty, then reapplies permissions, subtitle, state and focus. The class
' also holds the focus-navigation helpers used by key handling.
Option Explicit On

Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Namespace ExcelImport_StocktakeAssetAudit.Editor

Public Class Configuration
	Inherits RalnoRo.WinForms.Base.Configuration

	Private _view As View
	Private _dataBinder As DataBinder
	Private _businessLogic As BusinessLogic
	Private _controller As Controller
	Private _customMethods As CustomMethods

    Public Property SpawnParameters As SpawnParameters
    Friend Property CustomMethodResult As ICustomMethodResult
    Friend Property IsCloseOnSave As Boolean = True
    Friend Property IsResetOnSave As Boolean = False

    ''' <summary>
    ''' Typed as Object, so calls on it such as ActiveControl and SelectNextControl are resolved at
    ''' run time.
    ''' </summary>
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
    Friend ReadOnly Property Fields As Fields
        Get
            Return CType(_fields, Fields)
        End Get
    End Property
    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            Return Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property
    Friend ReadOnly Property CustomMethods As CustomMethods
        Get
            Return _customMethods
        End Get
    End Property

	Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
        Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
		Me.IsInitialised = False
		ClearAbortAndClose()
		
		DialogWidth = 420
		DialogHeight = 226
		
		ScreenName = "ExcelImport_StocktakeAssetAudit.Editor"
		
		ScreenTitle = "Import Stocktake Asset Audit File"
		
		' A user denied on the Stocktake security group returns here, before any collaborator is
		' created.
		If WFSV.CurrentUser.SecurityContext.GetPermissionType("Stocktake") = PermissionType.AccessDenied Then
			AccessDenied($"User has Access Denied permission for {"Stocktake"} Security Group", "You do not have permission to access to this screen")
			Return
		End If

		Try
			' Each collaborator is created only when missing, so a repeated Initialise reuses them
			' and Controller never attaches the click handlers twice; Fields and BusinessLogic
			' must exist before Controller, which reads both.
			If _fields Is Nothing Then _fields = New Fields(Me)
			If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)

			If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
			If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
			If _controller Is Nothing Then _controller = New Controller(Me)
			If _view Is Nothing Then _view = New View(Me)

			_customMethods.Initialise()

		Catch ex As ScreenDataException
			SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			SetAbortAndClose(ex)
		Finally
			If IsAbortAndClose Then
				MainForm.ScreenCriticalError(Me)
			End If
		End Try
	End Sub

    Public Overrides Sub ApplyInitialPermissions()
        With Fields
            .ImportProgressTextBox.ControlPermissions.ApplyPermissionType()
            .MainSaveButton.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

    Public Overrides Sub ShowScreen()
        WFSV.IsSuppressEvents = True
        ' The cached stocktake row is dropped before Refresh, which reloads it while IsInitialised
        ' is False.
        SCREENDATA.CacheItem = Nothing
        WFSV.IsSuppressEvents = False
		Me.Refresh()

		' Enter activates the save button, captioned Select File, which starts the import.
		DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
        Fields.MainSaveButton.Caption = "Select File"
        Fields.MainCancelButton.Caption = "Close"
        DataBinder.SetControlInitialValues()
        ' Set last, so the Refresh above took its first-load branch: fields were seeded and
        ' PostInitialise_Action re-allowed the buttons.
        IsInitialised = True
	End Sub

	Public Overrides Sub Refresh()
		Try
			' Controls reload on the first pass and whenever DataBinder.IsDirty is set;
			' RefreshControls clears IsDirty afterwards.
			If IsInitialised = False OrElse
				_dataBinder.IsDirty Then
				_dataBinder.RefreshControls()
			End If
			IsContentShowing = True
			If IsInitialised = False Then
				_businessLogic.PostInitialise_Action()
			End If
			' Modal permissions are set before RefreshState, which reapplies the save button's
			' permission on top of them.
			_businessLogic.Main_RefreshControlPermissions(UserInteractionType.OnScreenRefresh)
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
			' Unlike Initialise, a critical error is reported here only when IsNotValidation also
			' holds.
			If IsAbortAndClose AndAlso IsNotValidation Then
				MainForm.ScreenCriticalError(Me)
			End If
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
	''' Recursively skips controls whose TabStop is False and counts calls in currentIndex,
	''' returning Nothing after limit calls. Example: if the next two controls are not tab stops,
	''' calls 1 and 2 recurse and call 3 returns the third control.
	''' </summary>
	Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
		currentIndex += 1
		If currentIndex > limit Then Return Nothing
		Dim nextControl = CType(Screen.GetNextControl(ctl:=currentControl, forward:=isForward), Control)
		If nextControl IsNot Nothing AndAlso nextControl.TabStop = False Then
			Return GetNextControl(currentControl:=nextControl, isForward:=isForward, currentIndex:=currentIndex, limit:=limit)
		End If
		Return nextControl
	End Function
	Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
		' wrap True carries focus from the last tab stop round to the first, so repeated F7 or F8
		' presses cycle through the dialog.
		Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
	End Sub
	Friend Sub SelectFirstControl()
		' Passing the form itself as the starting control makes the forward search begin at its
		' first tab stop.
		Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
		If TypeOf Screen.ActiveControl Is NonMaskedTextBox Then 'hack to ensure first click on a control is not reset when dropping focus into the control
			DirectCast(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
		End If
	End Sub
End Class
End Namespace
