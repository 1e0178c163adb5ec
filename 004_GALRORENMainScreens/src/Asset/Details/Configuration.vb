' Drives the asset details screen: it builds the screen's collaborators, which each receive this
' object and reach shared state through it, checks access, refreshes data per tab and handles
' focus movement. The host must call Initialise first, then ShowScreen; ShowScreen clears every
' cache and grid before calling Refresh. Refresh rebinds the main data only when needed and
' honours a tab requested by the spawn parameters on the first pass only. It then refreshes the
' filters and grids of the selected tab alone, finishing with custom post-refresh logic, state,
' tab counts and traffic light. Failures in Initialise and Refresh go through SetAbortAndClose and
' are reported to the main form as a critical screen error.
Option Infer Off

Imports RalnoRo.ReportGeneration
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.ConfigurationSchema
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports GALROREN.Common
Imports GALROREN.Common.Enums
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports GALROREN.Main.Screens.Asset.Details
Imports System.Windows.Forms

Namespace Asset.Details
    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

        ''' <summary>
        ''' Collaborators are created lazily in Initialise and reused if Initialise runs again, so
        ''' their own state survives re-initialisation.
        ''' </summary>
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Private _customMethods As CustomMethods

        ''' <summary>
        ''' True only while Refresh is selecting a spawn tab or rebuilding tab filters, and reset to
        ''' False right after each such block.
        ''' </summary>
        Public Property IsScreenTabFilterRefreshInProgress As Boolean = False
        ''' <summary>
        ''' Per-tab flags are reset by Initialise and set True after the tab's first refresh that
        ''' completes without abort. While a flag is False, Refresh rebuilds that tab's filters even
        ''' if the filter data looks valid.
        ''' </summary>
        Public Property SalesOrderLine_AuditTrailTab_IsInitialised As Boolean = False
        Public Property MovementTab_IsInitialised As Boolean = False
        Public Property AssetStorageTab_IsInitialised As Boolean = False

        ''' <summary>
        ''' Assigned from the Initialise argument; Refresh reads its tab flags and the optional
        ''' audit trail sales order line ID before the screen is marked initialised.
        ''' </summary>
        Public Property SpawnParameters As SpawnParameters
        ''' <summary>
        ''' Holds the result of the most recent PostRefresh custom method call, checked straight
        ''' away in Refresh.
        ''' </summary>
        Friend Property CustomMethodResult As ICustomMethodResult

        ''' <summary>
        ''' No type is declared, so this returns Object and calls on it, such as GetNextControl and
        ''' SelectNextControl below, bind at run time. It looks up the content panel by its constant
        ''' ID.
        ''' </summary>
        Friend ReadOnly Property Screen
            Get
                Return ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing)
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
        ''' Shadows the base Fields so callers get this screen's Fields type; it returns the
        ''' inherited _fields, which is Nothing until Initialise creates it.
        ''' </summary>
        Friend Shadows ReadOnly Property Fields As Fields
            Get
                Return _fields
            End Get
        End Property

#Region "Properties"
        ''' <summary>
        ''' Compares the name of the content panel's active control with the literal "CancelButton".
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

#Region "ShowScreen"
        ''' <summary>
        ''' The tab flags are reset before anything else, so a re-initialised screen rebuilds every
        ''' tab's filters on first view.
        ''' </summary>
        Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
            Me.SpawnParameters = spawnParameters
            IsInitialised = False
            SalesOrderLine_AuditTrailTab_IsInitialised = False
            MovementTab_IsInitialised = False
            AssetStorageTab_IsInitialised = False

            ClearAbortAndClose()
            ScreenName = "Asset.Details"
            ScreenTitle = "Asset Details"

            ' The permission check exits before the Try block, so access denial is not sent to the
            ' main form's critical error path here.
            If Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("Assets", False) = RalnoRo.WinForms.Security.PermissionType.PermissionDenied Then
                AccessDenied($"User has Access Denied permission for {"Assets"} Security Group", "You do not have permission to access to this screen")
                Exit Sub
            End If

            Try
                If _fields Is Nothing Then _fields = New Fields(Me)
                If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)

                ' Custom initialisation runs after all collaborators exist and before the default
                ' tab is chosen and the view built.
                _customMethods.Initialise()

                ' Set Default Tab (must run before View.Initialise is called)
                Fields.Tabs.SelectDefaultTab(True)
                _view.Initialise()

            Catch ex As ScreenDataException
                ' ScreenDataException carries its own parameter text and user-facing message; any
                ' other exception is passed on its own.
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                ' ClearAbortAndClose ran earlier in this method, so only a failure raised inside
                ' this Try sets the abort flag and triggers the critical error report.
                If IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me)
            End Try
        End Sub


        ''' <summary>
        ''' Each listed control applies its own permission type: data fields with their labels,
        ''' action buttons, tabs, the two save buttons and the three tab filter combo boxes.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()
            With Fields
                ' Apply field level security
                .AssetMatchTypeNameTextBox.ControlPermissions.ApplyPermissionType()
                .AssetMatchTypeNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .AssetSerialNoTextBox.ControlPermissions.ApplyPermissionType()
                .AssetSerialNoTextBox_Label.ControlPermissions.ApplyPermissionType()
                .AssetStatusNameTextBox.ControlPermissions.ApplyPermissionType()
                .AssetStatusNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .AssetTypeNameTextBox.ControlPermissions.ApplyPermissionType()
                .AssetTypeNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .BadgeClientIDComboBox.ControlPermissions.ApplyPermissionType()
                .BadgeClientIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .CompositeDeliveryDateTextBox.ControlPermissions.ApplyPermissionType()
                .CompositeDeliveryDateTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ConsignmentClientNameTextBox.ControlPermissions.ApplyPermissionType()
                .ConsignmentClientNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ConveyorStockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
                .ConveyorStockLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .CriticalFailureCategoryNameTextBox.ControlPermissions.ApplyPermissionType()
                .CriticalFailureCategoryNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .DispatchLayerStockLocationFullNameTextBox.ControlPermissions.ApplyPermissionType()
                .DispatchLayerStockLocationFullNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .HandlingUnitStockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
                .HandlingUnitStockLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .LabelClientIDComboBox.ControlPermissions.ApplyPermissionType()
                .LabelClientIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .LocationNameTextBox.ControlPermissions.ApplyPermissionType()
                .LocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ManufacturerIDComboBox.ControlPermissions.ApplyPermissionType()
                .ManufacturerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .ManufacturerSerialNoTextBox.ControlPermissions.ApplyPermissionType()
                .ManufacturerSerialNoTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ManufactureYearComboBox.ControlPermissions.ApplyPermissionType()
                .ManufactureYearComboBox_Label.ControlPermissions.ApplyPermissionType()
                .ModelGroupNameTextBox.ControlPermissions.ApplyPermissionType()
                .ModelGroupNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ModuleSerialNoTextBox.ControlPermissions.ApplyPermissionType()
                .ModuleSerialNoTextBox_Label.ControlPermissions.ApplyPermissionType()
                .OwnerClientNameTextBox.ControlPermissions.ApplyPermissionType()
                .OwnerClientNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .SalesOrderNoTextBox.ControlPermissions.ApplyPermissionType()
                .SalesOrderNoTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ServiceContractNameTextBox.ControlPermissions.ApplyPermissionType()
                .ServiceContractNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .StockLayerStockLocationFullNameTextBox.ControlPermissions.ApplyPermissionType()
                .StockLayerStockLocationFullNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .StockLocationStockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
                .SuggestedOwnerClientNameTextBox.ControlPermissions.ApplyPermissionType()
                .SuggestedOwnerClientNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .WorkflowTypeNameTextBox.ControlPermissions.ApplyPermissionType()
                .WorkflowTypeNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .AssetModelIDComboBox.ControlPermissions.ApplyPermissionType()
                .AssetModelIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .EditSalesOrderLine_StockLayerStockLocationIDButton.ControlPermissions.ApplyPermissionType()
                .UndoApproveDestructionButton.ControlPermissions.ApplyPermissionType()
                .UndoDestroyButton.ControlPermissions.ApplyPermissionType()
                .EditSalesOrderLine_AssetSerialNoButton.ControlPermissions.ApplyPermissionType()
                .EditAsset_TypeUpdateButton.ControlPermissions.ApplyPermissionType()
                .Main_EditStockLocation_StockCageButton.ControlPermissions.ApplyPermissionType()
                .Main_EditServiceContractButton.ControlPermissions.ApplyPermissionType()
                .Main_EditStockLocation_HandlingUnitButton.ControlPermissions.ApplyPermissionType()
                .Main_EditStockLocation_DispatchPalletButton.ControlPermissions.ApplyPermissionType()
                .SalesOrderLine_AuditTrail_EditSalesOrderButton.ControlPermissions.ApplyPermissionType()
                .AssetStorage_AssetStorage_AddButton.ControlPermissions.ApplyPermissionType()
                .AssetStorage_AssetStorage_EndButton.ControlPermissions.ApplyPermissionType()
                .MainTab.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
                .SalesOrderLine_ByAssetIDTab.ControlPermissions.ApplyPermissionType()
                .SalesOrderLine_AuditTrailTab.ControlPermissions.ApplyPermissionType()
                .MovementTab.ControlPermissions.ApplyPermissionType()
                .AssetStorageTab.ControlPermissions.ApplyPermissionType()
                .AssetStorageSaveButton.ControlPermissions.ApplyPermissionType()
                .SalesOrderLine_AuditTrail_SalesOrderLineIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .Movement_SalesOrderLineIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .AssetStorage_SalesOrderLineIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            End With
        End Sub


        Public Overrides Sub ShowScreen()
            ' Drawing is suspended and events are suppressed while caches and filter values are
            ' cleared, so resetting SelectedValue to Nothing does not fire change handling
            ' mid-reset; Refresh resumes drawing at its end.
            Fields.Tabs.SuspendDrawing()
            Settings.WFSV.IsSuppressEvents = True

            ' Clear caches before databind
            SCREENDATA.CacheItem = Nothing
            TAB_SALESORDERLINE_AUDITTRAIL_FILTER_DATA.SalesOrderLineID_CACHEITEM = Nothing
            ' Each tab filter's cache item and its combo box value are cleared together, so the
            ' filter's data and what is shown stay in step.
            Fields.SalesOrderLine_AuditTrail_SalesOrderLineIDFilterComboBox.SelectedValue = Nothing
            TAB_MOVEMENT_FILTER_DATA.SalesOrderLineID_CACHEITEM = Nothing
            Fields.Movement_SalesOrderLineIDFilterComboBox.SelectedValue = Nothing
            TAB_ASSETSTORAGE_FILTER_DATA.SalesOrderLineID_CACHEITEM = Nothing
            Fields.AssetStorage_SalesOrderLineIDFilterComboBox.SelectedValue = Nothing
            SCREENDATA.BadgeClientIDComboBox_CACHEITEM = Nothing
            SCREENDATA.LabelClientIDComboBox_CACHEITEM = Nothing
            SCREENDATA.ManufacturerIDComboBox_CACHEITEM = Nothing
            SCREENDATA.ManufactureYearComboBox_CACHEITEM = Nothing
            SCREENDATA.AssetModelIDComboBox_CACHEITEM = Nothing
            ' Each grid's cached data is dropped and its rows cleared, so no rows from a previous
            ' asset remain before the tab refreshes.
            SalesOrderLine_ByAssetIDGrid_DATA.CacheItem = Nothing
            Fields.SalesOrderLine_ByAssetIDGrid.Clear()
            SalesOrderLine_AuditTrailGrid_DATA.CacheItem = Nothing
            Fields.SalesOrderLine_AuditTrailGrid.Clear()
            MovementGrid_DATA.CacheItem = Nothing
            Fields.MovementGrid.Clear()
            AssetStorageGrid_DATA.CacheItem = Nothing
            Fields.AssetStorageGrid.Clear()

            ' Events are restored before Refresh so that changes made by Refresh and
            ' SetControlInitialValues are handled normally.
            Settings.WFSV.IsSuppressEvents = False
            ' Right after Initialise, IsInitialised is still False, so Refresh rebinds the main
            ' controls and applies any spawn tab selection.
            Refresh()
            DataBinder.SetControlInitialValues()

            ' Set only after the first refresh, which keeps the spawn tab selection in Refresh
            ' from repeating on later refreshes.
            IsInitialised = True
        End Sub


        Public Overrides Sub Refresh()
            Try
                Fields.Tabs.SuspendDrawing()

                ' Fetch Main tab cache if control values haven't been set from the caches.
                If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then
                    _dataBinder.RefreshControls()
                End If

                ' Set to true so when the active tab is faulting it shows as faulting
                IsContentShowing = True

                ' If SalesOrderLine_AuditTrailTab should be initially selected then select it, otherwise select the first tab as default
                If Not IsInitialised AndAlso SpawnParameters.IsSalesOrderLine_AuditTrailTab Then
                    Fields.Tabs.SelectTab("SalesOrderLine_AuditTrail")
                    IsScreenTabFilterRefreshInProgress = True
                    ' The audit trail filter is preset only when a sales order line ID was
                    ' supplied; otherwise it stays as cleared by ShowScreen.
                    If SpawnParameters.SalesOrderLine_AuditTrail_SalesOrderLineID.HasValue Then
                        Fields.SalesOrderLine_AuditTrail_SalesOrderLineIDFilterComboBox.SelectedValue =
                            SpawnParameters.SalesOrderLine_AuditTrail_SalesOrderLineID
                    End If
                    IsScreenTabFilterRefreshInProgress = False
                End If

                If Not IsInitialised AndAlso SpawnParameters.IsMovementTab Then
                    Fields.Tabs.SelectTab("Movement")
                    IsScreenTabFilterRefreshInProgress = True
                    IsScreenTabFilterRefreshInProgress = False
                End If

                If Not IsInitialised AndAlso SpawnParameters.IsAssetStorageTab Then
                    Fields.Tabs.SelectTab("AssetStorage")
                    IsScreenTabFilterRefreshInProgress = True
                    IsScreenTabFilterRefreshInProgress = False
                End If

                ' Not IsInitialised check because want to refresh Tab Filters So Controller and RefreshGrid calls wont fire before the "base" Cache items are populated
                Select Case Fields.Tabs.SelectedTab

                    Case "Main"
                        ' Refresh the control permission
                        _businessLogic.Main_RefreshControlPermissions(UserInteractionType.Refreshing, Nothing)

                    Case "SalesOrderLine_ByAssetID"
                        ' Only Refresh if IsContentShowing, the pref does not reduce the frequency of the refresh.
                        If IsContentShowing Then _businessLogic.RefreshGrids_SalesOrderLine_ByAssetIDTab(Nothing, Nothing)
                        ' Exit Sub still runs the Finally block, which reports the abort to the
                        ' main form.
                        If IsAbortAndClose Then Exit Sub
                    Case "SalesOrderLine_AuditTrail"
                        IsScreenTabFilterRefreshInProgress = True
                        ' The tab filters are rebuilt on the tab's first refresh or when the
                        ' cached filter data no longer matches the fields; the child filters are
                        ' rebuilt every time.
                        If Not SalesOrderLine_AuditTrailTab_IsInitialised OrElse
                           Not TAB_SALESORDERLINE_AUDITTRAIL_FILTER_DATA.IsValid(Fields) Then _dataBinder.RefreshTabFilters_SalesOrderLine_AuditTrailTab()
                        _dataBinder.RefreshTabDataChildFilters_SalesOrderLine_AuditTrailTab()
                        IsScreenTabFilterRefreshInProgress = False
                        If IsContentShowing Then _businessLogic.RefreshGrids_SalesOrderLine_AuditTrailTab(Nothing, Nothing)
                        If IsAbortAndClose Then Exit Sub
                        ' Reached only when the grid refresh did not abort, so a failed first
                        ' refresh leaves the flag False and the filters are rebuilt next time.
                        SalesOrderLine_AuditTrailTab_IsInitialised = True
                    Case "Movement"
                        IsScreenTabFilterRefreshInProgress = True
                        ' Follows the same pattern as the audit trail tab, but with no child
                        ' filter step.
                        If Not MovementTab_IsInitialised OrElse
                           Not TAB_MOVEMENT_FILTER_DATA.IsValid(Fields) Then _dataBinder.RefreshTabFilters_MovementTab()
                        IsScreenTabFilterRefreshInProgress = False
                        If IsContentShowing Then _businessLogic.RefreshGrids_MovementTab(Nothing, Nothing)
                        If IsAbortAndClose Then Exit Sub
                        MovementTab_IsInitialised = True
                    Case "AssetStorage"
                        IsScreenTabFilterRefreshInProgress = True
                        If Not AssetStorageTab_IsInitialised OrElse
                           Not TAB_ASSETSTORAGE_FILTER_DATA.IsValid(Fields) Then _dataBinder.RefreshTabFilters_AssetStorageTab()
                        IsScreenTabFilterRefreshInProgress = False
                        If IsContentShowing Then _businessLogic.RefreshGrids_AssetStorageTab(Nothing, Nothing)
                        If IsAbortAndClose Then Exit Sub

                        ' Permissions for the storage tab are applied after its grid loads.
                        _businessLogic.AssetStorage_RefreshControlPermissions(UserInteractionType.Refreshing, Nothing)

                        AssetStorageTab_IsInitialised = True
                End Select

                ' The subtitle is recalculated on every refresh, whichever tab is selected.
                Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle()

                CustomMethodResult = _customMethods.PostRefresh
                ' A screen data exception from the custom method is thrown here and caught below,
                ' so it ends in the same abort path as other failures.
                If CustomMethodResult.IsScreenDataException Then Throw New ScreenDataException(CustomMethodResult)
                ' Any other message is shown to the user with an OK box and refresh continues.
                If CustomMethodResult.HasMessage Then RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(CustomMethodResult.UserMessage, False)

                ' State, initial focus, tab counts and traffic light run after the tab data and
                ' the custom method, so they see the refreshed values.
                _businessLogic.RefreshState()
                SelectInitialControl()
                _businessLogic.ApplyTabCount()
                _businessLogic.ApplyTrafficLight()

                ' This it to in the main form with the menu count
                If APSV.IsRefreshMenuCount Then My.Forms.MainForm.RefreshMenuItems()
                Fields.Tabs.ResumeDrawing()
            Catch ex As ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                ' When IsNotValidation holds, an aborted refresh clears the dirty flag and
                ' reapplies main tab permissions before the main form is told.
                If IsAbortAndClose AndAlso IsNotValidation Then
                    DataBinder.IsDirty = False
                    BusinessLogic.Main_RefreshControlPermissions(UserInteractionType.Refreshing, Nothing)
                    My.Forms.MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub

#End Region

        Public Overrides Function GetScreenView() As LayoutPanel
            ' The layout comes wholly from the View collaborator, so Initialise must have created
            ' it before this is called.
            Return _view.CreateScreen()
        End Function

        Public Overrides Sub KeyDown(key As KeyEventArgs)
            ' Keys are handled by the business logic collaborator.
            _businessLogic.KeyDown(key)
        End Sub

        Public Overrides Sub SelectNext()
            ' Guards against calls made before Initialise has created Fields and its tab control.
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
            ' Focus is set before Select so that a control sitting in another panel, after a
            ' control is hidden, still receives focus. With no initial control, the first tab stop
            ' in the content panel is used.
            If InitialControl IsNot Nothing Then
                InitialControl.Focus()

                ' For cases where the initial control is in a different panel when a control is hidden, the select next control does not cope then focus in done first
                ' Select sets the selection and focuses the control
                InitialControl.Select()
            Else
                SelectFirstControl()
            End If
        End Sub

        ''' <summary>
        ''' Walks the content panel's tab order recursively, skipping controls whose TabStop is
        ''' False. currentIndex counts the steps: with the defaults the first call makes it 1, and
        ''' the 51st call returns Nothing, so at most 50 lookups happen. Nothing is also returned
        ''' when the panel has no next control in that direction.
        ''' </summary>
        Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
            currentIndex = currentIndex + 1
            If currentIndex > limit Then Return Nothing

            Dim control As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

            If control IsNot Nothing AndAlso Not control.TabStop Then
                Return GetNextControl(control, isForward, currentIndex, limit)
            Else
                Return control
            End If
        End Function

        Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
            ' Unlike GetNextControl, this wraps from the last tab stop back to the first and moves
            ' focus itself.
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        Friend Sub SelectFirstControl()
            ' Overcomes issue where an control is focused that is not in visible screen area
            Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
            ' Starting from the panel itself gives its first tab stop control; if that is a
            ' NonMaskedTextBox, its text selection is reset once it receives focus.
            If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then CType(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
        End Sub
    End Class
End Namespace
