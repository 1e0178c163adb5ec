' Sets up and drives a client asset summary list screen. Initialise checks permission, then builds
' the helper objects, each given this configuration. ShowScreen clears the cached filter items and
' the grid, then calls Refresh. Refresh decides whether to rebuild the controls and filter lists,
' shows or hides the content panel, fills the grid on the "Grid" tab, then updates state, focus
' and the filter panel. Errors in Initialise and Refresh go through SetAbortAndClose, and the
' Finally blocks report a critical error to the main form.
Imports RalnoRo
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports GALROREN.Main.Screens.ClientAsset_Summary.List
Imports System.ComponentModel
Imports System.Windows.Forms

Namespace ClientAsset_Summary.List

  Public Class Configuration
    Inherits WinForms.Base.Configuration

#Region " Declarations "
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods
#End Region

#Region " Properties "
#Region " Public Properties "
    ''' <summary>
    ''' Tracks whether the filter has been clicked
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property IsFilterButtonClicked() As Boolean = True

    ''' <summary>
    ''' Defines the properties to launch this screen
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property SpawnParameters() As SpawnParameters

    Friend Property CustomMethodResult() As ICustomMethodResult
#End Region

#Region " Friend Properties "
    ''' <summary>
    ''' Declared without a type, so calls made through Screen, such as GetNextControl and
    ''' ActiveControl, are resolved late.
    ''' </summary>
    Friend ReadOnly Property Screen
      Get
        Return ScreenWindow.ScreenPanel.FindPanelById(WinForms.Constants.View.CONTENT_PANEL, Nothing)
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


    Friend ReadOnly Property Fields() As Fields
      Get
        ' _fields is held by the base class and is cast here to this screen's Fields type.
        Return CType(_fields, Fields)
      End Get
    End Property

    Friend ReadOnly Property IsCancelButtonActive() As Boolean
      Get
        ' True only when the active control on the content panel is named exactly "CancelButton".
        Return Screen.ActiveControl.Name = "CancelButton"
      End Get
    End Property

    Friend ReadOnly Property CustomMethods() As CustomMethods
      Get
        Return _customMethods
      End Get
    End Property
#End Region
#End Region

#Region " Methods "
#Region " Public Methods "
    Public Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)
      Me.SpawnParameters = spawnParameters
      ' Clearing the flag makes the first Refresh, called from ShowScreen, rebuild the controls
      ' and the filter lists whether or not anything is dirty.
      MyBase.IsInitialised = False

      ClearAbortAndClose()

      ScreenName = "ClientAsset_Summary.List"
      ScreenTitle = ClientAsset_Summary.List.View.SCREEN_TITLE

      ' A user denied access to "Asset Library" gets no helper objects, so later calls that use
      ' Fields or _view depend on this branch not having been taken.
      If WFSV.CurrentUser.SecurityContext.GetPermissionType("Asset Library", False) = WinForms.Security.PermissionType.AccessDenied Then
        AccessDenied($"User has Access Denied permission for {ClientAsset_Summary.List.View.SECURITYGROUP} Security Group", ScreenMessage.NO_SCREEN_ACCESS, "Initialise")
      Else
        Try
          ' Each helper is created only while its field is Nothing, so a second Initialise reuses
          ' the existing objects.
          If _fields Is Nothing Then _fields = New Fields(Me)
          If (_customMethods Is Nothing) Then _customMethods = New CustomMethods(Me)
          If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
          If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
          ' Controller must come after Fields and BusinessLogic because its constructor wires
          ' Fields events to BusinessLogic handlers.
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
          ' Runs after either catch has set the abort flag, so the main form hears of any failure
          ' here.
          If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
        End Try
      End If
    End Sub

    ''' <summary>
    ''' Only the two import buttons, the grid tab and the four filter combo boxes get their
    ''' permission types applied here.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()
      With Fields
        .EditExcelImport_ClientAssetImport_TorviNoButton.ControlPermissions.ApplyPermissionType()
        .EditClientAssetImport_TorviNoButton.ControlPermissions.ApplyPermissionType()

        .GridTab.ControlPermissions.ApplyPermissionType()
        .ClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .AssetTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .AssetModelIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .ManufacturerIDFilterComboBox.ControlPermissions.ApplyPermissionType()

      End With
    End Sub

    Public Overrides Sub ShowScreen()
      ' Hide grid whilst re-populating
      Fields.Tabs.SuspendDrawing()

      ' Events are suppressed only while the caches and the grid are cleared, and are turned back
      ' on before Refresh runs.
      WFSV.IsSuppressEvents = True
      ' Initialise the screen spawnParameters and filters
      FILTER_PANEL_DATA.ClientID_CACHEITEM = Nothing
      FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = Nothing
      FILTER_PANEL_DATA.AssetModelID_CACHEITEM = Nothing
      FILTER_PANEL_DATA.ManufacturerID_CACHEITEM = Nothing

      Grid_DATA.CacheItem = Nothing

      Fields.Grid.Clear()
      WFSV.IsSuppressEvents = False

      ' Load the tool tips, space filters and spawnParameters objects and values from filters by retrieving from cache.
      Refresh()
      ' Set the controls to their initial values
      DataBinder.SetControlInitialValues()

      ' Set after the first Refresh, so later Refresh calls rebuild only when the binder is dirty
      ' or the filter data is invalid.
      MyBase.IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()
      Try
        ' Drawing is resumed at the end of the Try block.
        Fields.Tabs.SuspendDrawing()

        If Not MyBase.IsInitialised OrElse _dataBinder.IsDirty Then
          '--- Refresh All the controls
          _dataBinder.RefreshControls()
        End If

        ' The filter list sources are also rebuilt when FILTER_PANEL_DATA reports that the current
        ' Fields are invalid.
        If Not MyBase.IsInitialised OrElse _dataBinder.IsDirty OrElse (FILTER_PANEL_DATA.IsValid(Fields) = False) Then
          '-- Refresh all the Controls ListSources 
          ' ...Display Filters whenever the one of the DropDowns are Dirty or new data is inserted
          _dataBinder.RefreshMainFilters()
        End If
        ' When the filters are not valid, the content stays hidden whatever the filter button
        ' state.
        If Not _dataBinder.Filters_IsValid() Then
          ' Panel is hidden
          IsContentShowing = False

          ' Tabs panel is hidden.  Reset the tabs back to Grid
          Fields.Tabs.SelectDefaultTab(False)
        Else
          'Check if we have the default spawnParameters value that forces filter panel visible to be True
          ' If so set DefineTemplateButtonClicked to True to force the panel to be visible
          If MyBase.IsInitialised = False AndAlso Me.SpawnParameters.HasVisibleFilterSpawnCallValue Then
            IsFilterButtonClicked = True
          End If

          ' For example, with valid filters and IsFilterButtonClicked False, the content panel is
          ' hidden and the grid is not filled.
          IsContentShowing = IsFilterButtonClicked '-- Use the Wrapper to set variables instead of App.*
        End If

        SetContentPanelVisibility(IsContentShowing)

        ' Only the "Grid" tab has work here; any other selected tab skips straight to the steps
        ' below.
        Select Case Fields.Tabs.SelectedTab
          ' ReSharper disable once StringLiteralTypo
          Case "Grid"
            '-- Populate the Grid
            If IsContentShowing Then _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
            ' Exit Try jumps to Finally, which skips the scrollbar reset, the state refresh, the
            ' focus change, the menu refresh and the panel collapse.
            If IsAbortAndClose Then Exit Try
        End Select

        ScreenWindow.ScreenPanel.FindPanelById(WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()

        'Set Initial State Permissions
        _businessLogic.RefreshState()

        'Reset control to first control on screen.
        SelectInitialControl()

        'Display number of records on screen selection
        If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

        'Collapse Filter Panel
        If IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
          App.MainForm.CollapseFilterPanel(IsContentShowing)
        Else
          App.MainForm.ExpandFilterPanel(IsContentShowing)
        End If

        Fields.Tabs.ResumeDrawing()

      Catch ex As ScreenDataException
        SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(ex)
      Finally

        ' Unlike Initialise, a critical error is raised here only when IsNotValidation is also
        ' true.
        If IsAbortAndClose AndAlso IsNotValidation Then MainForm.ScreenCriticalError(Me)
      End Try
    End Sub

    ''' <summary>
    ''' Uses _view, which exists only after Initialise has run.
    ''' </summary>
    Public Overrides Function GetScreenView() As WinForms.Layout.Panels.LayoutPanel
      Return _view.CreateScreen()
    End Function


    Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
      _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectNext()
      ' Fields is Nothing until Initialise creates it, so key navigation before that does nothing.
      If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectNext()
    End Sub

    Public Overrides Sub SelectPrevious()
      If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectPrevious()
    End Sub
#End Region

#Region " Friend Methods "


    ''' <summary>
    ''' Falls back to the first filter control when no initial control is set.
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
    ''' Skips controls without TabStop by recursion, counting calls in currentIndex. With limit 50,
    ''' the call that reaches index 51 returns Nothing, so at most 50 lookups are made before giving
    ''' up.
    ''' </summary>
    Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control
      Dim nextControl As Control

      currentIndex += 1

      If currentIndex > limit Then
        nextControl = Nothing
      Else
        nextControl = Screen.GetNextControl(currentControl, isForward)

        If nextControl IsNot Nothing AndAlso nextControl.TabStop = False Then
          ' Recursively call this function until a tabstop is found
          nextControl = GetNextControl(nextControl, isForward, currentIndex, limit)
        End If
      End If

      Return nextControl
    End Function

    Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
      ' Moves to tab-stop controls only, searches nested children and wraps around at the end.
      Screen.SelectNextControl(currentControl, isForward, True, True, True)
    End Sub

    Friend Sub SelectFirstFilter()
      ' Starts from the collapse button and moves forward in the expanded filter panel, so the
      ' first tab-stop control after it gets focus.
      ScreenWindow.ScreenPanel.FindPanelById(WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
    End Sub

    ''' <summary>
    ''' The panel is looked up through the main form's screen dock; if it is not found, neither its
    ''' visibility nor the button permission changes.
    ''' </summary>
    Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)
      with fields
        Dim thePanel As WinForms.Layout.Panels.LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(WinForms.Constants.View.CONTENT_PANEL)

        If thePanel IsNot Nothing Then
          thePanel.Visible = isVisible
          ' The collapse button is usable only while the content is visible and is denied while it
          ' is hidden.
          If isVisible Then
            ' ReSharper disable once HeapView.ObjectAllocation.Evident
            .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.ReadWrite
          Else
            ' ReSharper disable once HeapView.ObjectAllocation.Evident
            .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.AccessDenied
          End If
        End If
      end with
    End Sub

#End Region
#End Region

  End Class

End Namespace
