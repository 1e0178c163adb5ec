' Drives the service contract details screen: it creates the screen's helper objects, applies
' control permissions, clears and reloads tab data, and routes keyboard and focus moves.
' Initialise must run first, because it builds the Fields, DataBinder, BusinessLogic, Controller,
' View and CustomMethods objects that every later method uses. Each helper is built with a
' reference back to this instance. ShowScreen empties the caches, filters and grids while events
' are suppressed, then calls Refresh. Refresh rebinds controls when needed, then works only on the
' selected tab: it rebuilds that tab's filters, reloads its grids and applies its permissions, and
' then updates the header, state, counts and focus. Errors in Initialise and Refresh go through
' SetAbortAndClose, and the main form is then told about the critical error.
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Namespace ServiceContract.Details

    ''' <summary>
    ''' Each helper object is created only when its variable is still Nothing. Calling Initialise
    ''' again on the same instance therefore reuses the existing helpers, while the flags below are
    ''' reset.
    ''' </summary>
    Public Class Configuration : Inherits RalnoRo.WinForms.Base.Configuration

#Region " Variables "

        Private _view As View               'Declare variable for View class instance (All the UI Resizing Code will be in this class)
        Private _dataBinder As DataBinder   'Declare variable for DataBinder class instance (All the data transfer code between the Business Objects/Collections and the Screen will be in this class)
        Private _businessLogic As BusinessLogic     'Declare variable for BusinessLogic class instance (This is where all the logic for the screen should be)
        Private _controller As Controller           'Declare variable for Controller class instance (All calls to and databinding/read for Business/Web Services will be in this class)
        ''' <summary>
        ''' Initialise calls CustomMethods.Initialise before the default tab is selected and before
        ''' the view is initialised.
        ''' </summary>
        Private _customMethods As CustomMethods

        ''' <summary>
        ''' Refresh sets this to True around each filter update and back to False afterwards. If an
        ''' exception is thrown between those two steps, the flag stays True until the next update
        ''' on any tab sets it again.
        ''' </summary>
        Public Property IsScreenTabFilterRefreshInProgress As Boolean = False   '/// to prevent select index change of screen tab filter being triggered when value set using code ///

        ''' <summary>
        ''' Each tab flag is False after Initialise. It becomes True only at the end of that tab's
        ''' branch in Refresh, after its grids have loaded without an abort. While it is False, the
        ''' tab's filters are rebuilt every time the tab refreshes.
        ''' </summary>
        Public Property ModelGroupTab_IsInitialised As Boolean = False
        Public Property ModelGroupItemTab_IsInitialised As Boolean = False
        Public Property ServiceItemTab_IsInitialised As Boolean = False
        Public Property ServiceContractItemTab_IsInitialised As Boolean = False

        ''' <summary>
        ''' Initialise assigns this with DirectCast before its Try block. An argument of another
        ''' runtime type therefore throws InvalidCastException to the caller. Refresh reads this
        ''' property on the first refresh, so it must be set by then.
        ''' </summary>
        Public Property SpawnParameters As SpawnParameters '/// property expose the shared object created by the form calling this screen ///

        Friend Property CustomMethodResult As ICustomMethodResult

        ''' <summary>
        ''' The content panel is looked up by id every time this is read. Because the result is
        ''' typed Object, calls such as ActiveControl, GetNextControl and SelectNextControl on it
        ''' are late-bound.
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

        ''' <summary>
        ''' Stays Nothing until Initialise creates it, which is why SelectNext and SelectPrevious
        ''' check it before use.
        ''' </summary>
        Friend ReadOnly Property Fields As Fields
            Get
                Return _fields

            End Get
        End Property

        ''' <summary>
        ''' Only the control's name is compared, so any focused control named "CancelButton" in the
        ''' content panel counts as the cancel button.
        ''' </summary>
        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                Return (Screen.ActiveControl.Name = "CancelButton")

            End Get
        End Property

        Friend ReadOnly Property CustomMethods As CustomMethods
            Get
                Return _customMethods

            End Get
        End Property


#End Region

#Region " Overrides "

        ''' <summary>
        ''' The steps run in a fixed order: store the spawn parameters, reset the flags and abort
        ''' state, set the names, check permission, then create and initialise the helpers. A denied
        ''' user leaves before any helper is created.
        ''' </summary>
        Public Overrides Sub Initialise(spawnParams As ISpawnParameters)
            Me.SpawnParameters = DirectCast(spawnParams, SpawnParameters)

            IsInitialised = False

            ' Resetting these makes the next Refresh of each tab rebuild its filters
            ' unconditionally.
            ModelGroupTab_IsInitialised = False
            ModelGroupItemTab_IsInitialised = False
            ServiceItemTab_IsInitialised = False
            ServiceContractItemTab_IsInitialised = False

            ' Clearing the abort state here stops an abort left over from an earlier run from
            ' making the Finally block report a new critical error.
            ClearAbortAndClose()

            ScreenName = "ServiceContract.Details"
            ScreenTitle = "Service Contract Details"

            ' This check runs before the Try block, so when access is denied neither the catch
            ' handlers nor the Finally block run.
            If WFSV.CurrentUser.SecurityContext.GetPermissionType("Service Contracts", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then AccessDenied($"User has Access Denied permission for {"Service Contracts"} Security Group", "You do not have permission to access to this screen") : Exit Sub

            Try
                ' Every helper is given Me. Fields is created first, because later steps reach it
                ' through the Fields property.
                If _fields Is Nothing Then _fields = New Fields(Me)
                If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)

                ' CustomMethods is initialised before the default tab is selected.
                _customMethods.Initialise()

                ' The default tab is chosen before the View initialises.
                Fields.Tabs.SelectDefaultTab(True)

                _view.Initialise()

            Catch ex As ScreenDataException
                ' A ScreenDataException passes its parameter text and its user-facing message
                ' through to the abort. Any other exception passes only the exception itself.
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                SetAbortAndClose(ex)

            Finally
                ' The Finally block runs on success too. It reports an error only when the abort
                ' flag was set, either by the catches above or by a helper during initialisation.
                If IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me)

            End Try

        End Sub

        ''' <summary>
        ''' Applies the stored permission type to every permission-controlled control: each input
        ''' with its label, the action buttons, each tab with its save button where it has one, and
        ''' the tab filter controls. A new control that needs permissions has no effect until it is
        ''' listed here.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()

            With Fields
                .AssetTypeNameTextBox.ControlPermissions.ApplyPermissionType()
                .AssetTypeNameTextBox_Label.ControlPermissions.ApplyPermissionType()

                .ClientNameTextBox.ControlPermissions.ApplyPermissionType()
                .ClientNameTextBox_Label.ControlPermissions.ApplyPermissionType()

                .ConfirmedTextTextBox.ControlPermissions.ApplyPermissionType()
                .ConfirmedTextTextBox_Label.ControlPermissions.ApplyPermissionType()

                .IsActiveCheckBox.ControlPermissions.ApplyPermissionType()
                .IsActiveCheckBox_Label.ControlPermissions.ApplyPermissionType()

                .IsAllAssetModelCheckBox.ControlPermissions.ApplyPermissionType()
                .IsAllAssetModelCheckBox_Label.ControlPermissions.ApplyPermissionType()

                .IsDefaultCheckBox.ControlPermissions.ApplyPermissionType()
                .IsDefaultCheckBox_Label.ControlPermissions.ApplyPermissionType()

                .NotesTextBox.ControlPermissions.ApplyPermissionType()
                .NotesTextBox_Label.ControlPermissions.ApplyPermissionType()

                .SalesOrderLineCountTextBox.ControlPermissions.ApplyPermissionType()
                .SalesOrderLineCountTextBox_Label.ControlPermissions.ApplyPermissionType()

                .ServiceContractAssignmentCountTextBox.ControlPermissions.ApplyPermissionType()
                .ServiceContractAssignmentCountTextBox_Label.ControlPermissions.ApplyPermissionType()

                .ServiceContractNameTextBox.ControlPermissions.ApplyPermissionType()
                .ServiceContractNameTextBox_Label.ControlPermissions.ApplyPermissionType()

                .ServiceContractRefTextBox.ControlPermissions.ApplyPermissionType()
                .ServiceContractRefTextBox_Label.ControlPermissions.ApplyPermissionType()

                .ServiceContractStatusNameTextBox.ControlPermissions.ApplyPermissionType()
                .ServiceContractStatusNameTextBox_Label.ControlPermissions.ApplyPermissionType()

                .ServiceTypeNameTextBox.ControlPermissions.ApplyPermissionType()
                .ServiceTypeNameTextBox_Label.ControlPermissions.ApplyPermissionType()

                .StoreAfterDaysTextBox.ControlPermissions.ApplyPermissionType()
                .StoreAfterDaysTextBox_Label.ControlPermissions.ApplyPermissionType()

                .IsAssetModelReqCheckBox.ControlPermissions.ApplyPermissionType()
                .IsAssetModelReqCheckBox_Label.ControlPermissions.ApplyPermissionType()

                .IsAutoDestructionApprovedOnCheckInCheckBox.ControlPermissions.ApplyPermissionType()
                .IsAutoDestructionApprovedOnCheckInCheckBox_Label.ControlPermissions.ApplyPermissionType()

                .IsAutoDestructionApprovedOnRepatAllOwnerExpiredCheckBox.ControlPermissions.ApplyPermissionType()
                .IsAutoDestructionApprovedOnRepatAllOwnerExpiredCheckBox_Label.ControlPermissions.ApplyPermissionType()

                .IsBadgeClientReqCheckBox.ControlPermissions.ApplyPermissionType()
                .IsBadgeClientReqCheckBox_Label.ControlPermissions.ApplyPermissionType()

                .IsCannibalisePartsCheckBox.ControlPermissions.ApplyPermissionType()
                .IsCannibalisePartsCheckBox_Label.ControlPermissions.ApplyPermissionType()

                .IsCheckInPhotoReqCheckBox.ControlPermissions.ApplyPermissionType()
                .IsCheckInPhotoReqCheckBox_Label.ControlPermissions.ApplyPermissionType()

                .IsDestructionApprovalDuringProcessingCheckBox.ControlPermissions.ApplyPermissionType()
                .IsDestructionApprovalDuringProcessingCheckBox_Label.ControlPermissions.ApplyPermissionType()

                .IsInServiceTestingCheckBox.ControlPermissions.ApplyPermissionType()
                .IsInServiceTestingCheckBox_Label.ControlPermissions.ApplyPermissionType()

                .IsLabelClientReqCheckBox.ControlPermissions.ApplyPermissionType()
                .IsLabelClientReqCheckBox_Label.ControlPermissions.ApplyPermissionType()

                .IsManufacturerReqCheckBox.ControlPermissions.ApplyPermissionType()
                .IsManufacturerReqCheckBox_Label.ControlPermissions.ApplyPermissionType()

                .IsManufacturerSerialNoReqCheckBox.ControlPermissions.ApplyPermissionType()
                .IsManufacturerSerialNoReqCheckBox_Label.ControlPermissions.ApplyPermissionType()

                .IsManufactureYearReqCheckBox.ControlPermissions.ApplyPermissionType()
                .IsManufactureYearReqCheckBox_Label.ControlPermissions.ApplyPermissionType()

                .IsModuleSerialNoReqCheckBox.ControlPermissions.ApplyPermissionType()
                .IsModuleSerialNoReqCheckBox_Label.ControlPermissions.ApplyPermissionType()

                .IsRHDCheckBox.ControlPermissions.ApplyPermissionType()
                .IsRHDCheckBox_Label.ControlPermissions.ApplyPermissionType()

                .IsSIMRecoveryAtDestructionCheckBox.ControlPermissions.ApplyPermissionType()
                .IsSIMRecoveryAtDestructionCheckBox_Label.ControlPermissions.ApplyPermissionType()

                .IsUseCase4CheckBox.ControlPermissions.ApplyPermissionType()
                .IsUseCase4CheckBox_Label.ControlPermissions.ApplyPermissionType()

                .FileListBox.ControlPermissions.ApplyPermissionType()
                .FileListBox_Label.ControlPermissions.ApplyPermissionType()

                .DeleteButton.ControlPermissions.ApplyPermissionType()
                .ConfirmServiceContractButton.ControlPermissions.ApplyPermissionType()
                .ExportServiceItemReportButton.ControlPermissions.ApplyPermissionType()

                .Main_ViewServiceContractAssignmentButton.ControlPermissions.ApplyPermissionType()
                .Main_ViewAssetButton.ControlPermissions.ApplyPermissionType()

                .ServiceItem_AddServiceItemButton.ControlPermissions.ApplyPermissionType()
                .ServiceItem_EditServiceItem_CopyButton.ControlPermissions.ApplyPermissionType()

                .ServiceContractItem_EditExcelImport_ServiceContractItemButton.ControlPermissions.ApplyPermissionType()
                .ServiceContractItem_EditExcelImport_ServiceContractItem_RemoveButton.ControlPermissions.ApplyPermissionType()
                .ServiceContractItem_EditServiceContractItemImportButton.ControlPermissions.ApplyPermissionType()
                .ServiceContractItem_ExportServiceContractItemButton.ControlPermissions.ApplyPermissionType()

                .MainTab.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
                .ServiceContract_CheckInTab.ControlPermissions.ApplyPermissionType()
                .ServiceContract_CheckInSaveButton.ControlPermissions.ApplyPermissionType()
                .ServiceContractModelTab.ControlPermissions.ApplyPermissionType()
                .ServiceContractModelSaveButton.ControlPermissions.ApplyPermissionType()
                .ModelGroupTab.ControlPermissions.ApplyPermissionType()
                .ModelGroupSaveButton.ControlPermissions.ApplyPermissionType()
                .ModelGroupItemTab.ControlPermissions.ApplyPermissionType()
                .ModelGroupItemSaveButton.ControlPermissions.ApplyPermissionType()
                .ServiceItemTab.ControlPermissions.ApplyPermissionType()
                .ServiceItemSaveButton.ControlPermissions.ApplyPermissionType()
                .ServiceContractItemTab.ControlPermissions.ApplyPermissionType()
                .ServiceContractFileTab.ControlPermissions.ApplyPermissionType()
                .ServiceContractFileSaveButton.ControlPermissions.ApplyPermissionType()

                '/// screen tab filters ///
                .ModelGroup_IsActiveFilterCheckBox.ControlPermissions.ApplyPermissionType()
                .ModelGroupItem_ModelGroupIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ServiceItem_ServiceItemTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ServiceItem_IsActiveFilterCheckBox.ControlPermissions.ApplyPermissionType()
                .ServiceContractItem_IsActiveFilterCheckBox.ControlPermissions.ApplyPermissionType()
                .ServiceContractItem_IsNotActiveFilterCheckBox.ControlPermissions.ApplyPermissionType()
            End With

        End Sub

        ''' <summary>
        ''' Suspends tab drawing and leaves the matching ResumeDrawing to the end of Refresh.
        ''' IsInitialised is not reset here. On a repeat call, Refresh therefore rebinds controls
        ''' only if the binder is dirty or the screen data is invalid.
        ''' </summary>
        Public Overrides Sub ShowScreen()
            Fields.Tabs.SuspendDrawing()

            '/// clear the cache and grids of all data before recreating screen as this can be called by tab process when screen is still open ///
            WFSV.IsSuppressEvents = True

            SCREENDATA.CacheItem = Nothing                     '/// Set to nothing before referencing for screen ///

            '====== screen tab filters ======
            Fields.ModelGroup_IsServiceContractModelGroupFilter = False
            Fields.ModelGroup_IsActiveFilterCheckBox.IsChecked = False
            TAB_MODELGROUPITEM_FILTER_DATA.ModelGroupID_CACHEITEM = Nothing
            Fields.ModelGroupItem_ModelGroupIDFilterComboBox.SelectedValue = Nothing
            Fields.ModelGroupItem_IsServiceContractModelGroupFilter = False
            TAB_SERVICEITEM_FILTER_DATA.ServiceItemTypeID_CACHEITEM = Nothing
            Fields.ServiceItem_ServiceItemTypeIDFilterComboBox.SelectedValue = Nothing
            Fields.ServiceItem_IsActiveFilterCheckBox.IsChecked = False
            Fields.ServiceContractItem_IsActiveFilterCheckBox.IsChecked = False
            Fields.ServiceContractItem_IsNotActiveFilterCheckBox.IsChecked = False

            '====== screen tabs ======

            SERVICECONTRACTMODELGRID_DATA.CacheItem = Nothing
            ' Each grid's lookup caches are cleared along with its main cache, so the lookup lists
            ' are loaded again the next time the grid refreshes.
            SERVICECONTRACTMODELGRID_DATA.AssetModelID_CACHEITEM = Nothing
            ' The grid is emptied as well as its cache, so no rows from an earlier contract remain
            ' visible before the reload.
            Fields.ServiceContractModelGrid.Clear()

            MODELGROUPGRID_DATA.CacheItem = Nothing
            Fields.ModelGroupGrid.Clear()

            MODELGROUPITEMGRID_DATA.CacheItem = Nothing
            MODELGROUPITEMGRID_DATA.ModelGroupID_CACHEITEM = Nothing
            MODELGROUPITEMGRID_DATA.AssetModelID_CACHEITEM = Nothing
            Fields.ModelGroupItemGrid.Clear()

            SERVICEITEMGRID_DATA.CacheItem = Nothing
            SERVICEITEMGRID_DATA.ChildCacheItem = Nothing
            Fields.ServiceItemGrid.Clear()

            SERVICECONTRACTITEMGRID_DATA.CacheItem = Nothing
            Fields.ServiceContractItemGrid.Clear()

            SERVICECONTRACTFILEGRID_DATA.CacheItem = Nothing
            Fields.ServiceContractFileGrid.Clear()

            WFSV.IsSuppressEvents = False

            ' Refresh is called while IsInitialised still holds the value set by Initialise. On
            ' first show it is False, so every first-time step in Refresh runs: control binding,
            ' drag-drop setup and the tab chosen by the spawn parameters.
            Refresh()

            ' Control initial values are recorded only after Refresh has filled the controls.
            DataBinder.SetControlInitialValues()

            ' IsInitialised becomes True only here, so the first-time steps in Refresh do not run
            ' again when later refreshes happen while the screen stays open.
            IsInitialised = True

        End Sub

        Public Overrides Sub Refresh()
            Try
                Fields.Tabs.SuspendDrawing()

                ' Controls are rebound on first show, when the binder reports unsaved changes, or
                ' when SCREENDATA is not valid. In every other case the bound values are left as
                ' they are.
                If IsInitialised = False OrElse _dataBinder.IsDirty OrElse SCREENDATA.IsValid = False Then
                    _dataBinder.RefreshControls()
                End If

                IsContentShowing = True  '/// prevent the refresh controls from being run as many times as called ///


                ' Drag-drop is set up only on the first refresh, because IsInitialised turns True
                ' at the end of ShowScreen.
                If IsInitialised = False Then
                    _businessLogic.InitialiseDragDrop()

                End If

                ' When the caller asked for the model group item tab, that tab is selected. If a
                ' model group ID was passed, it is preset into the tab's filter combobox while the
                ' filter-refresh flag is raised.
                If IsInitialised = False AndAlso SpawnParameters.IsModelGroupItemTab Then
                    Fields.Tabs.SelectTab("ModelGroupItem")

                    IsScreenTabFilterRefreshInProgress = True

                    If SpawnParameters.ModelGroupItem_ModelGroupID IsNot Nothing Then
                        Fields.ModelGroupItem_ModelGroupIDFilterComboBox.SelectedValue = SpawnParameters.ModelGroupItem_ModelGroupID
                    End If

                    IsScreenTabFilterRefreshInProgress = False

                End If

                ' When the caller asked for the service contract item tab, that tab is selected.
                ' No filter value is preset here.
                If IsInitialised = False AndAlso SpawnParameters.IsServiceContractItemTab Then
                    Fields.Tabs.SelectTab("ServiceContractItem")

                    IsScreenTabFilterRefreshInProgress = True

                    IsScreenTabFilterRefreshInProgress = False

                End If

                ' The caption is reset each refresh and then switched by the confirmed state. For
                ' example, a confirmed contract shows "Un-confirm" and an unconfirmed one shows
                ' "Confirm".
                Fields.ConfirmServiceContractButton.Caption = "Confirm"

                If Fields.IsConfirmed Then Fields.ConfirmServiceContractButton.Caption = "Un-confirm"


                ' Only the selected tab is reloaded; the other tabs load when they are selected. A
                ' typical branch does four things in order: rebuild its filters if needed, reload
                ' its grids, stop if they aborted, then apply permissions and mark the tab
                ' initialised.
                Select Case Fields.Tabs.SelectedTab
                    Case "Main"
                        _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Screen)

                    Case "ServiceContract_CheckIn"
                        _businessLogic.ServiceContract_CheckIn_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Screen)

                    Case "ServiceContractModel"
                        If IsContentShowing Then _businessLogic.RefreshGrids_ServiceContractModelTab(Nothing, Nothing)

                        ' A grid refresh can set the abort state without throwing. Exit Sub then
                        ' skips the remaining steps, but the Finally block still handles the
                        ' abort.
                        If IsAbortAndClose Then Exit Sub

                        _businessLogic.ServiceContractModel_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Screen)

                    Case "ModelGroup"
                        IsScreenTabFilterRefreshInProgress = True
                        ' Filters are rebuilt when the tab has not been initialised yet or when
                        ' the filter data no longer matches the controls held in Fields.
                        If ModelGroupTab_IsInitialised = False OrElse TAB_MODELGROUP_FILTER_DATA.IsValid(Fields) = False Then _dataBinder.RefreshTabFilters_ModelGroupTab()
                        IsScreenTabFilterRefreshInProgress = False

                        If IsContentShowing Then _businessLogic.RefreshGrids_ModelGroupTab(Nothing, Nothing)

                        If IsAbortAndClose Then Exit Sub

                        _businessLogic.ModelGroup_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Screen)
                        ' The flag is set only after a successful load. A first load that aborts
                        ' leaves it False, so the filters are rebuilt next time.
                        ModelGroupTab_IsInitialised = True

                    Case "ModelGroupItem"
                        IsScreenTabFilterRefreshInProgress = True
                        If ModelGroupItemTab_IsInitialised = False OrElse TAB_MODELGROUPITEM_FILTER_DATA.IsValid(Fields) = False Then _dataBinder.RefreshTabFilters_ModelGroupItemTab()
                        IsScreenTabFilterRefreshInProgress = False

                        If IsContentShowing Then _businessLogic.RefreshGrids_ModelGroupItemTab(Nothing, Nothing)

                        If IsAbortAndClose Then Exit Sub

                        _businessLogic.ModelGroupItem_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Screen)
                        ModelGroupItemTab_IsInitialised = True

                    Case "ServiceItem"
                        IsScreenTabFilterRefreshInProgress = True
                        ' When the filters do not need a full rebuild, the service item type
                        ' filter is still compared with
                        ' FilterAutoPopulateHelper.ServiceItemTypeID. For example, if the combobox
                        ' holds 3 and the helper holds 5, the combobox is set to 5 and the grid
                        ' cache is cleared so the grid reloads for 5. If both hold 5, neither
                        ' changes.
                        If ServiceItemTab_IsInitialised = False OrElse TAB_SERVICEITEM_FILTER_DATA.IsValid(Fields) = False Then
                            _dataBinder.RefreshTabFilters_ServiceItemTab()

                        Else
                            '/// ensure again in case this was set to nothing if the service item type value is not in combobox values //
                            If Not Fields.ServiceItem_ServiceItemTypeIDFilterComboBox.SelectedValue.Equals(GALROREN.Common.Helpers.FilterAutoPopulateHelper.ServiceItemTypeID) Then '/// if ServiceItemType is not equal then refresh grid otherwise the same so leave alone ///
                                Fields.ServiceItem_ServiceItemTypeIDFilterComboBox.SelectedValue = GALROREN.Common.Helpers.FilterAutoPopulateHelper.ServiceItemTypeID
                                SERVICEITEMGRID_DATA.CacheItem = Nothing

                            End If

                        End If

                        IsScreenTabFilterRefreshInProgress = False

                        If IsContentShowing Then _businessLogic.RefreshGrids_ServiceItemTab(Nothing, Nothing)

                        If IsAbortAndClose Then Exit Sub

                        _businessLogic.ServiceItem_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Screen)
                        ServiceItemTab_IsInitialised = True

                    ' Follows the same pattern as the other filtered tabs, but this branch applies
                    ' no control permissions.
                    Case "ServiceContractItem"
                        IsScreenTabFilterRefreshInProgress = True
                        If ServiceContractItemTab_IsInitialised = False OrElse TAB_SERVICECONTRACTITEM_FILTER_DATA.IsValid(Fields) = False Then _dataBinder.RefreshTabFilters_ServiceContractItemTab()
                        IsScreenTabFilterRefreshInProgress = False

                        If IsContentShowing Then _businessLogic.RefreshGrids_ServiceContractItemTab(Nothing, Nothing)

                        If IsAbortAndClose Then Exit Sub

                        ServiceContractItemTab_IsInitialised = True

                    ' This tab has no filters and no initialised flag, so only its grid and
                    ' permissions are refreshed.
                    Case "ServiceContractFile"
                        If IsContentShowing Then _businessLogic.RefreshGrids_ServiceContractFileTab(Nothing, Nothing)

                        If IsAbortAndClose Then Exit Sub

                        _businessLogic.ServiceContractFile_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Screen)

                End Select

                ' The header subtitle is recalculated by the DataBinder on every refresh.
                Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle

                ' These screen-wide steps run after the tab-specific work, so state, focus, tab
                ' counts and the traffic light all reflect the data just loaded.
                _businessLogic.RefreshState()

                SelectInitialControl()

                _businessLogic.ApplyTabCount()

                _businessLogic.ApplyTrafficLight()

                If APSV.IsRefreshMenuCount Then My.Forms.MainForm.RefreshMenuItems()  '/// refresh the main menu if do not have access to this screen ///

                Fields.Tabs.ResumeDrawing()

            Catch ex As ScreenDataException
                ' Handles errors the same way as Initialise. Aborts set inside the Try block,
                ' including the early exits after grid refreshes, reach the Finally block below.
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                SetAbortAndClose(ex)

            Finally
                ' On an abort where IsNotValidation is True, the dirty flag is cleared and the
                ' main tab permissions are reapplied before the error is reported. An abort where
                ' IsNotValidation is False skips all of this.
                If IsAbortAndClose AndAlso IsNotValidation Then
                    DataBinder.IsDirty = False

                    BusinessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Screen)

                    My.Forms.MainForm.ScreenCriticalError(Me)

                End If

            End Try

        End Sub

        ''' <summary>
        ''' Builds the screen layout through the View, so Initialise must already have created
        ''' _view.
        ''' </summary>
        Public Overrides Function GetScreenView() As LayoutPanel
            Return _view.CreateScreen()

        End Function

        ''' <summary>
        ''' Key presses are passed straight to BusinessLogic, which owns the screen's keyboard
        ''' behaviour.
        ''' </summary>
        Public Overrides Sub KeyDown(key As KeyEventArgs)
            _businessLogic.KeyDown(key)

        End Sub

        ''' <summary>
        ''' Moves to the next tab; it does nothing before Initialise has created Fields.
        ''' </summary>
        Public Overrides Sub SelectNext()
            If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectNext()

        End Sub

        Public Overrides Sub SelectPrevious()
            If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectPrevious()

        End Sub

        ''' <summary>
        ''' A preset InitialControl is both focused and selected. When there is none, focus goes to
        ''' the first tab stop in the content panel.
        ''' </summary>
        Public Overrides Sub SelectInitialControl()
            If InitialControl IsNot Nothing Then
                InitialControl.Focus()
                InitialControl.Select()

            Else
                SelectFirstControl()

            End If

        End Sub

        ''' <summary>
        ''' Works recursively. Each call adds 1 to currentIndex, asks the panel for the control
        ''' after the current one, and recurses from it when that control is not a tab stop. From
        ''' the default index 0 there are at most 50 lookups: the call that raises the index to 51
        ''' returns Nothing. Nothing is also returned when the panel reports no next control.
        ''' </summary>
        Friend Overloads Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
            '/// this will find the next control that has TabStop as true  - mainly used to find next textbox as these are the tabbable contorols rather stick or movable datachoixer ///

            currentIndex += 1
            If currentIndex > limit Then Return Nothing  '/// fail safe to prevent inifnite loop ///

            Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

            If nextControl IsNot Nothing AndAlso nextControl.TabStop = False Then Return GetNextControl(currentControl:=nextControl, isForward:=isForward, currentIndex:=currentIndex, limit:=limit)

            Return nextControl

        End Function

        Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
            ' Only tab stops are considered, child containers are searched, and the search wraps
            ' from the last control back to the first.
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)

        End Sub

        Friend Sub SelectFirstControl()
            ' Passing the panel itself as the starting control selects the first tab stop inside
            ' it. If that control is a NonMaskedTextBox, its text selection is reset afterwards.
            Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
            If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then DirectCast(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()

        End Sub

#End Region

    End Class

End Namespace
