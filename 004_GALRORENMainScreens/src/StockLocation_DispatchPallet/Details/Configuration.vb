' Sets up and drives the dispatch pallet details screen. Initialise checks the "Dispatch Pallets"
' security group, then creates the Fields, CustomMethods, DataBinder, BusinessLogic, Controller
' and View objects, each given this configuration so they share its state. ShowScreen clears
' cached data, the Asset filter and all four grids with events suppressed, then calls Refresh.
' Refresh reloads controls when needed and refreshes grids for the selected tab only, then updates
' state, tab counts and the traffic light. Failures in Initialise or Refresh set the
' abort-and-close state and are reported to the main form as a critical screen error.
#Region "Imports"

Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Constants
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Helpers
Imports pr = GALROREN.Common.Constants.PermissionRequirements
Imports tf = GALROREN.Common.Constants.TabFilters
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Controls.Popups
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Controls.Editors
Imports RalnoRo.WinForms.Layout.Editors
Imports RalnoRo.WinForms.Layout.Popups
Imports RalnoRo.WinForms.Controls.Dates

#End Region

Namespace StockLocation_DispatchPallet.Details

  ''' <summary>
  ''' Holds one instance of each helper object for the screen, created in Initialise and reached
  ''' through the Friend properties below.
  ''' </summary>
  Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

#Region "Screen Members"

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods
    ''' <summary>
    ''' Set True only while Refresh rebuilds or sets the Asset tab filter, and set back to False
    ''' afterwards; other classes read it through IsScreenTabFilterRefreshInProgress.
    ''' </summary>
    Private _IsScreenTabFilterRefreshInProgress As Boolean = False
    ''' <summary>
    ''' Becomes True only after an Asset tab refresh finishes without aborting. Until then, every
    ''' Asset refresh rebuilds the tab filters.
    ''' </summary>
    Private _AssetTab_IsInitialised As Boolean = False
    ''' <summary>
    ''' Kept from Initialise and read by Refresh on first show to pick the Asset tab and its
    ''' starting filter value.
    ''' </summary>
    Private _SpawnParameters As SpawnParameters
    Private _CustomMethodResult As GALROREN.Common.Structures.ICustomMethodResult

#End Region

#Region "Screen Initialiser"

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

    Friend Property CustomMethodResult As GALROREN.Common.Structures.ICustomMethodResult
      Get
        Return _CustomMethodResult
      End Get
      Set(value As GALROREN.Common.Structures.ICustomMethodResult)
        _CustomMethodResult = value
      End Set
    End Property

    ''' <summary>
    ''' Must run before ShowScreen or Refresh, because those use the objects created here.
    ''' </summary>
    Public Overrides Sub Initialise(parameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

      SpawnParameters = parameters

      ' Resetting both flags makes the next Refresh take the first-show path: controls reloaded,
      ' spawn tab and filter applied, Asset filters rebuilt.
      IsInitialised = False
      AssetTab_IsInitialised = False

      ' Clears any abort left from an earlier run so the Finally block below reports only failures
      ' from this call.
      ClearAbortAndClose()

      ScreenName = "StockLocation_DispatchPallet.Details"
      ScreenTitle = "Dispatch Pallet Details"

      ' The permission check comes before any object is created. On AccessDenied the method
      ' returns with nothing built.
      If WFSV.CurrentUser.SecurityContext.GetPermissionType("Dispatch Pallets") = PermissionType.AccessDenied Then
        AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Dispatch Pallets"), "You do not have permission to access to this screen", "Initialise")
        Exit Sub
      End If

      Try

        ' Objects are created only when missing, so calling Initialise again reuses them.
        ' Controller must follow Fields and BusinessLogic because its constructor wires Fields
        ' events to BusinessLogic methods. Since it is built once, those handlers are attached
        ' once.
        If _fields Is Nothing Then _fields = New Fields(Me)
        If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
        If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
        If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
        If _controller Is Nothing Then _controller = New Controller(Me)
        If _view Is Nothing Then _view = New View(Me)

        _customMethods.Initialise()

        Fields.Tabs.SelectDefaultTab(True)

        _view.Initialise()

      Catch ex As ScreenDataException

        SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception

        SetAbortAndClose(ex)

      Finally

        ' Runs after either catch path and on success, so a failure at any step ends in one
        ' critical-error report.
        If IsAbortAndClose Then
          MainForm.ScreenCriticalError(Me)
        End If

      End Try

    End Sub

    ''' <summary>
    ''' Applies each control's own permission setting to every field and its label, the action
    ''' buttons, the tabs and the Asset filter. A control added to the screen gets no permission
    ''' applied unless a line is added here.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()

      With Fields
        .AddedTextTextBox.ControlPermissions.ApplyPermissionType()
        .AddedTextTextBox_Label.ControlPermissions.ApplyPermissionType()
        .ClosedTextTextBox.ControlPermissions.ApplyPermissionType()
        .ClosedTextTextBox_Label.ControlPermissions.ApplyPermissionType()
        .CompletedTextTextBox.ControlPermissions.ApplyPermissionType()
        .CompletedTextTextBox_Label.ControlPermissions.ApplyPermissionType()
        .DispatchLoadIDComboBox.ControlPermissions.ApplyPermissionType()
        .DispatchLoadIDComboBox_Label.ControlPermissions.ApplyPermissionType()
        .IsActiveCheckBox.ControlPermissions.ApplyPermissionType()
        .IsActiveCheckBox_Label.ControlPermissions.ApplyPermissionType()
        .LayerCountTextBox.ControlPermissions.ApplyPermissionType()
        .LayerCountTextBox_Label.ControlPermissions.ApplyPermissionType()
        .LocationNameTextBox.ControlPermissions.ApplyPermissionType()
        .LocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .SalesOrderLine_IsInStockCountTextBox.ControlPermissions.ApplyPermissionType()
        .SalesOrderLine_IsInStockCountTextBox_Label.ControlPermissions.ApplyPermissionType()
        .StockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
        .StockLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .StockLocationStatusNameTextBox.ControlPermissions.ApplyPermissionType()
        .StockLocationStatusNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .StockLocationStockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
        .StockLocationStockLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()

        .PrintLabelButton.ControlPermissions.ApplyPermissionType()
        .CloseDispatchPalletButton.ControlPermissions.ApplyPermissionType()
        .Main_StockLocation_CompleteDispatchPalletButton.ControlPermissions.ApplyPermissionType()
        .Main_EditStockLocation_MoveButton.ControlPermissions.ApplyPermissionType()
        .Main_EditDispatchLoadButton.ControlPermissions.ApplyPermissionType()
        .Asset_ExportAssetReportToExcelButton.ControlPermissions.ApplyPermissionType()

        .MainTab.ControlPermissions.ApplyPermissionType()
        .MainSaveButton.ControlPermissions.ApplyPermissionType()

        .AssetTab.ControlPermissions.ApplyPermissionType()
        .Movement_DispatchPalletTab.ControlPermissions.ApplyPermissionType()
        .StockLocationMovement_DispatchPalletTab.ControlPermissions.ApplyPermissionType()

        .Asset_DispatchLayerStockLocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()

      End With

    End Sub

    ''' <summary>
    ''' Drawing is suspended here and resumed near the end of Refresh. IsInitialised is set True
    ''' only after Refresh and SetControlInitialValues, so that Refresh runs as a first show.
    ''' </summary>
    Public Overrides Sub ShowScreen()

      Fields.Tabs.SuspendDrawing()

      ' Events stay suppressed only while caches, the filter selection and the grids are cleared.
      ' They are re-enabled before Refresh so refresh-driven changes are handled normally.
      WFSV.IsSuppressEvents = True

      ' Dropping every cache item and clearing every grid keeps data from a previously shown
      ' pallet from appearing.
      SCREENDATA.CacheItem = Nothing
      TAB_ASSET_FILTER_DATA.DispatchLayerStockLocationID_CACHEITEM = Nothing
      Fields.Asset_DispatchLayerStockLocationIDFilterComboBox.SelectedValue = Nothing
      SCREENDATA.DispatchLoadIDComboBox_CACHEITEM = Nothing

      StockLocation_DispatchLayerGrid_DATA.CacheItem = Nothing
      Fields.StockLocation_DispatchLayerGrid.Clear()

      Asset_DispatchPalletGrid_DATA.CacheItem = Nothing
      Fields.Asset_DispatchPalletGrid.Clear()

      Movement_DispatchPalletGrid_DATA.CacheItem = Nothing
      Fields.Movement_DispatchPalletGrid.Clear()

      StockLocationMovementGrid_DATA.CacheItem = Nothing
      Fields.StockLocationMovementGrid.Clear()

      WFSV.IsSuppressEvents = False

      Refresh()

      DataBinder.SetControlInitialValues()

      IsInitialised = True

    End Sub

    ''' <summary>
    ''' Only the selected tab's grids are refreshed. IsContentShowing is set True before the tab
    ''' switch, so each tab's grid refresh runs.
    ''' </summary>
    Public Overrides Sub Refresh()

      Try

        Fields.Tabs.SuspendDrawing()

        ' Controls are reloaded on first show, when the data binder reports IsDirty, or when the
        ' screen data is not valid; otherwise existing values stay.
        If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then
          _dataBinder.RefreshControls()
        End If

        IsContentShowing = True

        If Not IsInitialised Then

          ' On first show only, a spawn that asks for the Asset tab switches to it. A supplied
          ' DispatchLayerStockLocationID is then set as the filter, with the in-progress flag
          ' raised around the change.
          If SpawnParameters.IsAssetTab = True Then

            Fields.Tabs.SelectTab("Asset")

            IsScreenTabFilterRefreshInProgress = True

            If SpawnParameters.Asset_DispatchLayerStockLocationID IsNot Nothing Then
              Fields.Asset_DispatchLayerStockLocationIDFilterComboBox.SelectedValue = SpawnParameters.Asset_DispatchLayerStockLocationID
            End If

            IsScreenTabFilterRefreshInProgress = False

          End If

        End If

        ' The caption is reset on every refresh and swapped to "Re-Open" when the pallet is
        ' closed, so the same button both closes and reopens.
        Fields.CloseDispatchPalletButton.Caption = "Close Dispatch Pallet"
        If Fields.IsClosed = True Then
          Fields.CloseDispatchPalletButton.Caption = "Re-Open"
        End If

        Select Case Fields.Tabs.SelectedTab

          Case "Main"

            If IsContentShowing Then
              _businessLogic.RefreshGrids_MainTab(Nothing, Nothing)
            End If

            ' A grid refresh can set the abort state. Exiting here skips the state and count
            ' updates, while the Finally block still reports the error.
            If IsAbortAndClose Then
              Exit Sub
            End If

            _businessLogic.Main_RefreshControlPermissions(UserInteractionType.ScreenRefresh)

          Case "Asset"

            IsScreenTabFilterRefreshInProgress = True

            ' Asset filters are rebuilt on the first Asset visit, or when the cached filter data
            ' is no longer valid for the current fields.
            If Not AssetTab_IsInitialised OrElse Not TAB_ASSET_FILTER_DATA.IsValid(Fields) Then
              _dataBinder.RefreshTabFilters_AssetTab()
            End If

            IsScreenTabFilterRefreshInProgress = False

            If IsContentShowing Then
              _businessLogic.RefreshGrids_AssetTab(Nothing, Nothing)
            End If

            If IsAbortAndClose Then
              Exit Sub
            End If

            ' Set only after grids refreshed without abort, so a failed first load rebuilds
            ' filters next time.
            AssetTab_IsInitialised = True

          Case "Movement_DispatchPallet"

            If IsContentShowing Then
              _businessLogic.RefreshGrids_Movement_DispatchPalletTab(Nothing, Nothing)
            End If
            If IsAbortAndClose Then
              Exit Sub
            End If

          Case "StockLocationMovement_DispatchPallet"

            If IsContentShowing Then
              _businessLogic.RefreshGrids_StockLocationMovement_DispatchPalletTab(Nothing, Nothing)
            End If

            If IsAbortAndClose Then
              Exit Sub
            End If

        End Select

        ' These run after the tab work for every tab: subtitle, control state, initial focus, tab
        ' counts and traffic light.
        Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle

        _businessLogic.RefreshState()

        SelectInitialControl()

        _businessLogic.ApplyTabCount()

        _businessLogic.ApplyTrafficLight()

        If APSV.IsRefreshMenuCount Then
          MainForm.RefreshMenuItems()
        End If

        Fields.Tabs.ResumeDrawing()

      Catch ex As ScreenDataException

        SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception

        SetAbortAndClose(ex)

      Finally

        ' On abort, the dirty flag is cleared and Main permissions are refreshed before the
        ' critical error is raised, so the screen does not keep a pending-change state.
        If IsAbortAndClose AndAlso IsNotValidation Then
          DataBinder.IsDirty = False
          BusinessLogic.Main_RefreshControlPermissions(UserInteractionType.ScreenRefresh)
          MainForm.ScreenCriticalError(Me)
        End If

      End Try

    End Sub

    ''' <summary>
    ''' Builds the layout through the View created in Initialise, so Initialise must have run first.
    ''' </summary>
    Public Overrides Function GetScreenView() As LayoutPanel

      Return _view.CreateScreen()

    End Function

    Public Overrides Sub KeyDown(key As KeyEventArgs)
      _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectNext()
      If Not Fields Is Nothing Then
        If Not Fields.Tabs Is Nothing Then Fields.Tabs.SelectNext()
      End If
    End Sub

    Public Overrides Sub SelectPrevious()
      If Not Fields Is Nothing Then
        If Not Fields.Tabs Is Nothing Then Fields.Tabs.SelectPrevious()
      End If
    End Sub

    ''' <summary>
    ''' Focuses InitialControl when one is set; otherwise falls back to the first tab-stop control
    ''' on the content panel.
    ''' </summary>
    Public Overrides Sub SelectInitialControl()

      If Not InitialControl Is Nothing Then
        InitialControl.Focus()
        InitialControl.Select()
      Else
        SelectFirstControl()
      End If

    End Sub

#End Region

#Region "Screen Objects"

    ''' <summary>
    ''' Looks up the content panel by id on every access. It is typed Object, so the calls made on
    ''' it below are resolved at run time.
    ''' </summary>
    Friend Shadows ReadOnly Property Screen As Object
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

    Friend Shadows ReadOnly Property Fields As Fields
      Get
        Return _fields
      End Get
    End Property

    ''' <summary>
    ''' True only when the focused control on the content panel is named "CancelButton".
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

#Region "Control Navigation"

    ''' <summary>
    ''' Walks forward or backward past controls whose TabStop is False, counting steps in
    ''' currentIndex. With the defaults, the first call raises currentIndex to 1. After 50
    ''' non-tab-stop controls in a row, the 51st call has currentIndex 51 &gt; 50 and returns
    ''' Nothing. Nothing is also returned when no next control exists.
    ''' </summary>
    Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control

      currentIndex += 1

      If currentIndex > limit Then
        Return Nothing
      Else
        Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
        If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then
          Return GetNextControl(nextControl, isForward, currentIndex, limit)
        Else
          Return nextControl
        End If
      End If

    End Function

    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)

      ' Moves to the next tab-stop control, including nested ones, and wraps around at the end of
      ' the panel.
      Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)

    End Sub

    Friend Sub SelectFirstControl()

      ' Starting from the panel itself with wrap enabled selects its first tab-stop control.
      Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

      ' When the first control is a NonMaskedTextBox, its selection is reset after focusing.
      If TypeOf Screen.ActiveControl Is NonMaskedTextBox Then
        DirectCast(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
      End If

    End Sub

#End Region

  End Class

#Region "State"
  ''' <summary>
  ''' Immutable set of eleven flags, assignable only through the constructor. Callers must pass
  ''' arguments in constructor order, since all are Boolean and a swap would not be caught. The
  ''' default value of the structure has every flag False.
  ''' </summary>
  Public Structure State

    Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean, ByVal HasNoAsset_DispatchPalletGridData As Boolean, ByVal IsClosed As Boolean, ByVal IsComplete As Boolean, ByVal IsEmpty As Boolean, ByVal IsNotActive As Boolean, ByVal IsNotClosedOrCompleteOrOnLoad As Boolean, ByVal IsNotOnLoad As Boolean, ByVal IsOnLoad As Boolean, ByVal NotPrevIsActive As Boolean)
      Me._Add = Add
      Me._Edit = Edit
      Me._HasNoAsset_DispatchPalletGridData = HasNoAsset_DispatchPalletGridData
      Me._IsClosed = IsClosed
      Me._IsComplete = IsComplete
      Me._IsEmpty = IsEmpty
      Me._IsNotActive = IsNotActive
      Me._IsNotClosedOrCompleteOrOnLoad = IsNotClosedOrCompleteOrOnLoad
      Me._IsNotOnLoad = IsNotOnLoad
      Me._IsOnLoad = IsOnLoad
      Me._NotPrevIsActive = NotPrevIsActive
    End Sub

    Private ReadOnly _Add As Boolean
    Public ReadOnly Property Add As Boolean
      Get
        Return Me._Add
      End Get
    End Property

    Private ReadOnly _Edit As Boolean

    Public ReadOnly Property Edit As Boolean
      Get
        Return Me._Edit
      End Get
    End Property

    Private ReadOnly _HasNoAsset_DispatchPalletGridData As Boolean
    Public ReadOnly Property HasNoAsset_DispatchPalletGridData As Boolean
      Get
        Return Me._HasNoAsset_DispatchPalletGridData
      End Get
    End Property

    Private ReadOnly _IsClosed As Boolean
    Public ReadOnly Property IsClosed As Boolean
      Get
        Return Me._IsClosed
      End Get
    End Property

    Private ReadOnly _IsComplete As Boolean
    Public ReadOnly Property IsComplete As Boolean
      Get
        Return Me._IsComplete
      End Get
    End Property

    Private ReadOnly _IsEmpty As Boolean
    Public ReadOnly Property IsEmpty As Boolean
      Get
        Return Me._IsEmpty
      End Get
    End Property

    Private ReadOnly _IsNotActive As Boolean
    Public ReadOnly Property IsNotActive As Boolean
      Get
        Return Me._IsNotActive
      End Get
    End Property

    Private ReadOnly _IsNotClosedOrCompleteOrOnLoad As Boolean
    Public ReadOnly Property IsNotClosedOrCompleteOrOnLoad As Boolean
      Get
        Return Me._IsNotClosedOrCompleteOrOnLoad
      End Get
    End Property

    Private ReadOnly _IsNotOnLoad As Boolean
    Public ReadOnly Property IsNotOnLoad As Boolean
      Get
        Return Me._IsNotOnLoad
      End Get
    End Property

    Private ReadOnly _IsOnLoad As Boolean
    Public ReadOnly Property IsOnLoad As Boolean
      Get
        Return Me._IsOnLoad
      End Get
    End Property

    Private ReadOnly _NotPrevIsActive As Boolean
    Public ReadOnly Property NotPrevIsActive As Boolean
      Get
        Return Me._NotPrevIsActive
      End Get
    End Property
  End Structure

#End Region

End Namespace
