' Runs a list screen titled "Select Stock Cages", built on the framework's screen configuration
' base class. Initialise checks the "Stocktake Add" permission and then builds the Fields,
' CustomMethods, DataBinder, BusinessLogic, Controller and View collaborators, each given this
' instance so they share its state. ShowScreen clears the filter panel data and the grid, then
' calls Refresh. Refresh decides whether the content panel is shown, reloads the grid tab, runs
' the post-refresh custom method and sets focus. Failures in Initialise and Refresh go through
' SetAbortAndClose, and MainForm.ScreenCriticalError is called when the abort flag is set.
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Helpers

Namespace Stocktake_StocktakeStockLocation.List
Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

    ''' <summary>
    ''' Collaborators are created lazily in Initialise and live as long as this configuration;
    ''' GetScreenView and KeyDown assume Initialise has already run.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods
    ''' <summary>
    ''' Once filters are valid and the screen is initialised, this flag alone decides whether the
    ''' content panel is shown; Refresh forces it True when the spawn parameters ask for a visible
    ''' filter.
    ''' </summary>
    Public Property IsFilterButtonClicked As Boolean = False
    Public Property SpawnParameters As SpawnParameters
    ''' <summary>
    ''' Holds the last PostRefresh result so Refresh can turn a screen-data-exception result into a
    ''' thrown exception or show its user message.
    ''' </summary>
    Friend Property CustomMethodResult As Common.Structures.ICustomMethodResult
    ''' <summary>
    ''' Declared without a type, so it returns Object and calls on it, such as GetNextControl, are
    ''' late bound.
    ''' </summary>
    Friend ReadOnly Property Screen()
        Get
            Return MyBase.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing)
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
            Return _fields
        End Get
    End Property

    Friend ReadOnly Property IsCancelButtonActive() As Boolean
        Get
            Return Me.Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property

    Friend ReadOnly Property CustomMethods() As CustomMethods
        Get
            Return _customMethods
        End Get
    End Property

    ''' <summary>
    ''' IsInitialised is reset so the next Refresh acts as a first pass and rebuilds controls and
    ''' filters unconditionally.
    ''' </summary>
    Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
        Me.SpawnParameters = spawnParameters
        Me.IsInitialised = False

        'Clear all error messages from the interface
        Me.ClearAbortAndClose()

        Me.ScreenName = "Stocktake_StocktakeStockLocation.List"
        Me.ScreenTitle = "Select Stock Cages"

        ' The permission check runs before the Try, so a denied user exits without any
        ' collaborators being built and without the Finally's critical-error call.
        If RalnoRo.WinForms.Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("Stocktake Add", False) = PermissionType.AccessDenied Then
            Me.AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Stocktake Add"), "You do not have permission to access to this screen", "Initialise")
            Exit Sub
        End If

        Try

            ' Each collaborator is created only when it is Nothing, so a repeated Initialise
            ' reuses the existing instances; all six exist before CustomMethods.Initialise and tab
            ' selection run.
            If _fields Is Nothing Then _fields = New Fields(Me)
            If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            If _controller Is Nothing Then _controller = New Controller(Me)
            If _view Is Nothing Then _view = New View(Me)

            'Add main menu items
            _customMethods.Initialise()

            'Select default tab
            Me.Fields.Tabs.SelectDefaultTab()

            'Initialise child controls
            _view.Initialise()

        Catch dex As Common.Structures.ScreenDataException
            ' A ScreenDataException supplies its own parameter text and user message; any other
            ' exception passes Nothing for these. The path and method name mark where the abort
            ' was raised.
            MyBase.SetAbortAndClose(dex, dex.Message, dex.ParameterText, dex.UserErrorMessage, Nothing, My.Application.Info.DirectoryPath & "\Screens\Gen\Stocktake_StocktakeStockLocation\Stocktake_StocktakeStockLocation.List\Configuration.vb", "Initialise")
        Catch ex As Exception
            MyBase.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, My.Application.Info.DirectoryPath & "\Screens\Gen\Stocktake_StocktakeStockLocation\Stocktake_StocktakeStockLocation.List\Configuration.vb", "Initialise")
        Finally
            ' Runs on both success and failure, but reports a critical error only when the abort
            ' flag was set.
            If MyBase.IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Applies each filter, button and tab control's own permission type, one call per control, so
    ''' a control added to Fields needs its own line here to get permissions applied.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()

        With Me.Fields

            'SelectAllButton
            .SelectAllButton.ControlPermissions.ApplyPermissionType()
            'RefreshStockLocation_StockCageMixedAssetButton
            .RefreshStockLocation_StockCageMixedAssetButton.ControlPermissions.ApplyPermissionType()
            'GridTab
            .GridTab.ControlPermissions.ApplyPermissionType()
            'GridSaveButton
            .GridSaveButton.ControlPermissions.ApplyPermissionType()
            'LocationIDFilterComboBox
            .LocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            'StockLocationStockLocationIDFilterComboBox
            .StockLocationStockLocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            'StocktakeIDFilterComboBox
            .StocktakeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            'HandlingUnitStockLocationNameFilterTextBox
            .HandlingUnitStockLocationNameFilterTextBox.ControlPermissions.ApplyPermissionType()
            'StockLocationNameFilterTextBox
            .StockLocationNameFilterTextBox.ControlPermissions.ApplyPermissionType()
            'FilterConsignmentClientIDFilterComboBox
            .FilterConsignmentClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            'FilterSalesOrderIDFilterSelector
            .FilterSalesOrderIDFilterSelector.ControlPermissions.ApplyPermissionType()
            'FilterDispatchOrderIDFilterComboBox
            .FilterDispatchOrderIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            'FilterServiceContractIDFilterComboBox
            .FilterServiceContractIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            'FilterAssetSerialNoFilterTextBox
            .FilterAssetSerialNoFilterTextBox.ControlPermissions.ApplyPermissionType()
            'HasMixedAssetFilterCheckBox
            .HasMixedAssetFilterCheckBox.ControlPermissions.ApplyPermissionType()
            'HasMixedOwnerClientFilterCheckBox
            .HasMixedOwnerClientFilterCheckBox.ControlPermissions.ApplyPermissionType()
            'HasMixedConsignmentClientFilterCheckBox
            .HasMixedConsignmentClientFilterCheckBox.ControlPermissions.ApplyPermissionType()
            'HasMixedServiceContractFilterCheckBox
            .HasMixedServiceContractFilterCheckBox.ControlPermissions.ApplyPermissionType()
            'HasMixedAssetTypeFilterCheckBox
            .HasMixedAssetTypeFilterCheckBox.ControlPermissions.ApplyPermissionType()
            'HasMixedAssetModelFilterCheckBox
            .HasMixedAssetModelFilterCheckBox.ControlPermissions.ApplyPermissionType()
            'HasMixedAssetStatusFilterCheckBox
            .HasMixedAssetStatusFilterCheckBox.ControlPermissions.ApplyPermissionType()
            'HasMixedFailureCategoryFilterCheckBox
            .HasMixedFailureCategoryFilterCheckBox.ControlPermissions.ApplyPermissionType()
            'HasMixedForeignAssetFilterCheckBox
            .HasMixedForeignAssetFilterCheckBox.ControlPermissions.ApplyPermissionType()
            'HasMixedRepatriationFilterCheckBox
            .HasMixedRepatriationFilterCheckBox.ControlPermissions.ApplyPermissionType()
            'IsNotInternalFilterCheckBox
            .IsNotInternalFilterCheckBox.ControlPermissions.ApplyPermissionType()
        End With

    End Sub

    Public Overrides Sub ShowScreen()

        Fields.Tabs.SuspendDrawing()
        ' Events are suppressed while values are cleared so that resetting filters does not fire
        ' change handlers; suppression is lifted before Refresh runs.
        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True

        ' Both the cached item and the value are cleared for each combo-box filter, so no stale
        ' selection survives into the new session.
        FILTER_PANEL_DATA.LocationID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.LocationID = Nothing
        FILTER_PANEL_DATA.StockLocationStockLocationID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.StockLocationStockLocationID = Nothing
        FILTER_PANEL_DATA.StocktakeState = Nothing
        FILTER_PANEL_DATA.StocktakeID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.StocktakeID = Nothing
        FILTER_PANEL_DATA.FilterConsignmentClientID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.FilterConsignmentClientID = Nothing
        FILTER_PANEL_DATA.FilterDispatchOrderID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.FilterDispatchOrderID = Nothing
        FILTER_PANEL_DATA.FilterServiceContractID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.FilterServiceContractID = Nothing
        Grid_DATA.CacheItem = Nothing
        Me.Fields.Grid.Clear()

        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False

        'Initial Values
        Refresh()

        ' Initial control values are applied after the first Refresh, and IsInitialised becomes
        ' True only after that, so the Refresh here always takes its first-pass branches.
        DataBinder.SetControlInitialValues()

        IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()
        Try

            Fields.Tabs.SuspendDrawing()

            If Not IsInitialised OrElse _dataBinder.IsDirty Then
                _dataBinder.RefreshControls()
            End If

            ' Filters are rebuilt on the first pass, when the binder is dirty, or when the stored
            ' filter data no longer validates against the current Fields.
            If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Me.Fields) Then
                _dataBinder.RefreshMainFilters()
            End If

            ' Example: on the first Refresh from ShowScreen, IsInitialised is False; with no spawn
            ' call value the content is hidden and the default tab selected. On later calls with
            ' valid filters, content shows only if IsFilterButtonClicked is True.
            If Not _dataBinder.Filters_IsValid() OrElse ((Not SpawnParameters.HasSpawnCallValue AndAlso Not Me.IsInitialised)) Then
                Me.IsContentShowing = False
                Me.Fields.Tabs.SelectDefaultTab(False)
            Else
                If SpawnParameters.HasVisibleFilterSpawnCallValue Then
                    'Show Filter Panel
                    Me.IsFilterButtonClicked = True
                End If
                Me.IsContentShowing = Me.IsFilterButtonClicked
            End If

            SetContentPanelVisibility(IsContentShowing)

            ' Only the "Grid" tab is handled. Grid data is reloaded only while content is shown,
            ' but grid permissions are refreshed either way.
            Select Case Fields.Tabs.SelectedTab
                Case "Grid"

                    If IsContentShowing Then _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
                    ' Exit Sub inside the Try still runs the Finally block, so an abort raised by
                    ' the grid refresh reaches the critical-error handling.
                    If Me.IsAbortAndClose Then Exit Sub

                    _businessLogic.Grid_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Screen)


            End Select

            MyBase.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()
            'Custom Screen Cache Invalidate Methods
            Me.CustomMethodResult = _customMethods.PostRefresh
            ' A result flagged as a screen data exception is rethrown so it takes the same abort
            ' path as other ScreenDataExceptions; otherwise any message is shown in an OK box.
            If Me.CustomMethodResult.IsScreenDataException Then
                Throw New Common.Structures.ScreenDataException(CustomMethodResult)
            End If
            If Me.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(Me.CustomMethodResult.UserMessage)

            ' State is refreshed before focus is set, after the grid and custom methods have run.
            _businessLogic.RefreshState()
            SelectInitialControl()

            If Common.Helpers.APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()


            ' The filter panel is collapsed or expanded only when content is showing, chosen by
            ' the global auto-collapse setting.
            If Me.IsContentShowing Then

                If RalnoRo.WinForms.Settings.WFSV.IsAutoCollapseFilterPanel Then

                    MainForm.CollapseFilterPanel(IsContentShowing)

                Else

                    MainForm.ExpandFilterPanel(IsContentShowing)

                End If

            End If


            Fields.Tabs.ResumeDrawing()

        Catch DEX As Common.Structures.ScreenDataException
            MyBase.SetAbortAndClose(DEX, DEX.Message, DEX.ParameterText, DEX.UserErrorMessage, Nothing, My.Application.Info.DirectoryPath & "\Screens\Gen\Stocktake_StocktakeStockLocation\Stocktake_StocktakeStockLocation.List\Configuration.vb", "Refresh")
        Catch ex As Exception
            MyBase.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, My.Application.Info.DirectoryPath & "\Screens\Gen\Stocktake_StocktakeStockLocation\Stocktake_StocktakeStockLocation.List\Configuration.vb", "Refresh")
        Finally
            ' On an abort outside validation, the dirty flag is cleared and grid permissions are
            ' reapplied before the critical error is reported.
            If MyBase.IsAbortAndClose AndAlso MyBase.IsNotValidation Then
                _dataBinder.IsDirty = False

                _businessLogic.Grid_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Screen)

                MainForm.ScreenCriticalError(Me)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Requires Initialise to have created _view; otherwise _view is Nothing.
    ''' </summary>
    Public Overrides Function GetScreenView() As LayoutPanel
        Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub

    ''' <summary>
    ''' Guarded so tab navigation before Initialise, when Fields may not exist, does nothing.
    ''' </summary>
    Public Overrides Sub SelectNext()
        If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then
            Me.Fields.Tabs.SelectNext()
        End If
    End Sub

    Public Overrides Sub SelectPrevious()
        If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then
            Me.Fields.Tabs.SelectPrevious()
        End If
    End Sub

    ''' <summary>
    ''' A preset initial control gets focus; otherwise focus goes to the first filter after the
    ''' collapse button.
    ''' </summary>
    Public Overrides Sub SelectInitialControl()

        If MyBase.InitialControl IsNot Nothing Then
            MyBase.InitialControl.Focus()
            MyBase.InitialControl.Select()
        Else
            SelectFirstFilter()
        End If

    End Sub

    ''' <summary>
    ''' Walks the content panel's tab order, recursing past controls whose TabStop is False.
    ''' currentIndex counts lookups: starting from the default 0, the 50th lookup still proceeds,
    ''' and the 51st returns Nothing, so a long run of non-tab-stop controls cannot recurse without
    ''' end.
    ''' </summary>
    Friend Function GetNextControl(currentControl As Windows.Forms.Control, isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional limit As Integer = 50) As Windows.Forms.Control


        currentIndex += 1
        If currentIndex > limit Then Return Nothing
        Dim nativeControl As Windows.Forms.Control = Me.Screen.GetNextControl(currentControl, isForward)
        If nativeControl IsNot Nothing AndAlso nativeControl.TabStop = False Then
            Return GetNextControl(nativeControl, isForward, currentIndex, limit)
        End If

        Return nativeControl

    End Function
    Friend Sub SelectNextControl(currentControl As Windows.Forms.Control, isForward As Boolean)
        ' Moves only among tab stops, searches nested controls and wraps at the end of the order.
        Me.Screen.SelectNextControl(currentControl, isForward, True, True, True)
    End Sub

    Friend Sub SelectFirstFilter()
        Dim ctl As Windows.Forms.Control = MyBase.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing)
        ' Starting from the collapse button makes the next tab stop after it in the expanded
        ' filter panel take focus, wrapping if needed.
        ctl.SelectNextControl(Me.Fields.FilterPanelCollapseButton, True, True, True, True)
    End Sub

    Friend Sub SetContentPanelVisibility(isVisible As Boolean)
        With Me.Fields
            ' If the content layout panel is not found in the main form's dock, neither visibility
            ' nor the collapse button permission changes.
            Dim layoutPanel = RalnoRo.WinForms.Base.App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
            If layoutPanel IsNot Nothing Then
                layoutPanel.Visible = isVisible
                If isVisible Then
                    ' The collapse button is usable only while the content panel is visible and is
                    ' denied while it is hidden.
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.FullControl
                Else
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.AccessDenied
                End If
            End If
        End With

    End Sub

End Class
End Namespace
