' Runs the Dispatch Order Details screen. Initialise checks the user's permission for the
' "Dispatch Order Detail" security group, builds the screen's helper objects and sets them up.
' ShowScreen clears cached data and filter choices left from an earlier showing, then calls
' Refresh while IsInitialised is still False, so that first call does its one-time work. Refresh
' reloads controls when needed and refreshes only the selected tab's filters and grid. The helpers
' share state through this object: the per-tab initialised flags,
' IsScreenTabFilterRefreshInProgress and the abort-and-close state, which every method checks
' before it raises a critical screen error. The remaining methods handle keyboard moves between
' tabs and controls.
Namespace DispatchOrder.Details
    #Region "Configuration"
    ''' <summary>
    ''' Holds one instance of each helper (fields, custom methods, data binder, business logic,
    ''' controller, view), and each one is built with this configuration so it can reach the others
    ''' through its properties.
    ''' </summary>
    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

        #Region "Fields"

        ''' <summary>
        ''' GetScreenView delegates to this view, so Initialise must create it before the screen
        ''' layout is requested.
        ''' </summary>
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Private _customMethods As CustomMethods
        ''' <summary>
        ''' Set to True only while Refresh writes tab filter values itself (spawn filters, filter
        ''' rebuilds, the location resync), and set back to False before the grid refresh that
        ''' follows.
        ''' </summary>
        Public Property IsScreenTabFilterRefreshInProgress As Boolean = False
        ''' <summary>
        ''' These per-tab flags stay False until the tab has been refreshed once without an abort;
        ''' while a flag is False, Refresh rebuilds that tab's filters. Initialise resets them;
        ''' ShowScreen does not.
        ''' </summary>
        Public Property SalesOrderLineTab_IsInitialised As Boolean = False
        Public Property DispatchOrderStockLocation_StockCageTab_IsInitialised As Boolean = False
        Public Property StockLocation_DispatchPalletTab_IsInitialised As Boolean = False
        ''' <summary>
        ''' Set by Initialise. Refresh reads its tab and filter options only while IsInitialised is
        ''' False, which means on the first refresh after ShowScreen.
        ''' </summary>
        Public Property SpawnParameters As SpawnParameters
        Friend Property CustomMethodResult As GALROREN.Common.Structures.ICustomMethodResult

        #End Region

        #Region "Properties"

        ''' <summary>
        ''' Looks up the content panel by id on every access instead of storing it. Because the
        ''' property is typed Object, calls such as ActiveControl, GetNextControl and
        ''' SelectNextControl on it are late-bound.
        ''' </summary>
        Friend ReadOnly Property Screen As Object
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

        Friend ReadOnly Property Fields As Fields
            Get
                Return _fields
            End Get
        End Property

        ''' <summary>
        ''' True when the content panel's focused control is named "CancelButton"; the match is by
        ''' name alone.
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

        #Region "Initialise Method"

        ''' <summary>
        ''' Resets the flags, checks access, then creates each helper only if it is still Nothing. A
        ''' second call therefore keeps the existing instances but runs their initialisation again.
        ''' </summary>
        Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
            ' Me is needed here because Visual Basic names are case-insensitive, so the parameter
            ' hides the property of the same name.
            Me.SpawnParameters = spawnParameters
            ' Stays False until ShowScreen finishes; Refresh uses it to decide on the first-time
            ' work (full control refresh, drag-drop setup, the spawned tab).
            IsInitialised = False

            SalesOrderLineTab_IsInitialised = False
            DispatchOrderStockLocation_StockCageTab_IsInitialised = False
            StockLocation_DispatchPalletTab_IsInitialised = False

            ' Clears any earlier abort before the checks, so the Finally block below sees only
            ' what happened during this call.
            ClearAbortAndClose()
            ScreenName = "DispatchOrder.Details"
            ScreenTitle = "Dispatch Order Details"

            ' Only AccessDenied stops the screen; any other permission type goes on to build it.
            ' On denial no helpers are created, so Fields can still be Nothing afterwards.
            If RalnoRo.WinForms.Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("Dispatch Order Detail", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
                AccessDenied($"User has Access Denied permission for {"Dispatch Order Detail"} Security Group", "You do not have permission to access to this screen")
            Else

                Try

                    ' Each helper receives this configuration. The Is Nothing checks make sure
                    ' each one is built at most once per configuration instance.
                    If _fields Is Nothing Then _fields = New Fields(Me)
                    If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
                    If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                    If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                    If _controller Is Nothing Then _controller = New Controller(Me)
                    If _view Is Nothing Then _view = New View(Me)

                    _customMethods.Initialise()

                    ' The default tab is chosen before the view is initialised. A spawn request
                    ' can still switch tabs on the first Refresh.
                    Fields.Tabs.SelectDefaultTab(True)

                    _view.Initialise()

                Catch ex As GALROREN.Common.Structures.ScreenDataException
                    SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
                Catch ex As Exception
                    SetAbortAndClose(ex)
                Finally
                    ' Runs whether or not an exception occurred, so an abort flagged during these
                    ' calls without an exception is reported too.
                    If IsAbortAndClose Then
                        MainForm.ScreenCriticalError(Me)
                    End If
                End Try

            End If

        End Sub

        #End Region

        #Region "Permissions"

        ''' <summary>
        ''' Applies the permission type to each control listed here, including labels, buttons, tabs
        ''' and tab filters. A control added to the screen is unaffected until it is added to this
        ''' list.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()

            With Fields

                .AvailableToProcessTextTextBox.ControlPermissions.ApplyPermissionType()
                .AvailableToProcessTextTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ChargeableMovementTextTextBox.ControlPermissions.ApplyPermissionType()
                .ChargeableMovementTextTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ClientPORefTextBox.ControlPermissions.ApplyPermissionType()
                .ClientPORefTextBox_Label.ControlPermissions.ApplyPermissionType()
                .CompletedTextTextBox.ControlPermissions.ApplyPermissionType()
                .CompletedTextTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ConsignmentClientIDComboBox.ControlPermissions.ApplyPermissionType()
                .ConsignmentClientIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .DispatchOrderNoTextTextBox.ControlPermissions.ApplyPermissionType()
                .DispatchOrderNoTextTextBox_Label.ControlPermissions.ApplyPermissionType()
                .DispatchOrderPriorityIDComboBox.ControlPermissions.ApplyPermissionType()
                .DispatchOrderPriorityIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .DispatchOrderStatusNameTextBox.ControlPermissions.ApplyPermissionType()
                .DispatchOrderStatusNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .DispatchOrderTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                .DispatchOrderTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .DispatchToClientIDComboBox.ControlPermissions.ApplyPermissionType()
                .DispatchToClientIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .IsRepatriationCheckBox.ControlPermissions.ApplyPermissionType()
                .IsRepatriationCheckBox_Label.ControlPermissions.ApplyPermissionType()
                .IsSpecifiedSerialNoCheckBox.ControlPermissions.ApplyPermissionType()
                .IsSpecifiedSerialNoCheckBox_Label.ControlPermissions.ApplyPermissionType()
                .LastDispatchedDateTimeTextBox.ControlPermissions.ApplyPermissionType()
                .LastDispatchedDateTimeTextBox_Label.ControlPermissions.ApplyPermissionType()
                .NotesTextBox.ControlPermissions.ApplyPermissionType()
                .NotesTextBox_Label.ControlPermissions.ApplyPermissionType()
                .OrderDateTimeDateTimePicker.ControlPermissions.ApplyPermissionType()
                .OrderDateTimeDateTimePicker_Label.ControlPermissions.ApplyPermissionType()
                .OwnerClientIDComboBox.ControlPermissions.ApplyPermissionType()
                .OwnerClientIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .PickedPercentTextBox.ControlPermissions.ApplyPermissionType()
                .PickedPercentTextBox_Label.ControlPermissions.ApplyPermissionType()
                .PickingCompleteDateTextBox.ControlPermissions.ApplyPermissionType()
                .PickingCompleteDateTextBox_Label.ControlPermissions.ApplyPermissionType()
                .DispatchToAddressIDComboBox.ControlPermissions.ApplyPermissionType()
                .DispatchToAddressIDComboBox_Label.ControlPermissions.ApplyPermissionType()

                .FileListBox.ControlPermissions.ApplyPermissionType()
                .FileListBox_Label.ControlPermissions.ApplyPermissionType()

                .DispatchOrder_CompleteButton.ControlPermissions.ApplyPermissionType()
                .DispatchOrder_CancelButton.ControlPermissions.ApplyPermissionType()
                .AddFileRefButton.ControlPermissions.ApplyPermissionType()

                .EditSalesOrderLine_DispatchApprovalButton.ControlPermissions.ApplyPermissionType()
                .EditSalesOrderLine_UndoDispatchApprovalButton.ControlPermissions.ApplyPermissionType()

                .EditDispatchOrder_ProcessingButton.ControlPermissions.ApplyPermissionType()
                .ExportDispatchOrderReportButton.ControlPermissions.ApplyPermissionType()
                .Main_EditDispatchOrder_AvailableToProcessButton.ControlPermissions.ApplyPermissionType()
                .Main_ViewMovementButton.ControlPermissions.ApplyPermissionType()
                .Main_EditAddressButton.ControlPermissions.ApplyPermissionType()

                .Main_AddDispatchOrderAssetTypeButton.ControlPermissions.ApplyPermissionType()

                .SalesOrderLine_ExportDispatchOrder_AssetButton.ControlPermissions.ApplyPermissionType()
                .SalesOrderLine_EditExcelImport_DispatchOrderButton.ControlPermissions.ApplyPermissionType()
                .SalesOrderLine_EditDispatchOrderImportButton.ControlPermissions.ApplyPermissionType()

                .SalesOrderLine_EditExcelImport_UndoDispatchApprovalButton.ControlPermissions.ApplyPermissionType()
                .SalesOrderLine_EditUndoDispatchApprovalImportButton.ControlPermissions.ApplyPermissionType()
                .DispatchOrderStockLocation_StockCage_ExportDispatchOrderStockLocation_StockCageReportButton.ControlPermissions.ApplyPermissionType()
                .StockLocation_DispatchPallet_AddStockLocation_DispatchPalletButton.ControlPermissions.ApplyPermissionType()
                .StockLocation_DispatchPallet_PrintAllLabelsButton.ControlPermissions.ApplyPermissionType()
                .StockLocation_DispatchPallet_ExportDispatchPalletsToExcelButton.ControlPermissions.ApplyPermissionType()

                .MainTab.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()

                .SalesOrderLineTab.ControlPermissions.ApplyPermissionType()

                .DispatchOrderStockLocation_StockCageTab.ControlPermissions.ApplyPermissionType()

                .StockLocation_DispatchPalletTab.ControlPermissions.ApplyPermissionType()

                .DispatchLoadOrderTab.ControlPermissions.ApplyPermissionType()

                .DispatchOrderFileTab.ControlPermissions.ApplyPermissionType()
                .DispatchOrderFileSaveButton.ControlPermissions.ApplyPermissionType()

                ' SalesOrderLine Tab Filter ComboBox Permissions Controls

                .SalesOrderLine_DispatchApprovedStatusIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .SalesOrderLine_AssetTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .SalesOrderLine_AssetModelIDFilterComboBox.ControlPermissions.ApplyPermissionType()

                ' DispatchOrderStockLocation_StockCage Tab Filter ComboBox Permissions Controls

                .DispatchOrderStockLocation_StockCage_LocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()

                ' DispatchOrderStockLocation_StockCage Tab Filter CheckBox Permissions Controls

                .DispatchOrderStockLocation_StockCage_HasCurrentDispatchOrderAssetFilterCheckBox.ControlPermissions.ApplyPermissionType()

                ' StockLocation_DispatchPallet Tab Filter ComboBox Permissions Controls

                .StockLocation_DispatchPallet_LocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .StockLocation_DispatchPallet_DispatchLoadIDFilterComboBox.ControlPermissions.ApplyPermissionType()

            End With

        End Sub

        #End Region

        #Region "ShowScreen Method"

        ''' <summary>
        ''' Clears data left from the record shown last time, runs Refresh with IsInitialised still
        ''' False, and only then marks the screen initialised.
        ''' </summary>
        Public Overrides Sub ShowScreen()
            ' Drawing is suspended here and again at the start of Refresh; the only ResumeDrawing
            ' is at the end of Refresh's Try block.
            Fields.Tabs.SuspendDrawing()
            ' Events are suppressed while filters and grids are cleared, so handlers that honour
            ' this setting ignore these resets. Suppression is lifted before Refresh so that its
            ' own updates raise events as usual.
            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True

            ' *** Clear data that persists between instances of this screen: ***

            ' Clear Screen Cache Data (point to incorrect Data):
            SCREENDATA.CacheItem = Nothing

            ' Clear SalesOrderLine Tab Filter Data (point to incorrect Data):
            TAB_SALESORDERLINE_FILTER_DATA.DispatchApprovedStatusID_CACHEITEM = Nothing
            ' The cached filter item and the visible selection are cleared as a pair, so neither
            ' is left pointing at the previous record's data.
            Fields.SalesOrderLine_DispatchApprovedStatusIDFilterComboBox.SelectedValue = Nothing
            TAB_SALESORDERLINE_FILTER_DATA.AssetTypeID_CACHEITEM = Nothing
            Fields.SalesOrderLine_AssetTypeIDFilterComboBox.SelectedValue = Nothing
            TAB_SALESORDERLINE_FILTER_DATA.AssetModelID_CACHEITEM = Nothing
            Fields.SalesOrderLine_AssetModelIDFilterComboBox.SelectedValue = Nothing

            ' Clear DispatchOrderStockLocation_StockCage Tab Filter Data (point to incorrect Data):
            TAB_DISPATCHORDERSTOCKLOCATION_STOCKCAGE_FILTER_DATA.LocationID_CACHEITEM = Nothing
            Fields.DispatchOrderStockLocation_StockCage_LocationIDFilterComboBox.SelectedValue = Nothing
            ' This checkbox filter has no cache item; only its checked state is reset.
            Fields.DispatchOrderStockLocation_StockCage_HasCurrentDispatchOrderAssetFilterCheckBox.IsChecked = False

            ' Clear StockLocation_DispatchPallet Tab Filter Data (point to incorrect Data):
            TAB_STOCKLOCATION_DISPATCHPALLET_FILTER_DATA.LocationID_CACHEITEM = Nothing
            Fields.StockLocation_DispatchPallet_LocationIDFilterComboBox.SelectedValue = Nothing
            TAB_STOCKLOCATION_DISPATCHPALLET_FILTER_DATA.DispatchLoadID_CACHEITEM = Nothing
            Fields.StockLocation_DispatchPallet_DispatchLoadIDFilterComboBox.SelectedValue = Nothing

            ' Clear Cache Data for ComboBoxes (may point to incorrect Data):
            SCREENDATA.ConsignmentClientIDComboBox_CACHEITEM = Nothing
            ' For the main-tab combo boxes only the cached items are cleared here. Their values
            ' are reloaded when Refresh calls DataBinder.RefreshControls on this first pass.
            SCREENDATA.DispatchOrderPriorityIDComboBox_CACHEITEM = Nothing
            SCREENDATA.DispatchOrderTypeIDComboBox_CACHEITEM = Nothing
            SCREENDATA.DispatchToClientIDComboBox_CACHEITEM = Nothing
            SCREENDATA.OwnerClientIDComboBox_CACHEITEM = Nothing
            SCREENDATA.DispatchToAddressIDComboBox_CACHEITEM = Nothing

            ' Clear (Remove Existing Rows and Cache Data for the DataRows) for Tab Grids: 
            DispatchOrderAssetTypeGrid_DATA.CacheItem = Nothing
            ' Each grid's cache is dropped before its rows are cleared. Afterwards Refresh
            ' repopulates only the selected tab's grid; the others stay empty until their tab is
            ' refreshed.
            Fields.DispatchOrderAssetTypeGrid.Clear()

            SalesOrderLineGrid_DATA.CacheItem = Nothing
            Fields.SalesOrderLineGrid.Clear()

            DispatchOrderStockLocation_StockCageGrid_DATA.CacheItem = Nothing
            Fields.DispatchOrderStockLocation_StockCageGrid.Clear()

            StockLocation_DispatchPalletGrid_DATA.CacheItem = Nothing
            Fields.StockLocation_DispatchPalletGrid.Clear()

            DispatchLoadOrderGrid_DATA.CacheItem = Nothing
            Fields.DispatchLoadOrderGrid.Clear()

            DispatchOrderFileGrid_DATA.CacheItem = Nothing
            Fields.DispatchOrderFileGrid.Clear()

            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False

            ' IsInitialised is still False here, so Refresh reloads all controls, sets up
            ' drag-drop and applies the spawn tab options.
            Refresh()

            ' Called after Refresh, so it sees the controls as Refresh left them.
            DataBinder.SetControlInitialValues()

            ' Set whether or not Refresh flagged an abort. Later Refresh calls skip every
            ' first-time branch.
            IsInitialised = True

        End Sub

        #End Region

        #Region "Refresh Method"

        ''' <summary>
        ''' Reloads controls if needed, applies the first-refresh spawn options and button captions,
        ''' then refreshes only the selected tab. After that it updates the subtitle, state, focus,
        ''' tab counts and traffic light. An abort after a tab's grid refresh leaves the method
        ''' early, and the Finally block reports it.
        ''' </summary>
        Public Overrides Sub Refresh()

            Try

                Fields.Tabs.SuspendDrawing()

                ' Controls are reloaded on the first refresh, when DataBinder.IsDirty is True, or
                ' when SCREENDATA.IsValid is False; otherwise the current values are kept.
                If IsInitialised = False OrElse
       DataBinder.IsDirty = True OrElse
       SCREENDATA.IsValid = False Then DataBinder.RefreshControls()

                IsContentShowing = True

                ' Drag-drop is set up once, on the first refresh only.
                If IsInitialised = False Then BusinessLogic.InitialiseDragDrop()

                If IsInitialised = False Then

                    ' Sets the asset type and asset model filters only for IDs that have values.
                    ' For example, if only SalesOrderLine_AssetTypeID is set, the asset model
                    ' filter stays as ShowScreen cleared it.
                    If SpawnParameters.IsSalesOrderLineTab = True Then

                        Fields.Tabs.SelectTab("SalesOrderLine")

                        IsScreenTabFilterRefreshInProgress = True

                        If SpawnParameters.SalesOrderLine_AssetTypeID.HasValue Then Fields.SalesOrderLine_AssetTypeIDFilterComboBox.SelectedValue = SpawnParameters.SalesOrderLine_AssetTypeID
                        If SpawnParameters.SalesOrderLine_AssetModelID.HasValue Then Fields.SalesOrderLine_AssetModelIDFilterComboBox.SelectedValue = SpawnParameters.SalesOrderLine_AssetModelID

                        IsScreenTabFilterRefreshInProgress = False

                    End If

                End If

                If IsInitialised = False Then

                    ' Runs after the SalesOrderLine check, so if both spawn flags are True the
                    ' pallet tab ends up selected. No filter values are preset for this tab.
                    If SpawnParameters.IsStockLocation_DispatchPalletTab = True Then

                        Fields.Tabs.SelectTab("StockLocation_DispatchPallet")

                        IsScreenTabFilterRefreshInProgress = True

                        IsScreenTabFilterRefreshInProgress = False

                    End If

                End If

                ' Captions are reset to their default text and then switched according to
                ' IsComplete and IsAvailableToProcess, so after every refresh they match the
                ' current Fields state.
                Fields.DispatchOrder_CompleteButton.Caption = "Complete Order"
                If Fields.IsComplete = True Then
                    Fields.DispatchOrder_CompleteButton.Caption = "Re-Open Order"
                End If
                Fields.Main_EditDispatchOrder_AvailableToProcessButton.Caption = "Available To Pick"
                If Fields.IsAvailableToProcess = True Then
                    Fields.Main_EditDispatchOrder_AvailableToProcessButton.Caption = "Not Available To Pick"
                End If

                ' Only the selected tab's filters and grid are refreshed; other tabs wait until
                ' they are selected and Refresh runs again. A tab name not listed here falls to
                ' Case Else and gets no tab-specific work.
                Select Case Fields.Tabs.SelectedTab

                    Case "Main"

                        ' IsContentShowing is set to True earlier in this method, so this
                        ' condition holds here and in every tab branch.
                        If IsContentShowing Then BusinessLogic.RefreshGrids_MainTab(Nothing, Nothing)

                        ' Exit Sub inside Try still runs the Finally block, which reports the
                        ' abort. The steps after the Select, including ResumeDrawing, are skipped.
                        If IsAbortAndClose Then Exit Sub

                        BusinessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.ValueChange, Nothing)

                    Case "SalesOrderLine"

                        IsScreenTabFilterRefreshInProgress = True

                        ' Filters are rebuilt on the tab's first visit or when
                        ' TAB_SALESORDERLINE_FILTER_DATA.IsValid(Fields) returns False; otherwise
                        ' the current selections stay.
                        If SalesOrderLineTab_IsInitialised = False OrElse
           TAB_SALESORDERLINE_FILTER_DATA.IsValid(Fields) = False Then DataBinder.RefreshTabFilters_SalesOrderLineTab()

                        IsScreenTabFilterRefreshInProgress = False

                        If IsContentShowing Then BusinessLogic.RefreshGrids_SalesOrderLineTab(Nothing, Nothing)

                        If IsAbortAndClose Then Exit Sub

                        ' The tab is marked initialised only after a grid refresh that did not
                        ' abort, so a failed first visit rebuilds the filters the next time.
                        SalesOrderLineTab_IsInitialised = True

                    Case "DispatchOrderStockLocation_StockCage"

                        IsScreenTabFilterRefreshInProgress = True

                        If DispatchOrderStockLocation_StockCageTab_IsInitialised = False OrElse
           TAB_DISPATCHORDERSTOCKLOCATION_STOCKCAGE_FILTER_DATA.IsValid(Fields) = False Then
                            DataBinder.RefreshTabFilters_DispatchOrderStockLocation_StockCageTab()
                        Else

                            ' On later visits the location filter is brought back in line with
                            ' FilterAutoPopulateHelper.LocationID. For example, with the filter on
                            ' 3 and the helper on 5, the filter becomes 5 and the grid cache is
                            ' dropped, so the refresh below does not reuse cached data for
                            ' location 3.
                            If Fields.DispatchOrderStockLocation_StockCage_LocationIDFilterComboBox.SelectedValue.Equals(Common.Helpers.FilterAutoPopulateHelper.LocationID) = False Then
                                Fields.DispatchOrderStockLocation_StockCage_LocationIDFilterComboBox.SelectedValue = Common.Helpers.FilterAutoPopulateHelper.LocationID
                                DispatchOrderStockLocation_StockCageGrid_DATA.CacheItem = Nothing
                            End If

                        End If

                        IsScreenTabFilterRefreshInProgress = False

                        If IsContentShowing Then BusinessLogic.RefreshGrids_DispatchOrderStockLocation_StockCageTab(Nothing, Nothing)

                        If IsAbortAndClose Then Exit Sub

                        DispatchOrderStockLocation_StockCageTab_IsInitialised = True

                    Case "StockLocation_DispatchPallet"

                        IsScreenTabFilterRefreshInProgress = True

                        If StockLocation_DispatchPalletTab_IsInitialised = False OrElse
           TAB_STOCKLOCATION_DISPATCHPALLET_FILTER_DATA.IsValid(Fields) = False Then
                            DataBinder.RefreshTabFilters_StockLocation_DispatchPalletTab()
                        Else

                            ' The same location resync as the stock cage tab, applied to the
                            ' pallet location filter and the pallet grid cache.
                            If Fields.StockLocation_DispatchPallet_LocationIDFilterComboBox.SelectedValue.Equals(Common.Helpers.FilterAutoPopulateHelper.LocationID) = False Then
                                Fields.StockLocation_DispatchPallet_LocationIDFilterComboBox.SelectedValue = Common.Helpers.FilterAutoPopulateHelper.LocationID
                                StockLocation_DispatchPalletGrid_DATA.CacheItem = Nothing
                            End If

                        End If

                        IsScreenTabFilterRefreshInProgress = False

                        If IsContentShowing Then BusinessLogic.RefreshGrids_StockLocation_DispatchPalletTab(Nothing, Nothing)

                        If IsAbortAndClose Then Exit Sub

                        StockLocation_DispatchPalletTab_IsInitialised = True

                    ' Neither this tab nor the file tab has filters here, so only its grid is
                    ' refreshed.
                    Case "DispatchLoadOrder"

                        If IsContentShowing Then BusinessLogic.RefreshGrids_DispatchLoadOrderTab(Nothing, Nothing)

                        If IsAbortAndClose Then Exit Sub

                    Case "DispatchOrderFile"

                        If IsContentShowing Then BusinessLogic.RefreshGrids_DispatchOrderFileTab(Nothing, Nothing)

                        If IsAbortAndClose Then Exit Sub

                        ' The file tab's permissions are recalculated after its grid refresh, just
                        ' as the main tab's are after its own.
                        BusinessLogic.DispatchOrderFile_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.ValueChange, Nothing)

                    Case Else

                End Select

                ' From here on the steps run for every tab, after its tab-specific refresh, so
                ' subtitle, state, focus, counts and traffic light reflect the newly loaded data.
                Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle

                BusinessLogic.RefreshState()

                SelectInitialControl()

                BusinessLogic.ApplyTabCount()

                BusinessLogic.ApplyTrafficLight()

                ' The application menu is refreshed only when the shared APSV setting asks for it.
                If Common.Helpers.APSV.IsRefreshMenuCount = True Then MainForm.RefreshMenuItems()

                Fields.Tabs.ResumeDrawing()

            Catch ex As GALROREN.Common.Structures.ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                ' On an abort, IsDirty is cleared and main-tab permissions are recalculated before
                ' the critical error is raised. Nothing happens here when IsNotValidation is
                ' False.
                If IsAbortAndClose AndAlso IsNotValidation Then
                    DataBinder.IsDirty = False
                    BusinessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.ValueChange, Nothing)
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try

        End Sub

        #End Region

        #Region "Get Screen View Method"

        ''' <summary>
        ''' Depends on Initialise having created the view; _view is Nothing until then.
        ''' </summary>
        Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
            Return _view.CreateScreen
        End Function

        #End Region

        #Region "Key Down Method"

        Public Overrides Sub KeyDown(key As KeyEventArgs)
            BusinessLogic.KeyDown(key)
        End Sub

        #End Region

        ''' <summary>
        ''' The guard matters because Fields is never created when Initialise denies access.
        ''' </summary>
        Public Overrides Sub SelectNext()
            If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectNext()
        End Sub

        Public Overrides Sub SelectPrevious()
            If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectPrevious()
        End Sub

        #Region "SelectInitialControl Method"

        ''' <summary>
        ''' Focuses InitialControl when it is set; otherwise the first tab-stop control in the
        ''' content panel is selected.
        ''' </summary>
        Public Overrides Sub SelectInitialControl()
            If InitialControl IsNot Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            Else : SelectFirstControl()
            End If
        End Sub

        #End Region

        #Region "GetNextControl/SelectNextControl/SelectFirstControl Methods"

        ''' <summary>
        ''' Follows the content panel's tab order from currentControl and skips controls whose
        ''' TabStop is False by calling itself again. It returns the first tab-stop control, or
        ''' Nothing. currentIndex counts the steps and limit caps them: with the defaults, the call
        ''' reaching index 51 returns Nothing, so a chain of non-tab-stop controls cannot recurse
        ''' without end.
        ''' </summary>
        Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control

            currentIndex += 1

            If currentIndex > limit Then Return Nothing

            Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

            If nextControl IsNot Nothing Then
                If nextControl.TabStop = False Then
                    Return GetNextControl(nextControl, isForward, currentIndex, limit)
                Else : Return nextControl
                End If
            End If

            ' Also reached when the panel returns no next control in that direction.
            Return Nothing

        End Function

        ''' <summary>
        ''' Unlike GetNextControl, this moves focus, wraps around, includes nested containers and
        ''' lands only on tab stops.
        ''' </summary>
        Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        Friend Sub SelectFirstControl()
            ' Starting from the panel itself selects its first tab-stop control. If that control
            ' is a NonMaskedTextBox, its selection is reset.
            Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
            If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
                DirectCast(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
            End If
        End Sub

        #End Region

    End Class
    #End Region

End Namespace
