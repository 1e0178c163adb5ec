' Drives the asset service item details screen. Initialise first checks the user's permission,
' then creates the Fields, CustomMethods, DataBinder, BusinessLogic, Controller and View helpers,
' giving each this configuration. ShowScreen clears cached filter and grid data and calls Refresh
' while IsInitialised is still False, so the first Refresh does a full reload and runs the
' PostInitialise hook. Refresh decides from filter validity and IsFilterButtonClicked whether
' content is shown, then reloads the main tab grids, runs the custom hooks, sets focus and
' collapses or expands the filter panel. Failures go to SetAbortAndClose and then to
' MainForm.ScreenCriticalError.
Option Explicit On
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Extensions
Imports RalnoRo.WinForms.Helpers
Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Security
Namespace AssetServiceItem.Details
''' <summary>
''' Every helper created in Initialise is handed this instance, so they all share its Fields,
''' SpawnParameters and CustomMethodResult.
''' </summary>
Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

    Public Sub New()
        ' Starts True, so once the filters are valid the first Refresh shows the content panel
        ' unless something sets this back to False.
        IsFilterButtonClicked = True
    End Sub

#Region "Fields"
        ''' <summary>
        ''' Each helper is built only when it is still Nothing, so a repeated Initialise call keeps
        ''' the existing instances.
        ''' </summary>
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Private _customMethods As CustomMethods

#End Region

#Region "Properties"

    Public Property IsFilterButtonClicked As Boolean
    Public Property SpawnParameters As SpawnParameters

    ''' <summary>
    ''' Holds the result of the most recent CustomMethods hook so the caller can check HasMessage,
    ''' IsValidation or IsScreenDataException right after the call.
    ''' </summary>
    Friend Property CustomMethodResult As GALROREN.Common.Structures.ICustomMethodResult

    Friend ReadOnly Property Screen
        Get
            ' GetNextControl and SelectNextControl move through this content panel, and
            ' IsCancelButtonActive reads its active control.
            Return Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
        End Get
    End Property

    Friend ReadOnly Property BusinessLogic As BusinessLogic
        Get
            Return _BusinessLogic
        End Get
    End Property

    Friend ReadOnly Property DataBinder As DataBinder
        Get
            Return _DataBinder
        End Get
    End Property

#End Region

#Region "Methods"

    Friend ReadOnly Property Fields As Fields
        Get
            Return CType(_Fields, Fields)
        End Get
    End Property


    Friend ReadOnly Property IsCancelButtonActive() As Boolean
        Get
            ' Compares by control name only, so any focused control named CancelButton inside the
            ' content panel counts.
            Return Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property

    Friend ReadOnly Property CustomMethods() As CustomMethods
        Get
            Return _CustomMethods
        End Get
    End Property


    Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
        ' Cast to the screen's own SpawnParameters type because Refresh later reads
        ' HasVisibleFilterSpawnCallValue from it.
        Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

        ' IsInitialised stays False until the end of ShowScreen, which makes the first Refresh
        ' take the full reload path and call PostInitialise.
        Me.IsInitialised = False
        Me.ClearAbortAndClose()
        Me.ScreenName = "AssetServiceItem.Details"
        Me.ScreenTitle = "Asset Processing"

        ' The permission check runs before any helper exists, so on AccessDenied the method
        ' returns without building Fields or the View.
        If WFSV.CurrentUser.SecurityContext.GetPermissionType("Asset Processing", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
            AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Asset Processing"),
                         "You do not have permission to access to this screen")
            Exit Sub
        End If
        Try
            If Fields Is Nothing Then
                _Fields = New Fields(Me)
            End If

            If CustomMethods Is Nothing Then
                _CustomMethods = New CustomMethods(Me)
            End If

            If DataBinder Is Nothing Then
                _DataBinder = New DataBinder(Me)
            End If

            If BusinessLogic Is Nothing Then
                _BusinessLogic = New BusinessLogic(Me)
            End If

            If _controller Is Nothing Then
                _Controller = New Controller(Me)
            End If

            If _view Is Nothing Then
                _View = New View(Me)
            End If

            ' CustomMethods is initialised before the default tab is selected and before
            ' View.Initialise runs.
            _CustomMethods.Initialise()

            Me.Fields.Tabs.SelectDefaultTab()

            _View.Initialise()

        Catch ex As ScreenDataException
            Me.SetAbortAndClose(ex)

        Catch ex As Exception
            ' Both handlers do the same thing, and the Finally block reports a critical error
            ' whenever abort-and-close has been set.
            Me.SetAbortAndClose(ex)
        Finally
            If Me.IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
        End Try

    End Sub

    Public Overrides Sub ApplyInitialPermissions()
        With Me.Fields
            .EditSalesOrderLine_StockLayerStockLocationIDButton.ControlPermissions.ApplyPermissionType()
            .EditAssetServiceItemButton.ControlPermissions.ApplyPermissionType()
            .AddAsset_QueryButton.ControlPermissions.ApplyPermissionType()
            .MainTab.ControlPermissions.ApplyPermissionType()
            .SalesOrderLineIDFilterSelector.ControlPermissions.ApplyPermissionType()
            .ServiceItemTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

    Public Overrides Sub ShowScreen()
        Me.Fields.Tabs.SuspendDrawing()
        ' Events are suppressed while the cached filter item and grid data are cleared, so
        ' clearing the grid does not fire handlers.
        WFSV.IsSuppressEvents = True

        'Put stuff here to cleanse stuff on show of screen.
        FILTER_PANEL_DATA.ServiceItemTypeID_CACHEITEM = Nothing
        Grid_DATA.CacheItem = Nothing

        Me.Fields.Grid.Clear()

        WFSV.IsSuppressEvents = False

        ' Runs while IsInitialised is still False, so Refresh reloads the controls and main
        ' filters and calls PostInitialise.
        Me.Refresh()


        'Put stuff here to help initialise controls - especially lookups, checkboxes, textboxes
        Me.DataBinder.SetControlInitialValues()
        ' Set last, after the initial values are in place. Later Refresh calls then skip the
        ' control reload unless DataBinder.IsDirty is True.
        Me.IsInitialised = True
    End Sub

    Public Overrides Sub PostShowScreen()
        Try
            ' Any message from the PostShowScreen hook is treated as an error and closes the
            ' screen.
            Me.CustomMethodResult = _CustomMethods.PostShowScreen()
            If Me.CustomMethodResult.HasMessage Then
                Throw New ScreenDataException(Me.CustomMethodResult)
            End If
        Catch ex As ScreenDataException
            Me.SetAbortAndClose(ex)

        Catch ex As Exception
            Me.SetAbortAndClose(ex)
        Finally
            If Me.IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
        End Try

    End Sub

    Public Overrides Sub Refresh()

        Try

            Me.Fields.Tabs.SuspendDrawing()

            ' Example: after ShowScreen, with IsInitialised True and IsDirty False, controls are
            ' not refreshed, and the main filters refresh only if FILTER_PANEL_DATA.IsValid fails
            ' for the current Fields.
            If Not Me.IsInitialised OrElse _DataBinder.IsDirty Then
                _DataBinder.RefreshControls()
            End If

            If Not Me.IsInitialised OrElse _DataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Me.Fields) Then
                _DataBinder.RefreshMainFilters()
            End If
            ' Invalid filters hide the content whatever IsFilterButtonClicked holds. Otherwise
            ' visibility follows that flag, which is forced True on the first refresh when the
            ' spawn call supplied a visible filter value.
            If _DataBinder.Filters_IsValid() = False Then
                ' We do not have the required data to use this screen
                Me.IsContentShowing = False
                Me.Fields.Tabs.SelectDefaultTab(False)
            Else
                If Me.IsInitialised = False AndAlso Me.SpawnParameters.HasVisibleFilterSpawnCallValue Then
                    IsFilterButtonClicked = True
                End If
                Me.IsContentShowing = IsFilterButtonClicked
            End If

            ' Also sets the filter panel collapse button to FullAccess when content is visible and
            ' to AccessDenied when it is hidden.
            SetContentPanelVisibility(Me.IsContentShowing)

            If Not Me.IsInitialised Then
                ' A validation message from PostInitialise is shown in an OK box and the screen
                ' closes through ValidateAndClose. Any other message aborts through
                ' ScreenDataException.
                Me.CustomMethodResult = _CustomMethods.PostInitialise()
                If Me.CustomMethodResult.HasMessage Then
                    If Me.CustomMethodResult.IsValidation Then
                        MessageBoxHelper.ShowOK(Me.CustomMethodResult.Message)
                        Me.ValidateAndClose()
                        Exit Sub
                    Else
                        Throw New ScreenDataException(Me.CustomMethodResult)
                    End If
                End If
            End If


            Select Case Me.Fields.Tabs.SelectedTab
                Case Fields.MainTab.Key
                    If Me.IsContentShowing Then
                        ' Grids reload only when content is visible. The abort check right after
                        ' stops the rest of the refresh if the reload set abort-and-close.
                        _BusinessLogic.RefreshGrids_MainTab(Nothing, Nothing)
                    End If
                    If Me.IsAbortAndClose Then
                        Exit Sub
                    End If
            End Select

            Me.Fields.HeaderPanelSubTitleLabel.Caption = Me.DataBinder.GetScreenSubTitle()
            Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()

            Me.CustomMethodResult = _CustomMethods.PostRefresh()
            ' A ScreenDataException result aborts the refresh. Otherwise any message is shown as
            ' its UserMessage and the refresh carries on.
            If Me.CustomMethodResult.IsScreenDataException Then
                Throw New ScreenDataException(Me.CustomMethodResult)
            End If
            If Me.CustomMethodResult.HasMessage Then
                MessageBoxHelper.ShowOK(Me.CustomMethodResult.UserMessage)
            End If

            _BusinessLogic.RefreshState()

            SelectInitialControl()

            If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

            ' The filter panel collapses only when content is showing and auto-collapse is on.
            ' Otherwise it expands, and both calls get the same visibility flag.
            If Me.IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
                App.MainForm.CollapseFilterPanel(Me.IsContentShowing)
            Else
                App.MainForm.ExpandFilterPanel(Me.IsContentShowing)
            End If

            Me.Fields.Tabs.ResumeDrawing()

        Catch ex As ScreenDataException
            Me.SetAbortAndClose(ex)

        Catch ex As Exception
            Me.SetAbortAndClose(ex)
        Finally
            ' Unlike Initialise and PostShowScreen, a critical error is reported here only when
            ' IsNotValidation also holds.
            If Me.IsAbortAndClose AndAlso Me.IsNotValidation Then MainForm.ScreenCriticalError(Me)
        End Try

    End Sub


    Public Overrides Function GetScreenView() As LayoutPanel
        Return _View.CreateScreen()
    End Function


    Public Overrides Sub KeyDown(key As KeyEventArgs)

        _BusinessLogic.KeyDown(key)
    End Sub


#Region "Selections"

    Public Overrides Sub SelectNext()
        If Not Me.Fields Is Nothing AndAlso Not Me.Fields.Tabs Is Nothing Then
            Me.Fields.Tabs.SelectNext()
        End If
    End Sub

    Public Overrides Sub SelectPrevious()
        If Not Me.Fields Is Nothing AndAlso Not Me.Fields.Tabs Is Nothing Then
            Me.Fields.Tabs.SelectPrevious()
        End If
    End Sub

    Public Overrides Sub SelectInitialControl()

        If Not Me.InitialControl Is Nothing Then
            Me.InitialControl.Focus()
            Me.InitialControl.Select()

        Else
            Me.SelectFirstFilter()

        End If

    End Sub

    ''' <summary>
    ''' Recurses past controls whose TabStop is False and returns Nothing when none follows.
    ''' currentIndex counts the steps: with the default limit of 50, the first call raises it to 1,
    ''' and after 50 non-tab-stop controls in a row the next call reaches 51 and returns Nothing.
    ''' </summary>
    Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0,
                                 Optional ByVal limit As Integer = 50) As Control

        currentIndex += 1
        If currentIndex > limit Then
            Return Nothing
        End If

        'For any control that should not take the focus and you want your own logic for next control...
        Dim tempControl As Control = Me.Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
        If tempControl IsNot Nothing Then
            If tempControl.TabStop = False Then
                Return GetNextControl(tempControl, isForward, currentIndex, limit)
            End If
        End If
        Return tempControl
    End Function

    Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
        ' Leaves the choice to WinForms, wrapping around and including nested controls, and
        ' considers tab stops only.
        Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstFilter()
        ' Focuses the first tab-stop control after the collapse button in the expanded filter
        ' panel, wrapping and including nested controls.
        CType(Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL), Control).SelectNextControl(Me.Fields.FilterPanelCollapseButton, True, True, True, True)
    End Sub

    Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)
        With Me.Fields
            ' Looks up the panel through the main form's screen dock, and changes nothing when no
            ' content panel is found there.
            Dim contentLayoutPanelVisibilty As LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
            If contentLayoutPanelVisibilty IsNot Nothing Then
                contentLayoutPanelVisibilty.Visible = isVisible
                If isVisible Then
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.FullAccess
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
''' Both flags are set only by the constructor and are read-only afterwards.
''' </summary>
Public Structure State

    Public ReadOnly Property HasNoNextAssetServiceItemID As Boolean
    Public ReadOnly Property HasNoSalesOrderLineIDFilter As Boolean
    Public Sub New(HasNoNextAssetServiceItemID As Boolean, HasNoSalesOrderLineIDFilter As Boolean)
        _HasNoNextAssetServiceItemID = HasNoNextAssetServiceItemID
        _HasNoSalesOrderLineIDFilter = HasNoSalesOrderLineIDFilter
    End Sub
End Structure


End Namespace
