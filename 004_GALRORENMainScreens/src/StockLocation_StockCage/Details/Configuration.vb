' Drives a stock cage details screen. Initialise checks the user's permission for the "Stock
' Cages" security group and, if access is allowed, creates the screen's helper objects, each of
' which is handed this configuration. ShowScreen then clears cached data and grids while events
' are suppressed, and calls Refresh. Refresh rebinds controls when needed and reloads only the
' selected tab's grids, then updates the subtitle, state, focus, tab count and traffic light.
' Initialise must run before ShowScreen or GetScreenView, and any failure is passed to
' SetAbortAndClose and then to the main form's critical error handler. The State structure is a
' read-only bundle of nine flags fixed by its constructor.
Imports RalnoRo
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Helpers

Namespace StockLocation_StockCage.Details
  Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

#Region "Members"

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods

    ''' <summary>
    ''' Set True only around code that assigns the asset filter combo's value or rebuilds the asset
    ''' tab filters, and set back to False straight afterwards, so other code can tell these changes
    ''' apart from ones the user makes.
    ''' </summary>
    Private _IsScreenTabFilterRefreshInProgress As Boolean
    ''' <summary>
    ''' Starts False and is reset on every Initialise. While it is False, visiting the asset tab
    ''' always rebuilds its filters. It becomes True only after the asset tab's grids refresh
    ''' without aborting.
    ''' </summary>
    Private _AssetTab_IsInitialised As Boolean
    ''' <summary>
    ''' Kept from Initialise. Refresh reads IsAssetTab and Asset_StockLayerStockLocationID from it
    ''' on the first refresh after initialisation only.
    ''' </summary>
    Private _SpawnParameters As SpawnParameters

    Private _CustomMethodResult As ICustomMethodResult

#End Region ' MEMBERS

#Region " Constructor "

    ''' <summary>
    ''' Both flags are set through their properties. Initialise resets AssetTab_IsInitialised again,
    ''' so a screen that is initialised more than once starts each time with its asset tab filters
    ''' unbuilt.
    ''' </summary>
    Public Sub New()
      IsScreenTabFilterRefreshInProgress = False
      AssetTab_IsInitialised = False
    End Sub

#End Region ' Constructor

#Region "Properties"

#Region "Screen Properties"

    ''' <summary>
    ''' Looks up the content panel inside the screen window on every access, rather than caching it.
    ''' Focus navigation and IsCancelButtonActive depend on it.
    ''' </summary>
    Friend ReadOnly Property Screen
      Get
        Return ScreenWindow.ScreenPanel.FindPanelById(WinForms.Constants.View.CONTENT_PANEL, Nothing)
      End Get
    End Property

#End Region ' Screen Properties

#Region "Property"

    Public Property IsScreenTabFilterRefreshInProgress As Boolean
      Get
        Return _IsScreenTabFilterRefreshInProgress
      End Get
      Set(value As Boolean)
        _IsScreenTabFilterRefreshInProgress = value
      End Set
    End Property

    Public Property AssetTab_IsInitialised As Boolean
      Get
        Return _AssetTab_IsInitialised
      End Get
      Set(value As Boolean)
        _AssetTab_IsInitialised = value
      End Set
    End Property

    Public Property SpawnParameters As SpawnParameters
      Get
        Return _SpawnParameters
      End Get
      Set(value As SpawnParameters)
        _SpawnParameters = value
      End Set
    End Property

    Friend Property CustomMethodResult As ICustomMethodResult
      Get
        Return _CustomMethodResult
      End Get
      Set(value As ICustomMethodResult)
        _CustomMethodResult = value
      End Set
    End Property

#End Region ' Property

#Region "Business Logic"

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

    ''' <summary>
    ''' True only when the focused control in the content panel is named exactly "CancelButton".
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

#End Region ' Business Logic

#End Region ' Properties

#Region " Initialisation & Shut Down "

    Public Overrides Sub Initialise(parameters As WinForms.Interfaces.ISpawnParameters)

      ' Initialisation state is reset before the permission check, so a screen that is denied
      ' access stays uninitialised.
      SpawnParameters = parameters
      IsInitialised = False

      AssetTab_IsInitialised = False

      ' Clears any abort flag left over from an earlier run, so the Finally block below reacts
      ' only to failures raised during this call.
      ClearAbortAndClose()

      ScreenName = "StockLocation_StockCage.Details"
      ScreenTitle = "Stock Cage Details"

      ' When access is denied, none of the helper objects are created. Fields, the view and the
      ' business logic then stay Nothing, which is why SelectNext and SelectPrevious check for
      ' Nothing.
      If WFSV.CurrentUser.SecurityContext.GetPermissionType("Stock Cages", False) = WinForms.Security.PermissionType.AccessDenied Then
        ' Shows the a form informing the user they don't have permission
        AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Stock Cages"), "You do not have permission to access to this screen")
      Else

        ' A ScreenDataException passes its message, parameter text and user-facing text on to the
        ' abort. Any other exception aborts with only the exception. The Finally block reports a
        ' critical error whenever the abort flag is set, including when a helper set it without
        ' throwing.
        Try

          ' instantiate the fields
          If _fields Is Nothing Then
            _fields = New Fields(Me)
          End If

          ' instantiate the custom methods
          If _customMethods Is Nothing Then
            _customMethods = New CustomMethods(Me)
          End If

          ' Each helper is created only when it is still Nothing, so a repeat Initialise reuses
          ' the existing instances and keeps whatever state they hold.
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

          ' Initilise the custom methods before the view, as Menu Buttons need to be assigned in View.Configure
          _customMethods.Initialise()

          ' set the first tab to be visible by default
          Fields.Tabs.SelectDefaultTab(True)

          ' The view is initialised last, after the custom methods are ready and the default tab
          ' has been selected.
          _view.Initialise()

        Catch ex As ScreenDataException
          SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
          SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
        Finally
          If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
        End Try

      End If

    End Sub

#End Region ' INITIALISATION & SHUT DOWN

#Region "Apply Permissions"

    ''' <summary>
    ''' Each text box and check box, together with its label, and each button, tab and the asset
    ''' filter combo applies its own permission type. A control added to Fields gets no permission
    ''' handling unless a line for it is added here.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()

      With Fields
        .AddedTextTextBox.ControlPermissions.ApplyPermissionType()
        .AddedTextTextBox_Label.ControlPermissions.ApplyPermissionType()
        .AssetCountTextBox.ControlPermissions.ApplyPermissionType()
        .AssetCountTextBox_Label.ControlPermissions.ApplyPermissionType()
        .ClosedTextTextBox.ControlPermissions.ApplyPermissionType()
        .ClosedTextTextBox_Label.ControlPermissions.ApplyPermissionType()
        .CompletedTextTextBox.ControlPermissions.ApplyPermissionType()
        .CompletedTextTextBox_Label.ControlPermissions.ApplyPermissionType()
        .ConsignmentClientNameTextBox.ControlPermissions.ApplyPermissionType()
        .ConsignmentClientNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .HandlingUnitStockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
        .HandlingUnitStockLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .IsActiveCheckBox.ControlPermissions.ApplyPermissionType()
        .IsActiveCheckBox_Label.ControlPermissions.ApplyPermissionType()
        .IsInternalCheckBox.ControlPermissions.ApplyPermissionType()
        .IsInternalCheckBox_Label.ControlPermissions.ApplyPermissionType()
        .IsStockCageForeignAssetCheckBox.ControlPermissions.ApplyPermissionType()
        .IsStockCageForeignAssetCheckBox_Label.ControlPermissions.ApplyPermissionType()
        .IsStockCageRepatriationCheckBox.ControlPermissions.ApplyPermissionType()
        .IsStockCageRepatriationCheckBox_Label.ControlPermissions.ApplyPermissionType()
        .LayerCountTextBox.ControlPermissions.ApplyPermissionType()
        .LayerCountTextBox_Label.ControlPermissions.ApplyPermissionType()
        .LocationNameTextBox.ControlPermissions.ApplyPermissionType()
        .LocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .StockCageAssetModelNameTextBox.ControlPermissions.ApplyPermissionType()
        .StockCageAssetModelNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .StockCageAssetStatusNameTextBox.ControlPermissions.ApplyPermissionType()
        .StockCageAssetStatusNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .StockCageAssetTypeNameTextBox.ControlPermissions.ApplyPermissionType()
        .StockCageAssetTypeNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .StockCageFailureCategoryNameTextBox.ControlPermissions.ApplyPermissionType()
        .StockCageFailureCategoryNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .StockCageModelGroupNameTextBox.ControlPermissions.ApplyPermissionType()
        .StockCageModelGroupNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .StockCageOwnerClientNameTextBox.ControlPermissions.ApplyPermissionType()
        .StockCageOwnerClientNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .StockCageReturnReasonNameTextBox.ControlPermissions.ApplyPermissionType()
        .StockCageReturnReasonNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .StockCageServiceContractNameTextBox.ControlPermissions.ApplyPermissionType()
        .StockCageServiceContractNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .StockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
        .StockLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .StockLocationStatusNameTextBox.ControlPermissions.ApplyPermissionType()
        .StockLocationStatusNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .StockLocationStockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
        .StockLocationStockLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()

        .PrintLabelButton.ControlPermissions.ApplyPermissionType()
        .CloseStockCageButton.ControlPermissions.ApplyPermissionType()
        .Main_EditStockLocation_MoveButton.ControlPermissions.ApplyPermissionType()
        .Main_StockLocation_CompleteStockCageButton.ControlPermissions.ApplyPermissionType()

        .Asset_AssetStorage_EndButton.ControlPermissions.ApplyPermissionType()
        .Asset_AssetStorage_AddButton.ControlPermissions.ApplyPermissionType()
        .Asset_ExportAssetReportToExcelButton.ControlPermissions.ApplyPermissionType()

        .MainTab.ControlPermissions.ApplyPermissionType()
        .MainSaveButton.ControlPermissions.ApplyPermissionType()
        .AssetTab.ControlPermissions.ApplyPermissionType()
        .Movement_StockCageAssetTab.ControlPermissions.ApplyPermissionType()
        .StockLocationMovement_StockCageTab.ControlPermissions.ApplyPermissionType()

        ' TAB MEMBERS 
        ' tabAsset
        .Asset_StockLayerStockLocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()

      End With

    End Sub

#End Region ' APPLY PERMISSIONS

#Region " Show & Refresh "

    Public Overrides Sub ShowScreen()

      ' Refresh suspends drawing again and resumes it at its end.
      Fields.Tabs.SuspendDrawing()

      ' Events are suppressed so that clearing the filter combo and the grids does not fire their
      ' handlers against half-cleared data.
      WFSV.IsSuppressEvents = True

      ' set cachitems to nothing
      SCREENDATA.CacheItem = Nothing
      ' Clearing the screen and asset filter cache items makes their validity checks in Refresh
      ' start from no cached data.
      TAB_ASSET_FILTER_DATA.StockLayerStockLocationID_CACHEITEM = Nothing

      ' clear controls
      Fields.Asset_StockLayerStockLocationIDFilterComboBox.SelectedValue = Nothing
      StockLocation_StockLayerGrid_DATA.CacheItem = Nothing
      Fields.StockLocation_StockLayerGrid.Clear()
      Asset_StockCageGrid_DATA.CacheItem = Nothing
      Fields.Asset_StockCageGrid.Clear()
      Movement_StockCageAssetGrid_DATA.CacheItem = Nothing
      Fields.Movement_StockCageAssetGrid.Clear()
      StockLocationMovementGrid_DATA.CacheItem = Nothing
      Fields.StockLocationMovementGrid.Clear()


      ' Events are switched back on before Refresh, so handlers fire normally for changes made
      ' during the refresh.
      WFSV.IsSuppressEvents = False

      Refresh()

      ' Runs after Refresh has bound the controls, so it sees the values Refresh loaded.
      DataBinder.SetControlInitialValues()

      ' Set only at the very end. The first Refresh therefore still sees IsInitialised as False,
      ' which makes it rebind all controls and apply the spawn parameters.
      IsInitialised = True

    End Sub

    Public Overrides Sub Refresh()

      Try

        Fields.Tabs.SuspendDrawing()

        ' Controls are rebound on the first refresh, when the binder reports unsaved changes, or
        ' when the screen data is no longer valid. Otherwise the current bindings are kept.
        If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then
          _dataBinder.RefreshControls()
        End If

        IsContentShowing = True

        If Not IsInitialised Then
          ' The tab is chosen before the Select Case below, so a screen spawned onto the asset tab
          ' refreshes that tab straight away. The filter combo is set only when a stock location
          ' ID was supplied, and the flag marks the change as programmatic.
          If SpawnParameters.IsAssetTab = True Then
            Fields.Tabs.SelectTab( "Asset")
            IsScreenTabFilterRefreshInProgress = True
            If SpawnParameters.Asset_StockLayerStockLocationID.HasValue Then Fields.Asset_StockLayerStockLocationIDFilterComboBox.SelectedValue = SpawnParameters.Asset_StockLayerStockLocationID
            IsScreenTabFilterRefreshInProgress = False
          End If
        End If

        ' The caption is reset on every refresh and then switched to "Re-Open" when the cage is
        ' closed, so the caption follows the closed state in both directions.
        Fields.CloseStockCageButton.Caption = "Close Stock Cage"
        If Fields.IsClosed = True Then
          Fields.CloseStockCageButton.Caption = "Re-Open"
        End If

        ' refresh the active tab
        Select Case Fields.Tabs.SelectedTab

          ' Only the grids of the selected tab are reloaded. In every branch, an abort raised by
          ' the grid refresh leaves the sub at once, skipping the later steps, while the Finally
          ' block still runs.
          Case "Main"

            If IsContentShowing Then _businessLogic.RefreshGrids_MainTab(Nothing, Nothing)
            If IsAbortAndClose Then Exit Sub

            ' Refresh Control States
            _businessLogic.Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.Refresh, Nothing)

          Case "Asset"

            IsScreenTabFilterRefreshInProgress = True ' Because Filter combo might be set to AllowNull and a selected item selected
            ' Asset filters are rebuilt on the first visit to the tab, or when the cached filter
            ' data no longer matches the fields.
            If Not AssetTab_IsInitialised OrElse Not TAB_ASSET_FILTER_DATA.IsValid(Fields) Then _dataBinder.RefreshTabFilters_AssetTab()
            IsScreenTabFilterRefreshInProgress = False

            If IsContentShowing Then _businessLogic.RefreshGrids_AssetTab(Nothing, Nothing)
            If IsAbortAndClose Then Exit Sub

            ' Marked only after the grids load without an abort, so a failed first visit rebuilds
            ' the filters next time.
            AssetTab_IsInitialised = True

          Case "Movement_StockCageAsset"

            If IsContentShowing Then _businessLogic.RefreshGrids_Movement_StockCageAssetTab(Nothing, Nothing)
            If IsAbortAndClose Then Exit Sub

          Case "StockLocationMovement_StockCage"

            If IsContentShowing Then _businessLogic.RefreshGrids_StockLocationMovement_StockCageTab(Nothing, Nothing)
            If IsAbortAndClose Then Exit Sub

        End Select

        ' The steps from here on run for whichever tab is selected, after its grids have been
        ' refreshed.
        Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle()

        _businessLogic.RefreshState()

        ' If ActiveControl isn't set then set to first control.
        SelectInitialControl()

        _businessLogic.ApplyTabCount()

        _businessLogic.ApplyTrafficLight()

        ' The main form's menu and tab counts are refreshed only when that application-wide flag
        ' is set.
        If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems() ' Refresh the Tab & Menu Count

        Fields.Tabs.ResumeDrawing() ' Turn drawing back on


      Catch ex As ScreenDataException
        SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
      Catch ex As Exception
        SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
      Finally
        ' On an abort that is not a validation failure, the dirty flag is cleared and the Main
        ' tab's control permissions are recomputed as a refresh before the main form is told about
        ' the critical error.
        If IsAbortAndClose AndAlso IsNotValidation Then
          _dataBinder.IsDirty = False
          BusinessLogic.Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.Refresh, Nothing)

          MainForm.ScreenCriticalError(Me)
        End If
      End Try

    End Sub

#End Region ' Show & Refresh

#Region "ScreenPanel"

    ''' <summary>
    ''' _view is created only in Initialise, so this needs a prior Initialise that was not denied
    ''' access.
    ''' </summary>
    Public Overrides Function GetScreenView() As LayoutPanel

      Return _view.CreateScreen()

    End Function

#End Region ' ScreenPanel

#Region "Screen Functionality"

    Public Overrides Sub KeyDown(key As KeyEventArgs)

      _businessLogic.KeyDown(key)

    End Sub

    ''' <summary>
    ''' Moves between tabs, not between controls. It does nothing when Fields or its tabs have not
    ''' been built.
    ''' </summary>
    Public Overrides Sub SelectNext()

      If Not Fields Is Nothing AndAlso Not Fields.Tabs Is Nothing Then Fields.Tabs.SelectNext()

    End Sub

    Public Overrides Sub SelectPrevious()

      If Not Fields Is Nothing AndAlso Not Fields.Tabs Is Nothing Then Fields.Tabs.SelectPrevious()

    End Sub

    ''' <summary>
    ''' A control set in InitialControl takes priority. Without one, focus goes to the first
    ''' tab-stop control in the content panel.
    ''' </summary>
    Public Overrides Sub SelectInitialControl()

      If Not InitialControl Is Nothing Then
        InitialControl.Focus()
        InitialControl.Select()
      Else
        SelectFirstControl()
      End If

    End Sub

    ''' <summary>
    ''' Walks the content panel's tab order one control at a time, recursing past controls whose
    ''' TabStop is False; only TabStop is tested, not visibility or enabled state. The count is
    ''' raised before it is checked, so a call with the defaults of 0 and 50 gets through 50
    ''' lookups; the 51st returns Nothing. It also returns Nothing at the end of the order, because
    ''' this lookup does not wrap.
    ''' </summary>
    Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control

      currentIndex += 1

      If currentIndex > limit Then Return Nothing

      Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

      If Not nextControl Is Nothing AndAlso Not nextControl.TabStop Then
        Return GetNextControl(nextControl, isForward, currentIndex, limit)
      End If

      Return nextControl

    End Function

    ''' <summary>
    ''' Unlike GetNextControl, this lets WinForms pick and focus the next tab-stop control,
    ''' searching nested containers and wrapping from the last control back to the first.
    ''' </summary>
    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)

      Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)

    End Sub

    ''' <summary>
    ''' Starting the search from the panel itself selects its first tab-stop control. When that
    ''' control is a NonMaskedTextBox, its selection is reset afterwards.
    ''' </summary>
    Friend Sub SelectFirstControl()

      Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

      If TypeOf Screen.ActiveControl Is NonMaskedTextBox Then CType(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()

    End Sub

#End Region ' Screen Functionality

  End Class

  ''' <summary>
  ''' Nine Boolean flags that can only be set through the constructor. A default instance created
  ''' with New State() has every flag False.
  ''' </summary>
  Public Structure State

#Region " Members "

    Private _Add As Boolean
    Private _Edit As Boolean
    Private _HasNoAsset_StockCageGridData As Boolean
    Private _IsClosed As Boolean
    Private _IsComplete As Boolean
    Private _IsEmpty As Boolean
    Private _IsGasRegulator As Boolean
    Private _IsNotActive As Boolean
    Private _NotPrevIsActive As Boolean

#End Region ' Members

#Region " Properties "

    Public ReadOnly Property Add As Boolean
      Get
        Return _Add
      End Get
    End Property

    Public ReadOnly Property Edit As Boolean
      Get
        Return _Edit
      End Get
    End Property

    Public ReadOnly Property HasNoAsset_StockCageGridData As Boolean
      Get
        Return _HasNoAsset_StockCageGridData
      End Get
    End Property

    Public ReadOnly Property IsClosed As Boolean
      Get
        Return _IsClosed
      End Get
    End Property

    Public ReadOnly Property IsComplete As Boolean
      Get
        Return _IsComplete
      End Get
    End Property

    Public ReadOnly Property IsEmpty As Boolean
      Get
        Return _IsEmpty
      End Get
    End Property

    Public ReadOnly Property IsGasRegulator As Boolean
      Get
        Return _IsGasRegulator
      End Get
    End Property

    Public ReadOnly Property IsNotActive As Boolean
      Get
        Return _IsNotActive
      End Get
    End Property

    Public ReadOnly Property NotPrevIsActive As Boolean
      Get
        Return _NotPrevIsActive
      End Get
    End Property

#End Region ' Properties

#Region " Constructor "

    ''' <summary>
    ''' Every parameter is Boolean, so arguments passed in the wrong order still compile; callers
    ''' must keep this order. The parameters share their names with the properties, and Visual Basic
    ''' ignores case, so the parameters hide the properties here and the values are stored straight
    ''' into the underscore fields.
    ''' </summary>
    Public Sub New(Add As Boolean,
                   Edit As Boolean,
                   HasNoAsset_StockCageGridData As Boolean,
                   IsClosed As Boolean,
                   IsComplete As Boolean,
                   IsEmpty As Boolean,
                   IsGasRegulator As Boolean,
                   IsNotActive As Boolean,
                   NotPrevIsActive As Boolean)

      _Add = Add
      _Edit = Edit
      _HasNoAsset_StockCageGridData = HasNoAsset_StockCageGridData
      _IsClosed = IsClosed
      _IsComplete = IsComplete
      _IsEmpty = IsEmpty
      _IsGasRegulator = IsGasRegulator
      _IsNotActive = IsNotActive
      _NotPrevIsActive = NotPrevIsActive

    End Sub

#End Region ' Constructor

  End Structure

End Namespace
