' Drives a details screen for assigning service contracts to sales order lines, built from filter
' controls over an editable grid. Initialise checks permission, then creates the screen's helper
' objects once and wires them to this configuration. ShowScreen clears cached filter and grid data
' and runs Refresh. Refresh reloads filters and controls when needed, decides whether the content
' panel shows, refreshes the grid tab, runs the post-refresh hook and expands or collapses the
' filter panel. Any failure goes through SetAbortAndClose and is reported as a critical screen
' error. Controller routes control events to BusinessLogic handlers, and State carries two
' read-only flags.
Option Explicit On
Option Infer Off

Imports System.Linq
Imports GALROREN.Common
Imports GALROREN.Common.Enums
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Utility
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings


Namespace SalesOrderLine_ServiceContractReq.Details

  Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

#Region "Fields"

    ''' <summary>
    ''' These collaborators are created only when still Nothing in Initialise, so calling Initialise
    ''' again reuses the same instances and their event wiring.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods

    ''' <summary>
    ''' Starts True, so on the first Refresh with valid filters the content panel is shown without
    ''' the user pressing Filter; Refresh copies this into IsContentShowing.
    ''' </summary>
    Public Property IsFilterButtonClicked As Boolean = True

    ''' <summary>
    ''' Set in Initialise by casting the interface argument; the cast runs before the Try block, so
    ''' a non-matching type is not turned into an abort.
    ''' </summary>
    Public Property SpawnParameters As SpawnParameters

    ''' <summary>
    ''' Holds the result of the most recent PostRefresh call, which Refresh inspects straight after
    ''' setting it.
    ''' </summary>
    Friend Property CustomMethodResult As ICustomMethodResult

#End Region

#Region "Constructors"

#End Region

#Region "Properties"

    ''' <summary>
    ''' Typed as Object, so ActiveControl, GetNextControl and SelectNextControl used on it below are
    ''' resolved at run time against the content panel found by id.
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

    ''' <summary>
    ''' Hides the base member and casts the shared _fields to this screen's Fields type; it is
    ''' Nothing until Initialise creates it.
    ''' </summary>
    Friend Shadows ReadOnly Property Fields As Fields
      Get
        Return CType(_fields, Fields)
      End Get
    End Property

    ''' <summary>
    ''' True only when the focused control of the content panel is named exactly "CancelButton".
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

#Region "Methods"

#Region "Base Overrides"

    Public Overrides Sub Initialise(spawnParameters As Interfaces.ISpawnParameters)
      Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
      ' Clearing IsInitialised makes the next Refresh reload the main filters and all controls.
      IsInitialised = False
      ClearAbortAndClose()
      ScreenName = "SalesOrderLine_ServiceContractReq.Details"
      ScreenTitle = "Service Contract Req Details"
      'make the field level security in the permission object
      If WFSV.CurrentUser.SecurityContext.GetPermissionType("Service Contract Req") = PermissionType.AccessDenied Then
        AccessDenied("User has Access Denied permission for Service Contract Req Security Group")
        Exit Sub
      End If
      Try
        ' Creation order matters: Controller's constructor reads Fields and BusinessLogic to
        ' attach handlers, so both must exist before it is built.
        If _fields Is Nothing Then
          _fields = New Fields(Me)
        End If

        If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)

        If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
        If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
        If _controller Is Nothing Then _controller = New Controller(Me)
        If _view Is Nothing Then _view = New View(Me)

        ' Custom methods are initialised before the default tab is chosen and before the view is
        ' built.
        _customMethods.Initialise()

        Me.Fields.Tabs.SelectDefaultTab()

        _view.Initialise()
      Catch ex As ScreenDataException
        SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(ex)
      Finally
        ' Runs on success too, but only reports a critical error when one of the Catch blocks set
        ' the abort flag.
        If IsAbortAndClose Then
          My.Forms.MainForm.ScreenCriticalError(Me)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Applies stored permission types to the grid and filter controls; the filter panel buttons
    ''' and the grid cancel button are not in this list.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()
      With Fields
        .ServiceContractIDComboBox.ControlPermissions.ApplyPermissionType()
        .ServiceContractIDComboBox_Label.ControlPermissions.ApplyPermissionType()
        .Grid_ServiceContractAssignButton.ControlPermissions.ApplyPermissionType()
        .GridTab.ControlPermissions.ApplyPermissionType()
        .GridSaveButton.ControlPermissions.ApplyPermissionType()
        .ConsignmentClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .AssetTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .ReturnReasonIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .AssetModelIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .ManufacturerIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .ManufactureYearFromFilterComboBox.ControlPermissions.ApplyPermissionType()
        .ManufactureYearToFilterComboBox.ControlPermissions.ApplyPermissionType()
        .BadgeClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .LabelClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .AssetSerialNoFilterTextBox.ControlPermissions.ApplyPermissionType()
        .StockCageStockLocationNameFilterTextBox.ControlPermissions.ApplyPermissionType()
        .CheckedInDateFromFilterDatePicker.ControlPermissions.ApplyPermissionType()
        .CheckedInDateToFilterDatePicker.ControlPermissions.ApplyPermissionType()
      End With
    End Sub

    Public Overrides Sub ShowScreen()
      'kill the screen cache
      Fields.Tabs.SuspendDrawing()
      ' Events are suppressed while caches are cleared and the grid is emptied, so change handlers
      ' do not fire for these resets.
      WFSV.IsSuppressEvents = True
      FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM = Nothing
      FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = Nothing
      FILTER_PANEL_DATA.ReturnReasonID_CACHEITEM = Nothing
      FILTER_PANEL_DATA.AssetModelID_CACHEITEM = Nothing
      FILTER_PANEL_DATA.ManufacturerID_CACHEITEM = Nothing
      FILTER_PANEL_DATA.ManufactureYearFrom_CACHEITEM = Nothing
      FILTER_PANEL_DATA.ManufactureYearTo_CACHEITEM = Nothing
      FILTER_PANEL_DATA.BadgeClientID_CACHEITEM = Nothing
      FILTER_PANEL_DATA.LabelClientID_CACHEITEM = Nothing
      SCREENDATA.ServiceContractIDComboBox_CACHEITEM = Nothing
      Grid_DATA.CacheItem = Nothing
      Me.Fields.Grid.Clear()
      WFSV.IsSuppressEvents = False

      ' Drawing suspended above is resumed in Refresh's Finally block. Refresh runs while
      ' IsInitialised is still False, forcing a full reload of filters and controls.
      Refresh()

      DataBinder.SetControlInitialValues()
      ' Set only after initial control values are applied, so later Refresh calls reload only when
      ' the binder is dirty or the filter cache is invalid.
      IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()
      Try
        Fields.Tabs.SuspendDrawing()
        ' Filters are reloaded first, as the controls read the spawned client and asset type from
        ' them, and also when the cached filter panel data no longer matches the fields.
        If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then
          _dataBinder.RefreshMainFilters()
        End If

        ' Unlike the filters, controls are not reloaded merely because the cached filter data no
        ' longer matches.
        If Not IsInitialised OrElse _dataBinder.IsDirty Then
          _dataBinder.RefreshControls()
        End If

        ' Invalid filters hide the content panel regardless of the filter button flag and switch
        ' back to the default tab.
        If Not _dataBinder.Filters_IsValid Then
          IsContentShowing = False
          Fields.Tabs.SelectDefaultTab(False)
        Else
          ' On the first refresh, a spawn call carrying a visible filter value forces the content
          ' to show.
          If Not IsInitialised AndAlso SpawnParameters.HasVisibleFilterSpawnCallValue Then IsFilterButtonClicked = True


          IsContentShowing = IsFilterButtonClicked
        End If

        Me.SetContentPanelVisibility(IsContentShowing)

        ' Only the "Grid" tab is handled; any other selected tab skips the grid refresh and
        ' permission update.
        Select Case Fields.Tabs.SelectedTab
          Case "Grid"
            If IsContentShowing Then
              _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
            End If

            ' The grid refresh can set the abort flag; leaving here still runs Finally, which
            ' resumes drawing and reports the error.
            If IsAbortAndClose Then Exit Sub

            _businessLogic.Grid_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Screen)

        End Select

        ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()

        CustomMethodResult = _customMethods.PostRefresh()

        ' A screen data exception reported by the hook is rethrown so the Catch below sends it
        ' through SetAbortAndClose with its parameter and user text.
        If CustomMethodResult.IsScreenDataException Then
          Throw New ScreenDataException(CustomMethodResult)
        End If

        If CustomMethodResult.HasMessage Then
          MessageBoxHelper.ShowOK(CustomMethodResult.UserMessage, False)
        End If

        _businessLogic.RefreshState()
        SelectInitialControl()

        If APSV.IsRefreshMenuCount Then
          My.Forms.MainForm.RefreshMenuItems()
        End If

        ' The filter panel collapses only when content is showing and the auto-collapse setting is
        ' on; every other case expands it.
        If IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
          App.MainForm.CollapseFilterPanel(IsContentShowing)
        Else
          App.MainForm.ExpandFilterPanel(IsContentShowing)
        End If
      Catch ex As ScreenDataException
        SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(ex)
      Finally
        Fields.Tabs.ResumeDrawing()
        If IsAbortAndClose Then
          ' On a non-validation abort the dirty flag is cleared and grid permissions are reapplied
          ' before the critical error is raised.
          If IsNotValidation Then
            _dataBinder.IsDirty = False
            _businessLogic.Grid_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Screen)
            My.Forms.MainForm.ScreenCriticalError(Me)
          End If
        End If
      End Try
    End Sub

    Public Overrides Function GetScreenView() As LayoutPanel
      Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(key As KeyEventArgs)
      _businessLogic.KeyDown(key)
    End Sub

#Region "SelectNext and SelectPrevious"

    ''' <summary>
    ''' Does nothing when Fields or Tabs is Nothing, as after an access-denied Initialise.
    ''' </summary>
    Public Overrides Sub SelectNext()
      If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
        Fields.Tabs.SelectNext()
      End If

    End Sub

    Public Overrides Sub SelectPrevious()
      If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
        Fields.Tabs.SelectPrevious()
      End If
    End Sub

#End Region

    ''' <summary>
    ''' When no initial control has been chosen, focus falls back to the first tab-stop control in
    ''' the expanded filter panel.
    ''' </summary>
    Public Overrides Sub SelectInitialControl()
      If InitialControl IsNot Nothing Then
        InitialControl.Focus()
        InitialControl.Select()
        Exit Sub
      End If

      ' First available control has not been logically found, so just default to the first filter
      SelectFirstFilter()
    End Sub

#End Region

#Region "Private Screen Functions"

    ''' <summary>
    ''' An omitted currentIndex is Nothing, i.e. 0, and each call adds one. Example: if the next
    ''' control is a label (TabStop False) followed by a text box, the first call reaches 1 and gets
    ''' the label, the recursive call reaches 2 and returns the text box. After 50 consecutive
    ''' non-tab-stop controls the call returns Nothing.
    ''' </summary>
    Friend Shadows Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = Nothing, Optional limit As Integer = 50) As Control
      currentIndex = currentIndex + 1

      If currentIndex > limit Then Return Nothing

      Dim nextControl As Control = CType(Screen.GetNextControl(ctl:=currentControl, forward:=isForward), Control)

      If nextControl IsNot Nothing AndAlso nextControl.TabStop = False Then
        'Recursively iterate over all non TabStop controls till we find a control that can accept focus.
        'We use this when we need to continue selecting the next control when the next control is a non tabstop control
        'e.g Label
        nextControl = GetNextControl(nextControl, isForward, currentIndex, limit)
      End If

      Return nextControl
    End Function

    ''' <summary>
    ''' Moves among tab-stop controls only, including nested children, and wraps from the last
    ''' control to the first.
    ''' </summary>
    Friend Shadows Sub SelectNextControl(currentControl As Control, isForward As Boolean)
      Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    ''' <summary>
    ''' Starting from the panel itself selects its first tab-stop control; a NonMaskedTextBox then
    ''' has its selection reset.
    ''' </summary>
    Friend Shadows Sub SelectFirstControl()
      Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

      If TypeOf Screen.ActiveControl Is NonMaskedTextBox Then
        CType(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
      End If
    End Sub

    ''' <summary>
    ''' Searches forward from the collapse button inside the expanded filter panel, so the first
    ''' tab-stop filter control after it receives focus.
    ''' </summary>
    Friend Sub SelectFirstFilter()
      CType(ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL), Control) _
        .SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
    End Sub

#End Region

    ''' <summary>
    ''' If the content panel is not found, neither its visibility nor the collapse button permission
    ''' changes.
    ''' </summary>
    Friend Sub SetContentPanelVisibility(isVisible As Boolean)

      With Fields
        Dim contentPanel As LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)

        If contentPanel IsNot Nothing Then
          contentPanel.Visible = isVisible

          ' The collapse button is only usable while content is visible; hiding content sets it to
          ' AccessDenied.
          If isVisible Then
            .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.ReadWrite
          Else
            .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.AccessDenied
          End If
        End If
      End With
    End Sub

#End Region

  End Class

  ''' <summary>
  ''' Immutable pair of flags, both set together through the constructor.
  ''' </summary>
  Public Structure State
    Public ReadOnly Property HasInvalidGrid As Boolean
    Public ReadOnly Property HasNoServiceContractID As Boolean


    Public Sub New(HasInvalidGrid As Boolean, HasNoServiceContractID As Boolean)
      Me.HasInvalidGrid = HasInvalidGrid
      Me.HasNoServiceContractID = HasNoServiceContractID
    End Sub
  End Structure

  ''' <summary>
  ''' Initialise builds this only when _controller is Nothing, so each configuration attaches these
  ''' handlers once.
  ''' </summary>
  Public Class Controller

    Public Sub New(config As Configuration)
      With config
        AddHandler .Fields.GridSaveButton.Click, AddressOf .BusinessLogic.GridSaveButton_Click
        ' The grid's cancel button shares the general CancelButton_Click handler.
        AddHandler .Fields.GridCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
        AddHandler .Fields.Grid_ServiceContractAssignButton.Click, AddressOf .BusinessLogic.Grid_ServiceContractAssignButton_Click
        AddHandler .Fields.Grid.GridChanged, AddressOf .BusinessLogic.Grid_GridChanged
        AddHandler .Fields.Grid.Leave, AddressOf .BusinessLogic.Grid_Leave
        AddHandler .Fields.Grid.CellValueChanged, AddressOf .BusinessLogic.Grid_CellValueChanged
        AddHandler .Fields.Grid.RowClick, AddressOf .BusinessLogic.Grid_RowClick

        AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
        AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
        AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

        AddHandler .Fields.ConsignmentClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ConsignmentClientIDFilterComboBox_SelectedValueChanged
        ' Pressing Enter in any filter control runs the same handler as the filter button.
        AddHandler .Fields.ConsignmentClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.AssetTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetTypeIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.AssetTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.ReturnReasonIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ReturnReasonIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.ReturnReasonIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.AssetModelIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetModelIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.AssetModelIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.ManufacturerIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ManufacturerIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.ManufacturerIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.ManufactureYearFromFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ManufactureYearFromFilterComboBox_SelectedValueChanged
        AddHandler .Fields.ManufactureYearFromFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.ManufactureYearToFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ManufactureYearToFilterComboBox_SelectedValueChanged
        AddHandler .Fields.ManufactureYearToFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.BadgeClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.BadgeClientIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.BadgeClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.LabelClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LabelClientIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.LabelClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.AssetSerialNoFilterTextBox.TextChanged, AddressOf .BusinessLogic.AssetSerialNoFilterTextBox_TextChanged
        AddHandler .Fields.AssetSerialNoFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.StockCageStockLocationNameFilterTextBox.TextChanged, AddressOf .BusinessLogic.StockCageStockLocationNameFilterTextBox_TextChanged
        AddHandler .Fields.StockCageStockLocationNameFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        ' Date pickers also handle Leave, so each date filter is processed both on value change
        ' and when focus leaves it.
        AddHandler .Fields.CheckedInDateFromFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.CheckedInDateFromFilterDatePicker_ValueChanged
        AddHandler .Fields.CheckedInDateFromFilterDatePicker.Leave, AddressOf .BusinessLogic.CheckedInDateFromFilterDatePicker_Leave
        AddHandler .Fields.CheckedInDateFromFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.CheckedInDateToFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.CheckedInDateToFilterDatePicker_ValueChanged
        AddHandler .Fields.CheckedInDateToFilterDatePicker.Leave, AddressOf .BusinessLogic.CheckedInDateToFilterDatePicker_Leave
        AddHandler .Fields.CheckedInDateToFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

        AddHandler .Fields.ServiceContractIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ServiceContractIDComboBox_SelectedValueChanged
      End With
    End Sub

  End Class

End Namespace
