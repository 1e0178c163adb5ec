Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Constants
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports GALROREN.Main.Screens.PickList.Details.BusinessLogic

Namespace PickList.Details

''' <summary>
''' Coordinates the screen. It owns one instance each of Fields, CustomMethods, DataBinder,
''' BusinessLogic, Controller and View, all created in Initialise.
''' </summary>
Public Class Configuration
  Inherits RalnoRo.WinForms.Base.Configuration

#Region "NP_REGION : 10 : SYSTEM PARAMETERS"
#Region "Declarations"
  ' ** System Parameters : Classes & Objects
  Private _view As View
  Private _dataBinder As DataBinder
  Private _businessLogic As BusinessLogic
  Private _controller As Controller
  Private _customMethods As CustomMethods

  ' ** System Parameters : Shared Variables
  Private _IsScreenTabFilterRefreshInProgress As Boolean = False
  Private _PickListItemTab_IsInitialised As Boolean = False

  ' ** Spawn Parameters
  Private _SpawnParameters As SpawnParameters

  ' ** Custom Method Parameters, Results, VirtualControls, etc...
  Private _CustomMethodResult As ICustomMethodResult

#End Region

#Region "WC_ACCESSOR"
  ''' <summary>
  ''' Flag to determine the state of if a update or selection is in progress on main button grid 
  ''' </summary>
  Public Property IsScreenTabFilterRefreshInProgress As Boolean
    Get
      Return _IsScreenTabFilterRefreshInProgress
    End Get
    Set(value As Boolean)
      _IsScreenTabFilterRefreshInProgress = value
    End Set
  End Property

  ''' <summary>
  ''' Flag to determine if the screen part main button tab is initialised
  ''' </summary>  
  Public Property PickListItemTab_IsInitialised As Boolean
    Get
      Return _PickListItemTab_IsInitialised
    End Get
    Set(value As Boolean)
      _PickListItemTab_IsInitialised = value
    End Set
  End Property
#End Region

#Region "SPAWN PARAMETERS ACCESSOR"
  ''' <summary>
  ''' The variable contains data that has been passed into the screen from this screen spawn.  It is important to test before using values.
  ''' </summary>
  ''' <remarks></remarks>
  Public Property SpawnParameters As SpawnParameters
    Get
      Return _SpawnParameters
    End Get
    Set(value As SpawnParameters)
      _SpawnParameters = value
    End Set
  End Property
#End Region

#Region "CUSTOM METHOD ACCESSOR"
  ''' <summary>
  ''' Not currently implemented, and should be only used with custom methods
  ''' </summary>
  ''' <remarks></remarks>
  Friend Property CustomMethodResult As ICustomMethodResult
    Get
      Return _CustomMethodResult
    End Get
    Set(value As ICustomMethodResult)
      _CustomMethodResult = value
    End Set
  End Property
#End Region
#End Region

#Region "NP_REGION : 20 : SYSTEM ACCESSORS"
#Region "CLS_ACCESSORS" 
  ''' <summary>
  ''' The content panel is looked up by id on every access. Control navigation and the
  ''' active-control check run against this panel.
  ''' </summary>
  Friend ReadOnly Property Screen
    Get
      Return Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing)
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

  Friend Shadows ReadOnly Property Fields() As Fields
    Get
      Return _fields
    End Get
  End Property
#End Region

#Region "DERIVED_ACCESSORS"
  ''' <summary>
  ''' True only when the focused control's Name is exactly "CancelButton". Renaming that control
  ''' makes this always False.
  ''' </summary>
  Friend ReadOnly Property IsCancelButtonActive() As Boolean
    Get
      Return Screen.ActiveControl.Name = "CancelButton"
    End Get
  End Property
#End Region
#End Region

#Region "NP_REGION : 20 : PUBLIC PROPERTIES"
  Friend ReadOnly Property CustomMethods As CustomMethods
    Get
      Return _customMethods
    End Get
  End Property

#End Region

#Region "NP_REGION : 30 : PUBLIC FUNCTIONS"
  ''' <summary>
  ''' The permission check comes before any class is created. On Access Denied the method returns
  ''' with Fields and the other classes still Nothing.
  ''' </summary>
  Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
    ' ** Configure all temp spawn parameters
    ' ** USAGE : ISpawnParameter can not be passed ByRef therefore it must be converted and set at the start of the screen for local use if there is data
    Me.SpawnParameters = spawnParameters
    ' Both flags start False so the next Refresh reloads the main controls and the item tab
    ' filters.
    Me.IsInitialised = False
    Me.PickListItemTab_IsInitialised = False

    ' ** reset state
    Me.ClearAbortAndClose()

    ' ** Configure the basic screen properties
    Me.ScreenName = "PickList.Details"
    Me.ScreenTitle = "Transfer List Details"

    ' Check security for current user
    If WFSV.CurrentUser.SecurityContext.GetPermissionType("Transfer Lists", False) = PermissionType.AccessDenied Then
      Me.AccessDenied($"User has Access Denied permission for {"Transfer Lists"} Security Group", "You do not have permission to access to this screen", NameOf(Initialise))
      ' Returning here also skips the Try/Finally, so ScreenCriticalError is not raised for a
      ' denied user.
      Exit Sub
    End If

    Try


      ' ** Initialise all classes and virtual controls

      If Me.Fields Is Nothing Then : _fields = New Fields(Me) : End If

      ' Fields is created first because the other classes take this Configuration and may read
      ' Fields.
      If Me.CustomMethods Is Nothing Then : _customMethods = New CustomMethods(Me) : End If
      If _dataBinder Is Nothing Then : _dataBinder = New DataBinder(Me) : End If

      ' The Nothing guards make a repeat Initialise reuse instances rather than wire a second
      ' Controller.
      If _businessLogic Is Nothing Then : _businessLogic = New BusinessLogic(Me) : End If

      ' Controller must come after Fields and BusinessLogic. Its constructor binds handlers to
      ' members of both.
      If _controller Is Nothing Then : _controller = New Controller(Me) : End If

      If _view Is Nothing Then : _view = New View(Me) : End If

      ' ** Now initialise / configure the screen runtime functions such as custom methods 
      _customMethods.Initialise()

      Me.Fields.Tabs.SelectDefaultTab(True)
      _view.Initialise()

    Catch ex As ScreenDataException
      ' A ScreenDataException carries its own parameter and user text. Any other exception is
      ' passed on with no text.
      Me.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
    Catch ex As Exception
      Me.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
    Finally
      ' Runs after every path through the Try. The abort flag was cleared at the start, so only a
      ' failure here triggers the critical error.
      If Me.IsAbortAndClose Then
        MainForm.ScreenCriticalError(Me)
      End If
    End Try
  End Sub

  ''' <inheritdoc/>
  Public Overrides Sub ApplyInitialPermissions()
    ' Each control's permission is applied only if it is listed here. A new control added to
    ' Fields needs its own line.
    With Me.Fields
      .AbortedTextTextBox.ControlPermissions.ApplyPermissionType()
      .AbortedTextTextBox_Label.ControlPermissions.ApplyPermissionType()
      .AddedTextTextBox.ControlPermissions.ApplyPermissionType()
      .AddedTextTextBox_Label.ControlPermissions.ApplyPermissionType()
      .CancelledTextTextBox.ControlPermissions.ApplyPermissionType()
      .CancelledTextTextBox_Label.ControlPermissions.ApplyPermissionType()
      .CompletedTextTextBox.ControlPermissions.ApplyPermissionType()
      .CompletedTextTextBox_Label.ControlPermissions.ApplyPermissionType()
      .ConfirmedTextTextBox.ControlPermissions.ApplyPermissionType()
      .ConfirmedTextTextBox_Label.ControlPermissions.ApplyPermissionType()
      .FromLocationIDComboBox.ControlPermissions.ApplyPermissionType()
      .FromLocationIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      .LastUpdatedTextTextBox.ControlPermissions.ApplyPermissionType()
      .LastUpdatedTextTextBox_Label.ControlPermissions.ApplyPermissionType()
      .NotesTextBox.ControlPermissions.ApplyPermissionType()
      .NotesTextBox_Label.ControlPermissions.ApplyPermissionType()
      .PickDateTextBox.ControlPermissions.ApplyPermissionType()
      .PickDateTextBox_Label.ControlPermissions.ApplyPermissionType()
      .PickListRefTextBox.ControlPermissions.ApplyPermissionType()
      .PickListRefTextBox_Label.ControlPermissions.ApplyPermissionType()
      .PickListStatusNameTextBox.ControlPermissions.ApplyPermissionType()
      .PickListStatusNameTextBox_Label.ControlPermissions.ApplyPermissionType()
      .ToLocationIDComboBox.ControlPermissions.ApplyPermissionType()
      .ToLocationIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      .VehicleRegTextBox.ControlPermissions.ApplyPermissionType()
      .VehicleRegTextBox_Label.ControlPermissions.ApplyPermissionType()
      .FromStockLocationIDComboBox.ControlPermissions.ApplyPermissionType()
      .FromStockLocationIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      .ToStockLocationIDComboBox.ControlPermissions.ApplyPermissionType()
      .ToStockLocationIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      .PickList_CancelButton.ControlPermissions.ApplyPermissionType()
      .PickList_AbortButton.ControlPermissions.ApplyPermissionType()
      .PickList_ConfirmButton.ControlPermissions.ApplyPermissionType()
      .PickList_CompleteButton.ControlPermissions.ApplyPermissionType()
      .PrintLabelButton.ControlPermissions.ApplyPermissionType()
      .PickListItem_AddPickListItemButton.ControlPermissions.ApplyPermissionType()
      .PickListItem_AddPickListItem_ReceivedButton.ControlPermissions.ApplyPermissionType()
      .PickListItem_AddPickListItem_UnexpectedButton.ControlPermissions.ApplyPermissionType()
      .PickListItem_ExportPickListItemListButton.ControlPermissions.ApplyPermissionType()
      .MainTab.ControlPermissions.ApplyPermissionType()
      .MainSaveButton.ControlPermissions.ApplyPermissionType()
      .PickListItemTab.ControlPermissions.ApplyPermissionType()
      .StockLocationMovementTab.ControlPermissions.ApplyPermissionType()

      .PickListItem_PickListItemStatusIDFilterComboBox.ControlPermissions.ApplyPermissionType()

    End With
  End Sub

  Public Overrides Sub ShowScreen()
    ' Drawing and events stay off while caches and controls are cleared. Clearing the filter combo
    ' and the grids then raises no handlers.
    Me.Fields.Tabs.SuspendDrawing()
    WFSV.IsSuppressEvents = True

    ' *** SCREEN_DATA ****
    ' Reset the screendata cache item so it will get reloaded.
    SCREENDATA.CacheItem = Nothing
    ' *** TAB_..._FILTER_DATA ****
    ' Reset the screenpart data tab filter cache item so it will get reloaded.
    TAB_PICKLISTITEM_FILTER_DATA.PickListItemStatusID_CACHEITEM = Nothing
    ' Clears the status filter selection together with its cached list, so both reload together.
    Me.Fields.PickListItem_PickListItemStatusIDFilterComboBox.SelectedValue = Nothing
    ' *** SCREEN_COMBO_BOX_DATA ****
    ' Reset the combo box cache items so they will get reloaded  
    SCREENDATA.FromLocationIDComboBox_CACHEITEM = Nothing
    SCREENDATA.ToLocationIDComboBox_CACHEITEM = Nothing
    SCREENDATA.FromStockLocationIDComboBox_CACHEITEM = Nothing
    SCREENDATA.ToStockLocationIDComboBox_CACHEITEM = Nothing
    ' *** SCREENPART_GRID_DATA ****
    ' Reset the screenpart data grid cache items so they will be inintialised.
    PickListItemGrid_DATA.CacheItem = Nothing
    Me.Fields.PickListItemGrid.Clear()
    StockLocationMovementGrid_DATA.CacheItem = Nothing
    Me.Fields.StockLocationMovementGrid.Clear()

    ' Events come back on before Refresh, so Refresh runs with normal event handling.
    WFSV.IsSuppressEvents = False
    ' IsInitialised is still False here, so Refresh always reloads the main controls on show.
    Me.Refresh()
    ' Runs after Refresh, so it works on the freshly loaded controls.
    _dataBinder.SetControlInitialValues()

    ' Set last. A failure earlier leaves the screen uninitialised, and the next Refresh reloads
    ' everything.
    Me.IsInitialised = True
  End Sub

  Public Overrides Sub Refresh()
    Try
      Me.Fields.Tabs.SuspendDrawing()
      ' ** REFRESH CONTROL DATA : Main Tab
      If Me.IsInitialised = False OrElse _dataBinder.IsDirty OrElse SCREENDATA.IsValid = False Then
        _dataBinder.RefreshControls()
      End If
      ' ** Refresh the screen content
      ' There are a large number of properties to be refreshed for this Screen. They are all bunched together at the top of the screen. 
      Me.IsContentShowing = True

      ' Refresh the cancel buttons caption
      Me.Fields.PickList_CancelButton.Caption = "Cancel"
      ' Each caption is reset to its default first, so it always matches the current flag. The
      ' Confirm caption follows IsOutbound.
      If Me.Fields.IsCancelled = True Then Me.Fields.PickList_CancelButton.Caption = "Un-Cancel"

      ' Refresh the abort buttons caption
      Me.Fields.PickList_AbortButton.Caption = "Abort"
      If Me.Fields.IsAborted = True Then Me.Fields.PickList_AbortButton.Caption = "Un-Abort"

      ' Refresh the confirmed buttons caption
      Me.Fields.PickList_ConfirmButton.Caption = "Confirm"
      If Me.Fields.IsOutbound = True Then Me.Fields.PickList_ConfirmButton.Caption = "Un-Confirm"

      ' Refresh the complete buttons caption
      Me.Fields.PickList_CompleteButton.Caption = "Complete"
      If Me.Fields.IsComplete = True Then Me.Fields.PickList_CompleteButton.Caption = "Un-Complete"

      ' *** REFRESH SCREENPART CONTENT
      Select Case Me.Fields.Tabs.SelectedTab

        Case "Main"
          _businessLogic.Main_RefreshControlPermissions(UserInteractionType.NativeSelection, Nothing)
        ' *** REFRESH CONTROL DATA : PickList Item Tab
        Case "PickListItem"
          ' Raised only while the tab filters reload, and cleared before the grid loads.
          Me.IsScreenTabFilterRefreshInProgress = True
          If Me.PickListItemTab_IsInitialised = False OrElse TAB_PICKLISTITEM_FILTER_DATA.IsValid(Me.Fields) = False Then
            _dataBinder.RefreshTabFilters_PickListItemTab()
          End If
          ' *** NOTE : As this may be a big data grid to refresh, it only does this when the screen part is visible ***
          Me.IsScreenTabFilterRefreshInProgress = False
          If Me.IsContentShowing Then _businessLogic.RefreshGrids_PickListItemTab(Nothing, Nothing)
          ' PickListItemTab_IsInitialised is set only after a load that did not abort. A failed
          ' load reloads the filters on the next refresh.
          If Me.IsAbortAndClose = True Then
            Exit Sub
          Else
            Me.PickListItemTab_IsInitialised = True
          End If

        Case "StockLocationMovement"
          ' *** NOTE : As this may be a big data grid to refresh, it only does this when the screen part is visible ***
          If Me.IsContentShowing Then _businessLogic.RefreshGrids_StockLocationMovementTab(Nothing, Nothing)
          If Me.IsAbortAndClose = True Then Exit Sub

      End Select
      ' ** UPDATE STATUS BAR:
      ' HeaderPanelSubTitleLabel.Caption set here in case it wasn't set in step 1 :  Set the caption to either the data record ID or something more meaningful.
      Me.Fields.HeaderPanelSubTitleLabel.Caption = _dataBinder.GetScreenSubTitle

      ' ** REFRESH REMAINING SCREEN ELEMENTES
      _businessLogic.RefreshState()

      ' ** Set the focus onto the first textbox or first combo box control of the screen
      Me.SelectInitialControl()

      ' ** APPLY TAB COUNTS 
      _businessLogic.ApplyTabCount()

      ' ** APPLY TRAFFIC-LIGHTS
      _businessLogic.ApplyTrafficLight()

      ' The menu items are refreshed only when the application flag asks for it.
      If APSV.IsRefreshMenuCount = True Then
        MainForm.RefreshMenuItems()
      End If
      Me.Fields.Tabs.ResumeDrawing()

    Catch ex As ScreenDataException
      Me.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
    Catch ex As Exception
      Me.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
    Finally
      ' On abort, pending edits are dropped and the main permissions are reapplied before the
      ' critical error. This happens only when IsNotValidation is True.
      If Me.IsAbortAndClose AndAlso Me.IsNotValidation Then
        Me.DataBinder.IsDirty = False
        Me.BusinessLogic.Main_RefreshControlPermissions(UserInteractionType.NativeSelection, Nothing)
        MainForm.ScreenCriticalError(Me)
      End If
    End Try
  End Sub

  Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
    Return _view.CreateScreen
  End Function

  Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
    ' ** Basic control and navigation 
    _businessLogic.KeyDown(key)
  End Sub

  Public Overrides Sub SelectNext()
    ' ** Selects the next main tab to the right and displays the new content.
    If Me.Fields Is Nothing = False AndAlso Me.Fields.Tabs Is Nothing = False Then
      Me.Fields.Tabs.SelectNext()
    End If
  End Sub

  Public Overrides Sub SelectPrevious()
    ' ** Selects the next main tab to the left and displays the new content.
    If Me.Fields Is Nothing = False AndAlso Me.Fields.Tabs Is Nothing = False Then
      Me.Fields.Tabs.SelectPrevious()
    End If
  End Sub

  Public Overrides Sub SelectInitialControl()
    ' InitialControl takes priority. Otherwise focus goes to the first tab stop on the content
    ' panel.
    If Me.InitialControl Is Nothing = False Then
      ' Always select single controls
      Me.InitialControl.Focus()
      Me.InitialControl.Select()
    Else
      Me.SelectFirstControl()
    End If
  End Sub
#End Region

#Region "NP_REGION : 40 : PRIVATE FUNCTIONS"
  ''' <summary>
  ''' Skips controls whose TabStop is False by recursing, one level per skipped control. With the
  ''' default limit of 50, call 51 returns Nothing. So 50 consecutive non-tab-stop controls, or the
  ''' end of the tab order, yield Nothing.
  ''' </summary>
  Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control
    currentIndex += 1
    If currentIndex > limit Then Return Nothing
    With Me.Screen
      Dim result As Control = .GetNextControl(currentControl, isForward)
      If result IsNot Nothing AndAlso result.TabStop = False Then
        result = Me.GetNextControl(result, isForward, currentIndex, limit)
      End If
      Return result
    End With
  End Function

  Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
    ' The arguments are tabStopOnly, nested and wrap, all True. Selection passes through nested
    ' panels and cycles from the last control back to the first.
    Me.Screen.SelectNextControl(currentControl, isForward, True, True, True)
    ' Set the arguments of SelectNextControl in the following way:
    ' IF there is a limited number of controls that you want to have tabable
    '   - SET tabStopOnly to TRUE
    ' IF there are controls in nested panels that contain other controls
    '   - SET nested to TRUE
  End Sub

  Friend Sub SelectFirstControl()
    ' Starting from the panel itself selects the first tab stop inside it.
    Me.Screen.SelectNextControl(Me.Screen, True, True, True, True)
    If TypeOf Me.Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then CType(Me.Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
  End Sub

#End Region
End Class
End Namespace
