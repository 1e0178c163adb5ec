' Sets up the contract assignment screen, its view and its event wiring. Initialise checks access,
' then builds Fields, DataBinder, BusinessLogic, Controller and View against one Configuration.
' ShowScreen clears the cached filter and grid items and calls Refresh. Refresh reloads filters
' when needed, decides whether the content panel shows, refreshes the Main tab and then updates
' state, focus, menu counts and the filter panel. Controller binds the listed button, grid and
' filter combo events to handlers on the same BusinessLogic instance. Failures in Initialise or
' Refresh go through SetAbortAndClose and end in ScreenCriticalError on the main form.
Imports System.Windows.Forms
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Exceptions.Security
Imports RalnoRo.WinForms.Helpers.Extensions
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.Structures
Imports System.Diagnostics.CodeAnalysis
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Constants
Imports GALROREN.Common.Constants.CacheItems
Imports GALROREN.Common.Helpers

Namespace ServiceContractAssignment.Details
  Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration
    ''' <summary>
    ''' Helpers are created on the first Initialise and kept on later calls, so re-initialising
    ''' reuses the same instances and their attached handlers.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller


    ''' <summary>
    ''' Defaults to True, so content shows as soon as the filters are valid; Refresh copies this
    ''' flag into IsContentShowing.
    ''' </summary>
    Public Property IsFilterButtonClicked As Boolean = True
    Public Property SpawnParameters As SpawnParameters

    ''' <summary>
    ''' Typed as Object, so ActiveControl, GetNextControl and SelectNextControl on it are late-bound
    ''' at run time, which needs Option Strict Off.
    ''' </summary>
    Friend ReadOnly Property Screen As Object
      Get
        Return ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
      End Get
    End Property
    Friend ReadOnly Property BusinessLogic() As BusinessLogic
      Get
        Return _businessLogic
      End Get
    End Property
    Friend ReadOnly Property DataBinder() As DataBinder
      Get
        Return _dataBinder
      End Get
    End Property
    Friend ReadOnly Property Fields As Fields
      Get
        ' The inherited _fields cast to this screen's Fields; it stays Nothing until Initialise
        ' gets past the permission check.
        Return CType(_fields, Fields)
      End Get
    End Property
    Friend ReadOnly Property IsCancelButtonActive() As Boolean
      Get
        ' True only when the control that has focus on the content panel is named "CancelButton".
        Return Screen.ActiveControl.Name = "CancelButton"
      End Get
    End Property


    ''' <summary>
    ''' Initialise the screen after checking the user's access permission.
    ''' </summary>
    Public Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)
      ' The cast runs before the Try block, so a different ISpawnParameters type throws here
      ' instead of going through SetAbortAndClose.
      Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

      ' Resetting IsInitialised makes the next Refresh act as a first refresh, reloading the
      ' filters and reading the spawn parameters.
      IsInitialised = False
      ' Clears any abort flag from an earlier run so the Finally block below reacts only to
      ' failures from this call.
      ClearAbortAndClose()
      ScreenName = "ServiceContractAssignment.Details"
      ScreenTitle = "Contract Assignments"

      ' Exits before any helper is built, so on a first call Fields stays Nothing and the guarded
      ' members below skip their work.
      If WFSV.CurrentUser.SecurityContext.GetPermissionType("Service Contracts") = PermissionType.NoAccess Then
        AccessDenied($"User has Access Denied permission for {"Service Contracts"} Security Group",
                     "You do not have permission to access to this screen")
        Exit Sub
      End If
      Try
        ' Order matters: Controller reads Fields and binds delegates to the BusinessLogic
        ' instance, so both must exist before it; View is built last.
        If _fields Is Nothing Then _fields = New Fields(Me)
        If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
        If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
        If _controller Is Nothing Then _controller = New Controller(Me)
        If _view Is Nothing Then _view = New View(Me)

        Fields.Tabs.SelectDefaultTab()
        _view.Initialise()
      Catch ex As ScreenDataException
        ' ScreenDataException carries the message texts shown to the user; any other exception
        ' aborts with no texts.
        SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
      Catch ex As Exception
        SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
      Finally
        If IsAbortAndClose Then
          My.Forms.MainForm.ScreenCriticalError(Me)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Applies permission types to the two action buttons, the main tab, the save button and the
    ''' six filter combos.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()
      With Fields
        .AddServiceContractAssignmentButton.ControlPermissions.ApplyPermissionType()
        .CalcSuggestedServiceContractButton.ControlPermissions.ApplyPermissionType()
        .MainTab.ControlPermissions.ApplyPermissionType()
        .MainSaveButton.ControlPermissions.ApplyPermissionType()
        .ClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .AssetTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .ServiceContractIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .AssetModelIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .ModelGroupIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .ManufacturerIDFilterComboBox.ControlPermissions.ApplyPermissionType()
      End With
    End Sub


    Public Overrides Sub ShowScreen()
      Fields.Tabs.SuspendDrawing()
      ' Events are off only while the caches and grid are cleared and come back on before Refresh,
      ' so the refresh runs with events enabled.
      WFSV.IsSuppressEvents = True
      FILTER_PANEL_DATA.ClientID_CACHEITEM = Nothing
      FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = Nothing
      FILTER_PANEL_DATA.ServiceContractID_CACHEITEM = Nothing
      FILTER_PANEL_DATA.AssetModelID_CACHEITEM = Nothing
      FILTER_PANEL_DATA.ModelGroupID_CACHEITEM = Nothing
      FILTER_PANEL_DATA.ManufacturerID_CACHEITEM = Nothing
      Grid_DATA.CacheItem = Nothing
      Fields.Grid.Clear()
      WFSV.IsSuppressEvents = False
      Refresh()
      ' Set only after Refresh, so that first Refresh still sees Not IsInitialised.
      IsInitialised = True
    End Sub


    ''' <summary>
    ''' Refresh the information on the screen from the database.
    ''' </summary>
    Public Overrides Sub Refresh()
      Try
        Fields.Tabs.SuspendDrawing()
        ' Filters reload on the first refresh, when the binder is dirty, or when the stored filter
        ' data no longer fits Fields; otherwise the current filter values stay.
        If (Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Fields)) Then
          _dataBinder.RefreshMainFilters()
        End If
        If (Not _dataBinder.Filters_IsValid) Then
          IsContentShowing = False
          'Filter panel isn't complete...so don't show the content
          Fields.Tabs.SelectDefaultTab(False)
        Else
          If (Not IsInitialised) Then

            ' On the first refresh a spawn call with a visible filter value forces content to
            ' show; for example, when another screen opens this one with a filter set,
            ' IsFilterButtonClicked becomes True even if it was False.
            If SpawnParameters.HasVisibleFilterSpawnCallValue Then

              IsFilterButtonClicked = True

            End If
          End If

          IsContentShowing = IsFilterButtonClicked

        End If

        SetContentPanelVisibility(IsContentShowing)

        'Refresh the SelectedTab only
        Select Case Fields.Tabs.SelectedTab
          ' Only the Main tab is handled; grids reload only while content shows, but permissions
          ' refresh either way.
          Case "Main"
            If IsContentShowing Then _businessLogic.RefreshGrids_MainTab(Nothing, Nothing)
            ' Exit Sub inside Try still runs the Finally block, so a failed grid refresh reaches
            ' the critical error path without refreshing permissions here.
            If IsAbortAndClose Then Exit Sub
            _businessLogic.Main_RefreshControlPermissions(UserInteractionType.DataRefresh)
        End Select

        ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()

        _businessLogic.RefreshState()

        SelectInitialControl()

        If APSV.IsRefreshMenuCount Then
          My.Forms.MainForm.RefreshMenuItems()
        End If

        ' The filter panel collapses only when content shows and the auto-collapse setting is on;
        ' in every other case it is expanded.
        If IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
          App.MainForm.CollapseFilterPanel(IsContentShowing)
        Else
          App.MainForm.ExpandFilterPanel(IsContentShowing)
        End If

        Fields.Tabs.ResumeDrawing()

      Catch ex As ScreenDataException
        SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
      Catch ex As Exception
        SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
      Finally
        ' The abort path in Finally also needs IsNotValidation to be true.
        If IsAbortAndClose _
              AndAlso IsNotValidation Then

          DataBinder.IsDirty = False 'no more refreshing screens data
          BusinessLogic.Main_RefreshControlPermissions(UserInteractionType.DataRefresh)
          My.Forms.MainForm.ScreenCriticalError(Me)
        End If
      End Try
    End Sub

    Public Overrides Function GetScreenView() As LayoutPanel
      Return _view.CreateScreen
    End Function

    Public Overrides Sub KeyDown(key As KeyEventArgs)
      _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectNext()
      ' Guards against Fields being Nothing, which happens when Initialise stopped at the access
      ' check.
      If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
        Fields.Tabs.SelectNext()
      End If
    End Sub

    Public Overrides Sub SelectPrevious()
      If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
        Fields.Tabs.SelectPrevious()
      End If
    End Sub

    Public Overrides Sub SelectInitialControl()
      ' A stored InitialControl wins; without one, focus goes to the first filter.
      If InitialControl IsNot Nothing Then
        InitialControl.Focus()
        InitialControl.Select()
        Exit Sub
      Else
        SelectFirstFilter()
      End If
    End Sub

    ''' <summary>
    ''' Returns the next control in tab order, skipping controls with TabStop False. Each hop adds
    ''' one to currentIndex, so with the default limit of 50 the 51st call returns Nothing; for
    ''' example, 50 consecutive non-tab-stop controls end the search with Nothing. Nothing also
    ''' comes back when the screen has no next control.
    ''' </summary>
    Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
      currentIndex += 1
      If currentIndex > limit Then
        ' possible error - safety valve prevents a hang
        Return Nothing
      End If

      Dim c As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

      ' deal with controls that cannot have focus
      If c IsNot Nothing AndAlso Not c.TabStop Then
        ' use recursion with an incremented index to hop over controls that won't have focus
        Return GetNextControl(currentControl:=c,
                              isForward:=isForward,
                              currentIndex:=currentIndex,
                              limit:=limit)
      End If
      Return c
    End Function

    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
      ' Unlike GetNextControl, this moves focus itself and wraps around, stopping only on tab-stop
      ' controls, including nested ones.
      Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    ''' <summary>
    ''' Searches forward from the collapse button with tab stops only, nested controls and wrapping,
    ''' so focus lands on the first focusable control after that button in the expanded filter
    ''' panel.
    ''' </summary>
    Friend Sub SelectFirstFilter()
      'Control focus needs to be on the left most side of the filter panel
      CType(ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL),
                                      Control).SelectNextControl(
                    Fields.FilterPanelCollapseButton,
                    True, True, True, True)


    End Sub

    ''' <summary>
    ''' When the content panel is hidden the collapse button gets NoAccess, so the filter panel
    ''' cannot be collapsed while no content shows; if the panel is not found nothing changes.
    ''' </summary>
    Friend Sub SetContentPanelVisibility(isVisible As Boolean)
      With Fields
        Dim cp As LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
        If cp IsNot Nothing Then
          CType(cp, Control).Visible = isVisible
          If isVisible Then
            .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.FullAccess
          Else
            .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.NoAccess
          End If
        End If
      End With
    End Sub
  End Class

  ''' <summary>
  ''' A read-only pair of flags, each set once by the constructor.
  ''' </summary>
  Public Structure State
    Public ReadOnly Property HasInvalidGrid As Boolean
    Public ReadOnly Property HasNoServiceContractIDFilter As Boolean

    Public Sub New(HasInvalidGrid As Boolean, HasNoServiceContractIDFilter As Boolean)
      Me.HasInvalidGrid = HasInvalidGrid
      Me.HasNoServiceContractIDFilter = HasNoServiceContractIDFilter
    End Sub
  End Structure

  ''' <summary>
  ''' Keeps no reference to the configuration; it only attaches handlers, which stay attached as
  ''' long as the controls live.
  ''' </summary>
  Public Class Controller

    Public Sub New(config As Configuration)
      With config
        ' AddressOf .BusinessLogic binds to the BusinessLogic instance present at construction, so
        ' later handler calls all reach that one object.
        AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
        AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

        'Buttons
        AddHandler .Fields.AddServiceContractAssignmentButton.Click, AddressOf .BusinessLogic.ADDSERVICECONTRACTASSIGNMENTBUTTON_Click
        AddHandler .Fields.CalcSuggestedServiceContractButton.Click, AddressOf .BusinessLogic.CalcSuggestedServiceContractButton_Click

        'MainGrid
        AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
        AddHandler .Fields.Grid.GridChanged, AddressOf .BusinessLogic.Grid_GridChanged
        AddHandler .Fields.Grid.Leave, AddressOf .BusinessLogic.Grid_Leave
        AddHandler .Fields.Grid.RowClick, AddressOf .BusinessLogic.Grid_RowClick
        AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

        'FilterPanel
        AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
        AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
        AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click
        AddHandler .Fields.ClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ClientIDFilterComboBox_SelectedValueChanged
        ' Enter in each filter combo goes to the same handler as the Filter button, so it acts as
        ' a Filter click.
        AddHandler .Fields.ClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.AssetTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetTypeIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.AssetTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.ServiceContractIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ServiceContractIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.ServiceContractIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.AssetModelIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AssetModelIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.AssetModelIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.ModelGroupIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ModelGroupIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.ModelGroupIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.ManufacturerIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ManufacturerIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.ManufacturerIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

      End With
    End Sub
  End Class
End Namespace
