Option Explicit On

Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Helpers

Namespace Config_ConveyorMode.Details

Public Class Configuration
  Inherits RalnoRo.WinForms.Base.Configuration

  ' Components
  Private _view As View
  Private _dataBinder As DataBinder
  Private _businessLogic As BusinessLogic
  Private _controller As Controller
  Private _customMethods As CustomMethods

  ' Configuration variables
  Public Property IsScreenTabFilterRefreshInProgress As Boolean = False
  Public Property ConveyorOutputTab_IsInitialised As Boolean = False

  ' Used to hold valid information for this screen when navigating between screens
  Public Property SpawnParameters As SpawnParameters

  ' Custom Method Result
  Friend Property CustomMethodResult As GALROREN.Common.Structures.ICustomMethodResult

  ' Entities
  Friend ReadOnly Property Screen As Object
    Get
      ' Returned as Object, so Screen.ActiveControl, GetNextControl and SelectNextControl are
      ' bound at run time. This file depends on Option Strict being off.
      Return ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing)
    End Get
  End Property

  Friend ReadOnly Property BusinessLogic As BusinessLogic
    Get
      Return Me._businessLogic
    End Get
  End Property

  Friend ReadOnly Property DataBinder As DataBinder
    Get
      Return Me._dataBinder
    End Get
  End Property

  Friend ReadOnly Property Fields As Fields
    Get
#Disable Warning BC42016 ' Conversion from 'BaseFields' to 'Config_ConveyorMode.Details.Fields'.
      ' _fields is held as the base type, and this narrowing cast fails at run time unless it
      ' holds a Fields. Initialise only ever assigns New Fields(Me).
      Return Me._fields
#Enable Warning BC42016 ' Conversion from 'BaseFields' to 'Config_ConveyorMode.Details.Fields'.
    End Get
  End Property

  Friend ReadOnly Property IsCancelButtonActive As Boolean
    Get
      Return (Me.Screen.ActiveControl.Name = "CancelButton")
    End Get
  End Property

  Friend ReadOnly Property CustomMethods As CustomMethods
    Get
      Return Me._customMethods
    End Get
  End Property


  ' Initialise
  Public Overrides Sub Initialise(ByVal newSpawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

    ' Outside the Try, so parameters of another type throw here instead of going through abort and
    ' close.
    Me.SpawnParameters = DirectCast(newSpawnParameters, SpawnParameters)

    ' Initialise Booleans
    IsInitialised = False
    ' Forces the Conveyor Output tab filters to reload on the next visit to that tab.
    Me.ConveyorOutputTab_IsInitialised = False

    ' Initialise Abort/Close variable
    MyBase.ClearAbortAndClose()

    ScreenName = "Config_ConveyorMode.Details"
    ScreenTitle = "Conveyor Settings"

    ' Permission Check
    If RalnoRo.WinForms.Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("Set Conveyor Mode") = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
      ' Abort & Close with Access Denied Message
      AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Set Conveyor Mode"),
                   "You do not have permission to access to this screen",
                   "Initialise")
      ' Returns before any component is created, so Fields, View and the other components stay
      ' Nothing.
      Return
    End If

    ' Components are created only when missing, so calling Initialise again reuses the same
    ' instances. Fields is created first because SelectDefaultTab uses it before the view is
    ' initialised.
    Try

      ' Get a new instance of Components
      If Me._fields Is Nothing Then Me._fields = New Fields(Me)
      If Me._customMethods Is Nothing Then Me._customMethods = New CustomMethods(Me)
      If Me._dataBinder Is Nothing Then Me._dataBinder = New DataBinder(Me)
      If Me._businessLogic Is Nothing Then Me._businessLogic = New BusinessLogic(Me)
      If Me._controller Is Nothing Then Me._controller = New Controller(Me)
      If Me._view Is Nothing Then Me._view = New View(Me)


      ' Initialise Components
      Me._customMethods.Initialise()
      Me.Fields.Tabs.SelectDefaultTab()
      Me._view.Initialise()


    Catch scrEx As GALROREN.Common.Structures.ScreenDataException
      SetAbortAndClose(scrEx, scrEx.Message, scrEx.ParameterText, scrEx.UserErrorMessage, , , "Initialise")

    Catch ex As Exception
      SetAbortAndClose(ex, , , , , , "Initialise")

    Finally
      ' Runs for either catch, so both kinds of failure are reported to the main form.
      If IsAbortAndClose Then
        MainForm.ScreenCriticalError(Me)
      End If

    End Try

  End Sub

  Public Overrides Sub ApplyInitialPermissions()
    Dim fields = Me.Fields


    ' apply permission on initialise
    ' note: when the controls are first made visible (usually in refresh controls), the permission system will automatically apply permission for visble controls - its available in sub ShowControls
    fields.ConveyorModeIDComboBox.ControlPermissions.ApplyPermissionType()
    fields.ConveyorModeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
    fields.DeliveryPalletStockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
    fields.DeliveryPalletStockLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
    fields.PostCheckInStocktakeStockLocationIDComboBox.ControlPermissions.ApplyPermissionType()
    fields.PostCheckInStocktakeStockLocationIDComboBox_Label.ControlPermissions.ApplyPermissionType()
    fields.DispatchPalletReSortStocktakeStockLocationIDComboBox.ControlPermissions.ApplyPermissionType()
    fields.DispatchPalletReSortStocktakeStockLocationIDComboBox_Label.ControlPermissions.ApplyPermissionType()
    fields.DispatchPickStockCageStockLocationIDComboBox.ControlPermissions.ApplyPermissionType()
    fields.DispatchPickStockCageStockLocationIDComboBox_Label.ControlPermissions.ApplyPermissionType()
    fields.StocktakeReSortStocktakeStockLocationIDComboBox.ControlPermissions.ApplyPermissionType()
    fields.StocktakeReSortStocktakeStockLocationIDComboBox_Label.ControlPermissions.ApplyPermissionType()
    fields.DispatchPickDispatchOrderIDComboBox.ControlPermissions.ApplyPermissionType()
    fields.DispatchPickDispatchOrderIDComboBox_Label.ControlPermissions.ApplyPermissionType()
    fields.PostCheckInReSortStocktakeRefTextBox.ControlPermissions.ApplyPermissionType()
    fields.PostCheckInReSortStocktakeRefTextBox_Label.ControlPermissions.ApplyPermissionType()
    fields.DispatchPalletReSortStocktakeRefTextBox.ControlPermissions.ApplyPermissionType()
    fields.DispatchPalletReSortStocktakeRefTextBox_Label.ControlPermissions.ApplyPermissionType()
    fields.StocktakeReSortStocktakeRefTextBox.ControlPermissions.ApplyPermissionType()
    fields.StocktakeReSortStocktakeRefTextBox_Label.ControlPermissions.ApplyPermissionType()
    fields.ViewStocktakeButton.ControlPermissions.ApplyPermissionType()
    fields.Main_ViewMovement_CheckedInButton.ControlPermissions.ApplyPermissionType()
    fields.Main_EditStocktakeAssetButton.ControlPermissions.ApplyPermissionType()
    fields.Main_EditDispatchOrder_ProcessingButton.ControlPermissions.ApplyPermissionType()
    fields.Main_EditStocktakeAsset_PostCheckInButton.ControlPermissions.ApplyPermissionType()
    fields.Main_EditStocktakeAsset_DispatchPalletReSortButton.ControlPermissions.ApplyPermissionType()
    fields.ConveyorOutput_ConveyorOutput_RefreshButton.ControlPermissions.ApplyPermissionType()
    fields.MainTab.ControlPermissions.ApplyPermissionType()
    fields.MainSaveButton.ControlPermissions.ApplyPermissionType()
    fields.ConveyorLaneTab.ControlPermissions.ApplyPermissionType()
    fields.ConveyorOutputTab.ControlPermissions.ApplyPermissionType()
    fields.ConveyorOutputSaveButton.ControlPermissions.ApplyPermissionType()
    fields.ConveyorLaneOwnerClientTab.ControlPermissions.ApplyPermissionType()
    fields.ConveyorLaneOwnerClientSaveButton.ControlPermissions.ApplyPermissionType()
    fields.ConveyorOutput_ConveyorModeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
    fields.ConveyorOutput_StockCageStockLocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()

  End Sub

  Public Overrides Sub ShowScreen()


    ' Drawing is resumed at the end of a successful Refresh, not in this method.
    Me.Fields.Tabs.SuspendDrawing()
    ' Events stay suppressed while caches and filter selections are cleared, so setting
    ' SelectedValue to Nothing does not fire change handlers against half-cleared data.
    WFSV.IsSuppressEvents = True

    ' Set Cacheitems to nothing so they are refreshed
    SCREENDATA.CacheItem = Nothing
    TAB_CONVEYOROUTPUT_FILTER_DATA.ConveyorModeID_CACHEITEM = Nothing
    Me.Fields.ConveyorOutput_ConveyorModeIDFilterComboBox.SelectedValue = Nothing
    TAB_CONVEYOROUTPUT_FILTER_DATA.StockCageStockLocationID_CACHEITEM = Nothing
    Me.Fields.ConveyorOutput_StockCageStockLocationIDFilterComboBox.SelectedValue = Nothing
    SCREENDATA.ConveyorModeIDComboBox_CACHEITEM = Nothing
    SCREENDATA.PostCheckInStocktakeStockLocationIDComboBox_CACHEITEM = Nothing
    SCREENDATA.DispatchPalletReSortStocktakeStockLocationIDComboBox_CACHEITEM = Nothing
    SCREENDATA.DispatchPickStockCageStockLocationIDComboBox_CACHEITEM = Nothing
    SCREENDATA.StocktakeReSortStocktakeStockLocationIDComboBox_CACHEITEM = Nothing
    SCREENDATA.DispatchPickDispatchOrderIDComboBox_CACHEITEM = Nothing
    ConveyorLaneGrid_DATA.CacheItem = Nothing
    Fields.ConveyorLaneGrid.Clear()
    ConveyorOutputGrid_DATA.CacheItem = Nothing
    ConveyorOutputGrid_DATA.ConveyorLaneID_CACHEITEM = Nothing
    Fields.ConveyorOutputGrid.Clear()
    ConveyorLaneOwnerClientGrid_DATA.CacheItem = Nothing
    ConveyorLaneOwnerClientGrid_DATA.OwnerClientID_CACHEITEM = Nothing
    ConveyorLaneOwnerClientGrid_DATA.ConveyorLaneID_CACHEITEM = Nothing
    Fields.ConveyorLaneOwnerClientGrid.Clear()
    WFSV.IsSuppressEvents = False


    ' Refresh base screen
    Refresh()

    ' Reset Control values and screen changed indicator
    DataBinder.SetControlInitialValues()

    ' Set only after the first Refresh, so that Refresh still sees IsInitialised False after
    ' Initialise. That makes it run RefreshControls and PostInitialise once.
    IsInitialised = True

  End Sub


  Public Overrides Sub Refresh()

    Try

      Me.Fields.Tabs.SuspendDrawing()

      ' Refresh Controls in Current Tab
      If Not IsInitialised _
          OrElse _dataBinder.IsDirty _
          OrElse Not SCREENDATA.IsValid Then _dataBinder.RefreshControls()
      IsContentShowing = True

      If Not IsInitialised Then

        ' Run any initialisation customisations - USED TO GET PERMISSIONS
        CustomMethodResult = _customMethods.PostInitialise()

        ' Handle Error and Return
        If CustomMethodResult.HasMessage Then
          ' A validation message is shown to the user and the screen closes normally. Any other
          ' message is thrown and ends in the abort and close handling below.
          If CustomMethodResult.IsValidation Then
            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(CustomMethodResult.Message)
            ValidateAndClose()
            Return
          Else
            Throw New GALROREN.Common.Structures.ScreenDataException(CustomMethodResult)
          End If
        End If

      End If

      ' ====================================================================
      ' refresh grids and permissions
      ' ====================================================================

      Select Case Me.Fields.Tabs.SelectedTab

        Case "Main"
          _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Screen)


        Case "ConveyorLane"
          ' Call BL to Refresh Grids for this Tab
          If IsContentShowing Then _businessLogic.RefreshGrids_ConveyorLaneTab(Nothing, Nothing)

          ' Return if Abort and Close during Grid Refresh
          If IsAbortAndClose Then Return

        ' refresh grids for the Conveyor Output Tab and refresh control permissions
        Case "ConveyorOutput"

          ' Set the flag to suppress events on any screen tab filters to true (so that the system does not try cross-refresh until all tab filters have been refreshed)
          Me.IsScreenTabFilterRefreshInProgress = True

            ' Get Data for Screen Tab Filters
            If Not Me.ConveyorOutputTab_IsInitialised _
                OrElse Not TAB_CONVEYOROUTPUT_FILTER_DATA.IsValid(Me.Fields) Then _dataBinder.RefreshTabFilters_ConveyorOutputTab()

            ' Set the flag to suppress events on any screen tab filters back to false now that all tab filters have been refreshed
            Me.IsScreenTabFilterRefreshInProgress = False

          ' Call BL to Refresh Grids for this Tab
          If IsContentShowing Then _businessLogic.RefreshGrids_ConveyorOutputTab(Nothing, Nothing)

          ' Return if Abort and Close during Grid Refresh
          If IsAbortAndClose Then Return

          ' Set Control Permissions
          _businessLogic.ConveyorOutput_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Screen)

          ' Set Tab Initialised for Refresh
          Me.ConveyorOutputTab_IsInitialised = True

        ' refresh grids for the Conveyor Lane Owner Client Tab and refresh control permissions
        Case "ConveyorLaneOwnerClient"

          ' Call BL to Refresh Grids for this Tab
          If IsContentShowing Then _businessLogic.RefreshGrids_ConveyorLaneOwnerClientTab(Nothing, Nothing)

          ' Return if Abort and Close during Grid Refresh
          If IsAbortAndClose Then Return
            ' Set Control Permissions
            _businessLogic.ConveyorLaneOwnerClient_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Screen)

      End Select


      ' ====================================================================
      ' screen processing code common to all tabs, runs at end  of refresh
      ' ====================================================================

      ' ====================================================================
      ' refresh the current state and set control permissions
      ' ====================================================================
      _businessLogic.RefreshState()


      ' Runs after RefreshState so focus goes to a control in its final enabled or visible state.
      SelectInitialControl()
      _businessLogic.ApplyTabCount()

      ' Trigger Menu refresh if Added or Deleted
      If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

      Me.Fields.Tabs.ResumeDrawing()

      ' Abort and close screen, if the record no longer exists
    Catch scrEx As GALROREN.Common.Structures.ScreenDataException
      SetAbortAndClose(scrEx, scrEx.Message, scrEx.ParameterText, scrEx.UserErrorMessage, , , "Refresh")

    Catch ex As Exception
      SetAbortAndClose(ex, , , , , , "Refresh")

    Finally

      ' Clearing IsDirty means the next Refresh will not rebuild controls just because of edits
      ' made before the failure. Validation closes skip this block.
      If (IsAbortAndClose AndAlso IsNotValidation) _
          Then
        _dataBinder.IsDirty = False
        BusinessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Screen)

        MainForm.ScreenCriticalError(Me)
      End If

    End Try

  End Sub


  Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
    Return Me._view.CreateScreen()
  End Function


  ' KeyDown
  Public Overrides Sub KeyDown(key As KeyEventArgs)
    _businessLogic.KeyDown(key)
  End Sub


  ' SelectNext
  Public Overrides Sub SelectNext()
    ' Guards against Fields being Nothing when access was denied before the components were
    ' created.
    If Me.Fields IsNot Nothing _
        AndAlso Me.Fields.Tabs IsNot Nothing Then Me.Fields.Tabs.SelectNext()
  End Sub


  ' SelectPrevious
  Public Overrides Sub SelectPrevious()
    If Me.Fields IsNot Nothing _
        AndAlso Me.Fields.Tabs IsNot Nothing Then Me.Fields.Tabs.SelectPrevious()
  End Sub


  ' SelectInitialControl
  Public Overrides Sub SelectInitialControl()

    ' Focus and Select are both called. Without an initial control, selection falls back to the
    ' first tab stop.
    If InitialControl IsNot Nothing Then
      InitialControl.Focus()
      InitialControl.Select()
    Else
      SelectFirstControl()
    End If

  End Sub


  ''' <summary>
  ''' Counts calls in this recursion. With the default limit of 50 the 51st call returns Nothing, so
  ''' a run of controls with no tab stop ends the search instead of overflowing the stack. Callers
  ''' must handle Nothing.
  ''' </summary>
  Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control
    ' Limit the recursion to a set limit to prevent stack overflow - Tabstop on Approval Screen Generating errors
    currentIndex += 1
    If currentIndex > limit Then Return Nothing
    Dim ctl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

    ' If the control is not a tab stop, then get the next control - set position from one screen to another in right grid
    If ctl IsNot Nothing AndAlso Not ctl.TabStop Then
      ' Restarts the search from the skipped control, not the original one, so each step moves on
      ' through the tab order.
      ctl = GetNextControl(currentControl:=ctl, isForward:=isForward, currentIndex:=currentIndex, limit:=limit)
    End If

    Return ctl
  End Function


  Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
    ' With wrap on, moving past the last tab stop returns to the first one.
    Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
  End Sub

  Friend Sub SelectFirstControl()
    ' Starting from the screen panel itself selects its first nested tab stop.
    Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
    ' ResetSelection is applied only to a NonMaskedTextBox. Other control types keep whatever
    ' selection they get on focus.
    If TypeOf (Screen.ActiveControl) Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
      DirectCast(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
    End If
  End Sub


End Class

End Namespace
