' Wires up and drives the Dispatch Order Picking details screen on top of the base screen
' configuration. Initialise checks permission, then builds the screen's collaborators, each handed
' this object: Fields, CustomMethods, DataBinder, BusinessLogic, Controller and View. ShowScreen
' clears cached data, filter checkboxes and both grids, then calls Refresh. Refresh rebinds
' controls and filters only when needed, shows or hides the content panel, reloads the grids of
' the selected tab and runs the custom post-refresh hook. Flags such as IsInitialised,
' IsContentShowing and IsFilterButtonClicked carry state between these calls. Failures go through
' SetAbortAndClose and are reported to the main form.
Option Explicit On
Option Infer Off
Option Strict Off


Imports RalnoRo.WinForms.Base.App
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Helpers
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Helpers


Namespace DispatchOrder_Processing.Details
    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

#Region " Class Constants "

#End Region


#Region "Properties"
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Private _customMethods As CustomMethods

        ''' <summary>
        ''' True only while Refresh rebinds the Movement_DispatchOrderProcessed tab filters.
        ''' </summary>
        Public Property IsScreenTabFilterRefreshInProgress As Boolean = False

        ''' <summary>
        ''' Reset in Initialise and set after the tab's first successful refresh. While False,
        ''' Refresh rebinds that tab's filters whatever their validity.
        ''' </summary>
        Public Property Movement_DispatchOrderProcessedTab_IsInitialised As Boolean = False

        ''' <summary>
        ''' Starts True. Refresh copies it into IsContentShowing whenever the main filters are
        ''' valid, so it decides whether the grids load.
        ''' </summary>
        Public Property IsFilterButtonClicked As Boolean = True

        Public Property SpawnParameters As SpawnParameters

#End Region

#Region "Friend Properties"

        ''' <summary>
        ''' Holds the result of the latest PostRefresh call, which Refresh inspects straight
        ''' afterwards.
        ''' </summary>
        Friend Property CustomMethodResult As ICustomMethodResult
            Get
                Return _CustomMethodResult
            End Get
            Set(value As ICustomMethodResult)
                _CustomMethodResult = value
            End Set
        End Property
        Private _CustomMethodResult As ICustomMethodResult

        ''' <summary>
        ''' Looked up on every access rather than cached. It is typed Object, so calls on it such as
        ''' ActiveControl and GetNextControl are late-bound under Option Strict Off.
        ''' </summary>
        Friend ReadOnly Property Screen As Object
            Get
                Return Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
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
                ' _fields comes from the base class and is created in Initialise; this cast
                ' exposes this screen's own controls.
                Return CType(_fields, Fields)
            End Get
        End Property


        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                ' Compares the name of the content panel's focused control with the literal
                ' "CancelButton".
                Return Me.Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property


        Friend ReadOnly Property CustomMethods As CustomMethods
            Get
                Return _customMethods
            End Get
        End Property

#End Region

#Region " Public Methods "



        ''' <summary>
        ''' The permission check sits before the Try, so the AccessDenied path returns without
        ''' building any collaborators and without reaching the Finally report.
        ''' </summary>
        Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)

            Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

            Me.IsInitialised = False
            Me.Movement_DispatchOrderProcessedTab_IsInitialised = False

            'Clear Abort
            Me.ClearAbortAndClose()

            'Set ScreenName and ScreenTitle
            Me.ScreenName = "DispatchOrder_Processing.Details"
            Me.ScreenTitle = "Dispatch Order Picking"

            'Check Permissions
            If WFSV.CurrentUser.SecurityContext.GetPermissionType("Dispatch Order Picking") = PermissionType.AccessDenied Then
                Me.AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Dispatch Order Picking"), "You do not have permission to access to this screen")
                Exit Sub
            End If

            Try

                ' Each collaborator is created only if it is still Nothing, so a repeated
                ' Initialise reuses them. In particular, Controller does not subscribe its
                ' handlers a second time. Controller must come after Fields and BusinessLogic
                ' because its constructor binds their events and methods.
                If _fields Is Nothing Then _fields = New Fields(Me)
                If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)

                ' Custom initialisation runs before the default tab is chosen and the View is
                ' initialised.
                _customMethods.Initialise()

                Me.Fields.Tabs.SelectDefaultTab()
                _view.Initialise()

                'If no abort then close and succeeded. Otherwise fail message shown in calling form
            Catch seEx As ScreenDataException
                ' A ScreenDataException passes its parameter text and user message along. Any
                ' other exception is recorded with defaults. In both cases the Finally reports the
                ' critical error.
                Me.SetAbortAndClose(seEx, seEx.Message, seEx.ParameterText, seEx.UserErrorMessage, Nothing)
            Catch ex As Exception
                Me.SetAbortAndClose(ex)
            Finally
                If Me.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me)
            End Try

        End Sub


        ''' <summary>
        ''' Applies the configured permission type to each action button, both tabs and the filter
        ''' controls.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()

            With Me.Fields

                'Content CONTROLS

                .AddSalesOrderLine_DispatchOrderProcessingButton.ControlPermissions.ApplyPermissionType()
                .AddStockLocation_DispatchOrderProcessingButton.ControlPermissions.ApplyPermissionType()

                .EmptyStockCageButton.ControlPermissions.ApplyPermissionType()

                'TAB CONTROLS
                .MainTab.ControlPermissions.ApplyPermissionType()

                .Movement_DispatchOrderProcessedTab.ControlPermissions.ApplyPermissionType()

                'Filter CONTROLS

                .StockCageStockLocationNameFilterTextBox.ControlPermissions.ApplyPermissionType()

                .Movement_DispatchOrderProcessed_IsCurrentUserFilterCheckBox.ControlPermissions.ApplyPermissionType()
                .Movement_DispatchOrderProcessed_IsRecentFilterCheckBox.ControlPermissions.ApplyPermissionType()

            End With

        End Sub


        ''' <summary>
        ''' Tab drawing is suspended here and resumed at the end of Refresh.
        ''' </summary>
        Public Overrides Sub ShowScreen()
            Me.Fields.Tabs.SuspendDrawing()

            ' Events are flagged as suppressed while the checkboxes are unchecked and the grids
            ' cleared. This keeps the ToggleStateChanged handlers bound in Controller from
            ' reacting to the reset.
            WFSV.IsSuppressEvents = True

            'Reset the 3 CacheItems to clear cache on each ShowScreen.
            SCREENDATA.CacheItem = Nothing
            Me.Fields.Movement_DispatchOrderProcessed_IsCurrentUserFilterCheckBox.IsChecked = False
            Me.Fields.Movement_DispatchOrderProcessed_IsRecentFilterCheckBox.IsChecked = False
            Grid_DATA.CacheItem = Nothing
            Me.Fields.Grid.Clear()
            Movement_DispatchOrderProcessedGrid_DATA.CacheItem = Nothing
            Me.Fields.Movement_DispatchOrderProcessedGrid.Clear()


            WFSV.IsSuppressEvents = False

            ' After Initialise, IsInitialised is still False here, so this first Refresh forces a
            ' full rebind of controls and filters.
            Me.Refresh()

            'Used - Downstream calls DataBind and does binding to screen. But if different 
            'Initial values needs to be reset even when coming back from another screen, then 
            'this is the point to do that.
            Me.DataBinder.SetControlInitialValues()

            'If no abort then set IsInitialsed to true          
            Me.IsInitialised = True

        End Sub


        ''' <summary>
        ''' Refresh decides whether the content shows. If the main filters are invalid, the content
        ''' is hidden and the default tab selected. Otherwise the content follows
        ''' IsFilterButtonClicked.
        ''' </summary>
        Public Overrides Sub Refresh()

            Try

                Me.Fields.Tabs.SuspendDrawing()

                ' Rebinds when any of three things holds: this is the first pass, the binder is
                ' dirty, or the cached data fails validation. For example, with IsInitialised
                ' True, IsDirty False and valid data, both rebinds are skipped.
                If Not Me.IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then _dataBinder.RefreshControls()
                If Not Me.IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Me.Fields) Then _dataBinder.RefreshMainFilters()

                If Not _dataBinder.Filters_IsValid() Then
                    Me.IsContentShowing = False
                    Me.Fields.Tabs.SelectDefaultTab(False)
                Else
                    ' On the first pass, a spawn call carrying a visible filter value counts as a
                    ' filter click, so the grids load without the user pressing Filter.
                    If Not Me.IsInitialised AndAlso Me.SpawnParameters.HasVisibleFilterSpawnCallValue Then
                        Me.IsFilterButtonClicked = True
                    End If

                    Me.IsContentShowing = Me.IsFilterButtonClicked

                End If

                ' Besides the panel itself, this locks or unlocks the filter collapse button.
                SetContentPanelVisibility(Me.IsContentShowing)

                'Screens with Tabs
                Select Case Me.Fields.Tabs.SelectedTab
                    Case "Main"

                        ' Exit Sub inside the Try still passes through Finally, so an abort raised
                        ' while loading the grids is reported, and the remaining steps are
                        ' skipped.
                        If Me.IsContentShowing Then _businessLogic.RefreshGrids_MainTab(Nothing, Nothing)

                        'Leave here to avoid another If
                        If Me.IsAbortAndClose Then Exit Sub

                    Case "Movement_DispatchOrderProcessed"

                        Me.IsScreenTabFilterRefreshInProgress = True
                        ' Tab filters are rebound on the tab's first refresh or when their data is
                        ' invalid. The in-progress flag brackets only this rebind.
                        If (Not Me.Movement_DispatchOrderProcessedTab_IsInitialised OrElse Not TAB_MOVEMENT_DISPATCHORDERPROCESSED_FILTER_DATA.IsValid(Me.Fields)) _
                        Then _dataBinder.RefreshTabFilters_Movement_DispatchOrderProcessedTab()
                        Me.IsScreenTabFilterRefreshInProgress = False

                        If Me.IsContentShowing Then _businessLogic.RefreshGrids_Movement_DispatchOrderProcessedTab(Nothing, Nothing)

                        'Leave here to avoid another If
                        If Me.IsAbortAndClose Then Exit Sub
                        ' Set only after the grids loaded without an abort, so a failed first load
                        ' rebinds the tab filters again next time.
                        Me.Movement_DispatchOrderProcessedTab_IsInitialised = True

                End Select

                ' The subtitle is recomputed and the filter panel's scrollbars reset on every
                ' successful pass.
                Me.Fields.HeaderPanelSubTitleLabel.Caption = Me.DataBinder.GetScreenSubTitle()
                Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()

                'Call custom screen method for refresh
                Me.CustomMethodResult = _customMethods.PostRefresh()
                ' A screen-data failure from the hook is rethrown so that it takes the same abort
                ' path as the Catch below. A plain message is only shown to the user.
                If CustomMethodResult.IsScreenDataException Then Throw New ScreenDataException(CustomMethodResult)
                If CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(CustomMethodResult.UserMessage)

                ' State refresh runs after the custom hook, so it sees any changes the hook made.
                _businessLogic.RefreshState()


                Me.SelectInitialControl()

                If APSV.IsRefreshMenuCount Then My.Forms.MainForm.RefreshMenuItems()

                ' The filter panel collapses only when content is showing and auto-collapse is
                ' enabled. Otherwise it expands, and the content visibility is passed along in
                ' both cases.
                If Me.IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
                    App.MainForm.CollapseFilterPanel(Me.IsContentShowing)
                Else
                    App.MainForm.ExpandFilterPanel(Me.IsContentShowing)
                End If

                Me.Fields.Tabs.ResumeDrawing()

            Catch seDEx As ScreenDataException
                Me.SetAbortAndClose(seDEx, seDEx.Message, seDEx.ParameterText, seDEx.UserErrorMessage)
            Catch ex As Exception
                Me.SetAbortAndClose(ex)
            Finally
                ' Unlike Initialise, the critical error is reported only when IsNotValidation also
                ' holds.
                If Me.IsAbortAndClose AndAlso Me.IsNotValidation Then My.Forms.MainForm.ScreenCriticalError(Me)
            End Try

        End Sub


        Public Overrides Function GetScreenView() As LayoutPanel
            ' Depends on _view, which exists only after Initialise has run.
            Return _view.CreateScreen()
        End Function


        Public Overrides Sub KeyDown(key As KeyEventArgs)

            ' Every key is forwarded to BusinessLogic before any screen-specific handling.
            _businessLogic.KeyDown(key)
            ' Screen specific code goes here i.e. Function Keys that are not handled by Set Permissions in the Service
            ' e.g. Amend Function key - this function key should only be available if Amend mode active.


        End Sub


        Public Overrides Sub SelectNext()
            ' The guards make these no-ops before Fields or its Tabs exist.
            If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then Me.Fields.Tabs.SelectNext()
        End Sub

        Public Overrides Sub SelectPrevious()
            If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then Me.Fields.Tabs.SelectPrevious()
        End Sub


        Public Overrides Sub SelectInitialControl()

            ' An InitialControl set elsewhere takes priority over selecting the first filter.
            If Me.InitialControl IsNot Nothing Then

                'Assuming that InitialControl is set higher up (e.g. SpawnGuid command) then this will override "auto first control"
                Me.InitialControl.Focus()
                Me.InitialControl.Select()

            Else

                'If no initial control is set then attempt to select first filter control
                Me.SelectFirstFilter()

            End If

        End Sub

#End Region

#Region " Adjacent Control Functions "

        'Gets the next/prev adjacent control that can be selected (Recursively works itself through encounterable issues i.e. hidden/disabled controls)
        Friend Function GetNextControl(currentControl As Control, isForward As Boolean, _
                        Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control

            ' The depth counter is incremented before the check. With the default limit of 50, at
            ' most 50 lookups run before Nothing is returned.
            currentIndex += 1
            If currentIndex > limit Then Return Nothing

            Dim ctlNext As Control = CType(Me.Screen.GetNextControl(ctl:=currentControl, forward:=isForward), Control)
            ' Controls without TabStop are skipped by recursing from them in the same direction.
            ' If there is no next control, Nothing is returned.
            If ctlNext IsNot Nothing AndAlso Not ctlNext.TabStop Then
                Return GetNextControl(currentControl:=ctlNext, isForward:=isForward, currentIndex:=currentIndex, limit:=limit)
            Else
                Return ctlNext
            End If

        End Function

        'Selects an Adjacent control in either the forward direction (i.e. "Tab Key") or Reverse (i.e. "Shift+Tab" keys)
        Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)

            ' Standard WinForms selection: tab-stop controls only, child controls included, and
            ' wrapping from the last control back to the first and vice versa.
            Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)

        End Sub

#End Region

#Region " Initial Control Functions "

        Friend Sub SelectFirstFilter()

            'Try to find the first Filter and set focus
            CType(Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL), Control).SelectNextControl(Me.Fields.FilterPanelCollapseButton, True, True, True, True)

        End Sub

        'Hides/Shows the content panel and restricts/allows the collapse button from being clicked.
        Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)

            With Fields
                ' The panel is looked up through the main form's dock, not ScreenWindow. If it is
                ' not found, neither the panel nor the collapse button changes.
                Dim contentPanel As LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
                If contentPanel IsNot Nothing Then
                    contentPanel.Visible = isVisible
                    If isVisible Then
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.ReadWrite
                    Else
                        ' While content is hidden, the collapse button is denied, so the filter
                        ' panel cannot be collapsed with nothing showing beneath it.
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.AccessDenied
                    End If
                End If
            End With
        End Sub

#End Region

    End Class
End Namespace
