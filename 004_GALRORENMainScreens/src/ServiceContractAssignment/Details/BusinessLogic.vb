' Drives the service contract assignment details screen. It handles filter combo changes, toolbar
' buttons, keyboard shortcuts, grid button and row clicks, and save or cancel, and hands data
' loading and saving to the configuration's DataBinder and screen refresh to
' Configuration.Refresh. The filter combos form a cascade: client and asset type together feed the
' service contract list, and the service contract feeds the asset model and model group lists.
' Each filter change clears the grid cache, hides the content until Filter is pressed again, and
' recomputes state. Grid edits make the screen modal, which locks the menus and filters and
' enables Save and Cancel. Handler errors go to SetAbortAndClose, and then to ScreenCriticalError
' when the configuration reports an abort.
Imports GALROREN.Common.Constants
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports GALROREN.Main.Screens.Calculate
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Controls.Base
Imports GALROREN.Common.Constants.Silos
Imports GALROREN.Main.Screens.ServiceContractAssignment.Editor


Namespace ServiceContractAssignment.Details

''' <summary>
''' Holds no data of its own besides the configuration passed to the constructor and the last
''' computed State. Every control, grid and data binder it uses is reached through _cfg.Fields or
''' _cfg.DataBinder, and _cfg is ReadOnly, so an instance is tied to a single configuration for its
''' whole life.
''' </summary>
Public Class BusinessLogic


    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Replaced wholesale by RefreshState and read through CurrentState; it stays Nothing until
    ''' RefreshState has run once.
    ''' </summary>
    Private _currentState As State
    Friend ReadOnly Property CurrentState As State
        Get
            Return _currentState
        End Get
    End Property

    Public Sub New(config As Configuration)
        _cfg = config
    End Sub


#Region " Add Buttons "

    ''' <summary>
    ''' Opens the assignment editor as a dialog, prefilled with the current asset type, client and
    ''' service contract filter values, so a new assignment starts from the filtered context.
    ''' </summary>
    Public Sub ADDSERVICECONTRACTASSIGNMENTBUTTON_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim f As Fields = _cfg.Fields


        Dim result As ScreenResult


        result = App.MainForm.OpenDialog(GetType(Editor.Configuration),
                                         New Editor.SpawnParameters With
                                             {
                                                 .AssetTypeID = f.AssetTypeIDFilterComboBox.SelectedValue,
                                                 .ClientID = f.ClientIDFilterComboBox.SelectedValue,
                                                 .ServiceContractID = f.ServiceContractIDFilterComboBox.SelectedValue
                                             }
                                        )
        ' The screen is refreshed only when the data binder has no unsaved changes, so pending
        ' edits are not thrown away. A refresh also happens after a cancelled dialog if the dialog
        ' reported a row version validation.
        If (Not _cfg.DataBinder.IsDirty) AndAlso (result.Result <> Windows.Forms.DialogResult.Cancel OrElse result.HasRowVersionValidation) Then
            _cfg.Refresh()
        End If
        ' On cancel, focus goes back to the first filter instead of staying on the button.
        If result.Result = Windows.Forms.DialogResult.Cancel Then

            _cfg.SelectFirstFilter()
        End If

    End Sub

#End Region

#Region " Calculate Buttons "

    ''' <summary>
    ''' Delegates to CalcSuggestedServiceContract through the configuration; that method asks for
    ''' confirmation and refreshes the screen afterwards.
    ''' </summary>
    Sub CalcSuggestedServiceContractButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim f As Fields = _cfg.Fields
        _cfg.BusinessLogic.CalcSuggestedServiceContract()

    End Sub

#End Region

#Region "KeyDown"
    ''' <summary>
    ''' Maps keyboard shortcuts onto the same handlers the buttons use. F12 and F11 only move focus
    ''' to Save or Cancel, while Alt+S and Alt+C also click them, and Alt+F and Alt+L run Filter and
    ''' Clear. Each clicking shortcut first checks that its button is currently Enabled, so a
    ''' shortcut cannot get past the modal or state permissions the buttons obey.
    ''' </summary>
    Public Sub KeyDown(ByVal e As KeyEventArgs)

        Try


            With _cfg
                ' The Save and Cancel shortcuts act only while the Main tab is selected.
                If e.KeyCode = Keys.F12 Then
                    If .Fields.Tabs.SelectedTab = "Main" Then
                        _cfg.Fields.MainSaveButton.Select()
                    End If
                ElseIf e.Alt And e.KeyCode = Keys.S Then
                    If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                        If .Fields.Tabs.SelectedTab = "Main" Then
                            .Fields.MainSaveButton.Select()
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)

                        End If
                    End If
                ElseIf e.KeyCode = Keys.F11 Then
                    If .Fields.Tabs.SelectedTab = "Main" Then
                        _cfg.Fields.MainCancelButton.Select()
                    End If
                ElseIf e.Alt And e.KeyCode = Keys.C Then
                    If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                        If .Fields.Tabs.SelectedTab = "Main" Then
                            .Fields.MainCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                    End If
                ElseIf e.KeyCode = Keys.F4 Then
                    ' F4 highlights whichever filter panel button applies. A zero-width expanded
                    ' filter column means the panel is collapsed, so Expand is highlighted;
                    ' otherwise Collapse is highlighted.
                    If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                        _cfg.Fields.FilterPanelExpandButton.Highlight()
                    Else
                        _cfg.Fields.FilterPanelCollapseButton.Highlight()
                    End If
                ElseIf e.Alt And e.KeyCode = Keys.F Then
                    If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                        .Fields.FilterPanelFilterButton.Select()
                        .BusinessLogic.FilterButton_Click(Nothing, Nothing)

                    End If


                ElseIf e.Alt And e.KeyCode = Keys.L Then
                    If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                        .Fields.FilterPanelClearButton.Select()
                        .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)

                    End If





                End If
            End With

        Catch ex As ScreenDataException
            ' Failures are not rethrown. They are recorded on the configuration, and the Finally
            ' block escalates to ScreenCriticalError only when an abort was recorded.
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub
#End Region


#Region "Grid"

#Region "Refresh"
    ''' <summary>
    ''' Initialises the grid the first time it is needed. Its rows are then reloaded when the screen
    ''' is not yet initialised, when the grid has unsaved changes, or when the grid cache is
    ''' invalid; otherwise the current rows are kept.
    ''' </summary>
    Sub RefreshGrids_MainTab(ByVal sender As Object, ByVal e As EventArgs)
        If Not _cfg.Fields.Grid.IsInitialised Then
            _cfg.Fields.Grid.Initialise()
        End If

        If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then
            _cfg.DataBinder.Refresh_Grid()
            ' Once data is loaded, the dependency lock is lifted so the grid can be used.
            _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
        End If

    End Sub
#End Region

#Region "GridChanged Grid"
    ''' <summary>
    ''' Writes the changed row's validity flag, which Grid_IsValid later scans, then reapplies
    ''' permissions so that Save and the modal lock follow the edit.
    ''' </summary>
    Sub Grid_GridChanged(ByVal sender As Object, ByVal row As GridRow)
        If row IsNot Nothing Then
            row.Value(Fields.Grid_Columns.COLUMN_ISVALID) = Grid_RowIsValid(row)
        End If
        Main_RefreshControlPermissions(UserInteractionType.GridChanged, _cfg.Fields.Grid.Name)
    End Sub
#End Region

#Region "ButtonClick Grid"
    ''' <summary>
    ''' Dispatches on the name of the grid button that was clicked.
    ''' </summary>
    Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As GridRow)
        With _cfg.Fields
            Select Case buttonName

                Case Fields.Grid_Columns.EditServiceContractButton.ButtonName
                    ' Rows without an assignment ID are ignored. Otherwise the service contract
                    ' screen opens as a normal screen, not a dialog, on its model group item tab,
                    ' using the row's contract and model group IDs.
                    If row.Value(Fields.Grid_Columns.ServiceContractAssignmentID) IsNot Nothing Then
                        App.MainForm.OpenScreen(GetType(ServiceContract.Details.Configuration), New ServiceContract.Details.SpawnParameters With {
                                                    .ServiceContractID = CType(row.Value(Fields.Grid_Columns.ServiceContractID), Integer?),
                                                    .ModelGroupItem_ModelGroupID = CType(row.Value(Fields.Grid_Columns.ModelGroupID), Integer?),
                                                    .IsModelGroupItemTab = New Boolean?(True)
                                                }, False)
                    End If
                Case Fields.Grid_Columns.EditServiceContractAssignmentButton.ButtonName
                    If row.Value(Fields.Grid_Columns.ServiceContractAssignmentID) IsNot Nothing Then
                        ' Edits the existing assignment in the editor dialog and refreshes under
                        ' the same result rule as the Add button, except that unsaved screen
                        ' changes do not block this refresh.
                        Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(Editor.Configuration),
                            New Editor.SpawnParameters With {.ServiceContractAssignmentID = CType(row.Value(Fields.Grid_Columns.ServiceContractAssignmentID), Integer?)})

                        If result.Result <> Windows.Forms.DialogResult.Cancel OrElse result.HasRowVersionValidation Then

                            _cfg.Refresh()

                        End If

                    End If


                Case Fields.Grid_Columns.DeleteButton.ButtonName

                    ' A row that is neither newly added nor has an assignment ID is refused.
                    ' Otherwise, a row with no stored ID (Nothing or DBNull) is removed outright,
                    ' while a stored row only has its deleted flag toggled, so pressing Delete
                    ' twice on it restores it.
                    If Not .Grid.CurrentRow(False).IsAdded AndAlso .Grid.CurrentRow(False).Value(Fields.Grid_Columns.ServiceContractAssignmentID) Is Nothing Then
                        MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database", False)
                    Else
                        If .Grid.CurrentRow(False).Value(Fields.Grid_Columns.ServiceContractAssignmentID) Is Nothing OrElse .Grid.CurrentRow(False).Value(Fields.Grid_Columns.ServiceContractAssignmentID) Is DBNull.Value Then
                            .Grid.DeleteCurrentRow()
                        Else
                            .Grid.CurrentRow(False).Value(Fields.Grid_Columns.COLUMN_ISDELETED) = Not .Grid.CurrentRow(False).Value(Fields.Grid_Columns.COLUMN_ISDELETED)


                        End If
                        ' Repainting shows the toggled flag. Marking the grid dirty and raising
                        ' GridChanged then makes the screen modal and rechecks Save.
                        .Grid.RepaintCurrentRow()

                        .Grid.IsDirty = True
                        Grid_GridChanged(.Grid, .Grid.CurrentRow(False))

                    End If

            End Select
        End With
    End Sub

#End Region

#Region " RowClick Grid1 "

    ''' <summary>
    ''' Clicking the error button column of a flagged row shows that row's stored error text, or a
    ''' fallback message when the text is empty.
    ''' </summary>
    Friend Sub Grid_RowClick(ByVal sender As Object, ByVal column As GridColumn, ByVal row As GridRow)
        With _cfg.Fields
            If column.Equals(Fields.Grid_Columns.COLUMN_ERRORBUTTON) AndAlso CBool(row.Value(Fields.Grid_Columns.COLUMN_ERRORFLAG)) Then
                If row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT) <> "" Then
                    MessageBoxHelper.ShowOK(row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT), False)
                Else
                    MessageBoxHelper.ShowOK("The error message could not be retrieved", False)
                End If
            End If
        End With

    End Sub

#End Region

#Region " RowDoubleClick Grid1 "

    ''' <summary>
    ''' A double-click acts as the edit assignment button when that button is Enabled. It also does
    ''' so when the button is ReadOnly but is neither a data action nor modal, so opening an
    ''' assignment still works while editing is restricted.
    ''' </summary>
    Friend Sub Grid_RowDoubleClick(ByVal sender As Object, ByVal row As GridRow)
        With _cfg.Fields
            If Fields.Grid_Columns.EditServiceContractAssignmentButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse
                   (Fields.Grid_Columns.EditServiceContractAssignmentButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly AndAlso
                   Not Fields.Grid_Columns.EditServiceContractAssignmentButton.IsDataAction AndAlso
                   Not Fields.Grid_Columns.EditServiceContractAssignmentButton.ControlPermissions.IsModal) Then
                Grid_ButtonClick(sender, Fields.Grid_Columns.EditServiceContractAssignmentButton.ButtonName, row)

            End If

        End With
    End Sub

#End Region


#End Region


#Region " Filter Logic "

#Region "Filter Buttons"
    ''' <summary>
    ''' Clearing the grid cache makes Refresh fetch fresh rows. The clicked flag set here is reset
    ''' by every filter combo handler once the screen is initialised.
    ''' </summary>
    Sub FilterButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        With _cfg.Fields
            Grid_DATA.CacheItem = Nothing
            _cfg.IsFilterButtonClicked = True
            _cfg.Refresh()
        End With
    End Sub
    ''' <summary>
    ''' Replaces the spawn parameters as well as emptying all six filter combos, so the values the
    ''' screen was opened with are dropped too before Refresh runs.
    ''' </summary>
    Sub ClearFilterButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        With _cfg.Fields
            Grid_DATA.CacheItem = Nothing
            _cfg.SpawnParameters = New SpawnParameters
            .ClientIDFilterComboBox.SelectedValue = Nothing
            .AssetTypeIDFilterComboBox.SelectedValue = Nothing
            .ServiceContractIDFilterComboBox.SelectedValue = Nothing
            .AssetModelIDFilterComboBox.SelectedValue = Nothing
            .ModelGroupIDFilterComboBox.SelectedValue = Nothing
            .ManufacturerIDFilterComboBox.SelectedValue = Nothing
            _cfg.IsFilterButtonClicked = False
            _cfg.Refresh()
        End With
    End Sub

    ''' <summary>
    ''' After collapsing, focus moves to the first control inside the content panel so keyboard
    ''' input does not stay on a hidden filter.
    ''' </summary>
    Sub CollapseFilterButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
        _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing), Windows.Forms.TableLayoutPanel).Controls(0), True)
    End Sub

    ''' <summary>
    ''' After expanding, focus goes to the first filter.
    ''' </summary>
    Sub ExpandFilterButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
        _cfg.SelectFirstFilter()
    End Sub

#End Region

#Region " ClientIDFilterComboBox "

    ''' <summary>
    ''' Client and asset type together key the service contract list, so this handler and the asset
    ''' type handler run the same cascade.
    ''' </summary>
    Sub ClientIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields

                ' On every filter change, the Filter button's availability follows
                ' DataBinder.Filters_IsValid.
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If


                ' The dependent contract selection is cleared before its list is rebuilt, so a
                ' contract chosen for the previous client cannot remain selected.
                .ServiceContractIDFilterComboBox.SelectedValue = Nothing


                ' The contract list is loaded only when both client and asset type are chosen. If
                ' either is missing, the combo is emptied and made ReadOnly. For example, picking
                ' a client with no asset type leaves the contract combo ReadOnly until an asset
                ' type is picked.
                If .AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing And .ClientIDFilterComboBox.SelectedValue IsNot Nothing Then
                    FILTER_PANEL_DATA.ServiceContractID_CACHEITEM = DataLayer.ServiceContract_SimpleList.Get(.ClientIDFilterComboBox.SelectedValue, .AssetTypeIDFilterComboBox.SelectedValue, Nothing, Nothing, True, False, False, False)
                    If Not FILTER_PANEL_DATA.ServiceContractID_CACHEITEM.Success Then
                        ' A failed load becomes a ScreenDataException, so the Catch below aborts
                        ' the screen with the data layer's messages.
                        Throw New ScreenDataException(FILTER_PANEL_DATA.ServiceContractID_CACHEITEM, False, False)
                    Else
                        ' The suppression flag is raised only around Initialize, so filling the
                        ' list does not fire the contract combo's own cascade handler.
                        WFSV.IsSuppressEvents = True
                        .ServiceContractIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ServiceContractID_CACHEITEM.Data, ServiceContract_SimpleList.Fields.ServiceContractId, ServiceContract_SimpleList.Fields.ServiceContractNameWithDefault)
                        WFSV.IsSuppressEvents = False
                        .ServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                    End If
                Else
                    .ServiceContractIDFilterComboBox.Clear()
                    .ServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
                End If


                ' Any filter change invalidates the loaded grid. Once the screen is initialised,
                ' the content is hidden and the clicked flag is reset, so Filter must be pressed
                ' again to show results.
                Grid_DATA.CacheItem = Nothing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If
                ' State is recomputed last, so the Add button sees both the cleared grid cache and
                ' the new contract selection.
                RefreshState()

            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try


    End Sub

#End Region

#Region " AssetTypeIDFilterComboBox "

    ''' <summary>
    ''' Mirrors the client handler step for step, because changing either combo changes the client
    ''' and asset type pair that keys the contract list.
    ''' </summary>
    Sub AssetTypeIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If


                .ServiceContractIDFilterComboBox.SelectedValue = Nothing


                If .AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing And .ClientIDFilterComboBox.SelectedValue IsNot Nothing Then
                    FILTER_PANEL_DATA.ServiceContractID_CACHEITEM = DataLayer.ServiceContract_SimpleList.Get(.ClientIDFilterComboBox.SelectedValue, .AssetTypeIDFilterComboBox.SelectedValue, Nothing, Nothing, True, False, False, False)
                    If Not FILTER_PANEL_DATA.ServiceContractID_CACHEITEM.Success Then
                        Throw New ScreenDataException(FILTER_PANEL_DATA.ServiceContractID_CACHEITEM, False, False)
                    Else
                        WFSV.IsSuppressEvents = True
                        .ServiceContractIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ServiceContractID_CACHEITEM.Data, ServiceContract_SimpleList.Fields.ServiceContractId, ServiceContract_SimpleList.Fields.ServiceContractNameWithDefault)
                        WFSV.IsSuppressEvents = False
                        .ServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                    End If
                Else
                    .ServiceContractIDFilterComboBox.Clear()
                    .ServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
                End If


                Grid_DATA.CacheItem = Nothing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If
                RefreshState()

            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try


    End Sub

#End Region

#Region " ServiceContractIDFilterComboBox "

    ''' <summary>
    ''' The service contract is the parent of both the asset model list and the model group list.
    ''' Each list is cleared, then either reloaded for the chosen contract or emptied and made
    ''' ReadOnly when no contract is selected.
    ''' </summary>
    Sub ServiceContractIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If


                .AssetModelIDFilterComboBox.SelectedValue = Nothing
                If .ServiceContractIDFilterComboBox.SelectedValue IsNot Nothing Then
                    ' Asset models are fetched by the selected contract alone.
                    FILTER_PANEL_DATA.AssetModelID_CACHEITEM = DataLayer.AssetModel_ByServiceContract.Get(.ServiceContractIDFilterComboBox.SelectedValue)
                    If Not FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Success Then
                        Throw New ScreenDataException(FILTER_PANEL_DATA.AssetModelID_CACHEITEM, False, False)
                    Else
                        WFSV.IsSuppressEvents = True
                        .AssetModelIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Data, AssetModel_ByServiceContract.Fields.AssetModelId, AssetModel_ByServiceContract.Fields.AssetModelName)
                        WFSV.IsSuppressEvents = False
                        .AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                    End If
                Else
                    .AssetModelIDFilterComboBox.Clear()
                    .AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
                End If


                .ModelGroupIDFilterComboBox.SelectedValue = Nothing
                If .ServiceContractIDFilterComboBox.SelectedValue IsNot Nothing Then
                    ' Model groups are also fetched by contract; the remaining arguments are
                    ' literal values.
                    FILTER_PANEL_DATA.ModelGroupID_CACHEITEM = DataLayer.ModelGroup.Get(Nothing, .ServiceContractIDFilterComboBox.SelectedValue, Nothing, Nothing, False, True, False, False)
                    If Not FILTER_PANEL_DATA.ModelGroupID_CACHEITEM.Success Then
                        Throw New ScreenDataException(FILTER_PANEL_DATA.ModelGroupID_CACHEITEM, False, False)
                    Else
                        WFSV.IsSuppressEvents = True
                        .ModelGroupIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ModelGroupID_CACHEITEM.Data, ModelGroup.Fields.ModelGroupId, ModelGroup.Fields.ModelGroupName)
                        WFSV.IsSuppressEvents = False
                        .ModelGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                    End If
                Else
                    .ModelGroupIDFilterComboBox.Clear()
                    .ModelGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
                End If


                Grid_DATA.CacheItem = Nothing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If
                RefreshState()
            End With


        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try


    End Sub

#End Region

#Region " AssetModelIDFilterComboBox "

    ''' <summary>
    ''' Asset model, model group and manufacturer feed no other combo. Their handlers only recheck
    ''' the Filter button, invalidate the grid, hide the content and refresh state.
    ''' </summary>
    Sub AssetModelIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                Grid_DATA.CacheItem = Nothing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If
                RefreshState()
            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try


    End Sub

#End Region

#Region " ModelGroupIDFilterComboBox "

    ''' <summary>
    ''' Same leaf filter handling as the asset model handler.
    ''' </summary>
    Sub ModelGroupIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)


        Try
            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If


                Grid_DATA.CacheItem = Nothing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If
                RefreshState()
            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try


    End Sub

#End Region

#Region " ManufacturerIDFilterComboBox "

    ''' <summary>
    ''' Same leaf filter handling as the asset model handler.
    ''' </summary>
    Sub ManufacturerIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)


        Try
            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                Grid_DATA.CacheItem = Nothing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If
                RefreshState()
            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

#End Region


#End Region


#Region " Refresh Control Permissions "

    ''' <summary>
    ''' Remembers the last applied modal flag. Menus, filters and toolbar buttons are
    ''' re-permissioned only when the flag changes, and because it starts False, an early non-modal
    ''' call leaves them untouched.
    ''' </summary>
    Private PreviousIsModalValue As Boolean
    ''' <summary>
    ''' The screen counts as modal whenever the data binder or the grid has unsaved changes. For
    ''' example, after a delete toggle the grid is dirty, so isModal becomes True. The left menu,
    ''' filter combos and grid edit buttons then go ReadOnly; the top menu, Filter and Clear, Add
    ''' and Calculate go Disabled; and other windows are set through SetNonActiveWindows.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
        With _cfg.Fields

            Dim isModal As Boolean
            Dim currentLeftMenuPermissionType As PermissionType
            Dim currentTopMenuPermissionType As PermissionType

            isModal = _cfg.DataBinder.IsDirty
            If _cfg.Fields.Grid.IsDirty Then
                isModal = True
            End If
            Dim allGridRowsValid As Boolean = True
            If Not Grid_IsValid() Then
                allGridRowsValid = False
            End If


            If isModal <> PreviousIsModalValue Then
                PreviousIsModalValue = isModal
                App.MainForm.IsModal = isModal

                If isModal Then
                    currentLeftMenuPermissionType = PermissionType.ReadOnly
                    currentTopMenuPermissionType = PermissionType.Disabled
                Else
                    currentLeftMenuPermissionType = PermissionType.Enabled
                    currentTopMenuPermissionType = PermissionType.Enabled
                End If

                App.MainForm.SetNonActiveWindows(currentLeftMenuPermissionType)

                App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = currentLeftMenuPermissionType
                App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = currentTopMenuPermissionType


                .ClientIDFilterComboBox.ControlPermissions.ModalPermissionType = currentLeftMenuPermissionType
                .AssetTypeIDFilterComboBox.ControlPermissions.ModalPermissionType = currentLeftMenuPermissionType
                .ServiceContractIDFilterComboBox.ControlPermissions.ModalPermissionType = currentLeftMenuPermissionType
                .AssetModelIDFilterComboBox.ControlPermissions.ModalPermissionType = currentLeftMenuPermissionType
                .ModelGroupIDFilterComboBox.ControlPermissions.ModalPermissionType = currentLeftMenuPermissionType
                .ManufacturerIDFilterComboBox.ControlPermissions.ModalPermissionType = currentLeftMenuPermissionType
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = currentTopMenuPermissionType
                .FilterPanelClearButton.ControlPermissions.ModalPermissionType = currentTopMenuPermissionType

                .AddServiceContractAssignmentButton.ControlPermissions.ModalPermissionType = currentTopMenuPermissionType
                .CalcSuggestedServiceContractButton.ControlPermissions.ModalPermissionType = currentTopMenuPermissionType


                Fields.Grid_Columns.EditServiceContractButton.ControlPermissions.ModalPermissionType = currentLeftMenuPermissionType
                Fields.Grid_Columns.EditServiceContractAssignmentButton.ControlPermissions.ModalPermissionType = currentLeftMenuPermissionType
            End If

            ' Save and Cancel are rechecked on every call, outside the change check. Save needs
            ' unsaved changes and all rows valid, while Cancel needs only unsaved changes.
            If isModal AndAlso allGridRowsValid Then
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If
            If isModal Then
                .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If


            'Grids
            .Grid.ApplyPermissionType()

        End With
    End Sub


#End Region

#Region " Grid "

    ''' <summary>
    ''' A disabled grid, or one with no data, counts as valid. Otherwise any row whose stored
    ''' validity flag is False makes the grid invalid. When no row is flagged but the grid is dirty,
    ''' the current row is also validated directly.
    ''' </summary>
    Public Function Grid_IsValid() As Boolean
        With _cfg.Fields
            If .Grid.ControlPermissions.CurrentPermissionType = PermissionType.Disabled OrElse .Grid.Data Is Nothing Then
                Return True
            Else
                Dim hasGridError As Boolean = .Grid.Data.
                AsEnumerable.
                Any(Function(row) Not row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName))
                If (Not hasGridError AndAlso .Grid.IsDirty) Then
                    Return Grid_RowIsValid(.Grid.CurrentRow(True))
                Else
                    Return Not hasGridError
                End If
            End If
        End With
    End Function

    ''' <summary>
    ''' A missing row is invalid; any other row is reported valid.
    ''' </summary>
    Public Function Grid_RowIsValid(ByVal row As GridRow) As Boolean
        With _cfg.Fields
            If row Is Nothing Then
                Return False
            Else
                Dim isDeleted As Boolean = CBool(row.ValidationValue(Fields.Grid_Columns.COLUMN_ISDELETED))
                Return True
            End If
        End With
    End Function
#End Region

#Region " State "
    ''' <summary>
    ''' Builds the state from two facts: whether the grid cache is empty, and whether no service
    ''' contract filter is selected.
    ''' </summary>
    Protected Function GetState() As State
        With _cfg.Fields
            Return New State(Grid_DATA.CacheItem Is Nothing, Not .ServiceContractIDFilterComboBox.SelectedValue.HasValue)
        End With
    End Function
    ''' <summary>
    ''' Permissions are reset before the state rules run, so a Disabled set by an earlier state does
    ''' not outlive its condition. Add is disabled while the grid cache is empty or no contract is
    ''' chosen. For example, after any filter change the cache is cleared, so Add stays disabled
    ''' until results are loaded again.
    ''' </summary>
    Public Sub RefreshState()
        Try
            With _cfg.Fields
                _currentState = GetState()

                'Main
                .MainTab.ControlPermissions.ResetState()

                .AddServiceContractAssignmentButton.ControlPermissions.ResetState()

                If _currentState.HasInvalidGrid Then
                    .AddServiceContractAssignmentButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                End If

                If _currentState.HasNoServiceContractIDFilter Then
                    .AddServiceContractAssignmentButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                End If


                .AddServiceContractAssignmentButton.ControlPermissions.ApplyPermissionType()


                'Main
                .MainTab.ControlPermissions.ApplyPermissionType()

            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub
#End Region


#Region " Save, Cancel "
    ''' <summary>
    ''' Saving proceeds only while the Save button is Enabled, which Main_RefreshControlPermissions
    ''' allows only when there are unsaved changes and all rows are valid.
    ''' </summary>
    Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim isSuccess As Boolean = True
        Dim isPartialSuccess As Boolean = False
        Dim isGridSaveSuccess As Boolean = True


        With _cfg.Fields

            If ((isSuccess OrElse isPartialSuccess)) AndAlso
                .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then

                If isSuccess Then

                    If isGridSaveSuccess Then
                        ' The grid is saved through the data binder, and partial success is read
                        ' back from the grid afterwards.
                        isGridSaveSuccess = _cfg.DataBinder.Grid_Save()

                        isPartialSuccess = .Grid.IsPartialSuccess

                    End If

                    ' When rows failed, the message reports how many. With ErrorCount 2, for
                    ' example, it begins "2 record(s) could not be saved".
                    If .Grid.HasError Then
                        .Grid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .Grid.ErrorCount)
                    Else
                        .Grid.SaveErrorMessage = Nothing
                    End If
                End If

                ' Full success refreshes the whole screen. When the grid save fails, only the grid
                ' is reloaded, and the save error message is shown if the grid still has errors.
                If (isSuccess AndAlso isGridSaveSuccess) Then
                    _cfg.Refresh()

                Else
                    Dim userErrorMessage As String = Nothing
                    If isSuccess Then
                        _cfg.DataBinder.Refresh_Grid()
                        If .Grid.HasError Then
                            MessageBoxHelper.ShowOK(.Grid.SaveErrorMessage, False)
                        End If
                    Else
                        _cfg.Refresh()
                        If userErrorMessage IsNot Nothing Then
                            MessageBoxHelper.ShowOK(userErrorMessage, False)
                        End If
                    End If

                End If

            End If
        End With

    End Sub

    ''' <summary>
    ''' Cancel simply refreshes the screen; the edits are not saved.
    ''' </summary>
    Sub CancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        _cfg.Refresh()
    End Sub
#End Region

#Region "Grld_Leave Grid"
    ''' <summary>
    ''' When focus leaves an invalid grid, a current row that is still the new-entry row is deleted,
    ''' so an unfinished new row is not left behind.
    ''' </summary>
    Friend Sub Grid_Leave(ByVal sender As Object, ByVal e As EventArgs)

        With _cfg.Fields
            If Not Grid_IsValid() AndAlso .Grid.CurrentRow(False) IsNot Nothing Then
                If .Grid.CurrentRow(False).IsNewRow Then
                    .Grid.DeleteCurrentRow()
                End If
            End If
        End With

    End Sub
#End Region

#Region " Main Calls "
    ''' <summary>
    ''' Asks for confirmation, then runs the suggested service contract calculation for the selected
    ''' client. It returns False if the user declines or the call fails. On failure the user sees
    ''' the message, and only non-validation failures are also logged. After any confirmed run,
    ''' failed or not, the screen is refreshed.
    ''' </summary>
    Friend Function CalcSuggestedServiceContract() As Boolean
        With _cfg.Fields
            Dim message As String = "Are you sure you want to Calculate Suggested Service Contracts? "
            If Not String.IsNullOrEmpty(message) AndAlso MessageBoxHelper.ShowYesNo(message, False) = Windows.Forms.DialogResult.No Then
                Return False
            Else
                Dim success As Boolean = True
                Dim result As ProcResult

                result = DataLayer.SalesOrderLine_CalcSuggestedServiceContractID.Execute(.ClientIDFilterComboBox.SelectedValue, Nothing)


                If Not result.Success Then
                    success = False
                    If result.IsNotValidation Then
                        MainForm.LogScreenProcResultError(result)
                    End If
                    MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
                End If

                _cfg.Refresh()
                Return success
            End If
        End With
    End Function

#End Region

End Class


End Namespace
