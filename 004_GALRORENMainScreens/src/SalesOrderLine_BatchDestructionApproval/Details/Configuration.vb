' Runs the lifecycle of the Destruction Approval details screen. Initialise checks the security
' group, creates each helper once and passes itself to each, then builds the view. ShowScreen
' clears the cached filter items and the grid, runs a first full Refresh, and only then marks the
' screen initialised. Refresh decides whether the content panel is shown, reloads the Main tab
' grid and its permissions, and runs the PostRefresh custom method. Errors in Initialise and
' Refresh go through SetAbortAndClose, and a set abort flag then reports a critical screen error.
' State is a read-only set of five flags.
Option Explicit On
Option Infer On

Imports RalnoRo.WinForms.Structures
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers

Imports GALROREN.Common.Structures
Imports GALROREN.Common.Sockets.ServiceReferenceClient
Imports GALROREN.Common.Helpers

Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base

Namespace SalesOrderLine_BatchDestructionApproval.Details

    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Private _customMethods As CustomMethods

        ''' <summary>
        ''' Decides whether content is shown once the filters are valid. It is set to True here only
        ''' by a spawn call with a visible filter value, and nothing in this class sets it back to
        ''' False.
        ''' </summary>
        Public Property IsFilterButtonClicked As Boolean = False

        Public Property SpawnParameters As SpawnParameters

        Friend Property CustomMethodResult As GALROREN.Common.Structures.ICustomMethodResult

        ''' <summary>
        ''' Looks up the content panel on every read. It is typed Object, so calls made on it, such
        ''' as ActiveControl, GetNextControl and SelectNextControl, are resolved at run time.
        ''' </summary>
        Friend ReadOnly Property Screen As Object
            Get
                Return _
                    ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL,
                                                           Nothing)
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
                ' Casts the base class field, which Initialise fills with a Fields instance.
                ' Before that runs, this returns Nothing.
                Return DirectCast(_fields, Fields)
            End Get
        End Property

        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                ' True only when the focused control in the content panel is named exactly
                ' "CancelButton".
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property

        Friend ReadOnly Property CustomMethods As CustomMethods
            Get
                Return _customMethods
            End Get
        End Property

        Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

            Me.SpawnParameters = spawnParameters

            ' Resetting this makes the next Refresh rebuild controls and filters whatever the
            ' dirty state. It also keeps content hidden unless the screen was spawned with a call
            ' value.
            IsInitialised = False

            ' Clears any earlier abort so that the Finally block below reacts only to failures
            ' from this run.
            ClearAbortAndClose()

            ScreenName = "SalesOrderLine_BatchDestructionApproval.Details"
            ScreenTitle = "Destruction Approval"

            ' A denied user leaves before any helper or view is created.
            If _
                RalnoRo.WinForms.Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("Destruction Approval", False) _
                = RalnoRo.WinForms.Security.PermissionType.AccessDenied _
            Then
                AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Destruction Approval"),
                             "You do not have permission to access to this screen", "Initialise")
                Return
            End If

            Try

                ' Each helper is created only when its field is Nothing, so calling Initialise
                ' again reuses the same instances. Every helper gets this Configuration as its
                ' link to the shared screen state.
                If _fields Is Nothing Then _fields = New Fields(Me)
                If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)

                ' Custom initialisation runs before the default tab is selected and before the
                ' view is initialised.
                _customMethods.Initialise()

                Fields.Tabs.SelectDefaultTab(True)

                _view.Initialise()

            Catch ex As GALROREN.Common.Structures.ScreenDataException
                ' A ScreenDataException passes its own message, parameter text and user message
                ' through. Any other exception passes Nothing for all three.
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, ,
                                 "Initialise")
            Catch ex As Exception
                SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, , "Initialise")
            Finally
                ' Runs after both success and failure, so an abort flagged in either catch is
                ' always reported.
                If IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Applies the configured permission type to each listed button, tab and filter control. A
        ''' control that is not listed here gets no permission from this method.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()

            With Fields

                .ViewSalesOrderLine_BatchDestructionButton.ControlPermissions.ApplyPermissionType()
                .EditExcelImport_DestructionApprovalButton.ControlPermissions.ApplyPermissionType()
                .EditDestructionApprovalImportButton.ControlPermissions.ApplyPermissionType()
                .Main_AddSalesOrderLine_BatchDestructionApprovalButton.ControlPermissions.ApplyPermissionType()
                .MainTab.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
                .ConsignmentClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .AssetTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .DestructionApprovedDateFilterDatePicker.ControlPermissions.ApplyPermissionType()
                .LocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .HandlingUnitStockLocationNameFilterTextBox.ControlPermissions.ApplyPermissionType()
                .StockCageStockLocationNameFilterTextBox.ControlPermissions.ApplyPermissionType()
                .SalesOrderIDFilterSelector.ControlPermissions.ApplyPermissionType()
                .OriginatorClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .FilterAssetMatchTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .AssetSerialNoFilterTextBox.ControlPermissions.ApplyPermissionType()
                .AssetStatusIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .CompositeOwnerClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .AssetModelIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ManufacturerIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ServiceContractIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .CriticalFailureCategoryIDFilterComboBox.ControlPermissions.ApplyPermissionType()

            End With

        End Sub

        Public Overrides Sub ShowScreen()

            ' Events are suppressed while the caches are cleared, so emptying the filters and the
            ' grid does not fire their change handlers. They are turned back on before Refresh so
            ' that Refresh runs normally.
            Fields.Tabs.SuspendDrawing()
            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True

            With Me
                FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM = Nothing
                FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = Nothing
                FILTER_PANEL_DATA.LocationID_CACHEITEM = Nothing
                FILTER_PANEL_DATA.OriginatorClientID_CACHEITEM = Nothing
                FILTER_PANEL_DATA.FilterAssetMatchTypeID_CACHEITEM = Nothing
                FILTER_PANEL_DATA.AssetStatusID_CACHEITEM = Nothing
                FILTER_PANEL_DATA.CompositeOwnerClientID_CACHEITEM = Nothing
                FILTER_PANEL_DATA.AssetModelID_CACHEITEM = Nothing
                FILTER_PANEL_DATA.ManufacturerID_CACHEITEM = Nothing
                FILTER_PANEL_DATA.ServiceContractID_CACHEITEM = Nothing
                FILTER_PANEL_DATA.CriticalFailureCategoryID_CACHEITEM = Nothing

                Grid_DATA.CacheItem = Nothing
                .Fields.Grid.Clear()
            End With

            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False

            ' IsInitialised is still False from Initialise, so this Refresh rebuilds controls and
            ' filters and hides content unless the screen was spawned with a call value.
            Refresh()
            Fields.MainSaveButton.Caption = "Approve"
            DataBinder.SetControlInitialValues()

            ' Set last, so that later Refreshes rebuild controls only when the data binder is
            ' dirty.
            IsInitialised = True

        End Sub

        Public Overrides Sub Refresh()

            Try

                Fields.Tabs.SuspendDrawing()

                If Not IsInitialised OrElse _dataBinder.IsDirty Then _dataBinder.RefreshControls()

                ' Unlike the control refresh above, the filters are also rebuilt when the current
                ' filter panel data fails validation against Fields.
                If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then _dataBinder.RefreshMainFilters()

                ' For example, on a first open without a spawn call value, IsInitialised is False
                ' and HasSpawnCallValue is False, so content stays hidden and the default tab is
                ' selected. Once the filters are valid and the screen is initialised, content
                ' shows only after the filter button is clicked or a visible filter value was
                ' spawned.
                If Not _dataBinder.Filters_IsValid OrElse (Not SpawnParameters.HasSpawnCallValue AndAlso Not Me.IsInitialised) Then

                    IsContentShowing = False
                    Fields.Tabs.SelectDefaultTab(False)

                Else

                    If SpawnParameters.HasVisibleFilterSpawnCallValue Then IsFilterButtonClicked = True
                    IsContentShowing = IsFilterButtonClicked

                End If

                SetContentPanelVisibility(IsContentShowing)

                ' Only the "Main" tab is handled. Any other selected tab skips both the grid
                ' refresh and the permission refresh.
                Select Case Fields.Tabs.SelectedTab

                    Case "Main"

                        If IsContentShowing Then

                            _businessLogic.RefreshGrids_MainTab(Nothing, Nothing)

                        End If

                        ' If the grid refresh flagged an abort, the rest is skipped. The Finally
                        ' block still reports the error.
                        If IsAbortAndClose Then Return

                        _businessLogic.Main_RefreshControlPermissions(UserInteractionType.Refresh, Nothing)

                End Select

                ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL, Nothing) _
                    .ResetScrollbars()

                ' A result that carries an exception is rethrown as a ScreenDataException and
                ' caught below, which aborts the screen. Otherwise any message is shown in an OK
                ' box.
                CustomMethodResult = _customMethods.PostRefresh()
                If CustomMethodResult.IsScreenDataException Then
                    Throw New ScreenDataException(CustomMethodResult)
                ElseIf CustomMethodResult.HasMessage Then
                    MessageBoxHelper.ShowOK(CustomMethodResult.UserMessage, False)
                End If

                _businessLogic.RefreshState()
                SelectInitialControl()

                If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

                ' The filter panel collapses only when content is showing and the auto-collapse
                ' setting is on. In every other case it is expanded.
                If IsContentShowing AndAlso RalnoRo.WinForms.Settings.WFSV.IsAutoCollapseFilterPanel Then
                    App.MainForm.CollapseFilterPanel(IsContentShowing)
                Else
                    App.MainForm.ExpandFilterPanel(IsContentShowing)
                End If

                Fields.Tabs.ResumeDrawing()


            Catch ex As ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, , "Refresh")
            Catch ex As Exception
                SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, , "Refresh")

            Finally
                ' On an abort outside validation, the dirty flag is cleared and the Main
                ' permissions are refreshed before the critical error is raised.
                If IsAbortAndClose AndAlso IsNotValidation Then
                    Me.DataBinder.IsDirty = False
                    Me.BusinessLogic.Main_RefreshControlPermissions(UserInteractionType.Refresh, Nothing)
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try


        End Sub

        Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
            Return _view.CreateScreen()
        End Function


        Public Overrides Sub KeyDown(ByVal Key As KeyEventArgs)
            _businessLogic.KeyDown(Key)
        End Sub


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


        Public Overrides Sub SelectInitialControl()

            If InitialControl IsNot Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            Else
                SelectFirstFilter()
            End If

        End Sub


        ''' <summary>
        ''' Recurses forward or backward past controls whose TabStop is False, adding one to
        ''' currentIndex on each call. With the defaults, the first call makes it 1. After 50
        ''' non-tab-stop controls in a row, the 51st call returns Nothing. It also returns Nothing
        ''' when the screen has no next control.
        ''' </summary>
        Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0,
                               Optional ByVal limit As Integer = 50) As Control
            'Used to find the next valid control if the control is disabled or cannot be navigated to
            currentIndex = currentIndex + 1
            If currentIndex > limit Then Return Nothing 'Just ot limit the control array going into a stack overflow i.e. infinite loop
            Dim newControl = _
                DirectCast(Screen.GetNextControl(currentControl, isForward), Control)

            If Not (newControl Is Nothing) Then
                If Not (newControl.TabStop) Then
                    Return Me.GetNextControl(newControl, isForward, currentIndex, limit)
                End If
            End If
            Return newControl
        End Function


        Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)

            ' The three True arguments are tabStopOnly, nested and wrap, so navigation skips
            ' non-tab-stop controls, enters child containers and wraps around at the ends.
            Screen.SelectNextControl(currentControl, isForward, True, True, True)

        End Sub


        Friend Sub SelectFirstFilter()

            Dim ctlFilterPanel =
                    ScreenWindow.ScreenPanel.FindPanelById(
                        RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL,
                                                           Nothing)

            ' Focuses the first tab-stop control after the collapse button in the expanded filter
            ' panel, wrapping to the start if needed.
            DirectCast(ctlFilterPanel, Control).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)


        End Sub


        Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)

            With Fields
                ' Found through the main form's ScreenDock rather than ScreenWindow. If it is
                ' missing, neither the visibility nor the collapse button permission changes.
                Dim ctlPanel =
                    App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)

                If ctlPanel IsNot Nothing Then
                    DirectCast(ctlPanel, Control).Visible = isVisible

                    If isVisible Then
                        ' The collapse button can be used only while content is visible. It is
                        ' denied while the content panel is hidden.
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Read
                    Else
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied
                    End If

                End If

            End With

        End Sub

    End Class

#Region " Structures "

    ''' <summary>
    ''' Holds five flags that are set only through the constructor. A default State has all five
    ''' False. The paired import flags are stored separately, and nothing here keeps them opposite.
    ''' </summary>
    Public Structure State

        Private _HasDestructionApprovalImport As Boolean
        Private _HasNoClientID As Boolean
        Private _HasNoDestructionApprovalImport As Boolean
        Private _HasNoGridData As Boolean
        Private _HasNoLocationIDFilter As Boolean

        Public ReadOnly Property HasDestructionApprovalImport As Boolean
            Get
                Return _HasDestructionApprovalImport
            End Get
        End Property

        Public ReadOnly Property HasNoClientID As Boolean
            Get
                Return _HasNoClientID
            End Get
        End Property

        Public ReadOnly Property HasNoDestructionApprovalImport As Boolean
            Get
                Return _HasNoDestructionApprovalImport
            End Get
        End Property

        Public ReadOnly Property HasNoGridData As Boolean
            Get
                Return _HasNoGridData
            End Get
        End Property

        Public ReadOnly Property HasNoLocationIDFilter As Boolean
            Get
                Return _HasNoLocationIDFilter
            End Get
        End Property

        Public Sub New(ByVal HasDestructionApprovalImport As Boolean, ByVal HasNoClientID As Boolean, ByVal HasNoDestructionApprovalImport As Boolean, ByVal HasNoGridData As Boolean, ByVal HasNoLocationIDFilter As Boolean)
            ' Calling the parameterless constructor first sets every field to False before the
            ' values are assigned.
            Me.New()
            _HasDestructionApprovalImport = HasDestructionApprovalImport
            _HasNoClientID = HasNoClientID
            _HasNoDestructionApprovalImport = HasNoDestructionApprovalImport
            _HasNoGridData = HasNoGridData
            _HasNoLocationIDFilter = HasNoLocationIDFilter
        End Sub

    End Structure

#End Region

End Namespace
