' The Configuration class sets up and refreshes a dispatch approval screen. Initialise checks the
' user's permission, then creates the fields, custom methods, data binder, business logic,
' controller and view if they are missing, handing each this configuration, and initialises the
' view. ShowScreen clears cached screen, filter and grid data with events suppressed, then calls
' Refresh, resets the save caption and sets initial control values before marking the screen
' initialised. Refresh uses the binder's dirty flag, data validity and filter validity to decide
' whether to rebind controls and filters, whether to show the content panel and whether to reload
' the grid. Errors in Initialise and Refresh go through SetAbortAndClose and end in
' MainForm.ScreenCriticalError; the State structure carries read-only flags set through its
' constructor.
Option Explicit On
Option Infer Off

Imports System.Windows.Forms
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Helpers
Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports GALROREN.Main

Namespace SalesOrderLine_DispatchApproval.Details

    Public Class Configuration
        Inherits Base.Configuration

        ''' <summary>
        ''' Initialise creates these collaborators once, passing each this configuration, and reuses
        ''' them on later calls; they are Nothing until then.
        ''' </summary>
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Private _customMethods As CustomMethods

        ''' <summary>
        ''' Refresh reads this flag once the filters are valid: content is shown only when it is
        ''' True. A visible-filter spawn value also sets it True.
        ''' </summary>
        Public Property IsFilterButtonClicked As Boolean = False
        Public Property SpawnParameters As SpawnParameters
        ''' <summary>
        ''' Holds the latest result of _customMethods.PostRefresh, which Refresh checks for an
        ''' exception or a message.
        ''' </summary>
        Friend Property CustomMethodResult As Structures.ICustomMethodResult

#Region " Properties "

        ''' <summary>
        ''' Looks up the content panel by id on every read. It is typed Object, so members such as
        ''' ActiveControl and GetNextControl are resolved by late binding at run time.
        ''' </summary>
        Friend ReadOnly Property Screen As Object
            Get
                Return ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing)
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

        ''' <summary>
        ''' Casts the base class's _fields to this screen's Fields type; it returns Nothing until
        ''' Initialise has created the fields.
        ''' </summary>
        Friend ReadOnly Property Fields() As Fields
            Get
                Return CType(_fields, Fields)
            End Get
        End Property

        ''' <summary>
        ''' True only when the content panel's focused control has the exact name "CancelButton".
        ''' </summary>
        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                Return CType(Screen.ActiveControl.Name = "CancelButton", Boolean)
            End Get
        End Property

        Friend ReadOnly Property CustomMethods() As CustomMethods
            Get
                Return _customMethods
            End Get
        End Property

#End Region

#Region " Public Methods and Functions "

        ''' <summary>
        ''' Initialise the object. Set the datasource object and 
        ''' initialise components to some known quantity.
        ''' </summary>
        ''' <param name="screenSpawnParameters"></param>
        Public Overloads Overrides Sub Initialise(screenSpawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

            ' Set before the permission check so that Refresh can read it later; CType throws if
            ' the caller passes another ISpawnParameters type.
            Me.SpawnParameters = CType(screenSpawnParameters, SpawnParameters)

            ' Clearing this makes the next Refresh rebind controls and filters whatever their
            ' state; ShowScreen sets it back to True at its end.
            IsInitialised = False

            ClearAbortAndClose()

            ScreenName = "SalesOrderLine_DispatchApproval.Details"
            ScreenTitle = "Dispatch Approval"

            ' The access-denied path returns before the Try block, so the critical-error call in
            ' the Finally does not run for it, and on a first call no collaborators are created.
            If Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("Dispatch Approval", False) = RalnoRo.WinForms.Security.PermissionType.NoAccess Then
                AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Dispatch Approval"), "You do not have permission to access to this screen")
                Exit Sub
            End If

            Try
                ' Each collaborator is built only when missing, so calling Initialise again keeps
                ' the existing instances and their state.
                If _fields Is Nothing Then _fields = New Fields(Me)
                If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)

                ' Custom methods are initialised before the default tab is chosen and before the
                ' view is initialised.
                _customMethods.Initialise()

                Fields.Tabs.SelectDefaultTab(True)
                _view.Initialise()

            Catch ex As Structures.ScreenDataException
                ' A ScreenDataException passes its message, parameter text and user message on;
                ' any other exception passes only the exception itself.
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

            Catch ex As Exception
                SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

            Finally
                ' Runs on both success and failure, but only raises the critical error when the
                ' abort flag was set in this call or earlier.
                If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try

        End Sub

        ''' <summary>
        ''' Applies the permission type of each listed button, tab and filter control; a control
        ''' added to Fields gets no initial permission unless it is added here.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()

            With Fields

                .EditDispatchOrderButton.ControlPermissions.ApplyPermissionType()
                .EditSalesOrderLine_UndoDispatchApprovalButton.ControlPermissions.ApplyPermissionType()
                .SalesOrderLine_DispatchApproval_ApproveAllForDispatchButton.ControlPermissions.ApplyPermissionType()
                .SalesOrderLine_DispatchApprovalTab.ControlPermissions.ApplyPermissionType()
                .SalesOrderLine_DispatchApprovalSaveButton.ControlPermissions.ApplyPermissionType()
                .ConsignmentClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .OwnerClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .AssetTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .AssetModelIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .WorkflowTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ServiceContractIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ModelGroupIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .LocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .HandlingUnitStockLocationNameFilterTextBox.ControlPermissions.ApplyPermissionType()
                .StockLocationNameFilterTextBox.ControlPermissions.ApplyPermissionType()
                .SalesOrderIDFilterSelector.ControlPermissions.ApplyPermissionType()
                .FilterAssetMatchTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .FilterAssetStatusIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ReturnReasonIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ManufacturerIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .FailureCategoryIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .RepatAssetDecisionIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .AssetSerialNoFilterTextBox.ControlPermissions.ApplyPermissionType()
                .IsInStorageFilterCheckBox.ControlPermissions.ApplyPermissionType()
                .IsNotInStorageFilterCheckBox.ControlPermissions.ApplyPermissionType()

            End With

        End Sub

        ''' <summary>
        ''' Refresh the Screen
        ''' </summary>
        Public Overrides Sub ShowScreen()

            ' Drawing is suspended here, and Refresh, called below, resumes it at the end of its
            ' successful path.
            Fields.Tabs.SuspendDrawing()

            ' Events are suppressed while caches are dropped and the grid is emptied, and they are
            ' switched back on before Refresh runs.
            Settings.WFSV.IsSuppressEvents = True

            ' Drops the cached screen item, each filter lookup item and the grid item, so none of
            ' them are kept from a previous showing.
            SCREENDATA.CacheItem = Nothing
            FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.OwnerClientID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.AssetModelID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.WorkflowTypeID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.ServiceContractID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.ModelGroupID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.LocationID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.FilterAssetMatchTypeID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.FilterAssetStatusID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.ReturnReasonID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.ManufacturerID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.FailureCategoryID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.RepatAssetDecisionID_CACHEITEM = Nothing
            SalesOrderLine_DispatchApprovalGrid_DATA.CacheItem = Nothing

            With Fields
                .SalesOrderLine_DispatchApprovalGrid.Clear()
            End With

            Settings.WFSV.IsSuppressEvents = False

            ' Runs while IsInitialised is still False, so Refresh rebinds everything and hides
            ' content unless the spawn parameters carry a call value.
            Me.Refresh()

            ' Reset Back to Approve caption
            Fields.SalesOrderLine_DispatchApprovalSaveButton.Caption = "Approve"

            ' Set Controls initial values
            _dataBinder.SetControlInitialValues()

            ' Set only after initial control values are in place, so later Refresh calls rebind
            ' only when the binder is dirty or the data is not valid.
            IsInitialised = True

        End Sub

        Public Overrides Sub Refresh()

            Try

                Fields.Tabs.SuspendDrawing()

                ' With AndAlso/OrElse, the dirty and validity checks are skipped on the first
                ' refresh, which always rebinds controls.
                If (IsInitialised = False) OrElse
                    (_dataBinder.IsDirty = True) OrElse
                    (SCREENDATA.IsValid = False) Then _dataBinder.RefreshControls()

                If (IsInitialised = False) OrElse
                    (_dataBinder.IsDirty = True) OrElse
                    (FILTER_PANEL_DATA.IsValid(Fields) = False) Then _dataBinder.RefreshMainFilters()

                ' Content is hidden when the filters are invalid, or on the first refresh without
                ' a spawn call value. For example, opening from a menu with valid default filters
                ' gives IsContentShowing False and the default tab; a later Refresh with
                ' IsFilterButtonClicked True shows the content.
                If (_dataBinder.Filters_IsValid = False) OrElse
                    ((SpawnParameters.HasSpawnCallValue = False) AndAlso (IsInitialised = False)) Then
                    IsContentShowing = False

                    Fields.Tabs.SelectDefaultTab(False)
                Else
                    ' A visible-filter spawn value forces the flag True and leaves it True for
                    ' later refreshes; otherwise the current value is kept.
                    IsFilterButtonClicked = If(SpawnParameters.HasVisibleFilterSpawnCallValue, True, IsFilterButtonClicked)
                    IsContentShowing = IsFilterButtonClicked
                End If
                SetContentPanelVisibility(IsContentShowing)

                Select Case Fields.Tabs.SelectedTab

                    Case "SalesOrderLine_DispatchApproval"

                        ' The grid reloads only when content is showing; the abort check that
                        ' follows stops the remaining steps, and the Finally then reports the
                        ' error.
                        If IsContentShowing Then _businessLogic.RefreshGrids_SalesOrderLine_DispatchApprovalTab(Nothing, Nothing)
                        If IsAbortAndClose Then Exit Sub

                        ' Control permissions are refreshed for this tab even when the content is
                        ' hidden and the grid was not reloaded.
                        _businessLogic.SalesOrderLine_DispatchApproval_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Refresh, Nothing)

                End Select

                ' Refresh header caption
                Fields.HeaderPanelSubTitleLabel.Caption = _dataBinder.GetScreenSubTitle()

                ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()

                ' An exception result is rethrown as a ScreenDataException, so the catch below
                ' routes it to abort; a plain message is shown with an OK box and the refresh
                ' continues.
                CustomMethodResult = _customMethods.PostRefresh()
                If CustomMethodResult.IsScreenDataException Then Throw New Structures.ScreenDataException(CustomMethodResult)
                If CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(CustomMethodResult.UserMessage, False)

                _businessLogic.RefreshState()

                SelectInitialControl()

                ' Refresh the Menu count
                If APSV.IsRefreshMenuCount Then
                    MainForm.RefreshMenuItems()
                End If

                ' The filter panel collapses only when content is showing and the user's
                ' auto-collapse setting is on; otherwise it is expanded.
                If IsContentShowing AndAlso Settings.WFSV.IsAutoCollapseFilterPanel Then
                    Base.App.MainForm.CollapseFilterPanel(IsContentShowing)
                Else
                    Base.App.MainForm.ExpandFilterPanel(IsContentShowing)
                End If

                Fields.Tabs.ResumeDrawing()

            Catch ex As Structures.ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

            Catch ex As Exception
                SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

            Finally
                ' On abort, outside validation, the dirty flag is cleared and permissions are
                ' refreshed before the critical error is raised.
                If IsAbortAndClose AndAlso IsNotValidation Then
                    _dataBinder.IsDirty = False
                    BusinessLogic.SalesOrderLine_DispatchApproval_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Refresh, Nothing)
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try

        End Sub

        ''' <summary>
        ''' Set the View 
        ''' </summary>
        ''' <returns></returns>
        Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
            ' Relies on Initialise having created _view; before that the call fails on Nothing.
            Return _view.CreateScreen
        End Function

        Public Overrides Sub KeyDown(key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

        Public Overrides Sub SelectNext()
            ' Guards against calls before Initialise has created the fields and tabs.
            If Fields Is Nothing OrElse Fields.Tabs Is Nothing Then Exit Sub

            Fields.Tabs.SelectNext()
        End Sub

        Public Overrides Sub SelectPrevious()
            If Fields Is Nothing OrElse Fields.Tabs Is Nothing Then Exit Sub

            Fields.Tabs.SelectPrevious()
        End Sub

        ''' <summary>
        ''' Select Initial Control
        ''' </summary>
        Public Overrides Sub SelectInitialControl()
            ' Focuses the configured initial control if there is one; otherwise focus goes to the
            ' first filter control.
            If InitialControl IsNot Nothing Then
                InitialControl.Focus()
                InitialControl.[Select]()
            Else
                SelectFirstFilter()
            End If
        End Sub

#End Region

#Region " Friend Methods and Functions "

        ''' <summary>
        ''' Get Next Control
        ''' </summary>
        ''' <returns></returns>
        Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control

            ' Walks the content panel's tab order recursively, skipping controls whose TabStop is
            ' False. currentIndex counts lookups: the first call makes it 1, and the 51st call
            ' returns Nothing with the default limit of 50, so a long run of non-tab-stop controls
            ' cannot recurse without bound. Nothing is also returned at the end of the order.
            currentIndex += 1
            If currentIndex > limit Then Return Nothing

            Dim nextControl As Control = Screen.GetNextControl(currentControl, isForward)
            If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then
                Return GetNextControl(nextControl, isForward, currentIndex, limit)
            Else
                Return nextControl
            End If

        End Function

        ''' <summary>
        ''' Select Next Control
        ''' </summary>
        Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
            ' Arguments are tabStopOnly, nested and wrap, all True, so selection skips
            ' non-tab-stop controls, looks inside containers and wraps past the last control.
            Screen.SelectNextControl(currentControl, isForward, True, True, True)
        End Sub

        Friend Sub SelectFirstFilter()
            ' Selects the first tab-stop control after the collapse button inside the expanded
            ' filter panel, wrapping if needed.
            CType(ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing), Control).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
        End Sub

        ''' <summary>
        ''' Set Content Panel Visibility
        ''' </summary>
        ''' <param name="isVisible"></param>
        Friend Sub SetContentPanelVisibility(isVisible As Boolean)

            With Fields

                ' Finds the content panel through the main form's screen dock rather than the
                ' Screen property; if it is not found, neither visibility nor the button's
                ' permission changes.
                Dim f As RalnoRo.WinForms.Layout.Panels.LayoutPanel = Base.App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)

                If f IsNot Nothing Then
                    f.Visible = isVisible
                    ' Hide collapse button if content panel is not visible
                    If isVisible Then
                        ' The collapse button's modal permission follows panel visibility: Update
                        ' while content is visible, NoAccess while it is hidden.
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Update
                    Else
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.NoAccess
                    End If
                End If

            End With

        End Sub

#End Region

    End Class

#Region " State "

    ''' <summary>
    ''' An immutable set of screen flags. The constructor assigns each read-only auto-property
    ''' through its backing field, and the arguments must be passed in the parameter order shown
    ''' because they are all Boolean.
    ''' </summary>
    Public Structure State
        Sub New(Add As Boolean, Edit As Boolean, HasNoLocationIDFilter As Boolean, HasNoSalesOrderLine_DispatchApprovalGridData As Boolean, IsMaxRows As Boolean, IsNotMixedRepatStockCage As Boolean, IsRepatriation As Boolean, IsSingleAndDispatched As Boolean, WorkflowTypeFilter_IsConsignmentAssetAndNoServiceContract As Boolean, WorkflowTypeFilter_IsForeignAssetAndNoConsignmentClient As Boolean, WorkflowTypeFilter_IsRepatAssetAndNoOwnerClient As Boolean, ZeroDispatchApprovedAssetCount As Boolean)
            _Add = Add
            _Edit = Edit
            _HasNoLocationIDFilter = HasNoLocationIDFilter
            _HasNoSalesOrderLine_DispatchApprovalGridData = HasNoSalesOrderLine_DispatchApprovalGridData
            _IsMaxRows = IsMaxRows
            _IsNotMixedRepatStockCage = IsNotMixedRepatStockCage
            _IsRepatriation = IsRepatriation
            _IsSingleAndDispatched = IsSingleAndDispatched
            _WorkflowTypeFilter_IsConsignmentAssetAndNoServiceContract = WorkflowTypeFilter_IsConsignmentAssetAndNoServiceContract
            _WorkflowTypeFilter_IsForeignAssetAndNoConsignmentClient = WorkflowTypeFilter_IsForeignAssetAndNoConsignmentClient
            _WorkflowTypeFilter_IsRepatAssetAndNoOwnerClient = WorkflowTypeFilter_IsRepatAssetAndNoOwnerClient
            _ZeroDispatchApprovedAssetCount = ZeroDispatchApprovedAssetCount
        End Sub

        Public ReadOnly Property Add As Boolean
        Public ReadOnly Property Edit As Boolean
        Public ReadOnly Property HasNoLocationIDFilter As Boolean
        Public ReadOnly Property HasNoSalesOrderLine_DispatchApprovalGridData As Boolean
        Public ReadOnly Property IsMaxRows As Boolean
        Public ReadOnly Property IsNotMixedRepatStockCage As Boolean
        Public ReadOnly Property IsRepatriation As Boolean
        Public ReadOnly Property IsSingleAndDispatched As Boolean
        Public ReadOnly Property WorkflowTypeFilter_IsConsignmentAssetAndNoServiceContract As Boolean
        Public ReadOnly Property WorkflowTypeFilter_IsForeignAssetAndNoConsignmentClient As Boolean
        Public ReadOnly Property WorkflowTypeFilter_IsRepatAssetAndNoOwnerClient As Boolean
        Public ReadOnly Property ZeroDispatchApprovedAssetCount As Boolean

    End Structure

#End Region

End Namespace
