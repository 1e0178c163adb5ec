' Sets up and drives one screen that summarises operative activity for sales order lines, with a
' filter panel and two tabbed grids. Configuration builds its collaborators in Initialise, passing
' itself to each, so they share its state through its properties. Controller then attaches control
' events to BusinessLogic handlers. ShowScreen clears cached filter and grid data and calls
' Refresh, which revalidates filters, decides whether content is shown, reloads the selected tab's
' grids and sets the filter panel state. Failures in Initialise and Refresh are recorded with
' SetAbortAndClose and reported through MainForm.ScreenCriticalError.
Imports GALROREN.Common
Imports GALROREN.Common.Enums
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Security

Namespace SalesOrderLine_OperativeSummary.Details
  ''' <summary>
  ''' Screen configuration that owns the collaborator objects and exposes them to each other through
  ''' Friend properties.
  ''' </summary>
  Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

#Region " Constructors "
    Public Sub New()
      ' Starting True means that, once the filters are valid, the first Refresh shows content
      ' without the user pressing the filter button.
      IsFilterButtonClicked = True
    End Sub
#End Region

#Region " Variables "

#Region " Configuration Objects "
    ''' <summary>
    ''' Each collaborator is created only when still Nothing, so a repeated Initialise reuses the
    ''' existing instances.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods
#End Region

#Region " Configuration Properties "
    ''' <summary>
    ''' Refresh copies this into IsContentShowing whenever the filters are valid.
    ''' </summary>
    Public Property IsFilterButtonClicked() As Boolean
    Public Property SpawnParameters() As SpawnParameters
    Friend Property CustomMethodResult As ICustomMethodResult
#End Region

#End Region

#Region " Properties "

    ''' <summary>
    ''' Looked up on every access and typed as Object, so ActiveControl, GetNextControl and
    ''' SelectNextControl below are resolved late, at run time.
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

    Friend ReadOnly Property Fields As Fields
      Get
        Return _fields
      End Get
    End Property

    ''' <summary>
    ''' Matches by control name only, so any active control named "CancelButton" counts.
    ''' </summary>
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

#End Region

#Region " Interfaces "

#Region " Core "

    Public Overrides Sub Initialise(spawnParameters As WinForms.Interfaces.ISpawnParameters)
      Me.SpawnParameters = spawnParameters

      ' Clearing this makes the next Refresh rebuild the main filters and honour a spawn filter
      ' value.
      IsInitialised = False

      ' Resets the abort flag so that a failure left from an earlier run does not trigger the
      ' critical error in the Finally block below.
      ClearAbortAndClose()

      ScreenName = "SalesOrderLine_OperativeSummary.Details"

      ScreenTitle = "Operative Activity"

      ' The permission check comes before any collaborator is built; on denial nothing is created
      ' and this method reports no critical error itself.
      If Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("Operative Activity") = PermissionType.AccessDenied Then
        AccessDenied("User has Access Denied permission for Operative Activity Security Group", "You do not have permission to access to this screen")
      Else
        Try
          ' Creation order matters: the Controller constructor reads config.Fields and
          ' config.BusinessLogic to attach handlers, so both must exist before it runs.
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

          _customMethods.Initialise()

          ' The default tab is selected before the view is initialised, so the view starts from a
          ' known tab.
          Fields.Tabs.SelectDefaultTab()

          _view.Initialise()
        Catch e As ScreenDataException
          SetAbortAndClose(e, e.Message, e.ParameterText, e.UserErrorMessage)
        Catch e As Exception
          SetAbortAndClose(e)
        Finally
          ' Runs on success and failure alike, but reports only when one of the Catch blocks set
          ' the abort flag.
          If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
        End Try
      End If
    End Sub

    ''' <summary>
    ''' Applies each listed control's own permission type: the three export buttons, both tabs and
    ''' every filter control.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()
      With Fields
        .ExportSalesOrderLine_OperativeSummaryTotalButton.ControlPermissions.ApplyPermissionType()
        .ExportSalesOrderLine_OperativeSummarySubTotalButton.ControlPermissions.ApplyPermissionType()
        .ExportSalesOrderLine_OperativeProcessingButton.ControlPermissions.ApplyPermissionType()
        .SalesOrderLine_OperativeSummaryTotalTab.ControlPermissions.ApplyPermissionType()
        .SalesOrderLine_OperativeSummarySubTotalTab.ControlPermissions.ApplyPermissionType()
        .DateFromFilterDatePicker.ControlPermissions.ApplyPermissionType()
        .DateToFilterDatePicker.ControlPermissions.ApplyPermissionType()
        .UserRoleIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .ProcessedByUIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .ConsignmentClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .AssetTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .AssetModelIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .ServiceContractIDFilterComboBox.ControlPermissions.ApplyPermissionType()
      End With
    End Sub

    Public Overrides Sub ShowScreen()
      Fields.Tabs.SuspendDrawing()

      ' Event suppression is switched on while cached selections and grid rows are cleared and
      ' switched off again before Refresh, so Refresh runs with events live.
      Settings.WFSV.IsSuppressEvents = True

      FILTER_PANEL_DATA.UserRoleID_CACHEITEM = Nothing
      FILTER_PANEL_DATA.ProcessedByUID_CACHEITEM = Nothing
      FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM = Nothing
      FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = Nothing
      FILTER_PANEL_DATA.AssetModelID_CACHEITEM = Nothing
      FILTER_PANEL_DATA.ServiceContractID_CACHEITEM = Nothing

      ' Each grid loses both its cached item and its rows, so nothing from a previous showing
      ' survives into the new Refresh.
      SalesOrderLine_OperativeSummaryTotalGrid_DATA.CacheItem = Nothing
      Fields.SalesOrderLine_OperativeSummaryTotalGrid.Clear()
      SalesOrderLine_OperativeSummarySubTotalGrid_DATA.CacheItem = Nothing
      Fields.SalesOrderLine_OperativeSummarySubTotalGrid.Clear()

      Settings.WFSV.IsSuppressEvents = False

      Refresh()

      ' Set only after the first Refresh, so that pass is treated as initial: main filters are
      ' rebuilt and a spawn filter value can force content to show.
      IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()
      Try
        ' Drawing stays suspended for the whole refresh; the Finally block resumes it even when an
        ' exception is caught.
        Fields.Tabs.SuspendDrawing()

        ' Main filters are rebuilt on the first pass, when the data binder is dirty, or when the
        ' stored filter panel data no longer validates against the current fields.
        If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then _dataBinder.RefreshMainFilters()

        ' Three cases: invalid filters hide content and reset to the default tab; a first pass
        ' with a visible spawn filter value forces the flag True; otherwise content follows the
        ' flag. Example: IsInitialised False, filters valid, spawn value present gives
        ' IsFilterButtonClicked True and IsContentShowing True.
        If Not _dataBinder.Filters_IsValid Then
          IsContentShowing = False
          Fields.Tabs.SelectDefaultTab(False)
        ElseIf Not IsInitialised AndAlso SpawnParameters.HasVisibleFilterSpawnCallValue Then
          IsFilterButtonClicked = True
          IsContentShowing = IsFilterButtonClicked
        Else
          IsContentShowing = IsFilterButtonClicked
        End If

        SetContentPanelVisibility(IsContentShowing)

        ' Only the selected tab's grids are reloaded, and only while content is showing; Exit Sub
        ' after an abort still runs the Finally block.
        Select Case Fields.Tabs.SelectedTab
          Case "SalesOrderLine_OperativeSummaryTotal"
            If IsContentShowing Then _businessLogic.RefreshGrids_SalesOrderLine_OperativeSummaryTotalTab(Nothing, Nothing)
            If IsAbortAndClose Then Exit Sub
          Case "SalesOrderLine_OperativeSummarySubTotal"
            If IsContentShowing Then _businessLogic.RefreshGrids_SalesOrderLine_OperativeSummarySubTotalTab(Nothing, Nothing)
            If IsAbortAndClose Then Exit Sub
        End Select

        ' Filter panel scrollbars are reset after the content panel visibility may have changed.
        ScreenWindow.ScreenPanel.FindPanelById(WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()

        _businessLogic.RefreshState()

        SelectInitialControl()

        If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

        ' Collapses the filter panel only when content is shown and auto-collapse is on; every
        ' other case expands it, passing the content state along.
        If IsContentShowing AndAlso Settings.WFSV.IsAutoCollapseFilterPanel Then
          RalnoRo.WinForms.Base.App.MainForm.CollapseFilterPanel(IsContentShowing)
        Else
          RalnoRo.WinForms.Base.App.MainForm.ExpandFilterPanel(IsContentShowing)
        End If

      Catch e As ScreenDataException
        SetAbortAndClose(e, e.Message, e.ParameterText, e.UserErrorMessage)
      Catch e As Exception
        SetAbortAndClose(e)
      Finally
        Fields.Tabs.ResumeDrawing()
        ' A critical error is raised only for an abort outside validation; with IsNotValidation
        ' False the abort flag is left set without the report.
        If IsAbortAndClose AndAlso IsNotValidation Then MainForm.ScreenCriticalError(Me)
      End Try
    End Sub

    Public Overrides Function GetScreenView() As LayoutPanel
      Return _view.CreateScreen
    End Function

    ''' <summary>
    ''' Key handling is delegated entirely to BusinessLogic.
    ''' </summary>
    Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
      _businessLogic.KeyDown(key)
    End Sub

#End Region

#Region " Tab Navigation "
    Public Overrides Sub SelectNext()
      ' Guards cover calls made before Initialise built Fields, or after an access denial left it
      ' unbuilt.
      If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
        Fields.Tabs.SelectNext()
      End If
    End Sub
    Public Overrides Sub SelectPrevious()
      If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
        Fields.Tabs.SelectPrevious()
      End If
    End Sub

    ''' <summary>
    ''' Focus and Select are both called on the stored control; with none stored, focus falls back
    ''' to the first filter.
    ''' </summary>
    Public Overrides Sub SelectInitialControl()
      If InitialControl IsNot Nothing Then
        InitialControl.Focus()
        InitialControl.Select()
      Else
        SelectFirstFilter()
      End If
    End Sub

    ''' <summary>
    ''' Walks the tab order and skips controls without TabStop. Every step walks in the requested
    ''' direction. The limit bounds the recursion: with the default of 50, at most 50 controls are
    ''' examined before Nothing is returned. Nothing is also returned when the end of the order is
    ''' reached.
    ''' </summary>
    Friend Function GetNextControl(currentControl As Windows.Forms.Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Windows.Forms.Control
      currentIndex = currentIndex + 1
      If currentIndex > limit Then Return Nothing

      Dim ctl As Windows.Forms.Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
      If ctl IsNot Nothing AndAlso Not ctl.TabStop Then
        Return GetNextControl(ctl, isForward, currentIndex, limit)
      Else
        Return ctl
      End If
    End Function

    ''' <summary>
    ''' Unlike GetNextControl, this wraps past the end of the tab order and considers nested
    ''' controls, so it finds a target while any tab-stop control exists.
    ''' </summary>
    Friend Sub SelectNextControl(currentControl As Windows.Forms.Control, isForward As Boolean)
      Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstFilter()
      ' The search starts after the collapse button inside the expanded filter panel, moving
      ' forward over tab stops with nesting and wrap, so the first tab-stop control after that
      ' button receives focus.
      DirectCast(ScreenWindow.ScreenPanel.FindPanelById(WinForms.Constants.View.EXPANDED_FILTER_PANEL), Windows.Forms.Control).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
    End Sub

    ''' <summary>
    ''' Does nothing when the content panel is not found; otherwise the collapse button is usable
    ''' only while content is visible.
    ''' </summary>
    Friend Sub SetContentPanelVisibility(isVisible As Boolean)
      With Fields
        Dim panel As LayoutPanel = WinForms.Base.App.MainForm.ScreenDock.GetLayoutPanel(WinForms.Constants.View.CONTENT_PANEL)
        If panel IsNot Nothing Then
          DirectCast(panel, Windows.Forms.Control).Visible = isVisible
          If isVisible Then
            .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.ReadWrite
          Else
            .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.AccessDenied
          End If
        End If
      End With
    End Sub
#End Region

#End Region

  End Class


  ''' <summary>
  ''' Immutable value whose single flag is fixed by the constructor.
  ''' </summary>
  Public Structure State
    Public ReadOnly Property HasInvalidGrid As Boolean

    Public Sub New(HasInvalidGrid As Boolean)
      Me.HasInvalidGrid = HasInvalidGrid
    End Sub
  End Structure
End Namespace

Namespace SalesOrderLine_OperativeSummary.Details

  ''' <summary>
  ''' Attaches control events to BusinessLogic handlers; it must be constructed after Fields and
  ''' BusinessLogic exist.
  ''' </summary>
  Public Class Controller

    Public Sub New(config As Configuration)
      With config
        ' Tab switches are routed to BusinessLogic, which receives the TabChanged event directly.
        AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged
        AddHandler .Fields.ExportSalesOrderLine_OperativeSummaryTotalButton.Click, AddressOf .BusinessLogic.ExportSalesOrderLine_OperativeSummaryTotalButton_Click

        AddHandler .Fields.ExportSalesOrderLine_OperativeSummarySubTotalButton.Click, AddressOf .BusinessLogic.ExportSalesOrderLine_OperativeSummarySubTotalButton_Click

        AddHandler .Fields.ExportSalesOrderLine_OperativeProcessingButton.Click, AddressOf .BusinessLogic.ExportSalesOrderLine_OperativeProcessingButton_Click

        'Filters
        AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
        ' Clear, collapse and expand each have their own handler, separate from the filter button.
        AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
        AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
        AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click
        ' Each date picker reports value changes and focus loss separately, and Enter in it runs
        ' the same handler as the filter button.
        AddHandler .Fields.DateFromFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DateFromFilterDatePicker_ValueChanged
        AddHandler .Fields.DateFromFilterDatePicker.Leave, AddressOf .BusinessLogic.DateFromFilterDatePicker_Leave
        AddHandler .Fields.DateFromFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.DateToFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DateToFilterDatePicker_ValueChanged
        AddHandler .Fields.DateToFilterDatePicker.Leave, AddressOf .BusinessLogic.DateToFilterDatePicker_Leave
        AddHandler .Fields.DateToFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        ' Every filter combo box pairs its own selection handler with Enter routed to the filter
        ' button handler, so Enter in any filter applies the filters.
        AddHandler .Fields.UserRoleIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.UserRoleIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.UserRoleIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.ProcessedByUIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProcessedByUIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.ProcessedByUIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.ConsignmentClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ConsignmentClientIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.ConsignmentClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.AssetTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetTypeIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.AssetTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.AssetModelIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetModelIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.AssetModelIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.ServiceContractIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ServiceContractIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.ServiceContractIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
      End With
    End Sub

  End Class


End Namespace
