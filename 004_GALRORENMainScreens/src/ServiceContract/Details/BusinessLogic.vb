' Handles user actions on the service contract details screen. These include buttons that open
' related screens and dialogs, confirming or unconfirming the contract, PDF and Excel exports,
' keyboard shortcuts and per-tab grid refreshes. Every handler works through the Configuration
' given to the constructor, reading the contract's IDs from its Fields and calling its DataBinder,
' BusinessLogic and Refresh members. Dialog handlers reload the screen afterwards only when it
' holds no unsaved changes, and the Excel import handlers chain into the import details screen.
' The grid refresh handlers initialise each tab's grid on first use and skip work while tab filter
' events are pending.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Extensions
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Layout.Screens
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Reports.ServiceRepair.Status
Imports GALROREN.Common.Reports.ServiceItem
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Enums
Imports RalnoRo.WinForms.Enums
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.Extensions
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.Reporting.Helpers
Imports GALROREN.Common.Reports.ServiceContract
Imports GALROREN.Common.Reports.ServiceContractItem

Namespace ServiceContract.Details
    Partial Public Class BusinessLogic
        ''' <summary>
        ''' Screen configuration shared by every handler here, supplying the fields, data binder,
        ''' business logic and abort state these methods read and change.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Backing field for CurrentState, which other code in the assembly reads through the
        ''' Friend property.
        ''' </summary>
        Private _currentState As State
        Friend ReadOnly Property CurrentState As State
            Get
                Return Me._currentState
            End Get
        End Property

        ''' <summary>
        ''' The configuration must be supplied here, because every handler dereferences _cfg without
        ''' checking it for Nothing.
        ''' </summary>
        Sub New(ByVal config As Configuration)
            Me._cfg = config
        End Sub

        ''' <summary>
        ''' Reloads the whole screen through the configuration on every tab switch, whichever tab
        ''' was chosen; sender and e are ignored.
        ''' </summary>
        Friend Sub TabChanged(ByVal sender As Object, ByVal e As EventArgs)
            Me._cfg.Refresh()
        End Sub

#Region "MAIN"

        ''' <summary>
        ''' Opens the service contract assignment screen with this contract's asset type, client and
        ''' contract IDs as spawn parameters. It uses OpenScreen rather than OpenDialog, so nothing
        ''' waits for a result and no refresh follows.
        ''' </summary>
        Public Sub MAIN_VIEWSERVICECONTRACTASSIGNMENTBUTTON_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            'VIEW SERVICE CONTRACT ASSIGNMENTS
            With Me._cfg.Fields
                Dim xServiceContractAssignmentListSp As ServiceContractAssignment.Details.SpawnParameters

                xServiceContractAssignmentListSp = New ServiceContractAssignment.Details.SpawnParameters With
                    {
                        .AssetTypeID = Me._cfg.Fields.AssetTypeID,
                        .ClientID = Me._cfg.Fields.ClientID,
                        .ServiceContractID = Me._cfg.Fields.ServiceContractID
                    }
                App.MainForm.OpenScreen(GetType(ServiceContractAssignment.Details.Configuration), xServiceContractAssignmentListSp, False)
            End With
        End Sub

        ''' <summary>
        ''' Builds asset list spawn parameters from this contract. ClientID is passed as
        ''' ConsignmentClientID and ServiceTypeID as FilterServiceTypeID, alongside the asset type
        ''' and contract IDs. Like the assignment button, it opens a screen rather than a dialog, so
        ''' no result is read.
        ''' </summary>
        Public Sub MAIN_VIEWASSETBUTTON_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

            With Me._cfg.Fields
                Dim xAssetListCfg As System.Type = GetType(Asset.List.Configuration)
                Dim xAssetListSp As Asset.List.SpawnParameters

                xAssetListSp = New Asset.List.SpawnParameters With
                    {
                        .AssetTypeID = Me._cfg.Fields.AssetTypeID,
                        .ConsignmentClientID = Me._cfg.Fields.ClientID,
                        .FilterServiceTypeID = Me._cfg.Fields.ServiceTypeID,
                        .ServiceContractID = Me._cfg.Fields.ServiceContractID
                    }
                App.MainForm.OpenScreen(xAssetListCfg, xAssetListSp, False)
            End With

        End Sub

#End Region

#Region "SERVICEITEM"

        ''' <summary>
        ''' Opens the service item editor as a dialog for this contract and waits for it to close
        ''' before deciding whether to reload.
        ''' </summary>
        Public Sub SERVICEITEM_ADDSERVICEITEMBUTTON_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            With Me._cfg.Fields
                Dim xResult As ScreenResult
                Dim xSp As ServiceItem.Editor.SpawnParameters

                xSp = New ServiceItem.Editor.SpawnParameters With
                    {
                        .ServiceContractID = Me._cfg.Fields.ServiceContractID
                    }
                xResult = App.MainForm.OpenDialog(GetType(ServiceItem.Editor.Configuration), xSp)
                ' The screen reloads only when it has no unsaved changes, so a refresh cannot
                ' replace edits the user has not saved. Any result other than Cancel then reloads,
                ' and a cancelled dialog still reloads when the result reports a row version
                ' validation. Example: OK with a clean screen refreshes, Cancel without validation
                ' does not, and a dirty screen never refreshes.
                If Me._cfg.DataBinder.IsDirty = False Then
                    If xResult.Result <> Windows.Forms.DialogResult.Cancel OrElse xResult.HasRowVersionValidation Then Me._cfg.Refresh()
                End If
            End With
        End Sub


        ''' <summary>
        ''' Same dialog-then-conditional-refresh flow as the add button, but it opens the copy
        ''' editor for service items, passing only the contract ID.
        ''' </summary>
        Public Sub SERVICEITEM_EDITSERVICEITEM_COPYBUTTON_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            With Me._cfg.Fields
                Dim xResult As ScreenResult
                Dim xSp As ServiceItem_Copy.Editor.SpawnParameters

                xSp = New ServiceItem_Copy.Editor.SpawnParameters With
                    {
                        .ServiceContractID = Me._cfg.Fields.ServiceContractID
                    }
                xResult = App.MainForm.OpenDialog(GetType(ServiceItem_Copy.Editor.Configuration), xSp)
                If Me._cfg.DataBinder.IsDirty = False Then
                    If xResult.Result <> Windows.Forms.DialogResult.Cancel OrElse xResult.HasRowVersionValidation Then Me._cfg.Refresh()
                End If
            End With
        End Sub

        ''' <summary>
        ''' Opens the Excel import dialog for service contract items. When the dialog was not
        ''' cancelled, it may lead on to the import details screen.
        ''' </summary>
        Public Sub SERVICECONTRACTITEM_EDITEXCELIMPORT_SERVICECONTRACTITEMBUTTON_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            With Me._cfg.Fields
                Dim xResult As ScreenResult
                Dim xSp As ExcelImport_ServiceContractItem.Editor.SpawnParameters
                Dim xFields As ExcelImport_ServiceContractItem.Editor.Fields
                xSp = New ExcelImport_ServiceContractItem.Editor.SpawnParameters With
                    {
                        .ServiceContractID = Me._cfg.Fields.ServiceContractID
                    }
                xResult = App.MainForm.OpenDialog(GetType(ExcelImport_ServiceContractItem.Editor.Configuration), xSp)
                ' Fields is read from the result before the cancel check but is only used when the
                ' dialog was not cancelled.
                xFields = xResult.Fields
                If xResult.Result <> Windows.Forms.DialogResult.Cancel Then
                    ' The follow-on screen uses the contract ID returned in the dialog's fields,
                    ' not this screen's ID. When the dialog returns Nothing, the action ends
                    ' without opening another screen.
                    If xFields.ServiceContractID Is Nothing = False Then MainForm.OpenScreen(GetType(ServiceContractItemImport.Details.Configuration), New ServiceContractItemImport.Details.SpawnParameters With {.ServiceContractID = xFields.ServiceContractID}, False)
                End If
            End With
        End Sub


        ''' <summary>
        ''' Same flow as the import button, except that IsRemove is set to True in the spawn
        ''' parameters of the same dialog. A non-cancelled result carrying a contract ID again opens
        ''' the import details screen for that ID.
        ''' </summary>
        Public Sub SERVICECONTRACTITEM_EDITEXCELIMPORT_SERVICECONTRACTITEM_REMOVEBUTTON_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            With Me._cfg.Fields
                Dim xResult As ScreenResult
                Dim xSp As ExcelImport_ServiceContractItem.Editor.SpawnParameters
                Dim xFields As ExcelImport_ServiceContractItem.Editor.Fields
                xSp = New ExcelImport_ServiceContractItem.Editor.SpawnParameters With
                    {.IsRemove = True,
                        .ServiceContractID = Me._cfg.Fields.ServiceContractID
                    }
                xResult = App.MainForm.OpenDialog(GetType(ExcelImport_ServiceContractItem.Editor.Configuration), xSp)
                xFields = xResult.Fields
                If xResult.Result <> Windows.Forms.DialogResult.Cancel Then
                    If xFields.ServiceContractID Is Nothing = False Then MainForm.OpenScreen(GetType(ServiceContractItemImport.Details.Configuration), New ServiceContractItemImport.Details.SpawnParameters With {.ServiceContractID = xFields.ServiceContractID}, False)
                End If
            End With
        End Sub

        ''' <summary>
        ''' Opens the import details screen directly for this contract, skipping the Excel dialog
        ''' and its result checks.
        ''' </summary>
        Public Sub SERVICECONTRACTITEM_EDITSERVICECONTRACTITEMIMPORTBUTTON_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            With Me._cfg.Fields
                Dim xServiceContractItemImportCfg As System.Type = GetType(ServiceContractItemImport.Details.Configuration)
                Dim xServiceContractItemImportSp As ServiceContractItemImport.Details.SpawnParameters
                xServiceContractItemImportSp = New ServiceContractItemImport.Details.SpawnParameters With
                    {
                        .ServiceContractID = Me._cfg.Fields.ServiceContractID
                    }
                App.MainForm.OpenScreen(xServiceContractItemImportCfg, xServiceContractItemImportSp, False)
            End With
        End Sub
#End Region

        ''' <summary>
        ''' A single button that confirms or unconfirms the contract, depending on which of the
        ''' IsPending and IsConfirmed flags is set.
        ''' </summary>
        Public Sub ConfirmServiceContractButton_Click(sender As Object, e As EventArgs)

            With Me._cfg.Fields

                Const Pending As Boolean = True
                Const Confirmed As Boolean = True

                Dim xPendingIsChecked As Boolean = .IsPending
                Dim xConfirmedIsChecked As Boolean = .IsConfirmed
                ' BoolCount gives how many of the two flags are True, so the value is 0, 1 or 2
                ' and picks the branch below.
                Dim xBoolCount As Integer = GeneralHelpers.BoolCount(xPendingIsChecked, xConfirmedIsChecked)

                ' With exactly one flag set, a pending contract is confirmed and a confirmed one
                ' is unconfirmed. Both constants are True, so each comparison only tests its flag.
                ' Example: IsPending True and IsConfirmed False gives a count of 1, and only
                ' ServiceContract_Confirm runs.
                Select Case xBoolCount
                    Case 1
                        If xPendingIsChecked = Pending Then Me._cfg.BusinessLogic.ServiceContract_Confirm()
                        If xConfirmedIsChecked = Confirmed Then Me._cfg.BusinessLogic.ServiceContract_Unconfirm()
                    ' A count of 0 (neither flag) or 2 (both flags) changes nothing. The matching
                    ' message is logged as a screen runtime error and shown to the user. Example:
                    ' both flags True gives 2 and the "more than one valid action" text.
                    Case Else
                        Dim xTmpMessage As String = String.Empty
                        If xBoolCount = 0 Then xTmpMessage = "There is no valid action for this button"
                        If xBoolCount > 1 Then xTmpMessage = "There is more than one valid action for this button"
                        MainForm.LogScreenRuntimeError(xTmpMessage)
                        MessageBoxHelper.ShowOK(xTmpMessage, False)
                End Select
            End With

        End Sub

        ''' <summary>
        ''' Builds the custom report for the current contract ID and opens it as a PDF. A False
        ''' return means the helper failed without throwing, and its ErrorMessage is shown instead.
        ''' </summary>
        Public Sub ExportServiceItemReportButton_Click(sender As Object, e As EventArgs)

            With Me._cfg.Fields
                Try
                    Dim xReportHelper As New ReportHelper(New Custom.Report(.ServiceContractID))
                    If xReportHelper.OpenAsPDF(Nothing, Nothing) = False Then MessageBoxHelper.ShowOK(xReportHelper.ErrorMessage, False)
                Catch ex As CacheItemException
                    MainForm.LogCustomMethodException(ex)
                    MessageBoxHelper.ShowOK(ex.UserErrorMessage, False)
                Catch ex As Exception
                    MainForm.LogCustomMethodException(ex)
                    MessageBoxHelper.ShowOK(ex.Message)
                End Try
            End With

        End Sub

        ''' <summary>
        ''' Exports the contract's items to Excel under a title built from the full name. For
        ''' example, a full name of ABC gives "ABC Quarantine Assets". Failure reporting and
        ''' exception handling match the PDF export.
        ''' </summary>
        Public Sub ServiceContractItem_ExportServiceContractItemButton_Click(sender As Object, e As EventArgs)

            With Me._cfg.Fields
                Try
                    Dim xReportHelper As New ReportHelper(New GALROREN.Common.Reports.ServiceContractItem.Excel.Report(String.Format("{0} Quarantine Assets", .ServiceContractFullName), .ServiceContractID))
                    If xReportHelper.OpenAsExcel(Nothing, Nothing) = False Then MessageBoxHelper.ShowOK(xReportHelper.ErrorMessage, False)
                Catch ex As CacheItemException
                    MainForm.LogCustomMethodException(ex)
                    MessageBoxHelper.ShowOK(ex.UserErrorMessage, False)
                Catch ex As Exception
                    MainForm.LogCustomMethodException(ex)
                    MessageBoxHelper.ShowOK(ex.Message)
                End Try
            End With

        End Sub

#Region "ACTION GLOBAL KEYBOARD"

        ''' <summary>
        ''' Screen-wide keyboard shortcuts. The ElseIf chain means the first matching key test wins,
        ''' so each key press runs at most one branch.
        ''' </summary>
        Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
            Try
                ' The local cfg and Me._cfg are the same object, and the branches below use both
                ' interchangeably.
                Dim cfg As Configuration = Me._cfg

                ' F7 and F8 move focus away from the active control in opposite directions,
                ' differing only in the flag passed to SelectNextControl.
                If e.KeyCode = Keys.F7 Then
                    Me._cfg.SelectNextControl(Me._cfg.Screen.ActiveControl, False)
                ElseIf e.KeyCode = Keys.F8 Then
                    Me._cfg.SelectNextControl(Me._cfg.Screen.ActiveControl, True)
                ElseIf e.KeyCode = Keys.F12 Then
                    ' F12 only moves focus to the selected tab's save button and does not save.
                    ' Tabs are matched by name, either the "Main" literal or a Tabs member's
                    ' ToString, so tab names must equal those strings.
                    If cfg.Fields.Tabs.SelectedTab = "Main" Then Me._cfg.Fields.MainSaveButton.Select()
                    If cfg.Fields.Tabs.SelectedTab = Tabs.ServiceContract_CheckIn.ToString Then Me._cfg.Fields.ServiceContract_CheckInSaveButton.Select()
                    If cfg.Fields.Tabs.SelectedTab = Tabs.ServiceContractModel.ToString Then Me._cfg.Fields.ServiceContractModelSaveButton.Select()
                    If cfg.Fields.Tabs.SelectedTab = Tabs.ModelGroup.ToString Then Me._cfg.Fields.ModelGroupSaveButton.Select()
                    If cfg.Fields.Tabs.SelectedTab = Tabs.ModelGroupItem.ToString Then Me._cfg.Fields.ModelGroupItemSaveButton.Select()
                    If cfg.Fields.Tabs.SelectedTab = Tabs.ServiceItem.ToString Then Me._cfg.Fields.ServiceItemSaveButton.Select()
                    If cfg.Fields.Tabs.SelectedTab = Tabs.ServiceContractFile.ToString Then Me._cfg.Fields.ServiceContractFileSaveButton.Select()
                ElseIf e.Alt = True AndAlso e.KeyCode = Keys.S Then
                    ' Alt+S focuses and then clicks the save button of the selected tab, but only
                    ' while that button's permission is Enabled; otherwise the shortcut does
                    ' nothing. Only one tab is selected, so at most one save runs. Calling Select
                    ' first moves focus off the control being edited before the save handler runs.
                    ' Handlers receive Nothing for sender and e.
                    If cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                        If cfg.Fields.Tabs.SelectedTab = "Main" Then
                            cfg.Fields.MainSaveButton.Select()
                            cfg.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If
                    End If
                    If cfg.Fields.ServiceContract_CheckInSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                        If cfg.Fields.Tabs.SelectedTab = Tabs.ServiceContract_CheckIn.ToString Then
                            cfg.Fields.ServiceContract_CheckInSaveButton.Select()
                            cfg.BusinessLogic.ServiceContract_CheckInSaveButton_Click(Nothing, Nothing)
                        End If
                    End If
                    If cfg.Fields.ServiceContractModelSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                        If cfg.Fields.Tabs.SelectedTab = Tabs.ServiceContractModel.ToString Then
                            cfg.Fields.ServiceContractModelSaveButton.Select()
                            cfg.BusinessLogic.ServiceContractModelSaveButton_Click(Nothing, Nothing)
                        End If
                    End If
                    If cfg.Fields.ModelGroupSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                        If cfg.Fields.Tabs.SelectedTab = Tabs.ModelGroup.ToString Then
                            cfg.Fields.ModelGroupSaveButton.Select()
                            cfg.BusinessLogic.ModelGroupSaveButton_Click(Nothing, Nothing)
                        End If
                    End If
                    If cfg.Fields.ModelGroupItemSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                        If cfg.Fields.Tabs.SelectedTab = Tabs.ModelGroupItem.ToString Then
                            cfg.Fields.ModelGroupItemSaveButton.Select()
                            cfg.BusinessLogic.ModelGroupItemSaveButton_Click(Nothing, Nothing)
                        End If
                    End If
                    If cfg.Fields.ServiceItemSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                        If cfg.Fields.Tabs.SelectedTab = Tabs.ServiceItem.ToString Then
                            cfg.Fields.ServiceItemSaveButton.Select()
                            cfg.BusinessLogic.ServiceItemSaveButton_Click(Nothing, Nothing)
                        End If
                    End If
                    If cfg.Fields.ServiceContractFileSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                        If cfg.Fields.Tabs.SelectedTab = Tabs.ServiceContractFile.ToString Then
                            cfg.Fields.ServiceContractFileSaveButton.Select()
                            cfg.BusinessLogic.ServiceContractFileSaveButton_Click(Nothing, Nothing)
                        End If
                    End If
                ElseIf e.KeyCode = Keys.F11 Then
                    ' F11 only moves focus to the selected tab's cancel button without triggering
                    ' it. The tab names written as literals here must match the names the tab
                    ' control reports.
                    If cfg.Fields.Tabs.SelectedTab = Tabs.Main.ToString Then Me._cfg.Fields.MainCancelButton.Select()
                    If cfg.Fields.Tabs.SelectedTab = "ServiceContract_CheckIn" Then Me._cfg.Fields.ServiceContract_CheckInCancelButton.Select()
                    If cfg.Fields.Tabs.SelectedTab = "ServiceContractModel" Then Me._cfg.Fields.ServiceContractModelCancelButton.Select()
                    If cfg.Fields.Tabs.SelectedTab = "ModelGroup" Then Me._cfg.Fields.ModelGroupCancelButton.Select()
                    If cfg.Fields.Tabs.SelectedTab = "ModelGroupItem" Then Me._cfg.Fields.ModelGroupItemCancelButton.Select()
                    If cfg.Fields.Tabs.SelectedTab = "ServiceItem" Then Me._cfg.Fields.ServiceItemCancelButton.Select()
                    If cfg.Fields.Tabs.SelectedTab = "ServiceContractFile" Then Me._cfg.Fields.ServiceContractFileCancelButton.Select()
                ElseIf e.Alt = True AndAlso e.KeyCode = Keys.C Then
                    ' Alt+C mirrors Alt+S, but every tab routes to the shared CancelButton_Click.
                    ' Only the permission check and the button that receives focus differ per tab.
                    If cfg.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                        If cfg.Fields.Tabs.SelectedTab = Tabs.Main.ToString Then
                            cfg.Fields.MainCancelButton.Select()
                            cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                    End If
                    If cfg.Fields.ServiceContract_CheckInCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                        If cfg.Fields.Tabs.SelectedTab = Tabs.ServiceContract_CheckIn.ToString Then
                            cfg.Fields.ServiceContract_CheckInCancelButton.Select()
                            cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                    End If
                    If cfg.Fields.ServiceContractModelCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                        If cfg.Fields.Tabs.SelectedTab = Tabs.ServiceContractModel.ToString Then
                            cfg.Fields.ServiceContractModelCancelButton.Select()
                            cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                    End If
                    If cfg.Fields.ModelGroupCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                        If cfg.Fields.Tabs.SelectedTab = Tabs.ModelGroup.ToString Then
                            cfg.Fields.ModelGroupCancelButton.Select()
                            cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                    End If
                    If cfg.Fields.ModelGroupItemCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                        If cfg.Fields.Tabs.SelectedTab = Tabs.ModelGroupItem.ToString Then
                            cfg.Fields.ModelGroupItemCancelButton.Select()
                            cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                    End If
                    If cfg.Fields.ServiceItemCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                        If cfg.Fields.Tabs.SelectedTab = Tabs.ServiceItem.ToString Then
                            cfg.Fields.ServiceItemCancelButton.Select()
                            cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                    End If
                    If cfg.Fields.ServiceContractFileCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                        If cfg.Fields.Tabs.SelectedTab = Tabs.ServiceContractFile.ToString Then
                            cfg.Fields.ServiceContractFileCancelButton.Select()
                            cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                    End If
                End If
            Catch ex As ScreenDataException
                ' Screen data errors pass their message, parameter text and user message when the
                ' screen is marked for abort-and-close.
                Me._cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                ' Any other exception marks the screen for abort-and-close with the exception
                ' alone.
                Me._cfg.SetAbortAndClose(ex)
            Finally
                ' Finally checks the abort flag whether or not this call threw, and passes the
                ' screen to the main form's critical error handling when it is set.
                If Me._cfg.IsAbortAndClose = True Then MainForm.ScreenCriticalError(Me._cfg)
            End Try
        End Sub

#End Region

#Region "REFRESH GRIDS AUTO"

        ''' <summary>
        ''' This tab has no filter guards. The grid is initialised on first use, then reloaded when
        ''' the screen is not yet initialised, the grid is dirty, or its cached data is invalid.
        ''' Example: an initialised, clean grid with valid data is left as it is. A reload also sets
        ''' the grid's dependency permission to Enabled.
        ''' </summary>
        Public Sub RefreshGrids_ServiceContractModelTab(ByVal sender As Object, ByVal e As EventArgs)

            If Me._cfg.Fields.ServiceContractModelGrid.IsInitialised = False Then Me._cfg.Fields.ServiceContractModelGrid.Initialise()
            If Me._cfg.IsInitialised = False OrElse
                Me._cfg.Fields.ServiceContractModelGrid.IsDirty = True OrElse
                ServiceContractModelGrid_DATA.IsValid() = False Then

                Me._cfg.DataBinder.Refresh_ServiceContractModelGrid()
                Me._cfg.Fields.ServiceContractModelGrid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
            End If
        End Sub

        Public Sub RefreshGrids_ModelGroupTab(ByVal sender As Object, ByVal e As EventArgs)
            ' Returns early while a tab filter refresh is running or filter events are still
            ' tallied, so the grid reloads only after filter updates have settled.
            If Me._cfg.IsScreenTabFilterRefreshInProgress = True Then Exit Sub
            If Me._cfg.TabFilterEventTally.HasEvents = True Then Exit Sub
            ' With valid filters, the grid uses the same first-use initialisation and reload
            ' conditions as the service contract model tab.
            If Me._cfg.DataBinder.ModelGroupTabFilters_IsValid = True Then
                If Me._cfg.Fields.ModelGroupGrid.IsInitialised = False Then Me._cfg.Fields.ModelGroupGrid.Initialise()
                If Me._cfg.IsInitialised = False OrElse
                    Me._cfg.Fields.ModelGroupGrid.IsDirty = True OrElse
                    ModelGroupGrid_DATA.IsValid() = False Then

                    Me._cfg.DataBinder.Refresh_ModelGroupGrid()
                    Me._cfg.Fields.ModelGroupGrid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                End If
            Else
                'This is NULL PK so Clear and Disable the Dependent UserControls
                Me._cfg.Fields.ModelGroupGrid.Clear()
                ' With invalid filters, the grid is cleared and hidden through its dependency
                ' permission. It becomes Enabled again only on a later reload with valid filters.
                Me._cfg.Fields.ModelGroupGrid.ControlPermissions.DependencyPermissionType = PermissionType.Hidden
            End If
        End Sub
        ''' <summary>
        ''' Same guard, initialise, reload and hide sequence as the model group tab, applied to the
        ''' model group item grid and its filters.
        ''' </summary>
        Public Sub RefreshGrids_ModelGroupItemTab(ByVal sender As Object, ByVal e As EventArgs)
            If Me._cfg.IsScreenTabFilterRefreshInProgress = True Then Exit Sub
            If Me._cfg.TabFilterEventTally.HasEvents = True Then Exit Sub
            If Me._cfg.DataBinder.ModelGroupItemTabFilters_IsValid = True Then
                If Me._cfg.Fields.ModelGroupItemGrid.IsInitialised = False Then Me._cfg.Fields.ModelGroupItemGrid.Initialise()
                If Me._cfg.IsInitialised = False OrElse
                    Me._cfg.Fields.ModelGroupItemGrid.IsDirty = True OrElse
                    ModelGroupItemGrid_DATA.IsValid() = False Then

                    Me._cfg.DataBinder.Refresh_ModelGroupItemGrid()
                    Me._cfg.Fields.ModelGroupItemGrid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                End If
            Else
                'This is NULL PK so Clear and Disable the Dependent UserControls
                Me._cfg.Fields.ModelGroupItemGrid.Clear()
                ' Invalid model group item filters leave the grid empty and hidden until a later
                ' pass with valid filters reloads it.
                Me._cfg.Fields.ModelGroupItemGrid.ControlPermissions.DependencyPermissionType = PermissionType.Hidden
            End If
        End Sub

        ''' <summary>
        ''' Same guard, initialise, reload and hide sequence as the other filtered tabs, with an
        ''' extra state refresh for the service item grid.
        ''' </summary>
        Public Sub RefreshGrids_ServiceItemTab(ByVal sender As Object, ByVal e As EventArgs)

            If Me._cfg.IsScreenTabFilterRefreshInProgress = True Then Exit Sub

            If Me._cfg.TabFilterEventTally.HasEvents = True Then Exit Sub

            If Me._cfg.DataBinder.ServiceItemTabFilters_IsValid = True Then
                If Me._cfg.Fields.ServiceItemGrid.IsInitialised = False Then Me._cfg.Fields.ServiceItemGrid.Initialise()

                ' RefreshState_ServiceItemGrid runs on every pass with valid filters, before the
                ' reload decision. The grid state is therefore refreshed even when the cached data
                ' is reused.
                Me._cfg.BusinessLogic.RefreshState_ServiceItemGrid()

                If Me._cfg.IsInitialised = False OrElse
                    Me._cfg.Fields.ServiceItemGrid.IsDirty = True OrElse
                    ServiceItemGrid_DATA.IsValid() = False Then

                    Me._cfg.DataBinder.Refresh_ServiceItemGrid()
                    Me._cfg.Fields.ServiceItemGrid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                End If
            Else
                'This is NULL PK so Clear and Disable the Dependent UserControls
                Me._cfg.Fields.ServiceItemGrid.Clear()
                ' Invalid service item filters leave the grid cleared and hidden until a later
                ' pass with valid filters reloads and enables it.
                Me._cfg.Fields.ServiceItemGrid.ControlPermissions.DependencyPermissionType = PermissionType.Hidden
            End If

        End Sub

#End Region

    End Class
End Namespace
