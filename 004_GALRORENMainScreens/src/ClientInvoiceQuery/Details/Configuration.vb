' Sets up the client invoice query details screen. Initialise checks the user's permission, then
' builds the Fields, DataBinder, BusinessLogic, Controller and View objects, which all share this
' instance. ShowScreen clears cached data and runs a first Refresh. Refresh rebinds controls when
' needed and updates grids, permissions, the subtitle and focus. Failures in either path go to
' SetAbortAndClose and are reported through MainForm.ScreenCriticalError. The traversal helpers
' move focus across the content panel's tab-stop controls.
#Region "Imports"

Imports RalnoRo.WinForms.Screens
Imports RalnoRo.WinForms.Structures
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Exceptions
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Enumerations.ScreenName
Imports GALROREN.Common.Enumerations

#End Region

Namespace ClientInvoiceQuery.Details
	Public Class Configuration
		Inherits RalnoRo.WinForms.Base.Configuration

#Region "Variables"

		Private _view As View
		Private _dataBinder As DataBinder
		Private _businessLogic As BusinessLogic
		Private _controller As Controller
		Public Property SpawnParameters As SpawnParameters

#End Region

#Region "Properties"

		Friend ReadOnly Property Screen As Object
			Get
				' The panel is looked up on every access rather than cached, and it is typed as
				' Object, so members used on it such as ActiveControl and GetNextControl are
				' resolved late, at run time.
				Return ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing)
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

		Friend ReadOnly Property Fields() As Fields
			Get
				Return _fields
			End Get
		End Property

		Friend ReadOnly Property IsCancelButtonActive As Boolean
			Get
				Return Screen.ActiveControl.Name = "CancelButton"
			End Get
		End Property

#End Region

#Region "Public Methods"

		Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)

			Me.SpawnParameters = spawnParameters

			' Cleared first so that a denied or failed initialise leaves the screen marked
			' uninitialised; ShowScreen sets it back to True only after its first Refresh.
			IsInitialised = False

			ClearAbortAndClose()

			ScreenName = "ClientInvoiceQuery.Details"
			ScreenTitle = "Query Files"

			' A denied permission stops initialisation before any collaborator is built.
			If WFSV.CurrentUser.SecurityContext.GetPermissionType("Client Invoices", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
				AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Client Invoices"),
										 "You do not have permission to access to this screen", "Initialise")
				Return
			End If

			Try

				' Each collaborator is built once and reused on later Initialise calls. Order
				' matters: Controller's constructor attaches Fields control events to
				' BusinessLogic handlers, so both must exist before it runs.
				If _fields Is Nothing Then _fields = New Fields(Me)
				If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
				If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
				If _controller Is Nothing Then _controller = New Controller(Me)
				If _view Is Nothing Then _view = New View(Me)

				Fields.Tabs.SelectDefaultTab(True)

				_view.Initialise()

			Catch ex As ScreenDataException
				SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

			Catch ex As Exception
				SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

			Finally
				' Raises the critical error whenever either catch above has set the abort flag.
				If IsAbortAndClose = True Then MainForm.ScreenCriticalError(Me)
			End Try

		End Sub

		Public Overrides Sub ApplyInitialPermissions()

			With Fields

				.QueryByTextTextBox.ControlPermissions.ApplyPermissionType()
				.QueryByTextTextBox_Label.ControlPermissions.ApplyPermissionType()
				.QueryClosedByUserDisplayNameTextBox.ControlPermissions.ApplyPermissionType()
				.QueryClosedByUserDisplayNameTextBox_Label.ControlPermissions.ApplyPermissionType()
				.QueryClosedNotesTextBox.ControlPermissions.ApplyPermissionType()
				.QueryClosedNotesTextBox_Label.ControlPermissions.ApplyPermissionType()
				.QueryNotesTextBox.ControlPermissions.ApplyPermissionType()
				.QueryNotesTextBox_Label.ControlPermissions.ApplyPermissionType()
				.FileListBox.ControlPermissions.ApplyPermissionType()
				.FileListBox_Label.ControlPermissions.ApplyPermissionType()
				.EditClientInvoiceButton.ControlPermissions.ApplyPermissionType()
				.MainTab.ControlPermissions.ApplyPermissionType()
				.MainSaveButton.ControlPermissions.ApplyPermissionType()

			End With

		End Sub

		Public Overrides Sub ShowScreen()

			Fields.Tabs.SuspendDrawing()

			' Events are suppressed while the cached screen and grid data are dropped and the grid
			' is cleared, so handlers do not react to the clearing; drawing is resumed by
			' Refresh's Finally block.
			WFSV.IsSuppressEvents = True

			SCREENDATA.CacheItem = Nothing
			ClientInvoiceQueryFileGrid_DATA.CacheItem = Nothing

			Fields.ClientInvoiceQueryFileGrid.Clear()

			WFSV.IsSuppressEvents = False

			Refresh()

			_dataBinder.SetControlInitialValues()

			' Set only after Refresh, so Refresh treats this first pass as uninitialised and
			' always rebinds controls and sets up drag and drop.
			Me.IsInitialised = True

		End Sub

		Public Overrides Sub Refresh()

			Try

				Fields.Tabs.SuspendDrawing()

				' Controls are rebound only on the first pass, when the binder holds unsaved
				' changes, or when the screen data is not valid; otherwise the current values are
				' kept.
				If IsInitialised = False OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then
					_dataBinder.RefreshControls()
				End If

				IsContentShowing = True

				If IsInitialised = False Then
					_businessLogic.InitialiseDragDrop()
				End If

				' Only the Main tab has its own refresh step; any other selected tab goes straight
				' to the subtitle and state update.
				Select Case Fields.Tabs.SelectedTab
					Case "Main"
						If IsContentShowing = True Then _businessLogic.RefreshGrids_MainTab(Nothing, Nothing)
						' The grid refresh can set the abort flag; returning here still runs the
						' Finally block.
						If IsAbortAndClose Then Return
						_businessLogic.Main_RefreshControlPermissions(UserInteractionType.Refresh, Nothing)
				End Select

				Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle()

				_businessLogic.RefreshState()

				SelectInitialControl()

				If APSV.IsRefreshMenuCount = True Then MainForm.RefreshMenuItems()

			Catch exScreen As ScreenDataException
				SetAbortAndClose(exScreen, exScreen.Message, exScreen.ParameterText, exScreen.UserErrorMessage, Nothing)

			Catch ex As Exception
				SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

			Finally
				Fields.Tabs.ResumeDrawing()

				' When aborting outside validation, the dirty flag is cleared and permissions are
				' refreshed before the critical error is raised.
				If IsAbortAndClose = True AndAlso IsNotValidation Then
					DataBinder.IsDirty = False
					BusinessLogic.Main_RefreshControlPermissions(UserInteractionType.Refresh, Nothing)
					MainForm.ScreenCriticalError(Me)
				End If
			End Try

		End Sub

		Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
			Return _view.CreateScreen()
		End Function

		Public Overrides Sub KeyDown(key As KeyEventArgs)
			_businessLogic.KeyDown(key)
		End Sub

#End Region

#Region "Public Methods: Control Traversal"

		Public Overrides Sub SelectNext()
			If Fields Is Nothing Then Exit Sub
			If Fields.Tabs Is Nothing Then Exit Sub
			Fields.Tabs.SelectNext()
		End Sub

		Public Overrides Sub SelectPrevious()
			If Fields Is Nothing Then Exit Sub
			If Fields.Tabs Is Nothing Then Exit Sub
			Fields.Tabs.SelectPrevious()
		End Sub

		Public Overrides Sub SelectInitialControl()

			If InitialControl IsNot Nothing Then
				InitialControl.Focus()
				InitialControl.Select()
			Else
				SelectFirstControl()
			End If

		End Sub

#End Region

#Region "Friend Methods: Control Traversal"

		''' <summary>
		''' Recursively skips controls whose TabStop is False. Each call increments currentIndex and
		''' gives up once it passes limit: with the defaults, at most 50 calls reach
		''' Screen.GetNextControl and the 51st returns Nothing, which also ends any loop of
		''' non-tab-stop controls.
		''' </summary>
		Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control

			currentIndex += 1

			If currentIndex > limit Then Return Nothing

			Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

			If nextControl IsNot Nothing AndAlso nextControl.TabStop = False Then
				Return GetNextControl(nextControl, isForward, currentIndex, limit)
			Else
				Return nextControl
			End If

		End Function

		Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
			Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
		End Sub

		Friend Sub SelectFirstControl()

			' Passing the panel itself as the starting control, with wrap on, selects its first
			' tab-stop control, including nested ones.
			Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

			' A NonMaskedTextBox has its selection reset once it has focus.
			If TypeOf Screen.ActiveControl Is NonMaskedTextBox Then CType(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()

		End Sub

#End Region

	End Class

End Namespace
