' Sets up and drives the Client Details screen by checking the "Clients" security group and wiring
' together the fields, custom methods, data binder, business logic, controller and view, each of
' which gets this configuration. Initialise must run first: it builds those helpers once, picks
' the default tab and lays out the view. ShowScreen then clears cached lookup data, filters and
' grids with events suppressed, runs Refresh, applies initial control values and marks the screen
' initialised. Refresh reloads bound controls only when needed, then dispatches on the selected
' tab to rebuild filters, reload that tab's grids and reapply its permissions. Per-tab flags make
' each filtered tab rebuild its filter controls on its first visit after Initialise. Failures in
' Initialise and Refresh go through SetAbortAndClose and are reported to
' MainForm.ScreenCriticalError from a Finally block.
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Constants.View
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports GALROREN.Main.Context
Imports GALROREN.Main.Screens.Base.Collections
Imports GALROREN.Main.Screens.Client.Details.DataHelpers
Imports GALROREN.Main.Screens.Client.Details.Structures
Imports Telerik.WinControls.UI

Namespace Client.Details
    ''' <summary>
    ''' Screen-specific subclass of the shared WinForms configuration; it overrides the base
    ''' lifecycle hooks and owns the helper objects that the screen's other classes reach through
    ''' it.
    ''' </summary>
    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration


#Region " Class Props "
        ''' <summary>
        ''' The helper instances are created lazily in Initialise and kept across later Initialise
        ''' calls, so they are built once per configuration object and then reused.
        ''' </summary>
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Private _customMethods As CustomMethods

        ''' <summary>
        ''' True only while Refresh is repopulating a tab's filter controls through a
        ''' DataBinder.RefreshTabFilters_* call, and reset to False right after that call returns.
        ''' </summary>
        Property IsScreenTabFilterRefreshInProgress As Boolean = False

        ''' <summary>
        ''' One flag per filtered tab. Initialise clears all six and ShowScreen does not touch them.
        ''' Refresh sets a flag only after that tab's grids and permissions have been refreshed
        ''' without an abort. While a flag is False, that tab's filters are rebuilt whatever state
        ''' its filter data is in.
        ''' </summary>
        Public Property ClientInvoiceLineTypeTab_IsInitialised As Boolean = False
        Public Property ClientInvoiceGroupTab_IsInitialised As Boolean = False
        Public Property ModelGroup_ForeignAssetTab_IsInitialised As Boolean = False
        Public Property ModelGroupItem_ForeignAssetTab_IsInitialised As Boolean = False
        Public Property ModelGroup_RepatAssetTab_IsInitialised As Boolean = False
        Public Property ModelGroupItem_RepatAssetTab_IsInitialised As Boolean = False

        ''' <summary>
        ''' Holds the argument passed to Initialise; it is assigned before the permission check, so
        ''' it is set even when access is denied.
        ''' </summary>
        Property SpawnParameters As SpawnParameters

        Friend Property CustomMethodResult As ICustomMethodResult
#End Region




#Region " Relative Properties "
        ''' <summary>
        ''' Looks up the content panel by id on every access. The result is typed Object, so calls
        ''' made through it, such as ActiveControl, GetNextControl and SelectNextControl, are
        ''' late-bound and resolved at run time.
        ''' </summary>
        Friend ReadOnly Property Screen As Object
            Get
                Return Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing)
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
        ''' Returns _fields, which is Nothing until Initialise gets past the permission check; on a
        ''' first Initialise that is denied, Fields stays Nothing.
        ''' </summary>
        Friend ReadOnly Property Fields As Fields
            Get
                Return _fields
            End Get
        End Property

        ''' <summary>
        ''' True only when the content panel's active control is named exactly "CancelButton"; the
        ''' check uses the control's Name, not its type or caption.
        ''' </summary>
        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                Return Me.Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property


        Friend ReadOnly Property CustomMethods As CustomMethods
            Get
                Return _customMethods
            End Get
        End Property

#End Region


        ''' <summary>
        ''' Resets per-run state, checks security, builds the helper objects, then lets the custom
        ''' methods, tab selection and view set themselves up. ShowScreen relies on the objects
        ''' created here.
        ''' </summary>
        Public Overrides Sub Initialise(parameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

            Me.SpawnParameters = parameters

            ' With this False, the next Refresh calls DataBinder.RefreshControls even if the
            ' binder is clean and SCREENDATA is valid. ShowScreen sets it back to True only after
            ' its own Refresh has finished.
            Me.IsInitialised = False

            ' Clearing these forces every filtered tab to rebuild its filter controls the first
            ' time Refresh handles it after this Initialise.
            Me.ClientInvoiceLineTypeTab_IsInitialised = False
            Me.ClientInvoiceGroupTab_IsInitialised = False
            Me.ModelGroup_ForeignAssetTab_IsInitialised = False
            Me.ModelGroupItem_ForeignAssetTab_IsInitialised = False
            Me.ModelGroup_RepatAssetTab_IsInitialised = False
            Me.ModelGroupItem_RepatAssetTab_IsInitialised = False

            ' Clears any abort recorded earlier, so the Finally block below reports only failures
            ' raised during this call.
            Me.ClearAbortAndClose()

            Me.ScreenName = "Client.Details"
            Me.ScreenTitle = "Client Details"

            ' This check sits outside the Try, so a denied user gets AccessDenied and the Sub
            ' returns. No helpers are created in that case and the Finally block does not run.
            Const RQD_SEC_Grp_NME_CONST As String = "Clients"
            If WFSV.CurrentUser.SecurityContext.GetPermissionType(RQD_SEC_Grp_NME_CONST, False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
                Me.AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", RQD_SEC_Grp_NME_CONST), "You do not have permission to access to this screen", "Initialise")
                Exit Sub
            End If

            Try
                ' Each helper is constructed only when its field is still Nothing. Calling
                ' Initialise again reuses the existing objects and only reruns the initialisation
                ' steps below.
                If _fields Is Nothing Then
                    _fields = New Fields(Me)
                End If
                If _customMethods Is Nothing Then
                    _customMethods = New CustomMethods(Me)
                End If
                If _dataBinder Is Nothing Then
                    _dataBinder = New DataBinder(Me)
                End If
                If _businessLogic Is Nothing Then
                    _businessLogic = New BusinessLogic(Me)
                End If
                If _controller Is Nothing Then
                    _controller = New Controller(Me)
                End If
                If _view Is Nothing Then
                    _view = New View(Me)
                End If

                ' Runs after every helper exists, because each helper was constructed with this
                ' configuration and may be reached from the others during setup.
                _customMethods.Initialise()

                ' Ensures Tabs.SelectedTab has a value before Refresh switches on it.
                Me.Fields.Tabs.SelectDefaultTab(True)

                _view.Initialise()  ' yes, call to "set" the child controls to position in panel

            Catch be As ScreenDataException
                Me.SetAbortAndClose(be, be.Message, be.ParameterText, be.UserErrorMessage, Nothing)
            Catch ex As Exception
                Me.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
            Finally
                ' Runs after success or either catch, but reports to MainForm only when
                ' SetAbortAndClose has raised the abort flag.
                If Me.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub


        ''' <summary>
        ''' Calls ApplyPermissionType on the ControlPermissions of each listed control: data
        ''' controls with their labels, action buttons, each tab with its save button, and the tab
        ''' filter controls. A control left out of this list gets no initial permission applied
        ''' here. This goes through Fields, so it needs Initialise to have created it.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()

            With Me.Fields

                .ClientNameTextBox.ControlPermissions.ApplyPermissionType()
                .ClientNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ClientRefTextBox.ControlPermissions.ApplyPermissionType()
                .ClientRefTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ClientTextTextBox.ControlPermissions.ApplyPermissionType()
                .ClientTextTextBox_Label.ControlPermissions.ApplyPermissionType()
                .HasActiveConfirmedServiceContractCheckBox.ControlPermissions.ApplyPermissionType()
                .HasActiveConfirmedServiceContractCheckBox_Label.ControlPermissions.ApplyPermissionType()
                .HasServiceContractCheckBox.ControlPermissions.ApplyPermissionType()
                .HasServiceContractCheckBox_Label.ControlPermissions.ApplyPermissionType()
                .IsActiveCheckBox.ControlPermissions.ApplyPermissionType()
                .IsActiveCheckBox_Label.ControlPermissions.ApplyPermissionType()
                .IsForeignAssetCheckInPhotoReqCheckBox.ControlPermissions.ApplyPermissionType()
                .IsForeignAssetCheckInPhotoReqCheckBox_Label.ControlPermissions.ApplyPermissionType()
                .IsMixedRepatStockCageCheckBox.ControlPermissions.ApplyPermissionType()
                .IsMixedRepatStockCageCheckBox_Label.ControlPermissions.ApplyPermissionType()
                .KeyContactEmailTextBox.ControlPermissions.ApplyPermissionType()
                .KeyContactEmailTextBox_Label.ControlPermissions.ApplyPermissionType()
                .KeyContactNameTextBox.ControlPermissions.ApplyPermissionType()
                .KeyContactNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .KeyContactPhoneTextBox.ControlPermissions.ApplyPermissionType()
                .KeyContactPhoneTextBox_Label.ControlPermissions.ApplyPermissionType()
                .TrackingCodePrefixTextBox.ControlPermissions.ApplyPermissionType()
                .TrackingCodePrefixTextBox_Label.ControlPermissions.ApplyPermissionType()
                .Address1TextBox.ControlPermissions.ApplyPermissionType()
                .Address1TextBox_Label.ControlPermissions.ApplyPermissionType()
                .Address2TextBox.ControlPermissions.ApplyPermissionType()
                .Address3TextBox.ControlPermissions.ApplyPermissionType()
                .CountyTextBox.ControlPermissions.ApplyPermissionType()
                .CountyTextBox_Label.ControlPermissions.ApplyPermissionType()
                .PostcodeTextBox.ControlPermissions.ApplyPermissionType()
                .PostcodeTextBox_Label.ControlPermissions.ApplyPermissionType()
                .TownTextBox.ControlPermissions.ApplyPermissionType()
                .TownTextBox_Label.ControlPermissions.ApplyPermissionType()
                .AccountManagerUIDComboBox.ControlPermissions.ApplyPermissionType()
                .AccountManagerUIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .CreditDaysTextBox.ControlPermissions.ApplyPermissionType()
                .CreditDaysTextBox_Label.ControlPermissions.ApplyPermissionType()
                .DefaultClientInvoiceGroupTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                .DefaultClientInvoiceGroupTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .InvoiceFooterTextTextBox.ControlPermissions.ApplyPermissionType()
                .InvoiceFooterTextTextBox_Label.ControlPermissions.ApplyPermissionType()
                .InvoiceFrequencyIDComboBox.ControlPermissions.ApplyPermissionType()
                .InvoiceFrequencyIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .IsInvoiceByInvoiceTypeCheckBox.ControlPermissions.ApplyPermissionType()
                .IsInvoiceByInvoiceTypeCheckBox_Label.ControlPermissions.ApplyPermissionType()
                .IsPORefReqCheckBox.ControlPermissions.ApplyPermissionType()
                .IsPORefReqCheckBox_Label.ControlPermissions.ApplyPermissionType()
                .StatementApprovalFinalLimitDaysTextBox.ControlPermissions.ApplyPermissionType()
                .StatementApprovalFinalLimitDaysTextBox_Label.ControlPermissions.ApplyPermissionType()
                .StatementApprovalWarningDaysTextBox.ControlPermissions.ApplyPermissionType()
                .StatementApprovalWarningDaysTextBox_Label.ControlPermissions.ApplyPermissionType()

                .DeleteButton.ControlPermissions.ApplyPermissionType()
                .Main_EditAddressButton.ControlPermissions.ApplyPermissionType()
                .Main_ViewServiceContractButton.ControlPermissions.ApplyPermissionType()
                .Contact_AddContactButton.ControlPermissions.ApplyPermissionType()
                .ClientInvoiceLineType_SelectAllButton.ControlPermissions.ApplyPermissionType()
                .ClientInvoiceLineType_DeselectAllButton.ControlPermissions.ApplyPermissionType()
                .ClientAssetType_SelectAllButton.ControlPermissions.ApplyPermissionType()
                .ClientAssetType_DeselectAllButton.ControlPermissions.ApplyPermissionType()

                .MainTab.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
                .ContactTab.ControlPermissions.ApplyPermissionType()
                .ContactSaveButton.ControlPermissions.ApplyPermissionType()
                .InvoiceSettingsTab.ControlPermissions.ApplyPermissionType()
                .InvoiceSettingsSaveButton.ControlPermissions.ApplyPermissionType()
                .ClientInvoiceLineTypeTab.ControlPermissions.ApplyPermissionType()
                .ClientInvoiceLineTypeSaveButton.ControlPermissions.ApplyPermissionType()
                .ClientInvoiceGroupTab.ControlPermissions.ApplyPermissionType()
                .ClientInvoiceGroupSaveButton.ControlPermissions.ApplyPermissionType()
                .ClientAssetModelTab.ControlPermissions.ApplyPermissionType()
                .ClientAssetModelSaveButton.ControlPermissions.ApplyPermissionType()
                .ClientBadgeLabelTab.ControlPermissions.ApplyPermissionType()
                .ClientBadgeLabelSaveButton.ControlPermissions.ApplyPermissionType()
                .ClientAssetTypeTab.ControlPermissions.ApplyPermissionType()
                .ClientAssetTypeSaveButton.ControlPermissions.ApplyPermissionType()
                .ModelGroup_ForeignAssetTab.ControlPermissions.ApplyPermissionType()
                .ModelGroup_ForeignAssetSaveButton.ControlPermissions.ApplyPermissionType()
                .ModelGroupItem_ForeignAssetTab.ControlPermissions.ApplyPermissionType()
                .ModelGroupItem_ForeignAssetSaveButton.ControlPermissions.ApplyPermissionType()
                .ModelGroup_RepatAssetTab.ControlPermissions.ApplyPermissionType()
                .ModelGroup_RepatAssetSaveButton.ControlPermissions.ApplyPermissionType()
                .ModelGroupItem_RepatAssetTab.ControlPermissions.ApplyPermissionType()
                .ModelGroupItem_RepatAssetSaveButton.ControlPermissions.ApplyPermissionType()

                .ClientInvoiceLineType_IsSelectedFilterCheckBox.ControlPermissions.ApplyPermissionType()
                .ClientInvoiceGroup_IsActiveFilterCheckBox.ControlPermissions.ApplyPermissionType()
                .ModelGroup_ForeignAsset_IsActiveFilterCheckBox.ControlPermissions.ApplyPermissionType()
                .ModelGroupItem_ForeignAsset_AssetTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ModelGroupItem_ForeignAsset_ModelGroupIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ModelGroupItem_ForeignAsset_IsNotDefaultFilterCheckBox.ControlPermissions.ApplyPermissionType()
                .ModelGroup_RepatAsset_IsActiveFilterCheckBox.ControlPermissions.ApplyPermissionType()
                .ModelGroupItem_RepatAsset_AssetTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ModelGroupItem_RepatAsset_ModelGroupIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ModelGroupItem_RepatAsset_IsNotDefaultFilterCheckBox.ControlPermissions.ApplyPermissionType()

            End With
        End Sub


        ''' <summary>
        ''' Returns the screen to an empty state, then loads it. Every grid and its cached data are
        ''' cleared, every tab filter is unchecked or unselected, and lookup caches are emptied
        ''' before Refresh repopulates what the selected tab needs.
        ''' </summary>
        Public Overrides Sub ShowScreen()

            ' The matching ResumeDrawing is the one at the end of Refresh's Try block, which the
            ' Refresh call below reaches on success.
            Me.Fields.Tabs.SuspendDrawing()

            ' Events stay suppressed for every reset below and are lifted before Refresh, so the
            ' Refresh call runs with events enabled.
            WFSV.IsSuppressEvents = True

            ' The INFO note in Refresh links SCREENDATA.IsValid to SCREENDATA's combo cache items,
            ' which are also cleared below.
            SCREENDATA.CacheItem = Nothing

            ' Each filter control is reset to unchecked or to no selection. Where a combo box has
            ' a cached lookup in the tab's filter data, that cache item is cleared next to the
            ' combo.
            Me.Fields.ClientInvoiceLineType_IsSelectedFilterCheckBox.IsChecked = False

            Me.Fields.ClientInvoiceGroup_IsActiveFilterCheckBox.IsChecked = False

            ' Besides the checkboxes, the foreign-asset and repat-asset tabs have Boolean filter
            ' properties on Fields that are reset to False here.
            Me.Fields.ModelGroup_ForeignAsset_IsForeignAssetModelGroupFilter = False
            Me.Fields.ModelGroup_ForeignAsset_IsActiveFilterCheckBox.IsChecked = False
            TAB_MODELGROUPITEM_FOREIGNASSET_FILTER_DATA.AssetTypeID_CACHEITEM = Nothing
            Me.Fields.ModelGroupItem_ForeignAsset_AssetTypeIDFilterComboBox.SelectedValue = Nothing
            TAB_MODELGROUPITEM_FOREIGNASSET_FILTER_DATA.ModelGroupID_CACHEITEM = Nothing
            Me.Fields.ModelGroupItem_ForeignAsset_ModelGroupIDFilterComboBox.SelectedValue = Nothing
            Me.Fields.ModelGroupItem_ForeignAsset_IsForeignAssetModelGroupFilter = False
            Me.Fields.ModelGroupItem_ForeignAsset_IsNotDefaultFilterCheckBox.IsChecked = False

            Me.Fields.ModelGroup_RepatAsset_IsRepatAssetModelGroupFilter = False
            Me.Fields.ModelGroup_RepatAsset_IsActiveFilterCheckBox.IsChecked = False
            Me.Fields.ModelGroupItem_RepatAsset_IsRepatAssetModelGroupFilter = False
            TAB_MODELGROUPITEM_REPATASSET_FILTER_DATA.AssetTypeID_CACHEITEM = Nothing
            Me.Fields.ModelGroupItem_RepatAsset_AssetTypeIDFilterComboBox.SelectedValue = Nothing
            TAB_MODELGROUPITEM_REPATASSET_FILTER_DATA.ModelGroupID_CACHEITEM = Nothing
            Me.Fields.ModelGroupItem_RepatAsset_ModelGroupIDFilterComboBox.SelectedValue = Nothing
            Me.Fields.ModelGroupItem_RepatAsset_IsNotDefaultFilterCheckBox.IsChecked = False


            ' These three caches match the three combo boxes listed for SCREENDATA in Refresh's
            ' INFO note.
            SCREENDATA.AccountManagerUIDComboBox_CACHEITEM = Nothing

            SCREENDATA.DefaultClientInvoiceGroupTypeIDComboBox_CACHEITEM = Nothing

            SCREENDATA.InvoiceFrequencyIDComboBox_CACHEITEM = Nothing


            ' For each grid, its _DATA cache item and any per-column lookup caches are cleared,
            ' then the grid is emptied. Refresh reloads only the selected tab's grids, so grids on
            ' other tabs stay empty until their tab is refreshed.
            ClientTypeItemGrid_DATA.CacheItem = Nothing
            Me.Fields.ClientTypeItemGrid.Clear()

            ContactGrid_DATA.CacheItem = Nothing
            Me.Fields.ContactGrid.Clear()

            ClientInvoiceLineTypeGrid_DATA.CacheItem = Nothing
            Me.Fields.ClientInvoiceLineTypeGrid.Clear()

            ClientInvoiceGroupGrid_DATA.CacheItem = Nothing
            Me.Fields.ClientInvoiceGroupGrid.Clear()

            ' The asset model, badge label and model group grids also keep lookup caches per
            ' column (for example AssetTypeID and ModelGroupID), and each of these is cleared
            ' along with the main cache.
            ClientAssetModelGrid_DATA.CacheItem = Nothing
            ClientAssetModelGrid_DATA.AssetTypeID_CACHEITEM = Nothing
            ClientAssetModelGrid_DATA.AssetModelID_CACHEITEM = Nothing
            Me.Fields.ClientAssetModelGrid.Clear()

            ClientBadgeLabelGrid_DATA.CacheItem = Nothing
            ClientBadgeLabelGrid_DATA.BadgeLabelClientID_CACHEITEM = Nothing
            Me.Fields.ClientBadgeLabelGrid.Clear()

            ClientAssetTypeGrid_DATA.CacheItem = Nothing
            Me.Fields.ClientAssetTypeGrid.Clear()

            ModelGroup_ForeignAssetGrid_DATA.CacheItem = Nothing
            ModelGroup_ForeignAssetGrid_DATA.AssetTypeID_CACHEITEM = Nothing
            Me.Fields.ModelGroup_ForeignAssetGrid.Clear()

            ModelGroupItem_ForeignAssetGrid_DATA.CacheItem = Nothing
            ModelGroupItem_ForeignAssetGrid_DATA.AssetTypeID_CACHEITEM = Nothing
            ModelGroupItem_ForeignAssetGrid_DATA.ModelGroupID_CACHEITEM = Nothing
            ModelGroupItem_ForeignAssetGrid_DATA.AssetModelID_CACHEITEM = Nothing
            Me.Fields.ModelGroupItem_ForeignAssetGrid.Clear()

            ModelGroup_RepatAssetGrid_DATA.CacheItem = Nothing
            ModelGroup_RepatAssetGrid_DATA.AssetTypeID_CACHEITEM = Nothing
            Me.Fields.ModelGroup_RepatAssetGrid.Clear()

            ModelGroupItem_RepatAssetGrid_DATA.CacheItem = Nothing
            ModelGroupItem_RepatAssetGrid_DATA.AssetTypeID_CACHEITEM = Nothing
            ModelGroupItem_RepatAssetGrid_DATA.ModelGroupID_CACHEITEM = Nothing
            ModelGroupItem_RepatAssetGrid_DATA.AssetModelID_CACHEITEM = Nothing
            Me.Fields.ModelGroupItem_RepatAssetGrid.Clear()


            ' Turned off again before Refresh so that control changes made while loading are
            ' handled normally.
            WFSV.IsSuppressEvents = False

            ' After Initialise, IsInitialised is still False here, so this Refresh also reloads
            ' all bound controls through DataBinder.RefreshControls.
            Me.Refresh()

            ' Runs after Refresh has loaded data and before IsInitialised is set.
            Me.DataBinder.SetControlInitialValues()

            ' From here on, Refresh skips RefreshControls unless the binder is dirty or SCREENDATA
            ' reports invalid.
            Me.IsInitialised = True

        End Sub

        ''' <summary>
        ''' Reloads the screen for the selected tab: it rebinds controls when needed, handles the
        ''' tab-specific filters, grids and permissions, then updates the subtitle, state, focus and
        ''' tab counts before drawing resumes.
        ''' </summary>
        Public Overrides Sub Refresh()
            Try
                ' Drawing stays suspended for the whole reload; ResumeDrawing is the last step of
                ' the Try block.
                Me.Fields.Tabs.SuspendDrawing()

                ' Need load
                ' INFO:
                ' INF| SCREENDATA.IsValid() | SCREENDATA.AccountManagerUIDComboBox_CACHEITEM, SCREENDATA.DefaultClientInvoiceGroupTypeIDComboBox_CACHEITEM, SCREENDATA.InvoiceFrequencyIDComboBox_CACHEITEM |
                ' INF| TAB_CLIENTINVOICELINETYPE_FILTER_DATA.IsValid(_fields) | Filter Applied | ClientInvoiceLineType_IsSelectedFilterCheckBox |
                ' INF| TAB_CLIENTINVOICEGROUP_FILTER_DATA.IsValid(_fields) | Filter Applied | ClientInvoiceGroup_IsActiveFilterCheckBox |
                If Not Me.IsInitialised OrElse Me.DataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then
                    ' Runs if any of three conditions holds: the screen is not initialised, the
                    ' binder is dirty, or SCREENDATA is invalid. For example, a clean binder with
                    ' valid data on an initialised screen skips this, but the same state with
                    ' IsDirty True reloads every bound control.
                    Me.DataBinder.RefreshControls()
                End If


                ' Set just before the Select, so each branch's leading IsContentShowing guard is
                ' True when checked and its grid refresh runs.
                Me.IsContentShowing = True
                ' Matches on the tab name string. A name not listed here refreshes no grids or
                ' permissions, but the subtitle, state, focus and counts below still run.
                Select Case Me.Fields.Tabs.SelectedTab

                    Case "Main"
                        ' If the grid refresh recorded an abort, Exit Sub leaves before
                        ' permissions are applied. Because the exit happens inside the Try, the
                        ' Finally block still runs and reports the error.
                        If Me.IsContentShowing Then Me.BusinessLogic.RefreshGrids_MainTab(Nothing, Nothing)
                        If Me.IsAbortAndClose Then Exit Sub
                        Me.BusinessLogic.Main_RefreshControlPermissions(UserInteractionType.Refresh, Nothing)

                    Case "Contact"
                        If Me.IsContentShowing Then Me.BusinessLogic.RefreshGrids_ContactTab(Nothing, Nothing)
                        If Me.IsAbortAndClose Then Exit Sub
                        Me.BusinessLogic.Contact_RefreshControlPermissions(UserInteractionType.Refresh, Nothing)

                    ' This tab has no grid to load, so only its control permissions are reapplied.
                    Case "InvoiceSettings"
                        '' N_A
                        Me.BusinessLogic.InvoiceSettings_RefreshControlPermissions(UserInteractionType.Refresh, Nothing)

                    Case "ClientInvoiceLineType"
                        ' Filter pattern used by each filtered tab. Filters are rebuilt on the
                        ' first visit since Initialise or when the tab's filter data reports
                        ' invalid. For example, a first visit rebuilds them, while a later visit
                        ' with valid filter data skips straight to the grid reload.
                        Me.IsScreenTabFilterRefreshInProgress = True
                        If Not Me.ClientInvoiceLineTypeTab_IsInitialised OrElse Not TAB_CLIENTINVOICELINETYPE_FILTER_DATA.IsValid(Me.Fields) Then
                            Me.DataBinder.RefreshTabFilters_ClientInvoiceLineTypeTab()
                        End If
                        Me.IsScreenTabFilterRefreshInProgress = False

                        If Me.IsContentShowing Then Me.BusinessLogic.RefreshGrids_ClientInvoiceLineTypeTab(Nothing, Nothing)
                        If Me.IsAbortAndClose Then Exit Sub
                        Me.BusinessLogic.ClientInvoiceLineType_RefreshControlPermissions(UserInteractionType.Refresh, Nothing)

                        ' Set only after the grid reload and permissions succeed. An abort exits
                        ' before this line, so the next visit rebuilds the filters again.
                        Me.ClientInvoiceLineTypeTab_IsInitialised = True


                    Case "ClientInvoiceGroup"
                        Me.IsScreenTabFilterRefreshInProgress = True
                        If Not Me.ClientInvoiceGroupTab_IsInitialised OrElse Not TAB_CLIENTINVOICEGROUP_FILTER_DATA.IsValid(Me.Fields) Then
                            Me.DataBinder.RefreshTabFilters_ClientInvoiceGroupTab()
                        End If
                        Me.IsScreenTabFilterRefreshInProgress = False

                        If Me.IsContentShowing Then Me.BusinessLogic.RefreshGrids_ClientInvoiceGroupTab(Nothing, Nothing)
                        If Me.IsAbortAndClose Then Exit Sub
                        Me.BusinessLogic.ClientInvoiceGroup_RefreshControlPermissions(UserInteractionType.Refresh, Nothing)

                        Me.ClientInvoiceGroupTab_IsInitialised = True


                    ' The asset model, badge label and asset type tabs have no filter step; they
                    ' only reload grids and reapply permissions.
                    Case "ClientAssetModel"
                        If Me.IsContentShowing Then Me.BusinessLogic.RefreshGrids_ClientAssetModelTab(Nothing, Nothing)
                        If Me.IsAbortAndClose Then Exit Sub
                        Me.BusinessLogic.ClientAssetModel_RefreshControlPermissions(UserInteractionType.Refresh, Nothing)

                    Case "ClientBadgeLabel"
                        If Me.IsContentShowing Then Me.BusinessLogic.RefreshGrids_ClientBadgeLabelTab(Nothing, Nothing)
                        If Me.IsAbortAndClose Then Exit Sub
                        Me.BusinessLogic.ClientBadgeLabel_RefreshControlPermissions(UserInteractionType.Refresh, Nothing)

                    Case "ClientAssetType"
                        If Me.IsContentShowing Then Me.BusinessLogic.RefreshGrids_ClientAssetTypeTab(Nothing, Nothing)
                        If Me.IsAbortAndClose Then Exit Sub
                        Me.BusinessLogic.ClientAssetType_RefreshControlPermissions(UserInteractionType.Refresh, Nothing)


                    ' Same filter, grid and permission sequence as the invoice tabs, using the
                    ' foreign-asset model group filter data and flag.
                    Case "ModelGroup_ForeignAsset"
                        Me.IsScreenTabFilterRefreshInProgress = True
                        If Not Me.ModelGroup_ForeignAssetTab_IsInitialised OrElse Not TAB_MODELGROUP_FOREIGNASSET_FILTER_DATA.IsValid(Me.Fields) Then
                            Me.DataBinder.RefreshTabFilters_ModelGroup_ForeignAssetTab()
                        End If
                        Me.IsScreenTabFilterRefreshInProgress = False

                        If Me.IsContentShowing Then Me.BusinessLogic.RefreshGrids_ModelGroup_ForeignAssetTab(Nothing, Nothing)
                        If Me.IsAbortAndClose Then Exit Sub
                        Me.BusinessLogic.ModelGroup_ForeignAsset_RefreshControlPermissions(UserInteractionType.Refresh, Nothing)

                        Me.ModelGroup_ForeignAssetTab_IsInitialised = True

                    ' The item tabs' filter data also carries asset type and model group combo
                    ' caches, which ShowScreen clears. With those cleared, the check here may send
                    ' the tab through a filter rebuild.
                    Case "ModelGroupItem_ForeignAsset"
                        Me.IsScreenTabFilterRefreshInProgress = True
                        If Not Me.ModelGroupItem_ForeignAssetTab_IsInitialised OrElse Not TAB_MODELGROUPITEM_FOREIGNASSET_FILTER_DATA.IsValid(Me.Fields) Then
                            Me.DataBinder.RefreshTabFilters_ModelGroupItem_ForeignAssetTab()
                        End If
                        Me.IsScreenTabFilterRefreshInProgress = False

                        If Me.IsContentShowing Then Me.BusinessLogic.RefreshGrids_ModelGroupItem_ForeignAssetTab(Nothing, Nothing)
                        If Me.IsAbortAndClose Then Exit Sub
                        Me.BusinessLogic.ModelGroupItem_ForeignAsset_RefreshControlPermissions(UserInteractionType.Refresh, Nothing)

                        Me.ModelGroupItem_ForeignAssetTab_IsInitialised = True

                    ' Same sequence for the repat-asset model group tab, with its own filter data
                    ' and initialised flag.
                    Case "ModelGroup_RepatAsset"
                        Me.IsScreenTabFilterRefreshInProgress = True
                        If Not Me.ModelGroup_RepatAssetTab_IsInitialised OrElse Not TAB_MODELGROUP_REPATASSET_FILTER_DATA.IsValid(Me.Fields) Then
                            Me.DataBinder.RefreshTabFilters_ModelGroup_RepatAssetTab()
                        End If
                        Me.IsScreenTabFilterRefreshInProgress = False

                        If Me.IsContentShowing Then Me.BusinessLogic.RefreshGrids_ModelGroup_RepatAssetTab(Nothing, Nothing)
                        If Me.IsAbortAndClose Then Exit Sub
                        Me.BusinessLogic.ModelGroup_RepatAsset_RefreshControlPermissions(UserInteractionType.Refresh, Nothing)

                        Me.ModelGroup_RepatAssetTab_IsInitialised = True

                    ' Same sequence for the repat-asset model group item tab, whose filter combos
                    ' are reset by ShowScreen like the foreign-asset ones.
                    Case "ModelGroupItem_RepatAsset"
                        Me.IsScreenTabFilterRefreshInProgress = True
                        If Not Me.ModelGroupItem_RepatAssetTab_IsInitialised OrElse Not TAB_MODELGROUPITEM_REPATASSET_FILTER_DATA.IsValid(Me.Fields) Then
                            Me.DataBinder.RefreshTabFilters_ModelGroupItem_RepatAssetTab()
                        End If
                        Me.IsScreenTabFilterRefreshInProgress = False

                        If Me.IsContentShowing Then Me.BusinessLogic.RefreshGrids_ModelGroupItem_RepatAssetTab(Nothing, Nothing)
                        If Me.IsAbortAndClose Then Exit Sub
                        Me.BusinessLogic.ModelGroupItem_RepatAsset_RefreshControlPermissions(UserInteractionType.Refresh, Nothing)

                        Me.ModelGroupItem_RepatAssetTab_IsInitialised = True

                End Select

                ' The subtitle is computed after the tab work, so it reflects whatever the data
                ' binder loaded during this Refresh.
                Me.Fields.HeaderPanelSubTitleLabel.Caption = Me.DataBinder.GetScreenSubTitle()

                Me.BusinessLogic.RefreshState()

                ' ┌───────────────────────────────────────────────────────────────────────────────────┐
                ' │ YOU MUST SET THE FOCUS/CURSOR POSITION HERE.                                       │
                ' │ USE VB INTELLISEN because GridFields, Datarows, columns and TABLES are generated. │ 
                ' └───────────────────────────────────────────────────────────────────────────────────┘
                Me.SelectInitialControl()

                ' Tab counts are reapplied on every Refresh, but the main menu counts are
                ' refreshed only when APSV.IsRefreshMenuCount is set.
                Me.BusinessLogic.ApplyTabCount()
                If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

                ' Reached only when the Try block runs to the end, matching the SuspendDrawing at
                ' the top.
                Me.Fields.Tabs.ResumeDrawing()

            Catch ex1 As ScreenDataException
                ' A ScreenDataException forwards its message, parameter text and user message.
                ' Other exceptions forward only the exception.
                Me.SetAbortAndClose(ex1, ex1.Message, ex1.ParameterText, ex1.UserErrorMessage, Nothing)
            Catch ex As Exception
                Me.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
            Finally
                ' Acts only on an abort when IsNotValidation is set. Clearing IsDirty stops the
                ' next Refresh from forcing a control reload just because of the failed run. Main
                ' tab permissions are then reapplied before the critical error is raised.
                If Me.IsAbortAndClose AndAlso Me.IsNotValidation Then
                    Me.DataBinder.IsDirty = False
                    Me.BusinessLogic.Main_RefreshControlPermissions(UserInteractionType.Refresh, Nothing)
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Builds the layout from the View helper, which exists only after Initialise has passed
        ''' the permission check.
        ''' </summary>
        Public Overrides Function GetScreenView() As LayoutPanel
            Return _view.CreateScreen()
        End Function

        ''' <summary>
        ''' Key handling is forwarded to BusinessLogic.
        ''' </summary>
        Public Overrides Sub KeyDown(key As KeyEventArgs)
            Me.BusinessLogic.KeyDown(key)
        End Sub
        ''' <summary>
        ''' Moves between tabs. The null checks keep it from failing when Initialise exited on
        ''' access denied and Fields was never created.
        ''' </summary>
        Public Overrides Sub SelectNext()
            If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then Me.Fields.Tabs.SelectNext()
        End Sub
        Public Overrides Sub SelectPrevious()
            If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then Me.Fields.Tabs.SelectPrevious()
        End Sub

        ''' <summary>
        ''' Focuses and selects the configured initial control if there is one. Otherwise it falls
        ''' back to the first tab-stop control on the content panel.
        ''' </summary>
        Public Overrides Sub SelectInitialControl()
            If Me.InitialControl IsNot Nothing Then
                Me.InitialControl.Focus()
                Me.InitialControl.[Select]()
            Else
                SelectFirstControl()
            End If
        End Sub

        ''' <summary>
        ''' Get the next Winform control based on Tab Index check a specific
        ''' Field (up or down).
        ''' </summary>
        ''' <param name="currentControl">Starting Winform control</param>
        ''' <param name="isForward">True = Up, False = Down</param>
        ''' <returns>Next Winform control</returns>
        Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
            ' Each call counts as one step. Once the step count exceeds limit, the search gives up
            ' and returns Nothing. With the defaults (start 0, limit 50), call n sees index n, so
            ' at most 50 lookups run and the 51st call returns Nothing.
            currentIndex += 1
            If currentIndex > limit Then Return Nothing
            ' isForward is passed as WinForms' forward argument, so True moves to the next control
            ' in tab order and False to the previous one, starting from currentControl within the
            ' content panel.
            Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
            ' Controls with TabStop False are skipped by recursing from them; only TabStop is
            ' checked, not visibility or enabled state. A Nothing result (end of the tab order) is
            ' returned as is.
            If nextControl IsNot Nothing AndAlso nextControl.TabStop = False Then
                Return GetNextControl(nextControl, isForward, currentIndex, limit)
            Else
                Return nextControl
            End If
        End Function

        ''' <summary>
        ''' Select next Winform control based on Tab Index check a specific
        ''' Field (up or down).
        ''' </summary>
        ''' <param name="currentControl">Starting Winform control</param>
        ''' <param name="isForward">True = Up, False = Down</param>
        Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
            ' Follows WinForms rules: only tab-stop controls are chosen, child containers are
            ' searched, and the search wraps from the last control back to the first.
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        ''' <summary>
        ''' Select first Winform control based on Tab Index check a specific
        ''' Field (up or down).
        ''' </summary>
        Friend Sub SelectFirstControl()
            ' Starting the search from the panel itself selects its first tab-stop control in tab
            ' order, searching nested containers.
            Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
            ' When that first control is a NonMaskedTextBox, ResetSelection is called on it so the
            ' box starts with its selection reset rather than in the state focus left it.
            If TypeOf Screen.ActiveControl Is NonMaskedTextBox Then
                DirectCast(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
            End If
        End Sub

    End Class

End Namespace
