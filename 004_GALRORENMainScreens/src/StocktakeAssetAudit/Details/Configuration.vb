' Runs the stocktake asset audit import screen: it creates the screen's components, shows the
' screen, and keeps controls, grids, permissions and tab captions in step with the screen data.
' Initialise checks the Stocktake security group, builds fields, custom methods, data binder,
' business logic, controller and view, then initialises the custom methods and the view.
' ShowScreen clears cached data and grids with events suppressed, then runs Refresh while
' IsInitialised is still False, so the first Refresh rebinds everything and runs PostInitialise.
' The file also holds the State snapshot and the Controller that routes control events into
' BusinessLogic.
Imports GALROREN.Common.Yanda.BusinessLogic.Stocktake
Imports GALROREN.Common.Yanda.DataObjects.WebConnect
Imports RalnoRo.WinForms.Controls.Buttons
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Grids.Columns
Imports RalnoRo.WinForms.Classes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Main.Screens.MDI.Menu
Imports GALROREN.Common
Imports GALROREN.Common.Enumerations
Imports GALROREN.Common.Styles
Imports Telerik.WinControls.UI
Imports System.Windows.Forms

Namespace StocktakeAssetAudit.Details

	Public Class Configuration
		Inherits RalnoRo.WinForms.Base.Configuration

		#Region "Properties"
		Private _view As View
		Private _dataBinder As DataBinder
		Private _businessLogic As BusinessLogic
		Private _controller As Controller
		Private _customMethods As CustomMethods

		Property SpawnParameters As SpawnParameters
		Friend Property CustomMethodResult As Common.Structures.ICustomMethodResult

		''' <summary>
		''' Screen is typed Object, so ActiveControl, GetNextControl and SelectNextControl on it are
		''' resolved late-bound at run time.
		''' </summary>
		Friend ReadOnly Property Screen As Object
			Get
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

		Friend ReadOnly Property Fields As Fields
			Get
				Return _fields
			End Get
		End Property

		Friend ReadOnly Property IsCancelButtonActive As Boolean
			Get
				Return Screen.ActiveControl.Name = "CancelButton"
			End Get
		End Property

		Friend ReadOnly Property CustomMethods() As CustomMethods
			Get
				Return _customMethods
			End Get
		End Property
		#End Region

		#Region "Initialisation"
		''' <summary>
		''' Stops before creating any component when the user's Stocktake group permission is
		''' AccessDenied. Components are created only if missing, so a repeat call reuses them. The
		''' Controller is created after Fields and BusinessLogic because its constructor attaches
		''' handlers to both. Errors mark the screen for abort and close and are reported in
		''' Finally.
		''' </summary>
		Public Overloads Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
			Me.SpawnParameters = spawnParameters
			IsInitialised = False
			ClearAbortAndClose()

			ScreenName = "StocktakeAssetAudit.Details"
			ScreenTitle = "Stocktake Asset Audit Import"

			If WFSV.CurrentUser.SecurityContext.GetPermissionType("Stocktake", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
				AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Stocktake"), "You do not have permission to access to this screen", "Initialise")
				Return
			End If

			Try

				If _fields Is Nothing Then _fields = New Fields(Me)
				If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
				If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
				If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
				If _controller Is Nothing Then _controller = New Controller(Me)
				If _view Is Nothing Then _view = New View(Me)

				_customMethods.Initialise()
				' Selects the default tab before the view is initialised; PostInitialise may later
				' switch to the invalid-rows tab.
				Fields.Tabs.SelectDefaultTab(True)

				_view.Initialise()

			Catch e As ScreenDataException
				SetAbortAndClose(e, e.Message, e.ParameterText, e.UserErrorMessage)
			Catch e As Exception
				SetAbortAndClose(e)
			Finally
				If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
			End Try
		End Sub

		''' <summary>
		''' Applies the permissions of the four buttons and two tabs that RefreshState later
		''' manages.
		''' </summary>
		Public Overrides Sub ApplyInitialPermissions()
			With Fields
				.CommitImportButton.ControlPermissions.ApplyPermissionType()
				.CancelImportButton.ControlPermissions.ApplyPermissionType()
				.DiscardInvalidRowsButton.ControlPermissions.ApplyPermissionType()
				.ExportStocktakeAssetAudit_InvalidImportButton.ControlPermissions.ApplyPermissionType()
				.StocktakeAssetAudit_ValidImportTab.ControlPermissions.ApplyPermissionType()
				.StocktakeAssetAudit_InvalidImportTab.ControlPermissions.ApplyPermissionType()
			End With
		End Sub

		Public Overrides Sub ShowScreen()
			'Suspend Tabs To Prevent Multiple Invocations of drawing code
			Fields.Tabs.SuspendDrawing()

			'Before we attempt to rebind the controls, we want to clear out the underlying Screendata to prevent
			'invalid screen data on screen initialisation. In BN, initialise was called after load and we want to
			'maintain the same layout
			WFSV.IsSuppressEvents = True
			SCREENDATA.CacheItem = Nothing
			StocktakeAssetAudit_ValidImportGrid_DATA.CacheItem = Nothing
			Fields.StocktakeAssetAudit_ValidImportGrid.Clear()
			StocktakeAssetAudit_InvalidImportGrid_DATA.CacheItem = Nothing
			Fields.StocktakeAssetAudit_InvalidImportGrid.Clear()
			WFSV.IsSuppressEvents = False

			' IsInitialised is still False here, so this Refresh always rebinds the controls and
			' the selected grid and runs PostInitialise; IsInitialised becomes True only after the
			' initial values are set.
			Refresh()
			DataBinder.SetControlInitialValues()
			IsInitialised = True
		End Sub

		''' <summary>
		''' Rebinds controls when needed, runs PostInitialise once, and refreshes only the selected
		''' tab's grid. It then updates the subtitle, state, initial focus, tab captions and menu
		''' counts before resuming drawing. An abort during a grid refresh exits early. Finally
		''' reports a critical error only for aborts that are not validation failures.
		''' </summary>
		Public Overrides Sub Refresh()
			Try
				Fields.Tabs.SuspendDrawing()

				' Resynchronise the controls with the data layer.  Only do it here if ...
				' 1. It has not been previously synchronised (IsLoaded=0)
				' 2. Cacheitem is dirty (It has been updated elsewhere and sync is required)
				' 3. Screendata is not valid (something has caused screendata to be re-initialised
				'    such as Clear on grid.  We need to resync to get the control state in sync with
				'    screendata (BN Visual BUG IsNull dataset name not defaulted)
				If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then
					_dataBinder.RefreshControls()
				End If

				IsContentShowing = True

				If Not IsInitialised Then
                    ' A validation message from PostInitialise is shown and the screen is closed.
                    ' Any other message is raised as a ScreenDataException, which the Catch below
                    ' turns into abort and close.
                    CustomMethodResult = _customMethods.PostInitialise()

                    If CustomMethodResult.HasMessage Then
                        If CustomMethodResult.IsValidation Then
                            MessageBoxHelper.ShowOK(CustomMethodResult.Message, False)
                            ValidateAndClose()
                            Exit Sub
                        Else
                            Throw New ScreenDataException(CustomMethodResult)
                        End If
                    End If
                End If

                ' Only the selected tab's grid is refreshed here; the other grid is handled when
                ' its tab is chosen, because TabChanged calls Refresh again.
                Select Case Fields.Tabs.SelectedTab

                    Case "StocktakeAssetAudit_ValidImport"
                        If IsContentShowing Then _businessLogic.RefreshGrids_StocktakeAssetAudit_ValidImportTab(Nothing, Nothing)
                        If IsAbortAndClose Then Exit Sub

                    Case "StocktakeAssetAudit_InvalidImport"
                        If IsContentShowing Then _businessLogic.RefreshGrids_StocktakeAssetAudit_InvalidImportTab(Nothing, Nothing)
                        If IsAbortAndClose Then Exit Sub

                End Select

                Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle
                ' State is recomputed after the data has been rebound, so the permissions reflect
                ' the current flags.
                _businessLogic.RefreshState()

                SelectInitialControl()

                _businessLogic.ApplyTabCount()

                If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

                Fields.Tabs.ResumeDrawing()

            Catch e As ScreenDataException
                SetAbortAndClose(e, e.Message, e.ParameterText, e.UserErrorMessage)
            Catch e As Exception
                SetAbortAndClose(e)
            Finally
                If IsAbortAndClose AndAlso IsNotValidation Then MainForm.ScreenCriticalError(Me)
            End Try

        End Sub

		Public Overrides Function GetScreenView() As LayoutPanel
			Return _view.CreateScreen
		End Function

		Public Overrides Sub KeyDown(key As KeyEventArgs)
			_businessLogic.KeyDown(key)
		End Sub
		#End Region

		#Region "Control Selection Routines"

		Public Overrides Sub SelectNext()
			If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectNext()
		End Sub

		Public Overrides Sub SelectPrevious()
			If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectPrevious()
		End Sub

	#End Region

		Public Overrides Sub SelectInitialControl()
			If InitialControl IsNot Nothing Then
				InitialControl.Focus()
				InitialControl.Select()
			End If
		End Sub

		''' <summary>
		''' Finds the next control in tab order, skipping controls whose TabStop is False by
		''' recursing with an incremented counter. With the default limit of 50, the first call
		''' counts 1, and a run of skipped controls returns Nothing once the count reaches 51. A
		''' Nothing result from the content panel is returned as is.
		''' </summary>
		Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
			currentIndex += 1

			If currentIndex > limit Then
				Return Nothing
			End If

			Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

			If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then
				Return GetNextControl(nextControl, isForward, currentIndex, limit)
			End If

			Return nextControl
		End Function

		''' <summary>
		''' Moves focus over tab stops only, including nested controls, and wraps from the last
		''' control to the first.
		''' </summary>
		Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
			Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
		End Sub

	End Class

	'==========================================================================================================================
	' Structure for Holding State
	'==========================================================================================================================
	Public Structure State

		''' <summary>
		''' Immutable snapshot of the import flags that RefreshState reads; each property is set
		''' once, by the constructor.
		''' </summary>
		Public ReadOnly Property HasNoStocktakeAssetAuditImport As Boolean

		Public ReadOnly Property HasNoStocktakeAssetAuditImport_InvalidImport As Boolean

		Public ReadOnly Property HasNoStocktakeAssetAuditImport_ValidImport As Boolean

		Public ReadOnly Property HasNoValidImportOrInvalidImport As Boolean

		Public Sub New(HasNoStocktakeAssetAuditImport As Boolean, HasNoStocktakeAssetAuditImport_InvalidImport As Boolean, HasNoStocktakeAssetAuditImport_ValidImport As Boolean, HasNoValidImportOrInvalidImport As Boolean)

			Me.HasNoStocktakeAssetAuditImport = HasNoStocktakeAssetAuditImport
			Me.HasNoStocktakeAssetAuditImport_InvalidImport = HasNoStocktakeAssetAuditImport_InvalidImport
			Me.HasNoStocktakeAssetAuditImport_ValidImport = HasNoStocktakeAssetAuditImport_ValidImport
			Me.HasNoValidImportOrInvalidImport = HasNoValidImportOrInvalidImport

		End Sub

	End Structure

	'==========================================================================================================================
	' Controller
	'==========================================================================================================================
	Public Class Controller
		''' <summary>
		''' Attaches tab, button and grid events to the handlers of the configuration's
		''' BusinessLogic, binding them to that instance, so BusinessLogic must already exist when
		''' the Controller is constructed.
		''' </summary>
		Public Sub New(config As Configuration)
			With config

				' Controller Tabs
				AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged

				' Controller Buttons 
				AddHandler .Fields.CommitImportButton.Click, AddressOf .BusinessLogic.COMMITIMPORTBUTTON_Click
				AddHandler .Fields.CancelImportButton.Click, AddressOf .BusinessLogic.CANCELIMPORTBUTTON_Click
				AddHandler .Fields.DiscardInvalidRowsButton.Click, AddressOf .BusinessLogic.DiscardInvalidRowsButton_Click
				AddHandler .Fields.ExportStocktakeAssetAudit_InvalidImportButton.Click, AddressOf .BusinessLogic.ExportStocktakeAssetAudit_InvalidImportButton_Click

				' Controller Grids
				AddHandler .Fields.StocktakeAssetAudit_InvalidImportGrid.ButtonClick, AddressOf .BusinessLogic.StocktakeAssetAudit_InvalidImportGrid_ButtonClick
				AddHandler .Fields.StocktakeAssetAudit_InvalidImportGrid.RowDoubleClick, AddressOf .BusinessLogic.StocktakeAssetAudit_InvalidImportGrid_RowDoubleClick

			End With
		End Sub
	End Class

End Namespace
