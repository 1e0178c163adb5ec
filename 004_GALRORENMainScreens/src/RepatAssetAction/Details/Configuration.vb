' Drives a repat asset action import details screen. Initialise creates the Fields, CustomMethods,
' DataBinder, BusinessLogic, Controller and View helpers, each handed this configuration.
' ShowScreen then clears the cached screen and grid data and calls Refresh, which rebinds
' controls, refreshes the selected tab's grids and updates state, tab counts and focus.
' IsInitialised is the shared switch: Initialise sets it False and only the end of ShowScreen sets
' it True, so Refresh's first-time work (drag-drop setup, PostInitialise) runs inside ShowScreen.
' Errors caught in Initialise or Refresh set the abort flag, and the main form is then told of a
' critical error.
Namespace RepatAssetAction.Details

	Public Class Configuration
		Inherits RalnoRo.WinForms.Base.Configuration

#Region "Constructor"

		Public Sub New()
		End Sub

#End Region 'Constructor

#Region "Properties - Main"

		Public Property SpawnParameters As SpawnParameters

		Friend Property CustomMethodResult As Common.Structures.ICustomMethodResult

		''' <summary>
		''' Looks up the content panel by id on every call; it is typed Object, so ActiveControl,
		''' GetNextControl and SelectNextControl below are late-bound calls.
		''' </summary>
		Friend ReadOnly Property Screen As Object
			Get
				Return ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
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
				Return (Screen.ActiveControl.Name = "CancelButton")
			End Get
		End Property

		Friend ReadOnly Property CustomMethods As CustomMethods
			Get
				Return _customMethods
			End Get
		End Property

#End Region 'Properties - Main

#Region "Interface"

		Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
			Me.SpawnParameters = spawnParameters

			' Reset so that the next Refresh rebinds all controls and repeats its first-time
			' setup.
			IsInitialised = False

			ClearAbortAndClose()

			ScreenName = "RepatAssetAction.Details"
			ScreenTitle = "Repat Assets Action Import"

			' ScreenTitle doubles as the security group name, so it must be set before this check;
			' a denied user returns before any helper is created.
			If RalnoRo.WinForms.Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType(ScreenTitle) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
				AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", ScreenTitle), "You do not have permission to access to this screen")
				Return
			End If

			Try

				' Helpers are only created when missing, so a repeated Initialise keeps the
				' existing instances and their state.
				If _fields Is Nothing Then
					_fields = New Fields(Me)
				End If

				If _customMethods Is Nothing Then
					_customMethods = New CustomMethods(Me)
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

				' Custom methods are initialised and the default tab chosen before the view is
				' initialised.
				_customMethods.Initialise()
				Fields.Tabs.SelectDefaultTab(True)

				_view.Initialise()

			Catch ex As Common.Structures.ScreenDataException
				SetAbortAndClose(ex)
			Catch ex As Exception
				SetAbortAndClose(ex)
			Finally
				' Runs whether or not an exception occurred, so an abort flag set by either catch
				' is always reported to the main form.
				If IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me)
			End Try

		End Sub

		''' <summary>
		''' Each control applies its own permission type; the calls are independent of one another,
		''' so their order carries no meaning.
		''' </summary>
		Public Overrides Sub ApplyInitialPermissions()

			Dim fld = Fields

			With fld

				'ActionText

				.ActionTextTextBox.ControlPermissions.ApplyPermissionType()
				.ActionTextTextBox_Label.ControlPermissions.ApplyPermissionType()

				'ClaimOwnershipYNAnswerName
				.ClaimOwnershipYNAnswerNameTextBox.ControlPermissions.ApplyPermissionType()
				.ClaimOwnershipYNAnswerNameTextBox_Label.ControlPermissions.ApplyPermissionType()

				.CommitedTextTextBox.ControlPermissions.ApplyPermissionType()
				.CommitedTextTextBox_Label.ControlPermissions.ApplyPermissionType()

				'ClientName (Owner)
				.OwnerClientNameTextBox.ControlPermissions.ApplyPermissionType()
				.OwnerClientNameTextBox_Label.ControlPermissions.ApplyPermissionType()

				.FileListBox.ControlPermissions.ApplyPermissionType()
				.FileListBox_Label.ControlPermissions.ApplyPermissionType()

				.CancelImportButton.ControlPermissions.ApplyPermissionType()

				.RepatAssetAction_ValidImport_CommitImportButton.ControlPermissions.ApplyPermissionType()
				.RepatAssetAction_InvalidImport_ExportRepatAssetActionImportButton.ControlPermissions.ApplyPermissionType()
				.RepatAssetAction_InvalidImport_DiscardInvalidRowsButton.ControlPermissions.ApplyPermissionType()

				.MainTab.ControlPermissions.ApplyPermissionType()
				.MainSaveButton.ControlPermissions.ApplyPermissionType()

				.SalesOrderLineTab.ControlPermissions.ApplyPermissionType()
				.RepatAssetAction_ValidImportTab.ControlPermissions.ApplyPermissionType()
				.RepatAssetAction_InvalidImportTab.ControlPermissions.ApplyPermissionType()
			End With
		End Sub

		Public Overrides Sub ShowScreen()

			' The matching ResumeDrawing is at the end of Refresh, which ShowScreen calls below.
			Fields.Tabs.SuspendDrawing()

			' Events stay suppressed while the caches are dropped and the grids emptied, so
			' clearing them does not fire change handlers; they are re-enabled before Refresh.
			RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True

			'Main Tab
			SCREENDATA.CacheItem = Nothing

			'FileListBox
			RepatAssetActionFileGrid_DATA.CacheItem = Nothing
			Fields.RepatAssetActionFileGrid.Clear()

			SalesOrderLineGrid_DATA.CacheItem = Nothing
			Fields.SalesOrderLineGrid.Clear()

			'RepatAssetAction_ValidImportGrid - Grid
			RepatAssetAction_ValidImportGrid_DATA.CacheItem = Nothing
			Fields.RepatAssetAction_ValidImportGrid.Clear()

			'RepatAssetAction_InvalidImportGrid -  Grid
			RepatAssetAction_InvalidImportGrid_DATA.CacheItem = Nothing
			Fields.RepatAssetAction_InvalidImportGrid.Clear()

			RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False

			' IsInitialised is still False here, so Refresh rebinds every control and runs
			' PostInitialise; it turns True only after the initial control values are set.
			Refresh()

			DataBinder.SetControlInitialValues()

			IsInitialised = True

		End Sub

		Public Overrides Sub Refresh()

			Try

				Fields.Tabs.SuspendDrawing()

				' Controls are rebound on the first refresh, when the binder holds unsaved
				' changes, or when the cached screen data is no longer valid; otherwise the bound
				' values are kept.
				If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then
					_dataBinder.RefreshControls()
				End If

				IsContentShowing = True

				If Not IsInitialised Then _businessLogic.InitialiseDragDrop()

				' A validation message from PostInitialise is shown and the screen closed; any
				' other message is raised as a ScreenDataException, which the catch below turns
				' into an abort.
				If Not IsInitialised Then
					CustomMethodResult = _customMethods.PostInitialise()
					If CustomMethodResult.HasMessage Then
						If CustomMethodResult.IsValidation Then
							RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(CustomMethodResult.Message)
							ValidateAndClose()
							Return
						Else
							Throw New Common.Structures.ScreenDataException(CustomMethodResult)
						End If
					End If
				End If

				' Only the grids of the selected tab are refreshed; IsContentShowing was set True
				' above, so each refresh always runs. On Main, permissions are refreshed only if
				' the grid refresh did not set the abort flag.
				Select Case Fields.Tabs.SelectedTab

					Case "Main"
						If IsContentShowing Then _businessLogic.RefreshGrids_MainTab(Nothing, Nothing)
						If IsAbortAndClose Then Exit Select
						_businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Screen)

					Case "SalesOrderLine"
						If IsContentShowing Then _businessLogic.RefreshGrids_SalesOrderLineTab(Nothing, Nothing)
						If IsAbortAndClose Then Exit Select

					Case "RepatAssetAction_ValidImport"
						If IsContentShowing Then _businessLogic.RefreshGrids_RepatAssetAction_ValidImportTab(Nothing, Nothing)
						If IsAbortAndClose Then Exit Select

					Case "RepatAssetAction_InvalidImport"
						If IsContentShowing Then _businessLogic.RefreshGrids_RepatAssetAction_InvalidImportTab(Nothing, Nothing)
						If IsAbortAndClose Then Exit Select

				End Select

				' This shared work runs after the tab-specific refresh, whichever tab is selected.
				Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle()

				_businessLogic.RefreshState()

				SelectInitialControl()
				_businessLogic.ApplyTabCount()

				If GALROREN.Common.Helpers.APSV.IsRefreshMenuCount Then My.Forms.MainForm.RefreshMenuItems()

				Fields.Tabs.ResumeDrawing()

			Catch ex As Common.Structures.ScreenDataException
				SetAbortAndClose(ex)
			Catch ex As Exception
				SetAbortAndClose(ex)
			Finally

				' A non-validation abort clears the dirty flag and refreshes permissions as an
				' Other interaction before the critical error is raised.
				If IsAbortAndClose AndAlso IsNotValidation Then
					DataBinder.IsDirty = False
					BusinessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Other)
					My.Forms.MainForm.ScreenCriticalError(Me)
				End If

			End Try

		End Sub

		Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
			Return _view.CreateScreen()
		End Function

		Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
			_businessLogic.KeyDown(key)
		End Sub

		Public Overrides Sub SelectNext()
			If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectNext()
		End Sub

		Public Overrides Sub SelectPrevious()
			If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectPrevious()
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
		''' Walks the tab order, skipping controls whose TabStop is False; currentIndex counts the
		''' steps, so with the default limit of 50 there are at most 50 calls to
		''' Screen.GetNextControl (the 51st step returns Nothing). It also returns Nothing when no
		''' next control exists.
		''' </summary>
		Friend Function GetNextControl(currentControl As Windows.Forms.Control, isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Windows.Forms.Control
			currentIndex += 1
			If currentIndex > limit Then Return Nothing

			Dim nextControl As Windows.Forms.Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
			If nextControl IsNot Nothing Then
				If Not nextControl.TabStop() Then
					Return GetNextControl(nextControl, isForward, currentIndex, limit)
				Else
					Return nextControl
				End If
			End If
		End Function

		Friend Sub SelectNextControl(currentControl As Windows.Forms.Control, isForward As Boolean)
			' Moves only among tab stops, including those in nested containers, and wraps from the
			' last control back to the first.
			Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
		End Sub

		Friend Sub SelectFirstControl()
			' Passing the panel itself as the start makes the search begin at the top of its tab
			' order; a NonMaskedTextBox that gains focus then has its selection reset.
			Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
			If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
				CType(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
			End If
		End Sub

#End Region 'Interface

#Region "Locals"

		''' <summary>
		''' Created once in Initialise and kept for the life of this configuration.
		''' </summary>
		Private _view As View
		Private _dataBinder As DataBinder
		Private _businessLogic As BusinessLogic
		Private _controller As Controller
		Private _customMethods As CustomMethods

#End Region 'Locals

	End Class 'Configuration

End Namespace
