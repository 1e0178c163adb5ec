' Runs the stock-cage stocktake editor dialog. Initialise checks the user's Stocktake permission
' and builds Fields, DataBinder, BusinessLogic, Controller and View, each constructed with this
' object. ShowScreen then clears the cached screen data, runs Refresh to load the controls through
' the DataBinder, and marks the screen initialised. Refresh reloads controls only before
' initialisation, when the binder is dirty or when the screen data is invalid. It then reapplies
' permissions, state and focus through BusinessLogic. Exceptions caught in Initialise or Refresh
' set the abort flag and lead to MainForm.ScreenCriticalError, though in Refresh only for
' non-validation failures.
Imports GALROREN.Main.Screens.StocktakeStockLocation_StockCage.Editor.DataBinder
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Settings

Namespace StocktakeStockLocation_StockCage.Editor
	
    Public Class Configuration : Inherits RalnoRo.WinForms.Base.Configuration

#Region " Fields "

        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller

        ''' <summary>
        ''' Set from Initialise's argument; DataBinder reads its StockLocationID to seed a new
        ''' entry.
        ''' </summary>
        Public Property SpawnParameters As SpawnParameters
        Friend Property IsCloseOnSave As Boolean = True
        Friend Property IsResetOnSave As Boolean = False

#End Region

#Region " Accessors "

		''' <summary>
		''' Provides an alternative accessor to the Screen being display, known as the 'DialogForm' in the base class.
		''' </summary>
		Friend ReadOnly Property Screen As Object
			Get
				Return Me.DialogForm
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
		''' Conveniently accessor to the Screen's Control fields
		''' </summary>
		Friend ReadOnly Property Fields As Fields
			Get
				Return Me._fields
			End Get
		End Property

		''' <summary>
		''' Indicates if the Cancel Button is Currently Active.
		''' </summary>
		Friend ReadOnly Property IsCancelButtonActive() As Boolean
			Get
				Return Me.Screen.ActiveControl.Name = "CancelButton"
			End Get
		End Property


#End Region

#Region " Initialise "

		Public Overrides Sub Initialise(spawnParams As ISpawnParameters)
			Me.SpawnParameters = DirectCast(spawnParams, SpawnParameters)
			' Resetting IsInitialised makes the first Refresh reload every control through the
			' DataBinder.
			MyBase.IsInitialised = False
			MyBase.ClearAbortAndClose()

			MyBase.DialogWidth = 420
			MyBase.DialogHeight = 255

			MyBase.ScreenName = "StocktakeStockLocation_StockCage.Editor"
			MyBase.ScreenTitle = "Add Stock Cage to Stocktake"

			' Denied users stop here before any collaborator is created. Because this check sits
			' outside the Try, the Finally's critical-error report does not run on this path.
			If WFSV.CurrentUser.SecurityContext.GetPermissionType("Stocktake") = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
				MyBase.AccessDenied($"User has Access Denied permission for {"Stocktake"} Security Group", "You do not have permission to access to this screen", "Initialise")
				Exit Sub
			End If

			Try
				If Me._fields Is Nothing Then
					Me._fields = New Fields(Me)
				End If

				If _dataBinder Is Nothing Then
					_dataBinder = New DataBinder(Me)
				End If

				If _businessLogic Is Nothing Then
					_businessLogic = New BusinessLogic(Me)
				End If

				' Controller must come after Fields and BusinessLogic, because its constructor
				' attaches their button and combo events.
				If _controller Is Nothing Then
					_controller = New Controller(Me)
				End If

				If _view Is Nothing Then
					_view = New View(Me)
				End If

			Catch e As Common.Structures.ScreenDataException
				SetAbortAndClose(e, e.Message, e.ParameterText, e.UserErrorMessage)

			Catch ex As Exception
				SetAbortAndClose(ex)

			Finally
				' If initialisation failed
				If Me.IsAbortAndClose Then
					MainForm.ScreenCriticalError(Me)
				End If

			End Try
		End Sub

		Public Overrides Sub ApplyInitialPermissions()
			With Fields
				.StockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
				.StockLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
				.StocktakeIDComboBox.ControlPermissions.ApplyPermissionType()
				.StocktakeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
				.MainSaveButton.ControlPermissions.ApplyPermissionType()
			End With
		End Sub

		Public Overrides Sub ShowScreen()
			' Clears the cached record and stocktake list from an earlier showing while the global
			' suppress flag is held.
			WFSV.IsSuppressEvents = True
			SCREENDATA.CacheItem = Nothing
			SCREENDATA.StocktakeIDComboBox_CACHEITEM = Nothing
			WFSV.IsSuppressEvents = False

			' IsInitialised is still False here, so this Refresh always runs RefreshControls.
			Me.Refresh()

			DirectCast(Me.DialogForm, Form).AcceptButton = Fields.MainSaveButton.ButtonControl

			Me.DataBinder.SetControlInitialValues()

			' From now on, Refresh reloads controls only when the binder is dirty or the screen
			' data is invalid.
			Me.IsInitialised = True
		End Sub

#End Region

#Region " Refresh "

		Public Overrides Sub Refresh()
			Try

				' Example: after ShowScreen, with IsDirty False and valid screen data, a later
				' Refresh skips RefreshControls and only reapplies permissions, state and focus.
				If Not Me.IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then
					_dataBinder.RefreshControls()

				End If

				MyBase.IsContentShowing = True

				_businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Initialisation)

				_businessLogic.RefreshState()

				Me.SelectInitialControl()

				If GALROREN.Common.Helpers.APSV.IsRefreshMenuCount Then
					Call My.Forms.MainForm.RefreshMenuItems()
				End If
			Catch e As Common.Structures.ScreenDataException
				SetAbortAndClose(e, e.Message, e.ParameterText, e.UserErrorMessage)

			Catch ex As Exception
				SetAbortAndClose(ex)

			Finally
				' If this is an exception, then close the form.
				If Me.IsAbortAndClose AndAlso Me.IsNotValidation Then
					MainForm.ScreenCriticalError(Me)
				End If

			End Try
		End Sub

#End Region

#Region " ShowView "

		Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
			Return _view.CreateScreen()
		End Function

#End Region

#Region " KeyDown "

		Public Overrides Sub KeyDown(key As KeyEventArgs)
			_businessLogic.KeyDown(key)
		End Sub

#End Region

#Region "SelectInitialControl "

		Public Overrides Sub SelectInitialControl()
			If MyBase.InitialControl IsNot Nothing Then
				MyBase.InitialControl.Focus()
				MyBase.InitialControl.Select()
			Else
				SelectFirstControl()
			End If
		End Sub

		''' <summary>
		''' Walks the tab order, recursing past controls whose TabStop is False, and returns the
		''' first tab stop found or Nothing. currentIndex becomes 1 on the first call, and the call
		''' that would reach 51 returns Nothing. That caps it at 50 lookups, so a run of
		''' non-tab-stop controls cannot recurse forever.
		''' </summary>
		Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
			currentIndex += 1
			If currentIndex > limit Then
				Return Nothing
			End If
			Dim result As Control = Screen.GetNextControl(currentControl, isForward)
			If result IsNot Nothing AndAlso Not result.TabStop Then
				Return GetNextControl(result, isForward, currentIndex, limit)
			Else
				Return result
			End If
		End Function

		Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
			' tabStopOnly, nested and wrap are all True, so selection skips non-tab stops, enters
			' containers and wraps past the last control.
			Screen.SelectNextControl(currentControl, isForward, True, True, True)
		End Sub

		Friend Sub SelectFirstControl()
			' Starting from the screen itself selects its first tab-stop control.
			Screen.SelectNextControl(Screen, True, True, True, True)
			If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
				DirectCast(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
			End If
		End Sub

#End Region

	End Class

End Namespace
