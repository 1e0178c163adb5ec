Imports GALROREN.Common.Helpers

Namespace Stocktake.Details

  ''' <summary>
  ''' Configuration coordinates the Stocktake details screen by overriding the base lifecycle
  ''' methods. It owns the Fields, CustomMethods, DataBinder, BusinessLogic, Controller and View
  ''' objects, and each one is built with a reference back to this instance. The usual flow is
  ''' Initialise first, then ShowScreen, which clears caches and calls Refresh, and after that
  ''' further Refresh calls for the selected tab.
  ''' </summary>
  Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

#Region "Declarations"

    ''' <summary>
    ''' These helpers are created lazily in Initialise and then kept. A later Initialise on the same
    ''' instance reuses them and does not rebuild them.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

    Private _customMethods As CustomMethods

    ''' <summary>
    ''' Refresh sets this to True only while it writes tab filter values itself, and sets it back to
    ''' False straight after. Because it is public, other code can read it during those writes.
    ''' </summary>
    Public Property IsScreenTabFilterRefreshInProgress As Boolean = False

    ''' <summary>
    ''' Each per-tab flag records that the tab's filters have been built. Initialise clears all
    ''' four. Refresh sets a flag only after that tab's grid refresh finishes without an abort, so a
    ''' failed visit rebuilds the filters on the next visit.
    ''' </summary>
    Public Property StocktakeItemTab_IsInitialised As Boolean = False
    Public Property StocktakeAssetTab_IsInitialised As Boolean = False
    Public Property MovementTab_IsInitialised As Boolean = False
    Public Property StockLocationMovementTab_IsInitialised As Boolean = False

    ''' <summary>
    ''' Initialise stores this. Refresh reads its tab selectors and location IDs only while
    ''' IsInitialised is False, which means the first Refresh after ShowScreen.
    ''' </summary>
    Public Property SpawnParameters As SpawnParameters
    ''' <summary>
    ''' The shown code neither reads nor writes this.
    ''' </summary>
    Friend Property CustomMethodResult As GALROREN.Common.Structures.ICustomMethodResult

    ''' <summary>
    ''' The content panel is looked up by id on every access rather than cached. It is returned as
    ''' Object, so calls made through it, such as ActiveControl, GetNextControl and
    ''' SelectNextControl, are late-bound.
    ''' </summary>
    Friend ReadOnly Property Screen As Object
      Get
        Return MyBase.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing)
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
    ''' _fields comes from the base class. This casts it to the screen's own Fields type and returns
    ''' Nothing until Initialise has created it.
    ''' </summary>
    Friend ReadOnly Property Fields As Fields
      Get
        Return CType(_fields, Fields)
      End Get
    End Property

    ''' <summary>
    ''' Compares the focused control by its Name string, not by reference, so any control on the
    ''' panel named "CancelButton" counts.
    ''' </summary>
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

#End Region

#Region "Initialise"

    ''' <summary>
    ''' Performs any necessary initialization of the screen's control states and data.
    ''' </summary>
    ''' <param name="spawnParameters">Optional spawn parameters.</param>
    Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

      ' Stored before the permission check, so the parameters are kept even when access is denied
      ' and the method exits early.
      Me.SpawnParameters = spawnParameters

      ' Clearing this makes the next ShowScreen and Refresh behave as a first display. Controls
      ' are rebound and the spawn parameters pick the opening tab.
      IsInitialised = False

      ' All four tab flags are reset, so each filtered tab rebuilds its filters the first time it
      ' is shown after this call.
      StocktakeItemTab_IsInitialised = False
      StocktakeAssetTab_IsInitialised = False
      MovementTab_IsInitialised = False
      StockLocationMovementTab_IsInitialised = False

      ' Clears any abort state left from an earlier run. The Finally block below then reacts only
      ' to failures raised during this call.
      ClearAbortAndClose()

      ScreenName = "Stocktake.Details"

      ScreenTitle = "Stocktake Details"

      ' Screen-level check against the "Stocktake" security group. Only the AllUsersDenied result
      ' blocks the screen. Other permission types continue, and ApplyInitialPermissions handles
      ' them per control.
      If RalnoRo.WinForms.Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType(
          "Stocktake", False) = RalnoRo.WinForms.Security.PermissionType.AllUsersDenied Then

        AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Stocktake"),
                     "You do not have permission to access to this screen", "Initialise")
        ' Exit Sub runs before the Try, so the Finally that reports critical errors is skipped.
        ' The denied path depends only on the AccessDenied call above.
        Exit Sub

      End If

      Try

        ' Fields is created first because the Fields property and the default tab selection below
        ' read it. Each helper is built only when absent, so repeat calls keep existing instances
        ' and whatever state they hold.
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

        ' Runs only after all six helpers exist, each holding this configuration.
        _customMethods.Initialise()

        ' The default tab is chosen before View.Initialise, so the view is initialised with a tab
        ' already selected.
        Me.Fields.Tabs.SelectDefaultTab(True)

        _view.Initialise()

      Catch e As GALROREN.Common.Structures.ScreenDataException

        ' ScreenDataException passes its parameter text and user-facing message on to the abort.
        ' Any other exception is recorded with the exception alone.
        SetAbortAndClose(e, e.Message, e.ParameterText, e.UserErrorMessage)

      Catch ex As System.Exception

        SetAbortAndClose(ex)

      Finally
        ' Runs on success and on failure, but reports a critical error only when a Catch block, or
        ' a call inside the Try, has set the abort flag.
        If IsAbortAndClose = True Then
          My.Forms.MainForm.ScreenCriticalError(Me)
        End If
      End Try
    End Sub

#End Region

#Region "ApplyInitialPermissions"

    ''' <summary>
    ''' Applies the configured permission type to each listed control, one call per control. A
    ''' control added to Fields gets nothing from this method unless it is added to the list here as
    ''' well.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()

      With Me.Fields

#Region "Controls"

        '------------------------------------------------------------------------------------
        ' Freestanding Controls
        '------------------------------------------------------------------------------------
        .AllExpectedPercentTextBox.ControlPermissions.ApplyPermissionType()
        .AllExpectedTextTextBox.ControlPermissions.ApplyPermissionType()
        .AllExpectedTextTextBox_Label.ControlPermissions.ApplyPermissionType()
        .AllUnexpectedCountTextBox.ControlPermissions.ApplyPermissionType()
        .AllUnexpectedCountTextBox_Label.ControlPermissions.ApplyPermissionType()
        .ConsignmentClientIDComboBox.ControlPermissions.ApplyPermissionType()
        .ConsignmentClientIDComboBox_Label.ControlPermissions.ApplyPermissionType()
        .ExpectedInDifferentHUPercentTextBox.ControlPermissions.ApplyPermissionType()
        .ExpectedInDifferentHUTextTextBox.ControlPermissions.ApplyPermissionType()
        .ExpectedInDifferentHUTextTextBox_Label.ControlPermissions.ApplyPermissionType()
        .ExpectedInUnexpectedHUCountTextBox.ControlPermissions.ApplyPermissionType()
        .ExpectedInUnexpectedHUCountTextBox_Label.ControlPermissions.ApplyPermissionType()
        .LocationIDComboBox.ControlPermissions.ApplyPermissionType()
        .LocationIDComboBox_Label.ControlPermissions.ApplyPermissionType()
        .MissingFromUnexpectedHUCountTextBox.ControlPermissions.ApplyPermissionType()
        .MissingFromUnexpectedHUCountTextBox_Label.ControlPermissions.ApplyPermissionType()
        .MissingInMissingHUPercentTextBox.ControlPermissions.ApplyPermissionType()
        .MissingInMissingHUTextTextBox.ControlPermissions.ApplyPermissionType()
        .MissingInMissingHUTextTextBox_Label.ControlPermissions.ApplyPermissionType()
        .MissingPercentTextBox.ControlPermissions.ApplyPermissionType()
        .MissingTextTextBox.ControlPermissions.ApplyPermissionType()
        .MissingTextTextBox_Label.ControlPermissions.ApplyPermissionType()
        .PendingInPendingHUPercentTextBox.ControlPermissions.ApplyPermissionType()
        .PendingInPendingHUTextTextBox.ControlPermissions.ApplyPermissionType()
        .PendingInPendingHUTextTextBox_Label.ControlPermissions.ApplyPermissionType()
        .PendingInUnexpectedHUCountTextBox.ControlPermissions.ApplyPermissionType()
        .PendingInUnexpectedHUCountTextBox_Label.ControlPermissions.ApplyPermissionType()
        .PendingPercentTextBox.ControlPermissions.ApplyPermissionType()
        .PendingTextTextBox.ControlPermissions.ApplyPermissionType()
        .PendingTextTextBox_Label.ControlPermissions.ApplyPermissionType()
        .StocktakeDateTextBox.ControlPermissions.ApplyPermissionType()
        .StocktakeDateTextBox_Label.ControlPermissions.ApplyPermissionType()
        .StocktakeRefTextBox.ControlPermissions.ApplyPermissionType()
        .StocktakeRefTextBox_Label.ControlPermissions.ApplyPermissionType()
        .StocktakeStatusNameTextBox.ControlPermissions.ApplyPermissionType()
        .StocktakeStatusNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .StockTakeTypeIDComboBox.ControlPermissions.ApplyPermissionType()
        .StockTakeTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
        .FoundInAssetAuditPercentTextBox.ControlPermissions.ApplyPermissionType()
        .FoundInAssetAuditTextTextBox.ControlPermissions.ApplyPermissionType()
        .FoundInAssetAuditTextTextBox_Label.ControlPermissions.ApplyPermissionType()
        .MissingFromAssetAuditPercentTextBox.ControlPermissions.ApplyPermissionType()
        .MissingFromAssetAuditTextTextBox.ControlPermissions.ApplyPermissionType()
        .MissingFromAssetAuditTextTextBox_Label.ControlPermissions.ApplyPermissionType()
        .PendingInAssetAuditPercentTextBox.ControlPermissions.ApplyPermissionType()
        .PendingInAssetAuditTextTextBox.ControlPermissions.ApplyPermissionType()
        .PendingInAssetAuditTextTextBox_Label.ControlPermissions.ApplyPermissionType()
        .CompleteStocktakeButton.ControlPermissions.ApplyPermissionType()
        .Stocktake_CancelButton.ControlPermissions.ApplyPermissionType()
        .StocktakeAssetAudit_EditExcelImport_StocktakeAssetAuditButton.ControlPermissions.ApplyPermissionType()
        .StocktakeAssetAudit_EditStocktakeAssetAuditButton.ControlPermissions.ApplyPermissionType()
        .StocktakeStockLocation_StockCage_ViewStocktake_StocktakeStockLocationButton.ControlPermissions.ApplyPermissionType()
        .StocktakeItem_EditStocktakeItemButton.ControlPermissions.ApplyPermissionType()
        .StocktakeItem_ExportStocktakeItemToExcelButton.ControlPermissions.ApplyPermissionType()
        .StocktakeAsset_EditStocktakeAssetButton.ControlPermissions.ApplyPermissionType()
        .StocktakeAsset_ExportStocktakeAssetToExcelButton.ControlPermissions.ApplyPermissionType()
        .Movement_ExportMovementToExcelButton.ControlPermissions.ApplyPermissionType()
        .StockLocationMovement_ExportStockLocationMovementToExcelButton.ControlPermissions.ApplyPermissionType()

        '------------------------------------------------------------------------------------
        ' Main Tab Controls
        '------------------------------------------------------------------------------------
        .MainTab.ControlPermissions.ApplyPermissionType()

        .MainSaveButton.ControlPermissions.ApplyPermissionType()

        '------------------------------------------------------------------------------------
        ' StocktakeAssetAudit Tab Controls
        '------------------------------------------------------------------------------------
        .StocktakeAssetAuditTab.ControlPermissions.ApplyPermissionType()

        '------------------------------------------------------------------------------------
        ' StocktakeStockLocation Tab Controls
        '------------------------------------------------------------------------------------
        .StocktakeStockLocationTab.ControlPermissions.ApplyPermissionType()
        .StocktakeStockLocationSaveButton.ControlPermissions.ApplyPermissionType()

        '------------------------------------------------------------------------------------
        ' StocktakeStockLocation_StockCage SecondLevel Tab Controls
        '------------------------------------------------------------------------------------
        .StocktakeStockLocation_StockCageTab.ControlPermissions.ApplyPermissionType()
        .StocktakeStockLocation_StockCageSaveButton.ControlPermissions.ApplyPermissionType()

        '------------------------------------------------------------------------------------
        ' StocktakeStockLocation_DispatchPallet SecondLevel Tab Controls
        '------------------------------------------------------------------------------------
        .StocktakeStockLocation_DispatchPalletTab.ControlPermissions.ApplyPermissionType()
        .StocktakeStockLocation_DispatchPalletSaveButton.ControlPermissions.ApplyPermissionType()

        '------------------------------------------------------------------------------------
        ' StocktakeItem Second Level Tab Controls
        '------------------------------------------------------------------------------------
        .StocktakeItemTab.ControlPermissions.ApplyPermissionType()

        '------------------------------------------------------------------------------------
        ' StocktakeAsset Second Level Tab Controls
        '------------------------------------------------------------------------------------
        .StocktakeAssetTab.ControlPermissions.ApplyPermissionType()

        '------------------------------------------------------------------------------------
        ' Movement Second Level Tab Controls
        '------------------------------------------------------------------------------------
        .MovementTab.ControlPermissions.ApplyPermissionType()

        '------------------------------------------------------------------------------------
        ' StockLocationMovement Second Level Tab Controls
        '------------------------------------------------------------------------------------
        .StockLocationMovementTab.ControlPermissions.ApplyPermissionType()

        '------------------------------------------------------------------------------------
        ' Tab Filter Controls
        '------------------------------------------------------------------------------------
        .StocktakeItem_StocktakeStockLocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .StocktakeItem_StocktakeItemStatusIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .StocktakeAsset_StocktakeStockLocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .StocktakeAsset_StocktakeItemStatusIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .Movement_StocktakeStockLocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .StockLocationMovement_StocktakeStockLocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()

#End Region

      End With
    End Sub

#End Region

#Region "ShowScreen"

    Public Overrides Sub ShowScreen()

      ' Drawing is suspended here and again at the top of Refresh, and Refresh's Finally block
      ' resumes it.
      Me.Fields.Tabs.SuspendDrawing()

      ' The global suppression covers only the clearing below. It is lifted before Refresh, so
      ' control changes made during Refresh are not suppressed.
      RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True

      'mark any cached data to force a refresh on tab refreshes
      SCREENDATA.CacheItem = Nothing

      ' Each tab filter's cached item is cleared together with its combo box selection, so the
      ' filter list and the chosen value are reset as a pair.
      TAB_STOCKTAKEITEM_FILTER_DATA.StocktakeStockLocationID_CACHEITEM = Nothing
      Me.Fields.StocktakeItem_StocktakeStockLocationIDFilterComboBox.SelectedValue = Nothing
      TAB_STOCKTAKEITEM_FILTER_DATA.StocktakeItemStatusID_CACHEITEM = Nothing
      Me.Fields.StocktakeItem_StocktakeItemStatusIDFilterComboBox.SelectedValue = Nothing
      TAB_STOCKTAKEASSET_FILTER_DATA.StocktakeStockLocationID_CACHEITEM = Nothing
      Me.Fields.StocktakeAsset_StocktakeStockLocationIDFilterComboBox.SelectedValue = Nothing
      TAB_STOCKTAKEASSET_FILTER_DATA.StocktakeItemStatusID_CACHEITEM = Nothing
      Me.Fields.StocktakeAsset_StocktakeItemStatusIDFilterComboBox.SelectedValue = Nothing
      TAB_MOVEMENT_FILTER_DATA.StocktakeStockLocationID_CACHEITEM = Nothing
      Me.Fields.Movement_StocktakeStockLocationIDFilterComboBox.SelectedValue = Nothing
      TAB_STOCKLOCATIONMOVEMENT_FILTER_DATA.StocktakeStockLocationID_CACHEITEM = Nothing
      Me.Fields.StockLocationMovement_StocktakeStockLocationIDFilterComboBox.SelectedValue = Nothing
      ' The header combo box caches for client, location and stocktake type are dropped as well.
      SCREENDATA.ConsignmentClientIDComboBox_CACHEITEM = Nothing
      SCREENDATA.LocationIDComboBox_CACHEITEM = Nothing
      SCREENDATA.StockTakeTypeIDComboBox_CACHEITEM = Nothing

      ' Each grid's cached data is set to Nothing and the grid is emptied. Rows from before
      ' ShowScreen are not shown while a tab waits to be refreshed again.
      StocktakeAssetAuditGrid_DATA.CacheItem = Nothing
      Me.Fields.StocktakeAssetAuditGrid.Clear()
      StocktakeStockLocationGrid_DATA.CacheItem = Nothing

      ' This grid keeps a second cached item, StockLocationID_CACHEITEM, and it has to be cleared
      ' separately from CacheItem.
      StocktakeStockLocationGrid_DATA.StockLocationID_CACHEITEM = Nothing


      Me.Fields.StocktakeStockLocationGrid.Clear()
      StocktakeStockLocation_StockCageGrid_DATA.CacheItem = Nothing
      Me.Fields.StocktakeStockLocation_StockCageGrid.Clear()
      StocktakeStockLocation_DispatchPalletGrid_DATA.CacheItem = Nothing
      Me.Fields.StocktakeStockLocation_DispatchPalletGrid.Clear()

      StocktakeItemGrid_DATA.CacheItem = Nothing
      Me.Fields.StocktakeItemGrid.Clear()
      StocktakeAssetGrid_DATA.CacheItem = Nothing
      Me.Fields.StocktakeAssetGrid.Clear()
      MovementGrid_DATA.CacheItem = Nothing
      Me.Fields.MovementGrid.Clear()
      StockLocationMovementGrid_DATA.CacheItem = Nothing
      Me.Fields.StockLocationMovementGrid.Clear()

      RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False

      ' Refresh runs while IsInitialised is still False, because Initialise reset it. That path
      ' rebinds every control and applies the spawn tab selections.
      Refresh()

      ' Initial control values are set only after Refresh has rebound the controls, so the
      ' rebinding does not overwrite them.
      _dataBinder.SetControlInitialValues()

      ' Set last, so later Refresh calls skip the spawn handling. After this, controls are rebound
      ' only when the binder is dirty or SCREENDATA is invalid.
      IsInitialised = True


    End Sub

#End Region

#Region "Refresh"

    Public Overrides Sub Refresh()

      Try

        ' Paired with ResumeDrawing in the Finally block, so drawing resumes on every exit,
        ' including the early Exit Sub paths.
        Me.Fields.Tabs.SuspendDrawing()

        ' Controls are rebound on the first refresh, when the data binder is dirty, or when
        ' SCREENDATA.IsValid fails. Otherwise the values already shown are kept.
        If IsInitialised = False OrElse
           _dataBinder.IsDirty OrElse
           SCREENDATA.IsValid() = False Then
          _dataBinder.RefreshControls()
        End If

        ' Set to True before the tab switch, so every IsContentShowing test inside the Select Case
        ' below passes.
        IsContentShowing = True

        ' The three spawn checks run one after another, not as alternatives. If several flags are
        ' set, the last SelectTab wins; for example, with IsStocktakeItemTab and
        ' IsStocktakeAssetTab both True, the screen ends on the asset tab.
        If IsInitialised = False Then

          If SpawnParameters.IsStocktakeAssetAuditTab = True Then
            Fields.Tabs.SelectTab(TAB_STOCKTAKEASSETAUDIT)
          End If

        End If

        If IsInitialised = False Then

          If SpawnParameters.IsStocktakeItemTab = True Then
            Fields.Tabs.SelectTab(TAB_STOCKTAKEITEM)

            ' The flag is raised while the spawn location is written into the filter combo. The
            ' combo is set only when the spawn parameter has a value; otherwise the filter is left
            ' as it was.
            IsScreenTabFilterRefreshInProgress = True
            If SpawnParameters.StocktakeItem_StocktakeStockLocationID.HasValue Then
              Me.Fields.StocktakeItem_StocktakeStockLocationIDFilterComboBox.SelectedValue = SpawnParameters.StocktakeItem_StocktakeStockLocationID
            End If
            IsScreenTabFilterRefreshInProgress = False

          End If

        End If

        If IsInitialised = False Then

          If SpawnParameters.IsStocktakeAssetTab = True Then
            Fields.Tabs.SelectTab(TAB_STOCKTAKEASSET)

            IsScreenTabFilterRefreshInProgress = True
            If SpawnParameters.StocktakeAsset_StocktakeStockLocationID.HasValue Then
              Me.Fields.StocktakeAsset_StocktakeStockLocationIDFilterComboBox.SelectedValue = SpawnParameters.StocktakeAsset_StocktakeStockLocationID
            End If
            IsScreenTabFilterRefreshInProgress = False

          End If

        End If

        ' The caption is reset to "Cancel" first and switched only when Fields.IsCancelled is
        ' True. After every refresh the caption matches the current cancelled state.
        Me.Fields.Stocktake_CancelButton.Caption = "Cancel"

        If Fields.IsCancelled = True Then
          Me.Fields.Stocktake_CancelButton.Caption = "Un-Cancel"
        End If

        ' Only the selected tab is refreshed here. Other tabs keep their cached grid data until
        ' they are selected and refreshed.
        Select Case Fields.Tabs.SelectedTab

          Case "Main"

            ' The Main tab only gets its permissions refreshed here, because its controls were
            ' already rebound above when needed.
            _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Screen)

          Case TAB_STOCKTAKEASSETAUDIT

            If IsContentShowing Then
              _businessLogic.RefreshGrids_StocktakeAssetAuditTab(Nothing, Nothing)
            End If

            ' Checked after each grid refresh. An abort raised during the refresh ends Refresh
            ' early, which skips permissions, subtitle, state and focus, while the Finally block
            ' still resumes drawing and reports the error.
            If IsAbortAndClose Then
              Exit Sub
            End If

          Case TAB_STOCKTAKESTOCKLOCATION

            If IsContentShowing Then
              _businessLogic.RefreshGrids_StocktakeStockLocationTab(Nothing, Nothing)
            End If

            If IsAbortAndClose Then
              Exit Sub
            End If

            ' Permissions for the stock location tab are applied after its grids are refreshed.
            _businessLogic.StocktakeStockLocation_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Screen)

            '-------------------------------------------------------------------------
            ' Get StocktakeStockLocation Third Level Tab StocktakeStockLocation_StockCage Data
            '-------------------------------------------------------------------------
          Case TAB_STOCKTAKESTOCKLOCATION_STOCKCAGE

            If IsContentShowing Then
              _businessLogic.RefreshGrids_StocktakeStockLocation_StockCageTab(Nothing, Nothing)
            End If

            If IsAbortAndClose Then
              Exit Sub
            End If

            _businessLogic.StocktakeStockLocation_StockCage_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Screen)

            '-------------------------------------------------------------------------
            ' Get StocktakeStockLocation Third Level Tab StocktakeStockLocation_DispatchPallet Data
            '-------------------------------------------------------------------------
          Case TAB_STOCKTAKESTOCKLOCATION_DISPATCHPALLET

            If IsContentShowing Then
              _businessLogic.RefreshGrids_StocktakeStockLocation_DispatchPalletTab(Nothing, Nothing)
            End If

            If IsAbortAndClose Then
              Exit Sub
            End If

            _businessLogic.StocktakeStockLocation_DispatchPallet_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Screen)

          Case TAB_STOCKTAKEITEM

            ' This filter step is shared by the four filtered tabs. On the tab's first visit, or
            ' when its filter data fails IsValid, the data binder rebuilds the filters. Otherwise
            ' only the location filter is synced to
            ' FilterAutoPopulateHelper.StocktakeStockLocationID. For example, if the combo holds 5
            ' and the helper holds 7, the combo becomes 7 and the grid cache is cleared, so the
            ' grid refresh below has no cached data to reuse.
            IsScreenTabFilterRefreshInProgress = True

            If StocktakeItemTab_IsInitialised = False OrElse
                TAB_STOCKTAKEITEM_FILTER_DATA.IsValid(Me.Fields) = False Then
              _dataBinder.RefreshTabFilters_StocktakeItemTab()
            Else
              If Me.Fields.StocktakeItem_StocktakeStockLocationIDFilterComboBox.SelectedValue.Equals(FilterAutoPopulateHelper.StocktakeStockLocationID) = False Then
                Me.Fields.StocktakeItem_StocktakeStockLocationIDFilterComboBox.SelectedValue = FilterAutoPopulateHelper.StocktakeStockLocationID
                StocktakeItemGrid_DATA.CacheItem = Nothing
              End If
            End If

            ' Lowered before the grid refresh, so the grid refresh and any later filter change run
            ' with the flag False.
            IsScreenTabFilterRefreshInProgress = False

            If IsContentShowing Then
              _businessLogic.RefreshGrids_StocktakeItemTab(Nothing, Nothing)
            End If

            If IsAbortAndClose Then
              Exit Sub
            End If

            ' The tab is marked initialised only after a grid refresh that did not abort. An abort
            ' exits before this line, so the next visit rebuilds the filters.
            StocktakeItemTab_IsInitialised = True

          Case TAB_STOCKTAKEASSET

            ' Same filter sync pattern as the item tab, applied to the asset tab's own filter
            ' data, combo box and grid cache.
            IsScreenTabFilterRefreshInProgress = True

            If StocktakeAssetTab_IsInitialised = False OrElse
                TAB_STOCKTAKEASSET_FILTER_DATA.IsValid(Me.Fields) = False Then
              _dataBinder.RefreshTabFilters_StocktakeAssetTab()
            Else
              If Me.Fields.StocktakeAsset_StocktakeStockLocationIDFilterComboBox.SelectedValue.Equals(FilterAutoPopulateHelper.StocktakeStockLocationID) = False Then
                Me.Fields.StocktakeAsset_StocktakeStockLocationIDFilterComboBox.SelectedValue = FilterAutoPopulateHelper.StocktakeStockLocationID
                StocktakeAssetGrid_DATA.CacheItem = Nothing
              End If
            End If

            IsScreenTabFilterRefreshInProgress = False

            If IsContentShowing Then
              _businessLogic.RefreshGrids_StocktakeAssetTab(Nothing, Nothing)
            End If

            If IsAbortAndClose Then
              Exit Sub
            End If

            StocktakeAssetTab_IsInitialised = True

          Case TAB_MOVEMENT

            ' Same pattern for the movement tab. Only its location filter is synced.
            IsScreenTabFilterRefreshInProgress = True

            If MovementTab_IsInitialised = False OrElse
                TAB_MOVEMENT_FILTER_DATA.IsValid(Me.Fields) = False Then
              _dataBinder.RefreshTabFilters_MovementTab()
            Else
              If Me.Fields.Movement_StocktakeStockLocationIDFilterComboBox.SelectedValue.Equals(FilterAutoPopulateHelper.StocktakeStockLocationID) = False Then
                Me.Fields.Movement_StocktakeStockLocationIDFilterComboBox.SelectedValue = FilterAutoPopulateHelper.StocktakeStockLocationID
                MovementGrid_DATA.CacheItem = Nothing
              End If
            End If

            IsScreenTabFilterRefreshInProgress = False

            If IsContentShowing Then
              _businessLogic.RefreshGrids_MovementTab(Nothing, Nothing)
            End If

            If IsAbortAndClose Then
              Exit Sub
            End If

            MovementTab_IsInitialised = True

          Case TAB_STOCKLOCATIONMOVEMENT

            ' Same pattern for the stock location movement tab. Only its location filter is
            ' synced.
            IsScreenTabFilterRefreshInProgress = True

            If StockLocationMovementTab_IsInitialised = False OrElse
                TAB_STOCKLOCATIONMOVEMENT_FILTER_DATA.IsValid(Me.Fields) = False Then
              _dataBinder.RefreshTabFilters_StockLocationMovementTab()
            Else
              If Me.Fields.StockLocationMovement_StocktakeStockLocationIDFilterComboBox.SelectedValue.Equals(FilterAutoPopulateHelper.StocktakeStockLocationID) = False Then
                Me.Fields.StockLocationMovement_StocktakeStockLocationIDFilterComboBox.SelectedValue = FilterAutoPopulateHelper.StocktakeStockLocationID
                StockLocationMovementGrid_DATA.CacheItem = Nothing
              End If
            End If

            IsScreenTabFilterRefreshInProgress = False

            If IsContentShowing Then
              _businessLogic.RefreshGrids_StockLocationMovementTab(Nothing, Nothing)
            End If

            If IsAbortAndClose Then
              Exit Sub
            End If

            StockLocationMovementTab_IsInitialised = True

        End Select

        ' These steps run after any tab that did not abort: subtitle, state, initial focus, tab
        ' counts and traffic light.
        Me.Fields.HeaderPanelSubTitleLabel.Caption = Me.DataBinder.GetScreenSubTitle()

        _businessLogic.RefreshState()

        ' Focus is placed after RefreshState, so the focused control is chosen from the state that
        ' was just applied.
        SelectInitialControl()

        _businessLogic.ApplyTabCount()
        _businessLogic.ApplyTrafficLight()

        ' Main form menu items are refreshed only when APSV.IsRefreshMenuCount is True.
        If APSV.IsRefreshMenuCount = True Then
          My.Forms.MainForm.RefreshMenuItems()
        End If

      Catch ex1 As GALROREN.Common.Structures.ScreenDataException
        SetAbortAndClose(ex1, ex1.Message, ex1.ParameterText, ex1.UserErrorMessage)

      Catch ex As System.Exception
        SetAbortAndClose(ex)

      Finally
        ' Always resumes drawing, matching the SuspendDrawing at the top of the Try, even when an
        ' Exit Sub or an exception left the block early.
        Me.Fields.Tabs.ResumeDrawing()

        ' When the screen aborts and IsNotValidation is True, the dirty flag is cleared and the
        ' Main tab permissions are refreshed before the critical error is reported.
        If IsAbortAndClose = True AndAlso
           IsNotValidation = True Then
          Me.DataBinder.IsDirty = False
          Me.BusinessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Screen)
          My.Forms.MainForm.ScreenCriticalError(Me)
        End If
      End Try
    End Sub

#End Region

#Region "GetScreenView"

    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel

      ' The View helper builds a new layout on each call; this class keeps nothing from it.
      Return _view.CreateScreen()

    End Function

#End Region

#Region "KeyDown"

    Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)

      ' Key handling is passed entirely to the business logic, and this class adds nothing of its
      ' own.
      _businessLogic.KeyDown(key)

    End Sub

#End Region

#Region "SelectNext"

    Public Overrides Sub SelectNext()

      ' Guarded because Fields is Nothing until Initialise creates it, for example after the
      ' access check exits early.
      If Me.Fields IsNot Nothing AndAlso
          Me.Fields.Tabs IsNot Nothing Then
        Me.Fields.Tabs.SelectNext()
      End If
    End Sub

#End Region

#Region "SelectPrevious"

    Public Overrides Sub SelectPrevious()

      If Me.Fields IsNot Nothing AndAlso
          Me.Fields.Tabs IsNot Nothing Then
        Me.Fields.Tabs.SelectPrevious()
      End If
    End Sub

#End Region

#Region "SelectInitialControl"

    ''' <summary>
    ''' SelectInitialControl.
    ''' </summary>
    Public Overrides Sub SelectInitialControl()

      ' A control set as InitialControl is preferred and gets both Focus and Select. Otherwise the
      ' first tab-stop control on the panel is chosen.
      If InitialControl IsNot Nothing Then
        InitialControl.Focus()
        InitialControl.Select()
      Else
        SelectFirstControl()
      End If
    End Sub

#End Region

#Region "Screen.GetNextControl"

    ''' <summary>
    ''' Gets the next control in the tab order .
    ''' </summary>
    Friend Function GetNextControl(currentControl As System.Windows.Forms.Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As System.Windows.Forms.Control

      ' Each recursive hop increments currentIndex, and a call whose count passes the limit
      ' returns Nothing. With the default limit of 50, the 51st call stops, so a chain of controls
      ' with TabStop False cannot recurse without end.
      currentIndex += 1

      'check for an infinite loop
      If currentIndex > limit Then
        Return Nothing
      End If

      Dim control As System.Windows.Forms.Control = Screen.GetNextControl(currentControl, isForward)

      ' A control with TabStop False is skipped by continuing the walk from it. A Nothing result
      ' from the panel is returned unchanged.
      If control IsNot Nothing AndAlso
         control.TabStop = False Then

        Return GetNextControl(control, isForward, currentIndex, limit)

      Else

        Return control

      End If

    End Function

#End Region

#Region "Screen.SelectNextControl"

    ''' <summary>
    ''' SelectNextControl.
    ''' </summary>
    Friend Sub SelectNextControl(currentControl As System.Windows.Forms.Control, isForward As Boolean)

      ' The three True arguments are tabStopOnly, nested and wrap. Only tab-stop controls are
      ' chosen, including those inside containers, and selection wraps from the last control back
      ' to the first.
      Screen.SelectNextControl(currentControl, isForward, True, True, True)

    End Sub

#End Region

#Region "SelectFirstControl"

    ''' <summary>
    ''' SelectFirstControl.
    ''' </summary>
    Friend Sub SelectFirstControl()

      'select the first control
      Screen.SelectNextControl(Screen, True, True, True, True)

      'fix the selection if it's a text box as it will be highlighted
      If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
        ' ResetSelection is applied only when the newly focused control is a NonMaskedTextBox.
        ' Other control types keep the selection they get from being focused.
        CType(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
      End If
    End Sub

#End Region

  End Class

End Namespace
