' Lists assets in a grid, narrows them with a panel of filter combos, text boxes and date pickers,
' and assigns a chosen service contract to every asset matching those filters. Each filter handler
' drops the cached grid data, hides the content panel once the screen is initialised, and
' recomputes the screen state. The consignment-client and asset-type filters also rebuild the
' service-contract combo, which needs both IDs before it loads. The State built from the cache and
' the contract choice gates the assign button and the grid's IsSelected column. Grid edits go
' through row validation into Grid_RefreshControlPermissions, which locks the rest of the
' application while changes are unsaved, and errors are routed to SetAbortAndClose and
' ScreenCriticalError.
Imports System.Windows.Forms
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls.Base
Imports System.Linq
Imports System.Windows.Forms.Padding
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Controls.Containers
Imports GALROREN.Common.Structures
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers

Namespace SalesOrderLine_ServiceContractReq.Details

''' <summary>
''' Keeps no screen data of its own apart from the last computed State. Every control, data binder
''' and screen flag is reached through the Configuration given to the constructor, and some handlers
''' call sibling methods through _cfg.BusinessLogic rather than directly.
''' </summary>
Public Class BusinessLogic

    ''' <summary>
    ''' Set once in the constructor and read by every handler; all control access, refreshing and
    ''' abort handling goes through it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Written only by RefreshState; until RefreshState first runs it holds the default for State.
    ''' </summary>
    Private _currentState As State

    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Returns the State captured by the last RefreshState call, not a freshly computed one;
    ''' RefreshState_Grid builds its own State and does not update this value.
    ''' </summary>
    Friend ReadOnly Property CurrentState As State
        Get
            Return _currentState
        End Get
    End Property


#Region "Screen Event Methods (Keyboard handlers etc)"


    Public Sub Grid_ServiceContractAssignButton_Click(sender As Object, e As EventArgs)

        With _cfg.Fields
            ' Hands off to SalesOrderLine_ServiceContractID, which confirms with the user, runs
            ' the assignment and reloads the screen; the Boolean it returns is discarded here.
            _cfg.BusinessLogic.SalesOrderLine_ServiceContractID()
        End With

    End Sub

    ''' <summary>
    ''' Maps function keys and Alt shortcuts to focus moves and button actions. Each branch exits as
    ''' soon as it has handled its key, so one keystroke runs at most one action, and keys not
    ''' listed fall through with nothing done. Alt+S, Alt+C, Alt+F and Alt+L run their handlers only
    ''' when the matching button's current permission is Enabled, so a shortcut cannot do what the
    ''' disabled button could not.
    ''' </summary>
    Public Sub KeyDown(ByVal e As KeyEventArgs)

        Try

            With _cfg

                ' F7 and F8 both start from the screen's active control and differ only in the
                ' direction flag, False for F7 and True for F8.
                If e.KeyCode = Keys.F7 Then

                    'Place code to handle if F7 is pressed on the screen here

                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                    Exit Sub

                ElseIf e.KeyCode = Keys.F8 Then

                    'Place code to handle if F8 is pressed on the screen here

                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                    Exit Sub

                ElseIf e.KeyCode = Keys.F12 Then

                    'Grid only function key handling
                    If .Fields.Tabs.SelectedTab = "Grid" Then
                        _cfg.Fields.GridSaveButton.Select()
                    End If
                    Exit Sub

                ElseIf (e.Alt And e.KeyCode = Keys.S) Then

                    'Grid only function key handling
                    If .Fields.GridSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
                        If .Fields.Tabs.SelectedTab = "Grid" Then
                            .Fields.GridSaveButton.Select()
                            ' The save handler is given Nothing for sender and arguments, which it
                            ' does not read.
                            .BusinessLogic.GridSaveButton_Click(Nothing, Nothing)
                        End If
                    End If
                    Exit Sub

                ElseIf e.KeyCode = Keys.F11 Then

                    'Grid only function key handling
                    If .Fields.Tabs.SelectedTab = "Grid" Then
                        _cfg.Fields.GridCancelButton.Select()
                    End If
                    Exit Sub

                ElseIf (e.Alt And e.KeyCode = Keys.C) Then

                    'Grid only function key handling
                    If .Fields.GridCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
                        If .Fields.Tabs.SelectedTab = "Grid" Then
                            .Fields.GridCancelButton.Select()
                            ' Alt+C runs the same handler as the Cancel button, which reloads the
                            ' screen through _cfg.Refresh.
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                    End If
                    Exit Sub

                ElseIf e.KeyCode = Keys.F4 Then

                    ' A filter-panel column width of 0 is taken as collapsed, so F4 highlights the
                    ' expand button; any other width highlights the collapse button.
                    If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                        _cfg.Fields.FilterPanelExpandButton.Highlight()
                    Else
                        _cfg.Fields.FilterPanelCollapseButton.Highlight()
                    End If
                    Exit Sub

                ElseIf (e.Alt And e.KeyCode = Keys.F) Then

                    ' Alt+F works on any tab, unlike the save and cancel shortcuts, and runs the
                    ' same validation as clicking Filter.
                    If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
                        .Fields.FilterPanelFilterButton.Select()
                        .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                    End If
                    Exit Sub

                ElseIf (e.Alt And e.KeyCode = Keys.L) Then

                    ' Alt+L clears every filter and reloads, exactly as the Clear button does.
                    If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
                        .Fields.FilterPanelClearButton.Select()
                        .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                    End If
                    Exit Sub

                End If
            End With

        Catch credEx As ScreenDataException
            ' A ScreenDataException carries its own message, parameter text and user-facing
            ' message, which are passed on to SetAbortAndClose; any other exception is passed with
            ' no text.
            _cfg.SetAbortAndClose(credEx, credEx.Message, credEx.ParameterText, credEx.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
        Finally
            ' Runs on normal exit and after either catch, so whenever the abort flag is set the
            ' screen is handed to MainForm.ScreenCriticalError.
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub


#End Region

#Region "Grid Event Methods (CRUD, formatting etc)"

    ''' <summary>
    ''' Called when the grid tab is shown. The grid control is initialised on first use only, its
    ''' column state is recomputed every time, and the data is rebound only when the check below
    ''' calls for it.
    ''' </summary>
    Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)

        If Not _cfg.Fields.Grid.IsInitialised Then
            _cfg.Fields.Grid.Initialise()
        End If

        _cfg.BusinessLogic.RefreshState_Grid()

        ' Rebinding happens when the screen has not finished initialising, the grid holds unsaved
        ' edits, or Grid_DATA reports itself invalid; otherwise the rows already shown are kept.
        ' After a rebind the grid's dependency permission is set to Enabled.
        If (Not _cfg.IsInitialised) OrElse _cfg.Fields.Grid.IsDirty OrElse (Not Grid_DATA.IsValid()) Then
            _cfg.DataBinder.Refresh_Grid()
            _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
        End If

    End Sub

    ''' <summary>
    ''' Recomputes the grid's own column permissions from a fresh State held in a local variable,
    ''' leaving _currentState untouched.
    ''' </summary>
    Public Sub RefreshState_Grid()

        Try

            With _cfg.Fields
                Dim screenState = GetState()

                ' Resetting the grid's state first clears anything left from a previous call
                ' before the column rules are applied.
                .Grid.ControlPermissions.ResetState()

                'Place code to set the Grid own state here

                Fields.Grid_Columns.IsSelected.ControlPermissions.ResetState()
                ' With no service contract chosen the IsSelected column is read-only, so rows
                ' cannot be ticked until a contract is picked. ResetState above clears any
                ' read-only left over from an earlier call when a contract is now chosen.
                If screenState.HasNoServiceContractID Then
                    Fields.Grid_Columns.IsSelected.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                End If

                ' Pushes the reset and any ReadOnly state set above onto the column.
                Fields.Grid_Columns.IsSelected.ControlPermissions.ApplyPermissionType()

            End With

        Catch credEx As ScreenDataException
            _cfg.SetAbortAndClose(credEx, credEx.Message, credEx.ParameterText, credEx.UserErrorMessage, Nothing)

        Catch ex As Exception

            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

        Finally

            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Stores the row's validity in its COLUMN_ISVALID cell so Grid_IsValid can later scan all
    ''' rows, then refreshes permissions as an Edit interaction. A Nothing row skips the store but
    ''' still refreshes permissions.
    ''' </summary>
    Public Sub Grid_GridChanged(ByVal sender As Object, ByVal row As GridRow)

        If row IsNot Nothing Then
            row.Value(Fields.Grid_Columns.COLUMN_ISVALID) = Grid_RowIsValid(row)
        End If

        Grid_RefreshControlPermissions(UserInteractionType.Edit, _cfg.Fields.Grid.Name)

    End Sub

    ''' <summary>
    ''' Handle the IsSelected checkbox dependency here
    ''' </summary>
    Public Sub Grid_CellValueChanged(ByVal sender As Object, ByVal column As GridColumn, ByVal row As GridRow)

        With _cfg.Fields

            ' Row validity and button permissions are updated before the selection rules below
            ' change the row.
            Grid_GridChanged(sender, row)

            ' Editing any column other than IsSelected ticks IsSelected on that row, so a changed
            ' row is always selected. Unticking IsSelected clears COLUMN_HASCHANGED on that row.
            If column Is Fields.Grid_Columns.IsSelected Then
                If row.Value(Fields.Grid_Columns.IsSelected) = False Then
                    row.Value(Fields.Grid_Columns.COLUMN_HASCHANGED) = False
                End If
            Else
                row.Value(Fields.Grid_Columns.IsSelected) = True
            End If

            ' When no row is left with IsSelected True, the grid is marked clean and permissions
            ' are refreshed again, which lets Grid_RefreshControlPermissions unlock the
            ' application if the data binder is also clean. Example: one row is ticked, the user
            ' unticks it, the filter finds no ticked rows, and IsDirty becomes False.
            If GeneralHelpers.IsEmpty(GeneralHelpers.Filter(.Grid.Data, Fields.Grid_Columns.IsSelected.ColumnName, True)) Then
                .Grid.IsDirty = False
                _cfg.BusinessLogic.Grid_RefreshControlPermissions(UserInteractionType.Edit, .Grid.Name)
            End If

        End With

    End Sub

    Friend Sub Grid_RowClick(sender As Object, column As GridColumn, row As GridRow)

        With _cfg.Fields
            ' Only a click on the error-button column of a row whose COLUMN_ERRORFLAG is set shows
            ' a message; every other click is ignored here.
            If column.Equals(Fields.Grid_Columns.COLUMN_ERRORBUTTON) AndAlso row.Value(Fields.Grid_Columns.COLUMN_ERRORFLAG) Then

                ' An empty COLUMN_ERRORTEXT falls back to a fixed message, so the user always gets
                ' some text.
                If row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT) <> "" Then
                    MessageBoxHelper.ShowOK(CStr(row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT)), False)
                Else
                    MessageBoxHelper.ShowOK("The error message could not be retrieved", False)
                End If

            End If

        End With

    End Sub

#End Region

#Region "Filter Panel Event Methods"

    ''' <summary>
    ''' Validates the filters and then forces a reload. Clearing Grid_DATA.CacheItem before
    ''' _cfg.Refresh makes GetState report the grid as uncached until new data arrives, and
    ''' IsFilterButtonClicked is set so the refresh knows the user asked for results.
    ''' </summary>
    Public Sub FilterButton_Click(sender As Object, e As EventArgs)

        With _cfg.Fields

            Dim validationErrors As New List(Of String)

            ' Only the order of the two dates is checked here. Example: From set after To adds the
            ' message, and the method stops without touching the cache or the flag.
            If .CheckedInDateFromFilterDatePicker.Value > .CheckedInDateToFilterDatePicker.Value Then
                validationErrors.Add("'Checked In Date From' cannot be after 'Checked In Date To'")
            End If

            ' Errors are joined with line breaks into a single message; with only the date check,
            ' the list holds at most one entry.
            If validationErrors.Count > 0 Then
                MessageBoxHelper.ShowOK(String.Join(vbNewLine, validationErrors), False)
                Exit Sub
            End If

            Grid_DATA.CacheItem = Nothing

            _cfg.IsFilterButtonClicked = True

            ' Runs only when validation passed, because the early Exit Sub skips it.
            _cfg.Refresh()

        End With

    End Sub

    Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)

        ' Drops the cached data and replaces _cfg.SpawnParameters with a new instance before
        ' blanking all thirteen filter controls.
        With _cfg.Fields
            Grid_DATA.CacheItem = Nothing
            _cfg.SpawnParameters = New SpawnParameters

            .ConsignmentClientIDFilterComboBox.SelectedValue = Nothing
            .AssetTypeIDFilterComboBox.SelectedValue = Nothing
            .ReturnReasonIDFilterComboBox.SelectedValue = Nothing
            .AssetModelIDFilterComboBox.SelectedValue = Nothing
            .ManufacturerIDFilterComboBox.SelectedValue = Nothing
            .ManufactureYearFromFilterComboBox.SelectedValue = Nothing
            .ManufactureYearToFilterComboBox.SelectedValue = Nothing
            .BadgeClientIDFilterComboBox.SelectedValue = Nothing
            .LabelClientIDFilterComboBox.SelectedValue = Nothing
            .AssetSerialNoFilterTextBox.Value = Nothing
            .StockCageStockLocationNameFilterTextBox.Value = Nothing
            .CheckedInDateFromFilterDatePicker.Value = Nothing
            .CheckedInDateToFilterDatePicker.Value = Nothing

            ' The flag is cleared before the refresh, which is the reverse of FilterButton_Click
            ' setting it.
            _cfg.IsFilterButtonClicked = False

            _cfg.Refresh()

        End With

    End Sub

    Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
        App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
        ' Focus goes to the first child of the content panel, looked up by id and cast to
        ' TableLayoutPanel; this needs that panel to exist and to have at least one control.
        _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing), TableLayoutPanel).Controls(0), True)
    End Sub

    Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)
        ' Focus is moved to the first filter after the panel opens.
        App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
        _cfg.SelectFirstFilter()
    End Sub

    ''' <summary>
    ''' Each filter handler follows the same sequence: enable or disable the Filter button from
    ''' Filters_IsValid, do any control-specific work, drop the cached grid data, hide the content
    ''' panel once the screen is initialised, and recompute state. The result is that a changed
    ''' filter hides the old rows and leaves the assign button disabled until Filter is pressed
    ''' again.
    ''' </summary>
    Public Sub ConsignmentClientIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid() Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                'Place further code to handle if Item is changed on the screen here


                WFSV.IsSuppressEvents = True
                ' The selected value is looked up through the Client data layer and its CLIENTID
                ' stored in ConsignmentClientID, or Nothing with no selection. The field is set
                ' with IsSuppressEvents raised, and ConsignmentClientID_TextChanged is then called
                ' directly to rebuild the service-contract list.
                If .ConsignmentClientIDFilterComboBox.SelectedValue IsNot Nothing Then
                    .ConsignmentClientID = APSV.DataLayer.Client.Get(.ConsignmentClientIDFilterComboBox.SelectedValue).GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.Client.Fields.CLIENTID, True)
                Else
                    .ConsignmentClientID = Nothing
                End If
                WFSV.IsSuppressEvents = False
                ConsignmentClientID_TextChanged(sender, e)

                Grid_DATA.CacheItem = Nothing
                ' Only after initialisation does a change reset IsFilterButtonClicked and hide the
                ' content panel; before that only the cache is dropped.
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                ' RefreshState sees the cleared cache and disables the assign button.
                RefreshState()

            End With

        Catch credEx As ScreenDataException
            _cfg.SetAbortAndClose(credEx, credEx.Message, credEx.ParameterText, credEx.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    Public Sub AssetTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid() Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                'Place further code to handle if Item is changed on the screen here


                ' Filtering of 'Asset Model' combobox based on selected 'Asset Type'
                .AssetModelIDFilterComboBox.SelectedValue = Nothing
                ' Asset Model depends on Asset Type: the model selection is cleared first, then
                ' with a type chosen the model list is reloaded for that type and enabled; with no
                ' type the combo is emptied and made read-only.
                If .AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
                    FILTER_PANEL_DATA.AssetModelID_CACHEITEM = APSV.DataLayer.AssetModel_InclUnknown.Get(.AssetTypeIDFilterComboBox.SelectedValue, False, Nothing)
                    ' A failed load is thrown as ScreenDataException, which the catch below turns
                    ' into an abort, so the model combo is never initialised from a failed result.
                    If Not FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Success Then
                        Throw New ScreenDataException(FILTER_PANEL_DATA.AssetModelID_CACHEITEM, False, False)
                    End If
                    WFSV.IsSuppressEvents = True
                    ' The model list is filled while IsSuppressEvents is raised, and the flag is
                    ' lowered straight after.
                    .AssetModelIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Data, AssetModel_InclUnknown.Fields.ASSETMODELID, AssetModel_InclUnknown.Fields.ASSETMODELNAME)
                    WFSV.IsSuppressEvents = False
                    .AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                Else
                    .AssetModelIDFilterComboBox.Clear()
                    .AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
                End If

                WFSV.IsSuppressEvents = True
                ' As with the consignment client, the type's ASSETTYPEID is looked up and stored
                ' in AssetTypeID, and AssetTypeID_TextChanged is then called directly so the
                ' service-contract combo follows the new type.
                If .AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
                    .AssetTypeID = APSV.DataLayer.AssetType.Get(.AssetTypeIDFilterComboBox.SelectedValue).GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.AssetType.Fields.ASSETTYPEID, True)
                Else
                    .AssetTypeID = Nothing
                End If
                WFSV.IsSuppressEvents = False
                AssetTypeID_TextChanged(sender, e)

                Grid_DATA.CacheItem = Nothing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                RefreshState()

            End With

        Catch credEx As ScreenDataException
            _cfg.SetAbortAndClose(credEx, credEx.Message, credEx.ParameterText, credEx.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Has no control-specific work; only the shared sequence runs.
    ''' </summary>
    Public Sub ReturnReasonIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid() Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                'Place further code to handle if Item is changed on the screen here


                Grid_DATA.CacheItem = Nothing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                RefreshState()

            End With

        Catch credEx As ScreenDataException
            _cfg.SetAbortAndClose(credEx, credEx.Message, credEx.ParameterText, credEx.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Fires both on user choice and when AssetTypeIDFilterComboBox_SelectedValueChanged clears
    ''' this combo's selection.
    ''' </summary>
    Public Sub AssetModelIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid() Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                'Place further code to handle if Item is changed on the screen here


                Grid_DATA.CacheItem = Nothing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                RefreshState()

            End With

        Catch credEx As ScreenDataException
            _cfg.SetAbortAndClose(credEx, credEx.Message, credEx.ParameterText, credEx.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Has no control-specific work; only the shared sequence runs.
    ''' </summary>
    Public Sub ManufacturerIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid() Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                'Place further code to handle if Item is changed on the screen here


                Grid_DATA.CacheItem = Nothing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                RefreshState()

            End With

        Catch credEx As ScreenDataException
            _cfg.SetAbortAndClose(credEx, credEx.Message, credEx.ParameterText, credEx.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' The From and To years are not compared with each other here; only Filters_IsValid decides
    ''' whether Filter is enabled.
    ''' </summary>
    Public Sub ManufactureYearFromFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid() Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                'Place further code to handle if Item is changed on the screen here


                Grid_DATA.CacheItem = Nothing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                RefreshState()

            End With

        Catch credEx As ScreenDataException
            _cfg.SetAbortAndClose(credEx, credEx.Message, credEx.ParameterText, credEx.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    Public Sub ManufactureYearToFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid() Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                'Place further code to handle if Item is changed on the screen here


                Grid_DATA.CacheItem = Nothing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                RefreshState()

            End With

        Catch credEx As ScreenDataException
            _cfg.SetAbortAndClose(credEx, credEx.Message, credEx.ParameterText, credEx.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Has no control-specific work; only the shared sequence runs.
    ''' </summary>
    Public Sub BadgeClientIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid() Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                'Place further code to handle if Item is changed on the screen here


                Grid_DATA.CacheItem = Nothing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                RefreshState()

            End With

        Catch credEx As ScreenDataException
            _cfg.SetAbortAndClose(credEx, credEx.Message, credEx.ParameterText, credEx.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Has no control-specific work; only the shared sequence runs.
    ''' </summary>
    Public Sub LabelClientIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid() Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                'Place further code to handle if Item is changed on the screen here


                Grid_DATA.CacheItem = Nothing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                RefreshState()

            End With

        Catch credEx As ScreenDataException
            _cfg.SetAbortAndClose(credEx, credEx.Message, credEx.ParameterText, credEx.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Fires on each text change, so every keystroke drops the cached data and, once initialised,
    ''' hides the content panel.
    ''' </summary>
    Public Sub AssetSerialNoFilterTextBox_TextChanged(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid() Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                'Place further code to handle if Item is changed on the screen here


                Grid_DATA.CacheItem = Nothing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                RefreshState()

            End With

        Catch credEx As ScreenDataException
            _cfg.SetAbortAndClose(credEx, credEx.Message, credEx.ParameterText, credEx.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Same per-keystroke behaviour as the serial number box.
    ''' </summary>
    Public Sub StockCageStockLocationNameFilterTextBox_TextChanged(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid() Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                'Place further code to handle if Item is changed on the screen here


                Grid_DATA.CacheItem = Nothing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                RefreshState()

            End With

        Catch credEx As ScreenDataException
            _cfg.SetAbortAndClose(credEx, credEx.Message, credEx.ParameterText, credEx.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' The From and To date order is not checked here; FilterButton_Click enforces it when Filter
    ''' is pressed.
    ''' </summary>
    Public Sub CheckedInDateFromFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid() Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                'Place further code to handle if Item is changed on the screen here


                Grid_DATA.CacheItem = Nothing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                RefreshState()

            End With

        Catch credEx As ScreenDataException
            _cfg.SetAbortAndClose(credEx, credEx.Message, credEx.ParameterText, credEx.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Range limits for this picker are applied when focus leaves it, in
    ''' CheckedInDateToFilterDatePicker_Leave.
    ''' </summary>
    Public Sub CheckedInDateToFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid() Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                'Place further code to handle if Item is changed on the screen here


                Grid_DATA.CacheItem = Nothing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

                RefreshState()

            End With

        Catch credEx As ScreenDataException
            _cfg.SetAbortAndClose(credEx, credEx.Message, credEx.ParameterText, credEx.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Runs when focus leaves the picker: a value outside MinValue to MaxValue is reported and
    ''' blanked. Example: with a MinValue of 01/01/2000, a typed 15/06/1999 shows "cannot be before
    ''' 01/01/2000" and leaves the picker empty.
    ''' </summary>
    Public Sub CheckedInDateFromFilterDatePicker_Leave(ByVal sender As Object, ByVal e As EventArgs)

        'This validation logic should be used on any date controls that don't automatically validate

        With _cfg.Fields
            If .CheckedInDateFromFilterDatePicker.Value IsNot Nothing Then
                If .CheckedInDateFromFilterDatePicker.Value < .CheckedInDateFromFilterDatePicker.MinValue Then
                    MessageBoxHelper.ShowOK(String.Format("'Checked In Date From' cannot be before {0:dd/MM/yyyy}", .CheckedInDateFromFilterDatePicker.MinValue), False)
                    .CheckedInDateFromFilterDatePicker.Value = Nothing
                End If
            End If
            ' The value is tested for Nothing again because the lower-bound check may already have
            ' cleared it.
            If .CheckedInDateFromFilterDatePicker.Value IsNot Nothing Then
                If .CheckedInDateFromFilterDatePicker.Value > .CheckedInDateFromFilterDatePicker.MaxValue Then
                    MessageBoxHelper.ShowOK(String.Format("'Checked In Date From' cannot be after {0:dd/MM/yyyy}", .CheckedInDateFromFilterDatePicker.MaxValue), False)
                    .CheckedInDateFromFilterDatePicker.Value = Nothing
                End If
            End If
        End With

    End Sub

    ''' <summary>
    ''' Same bounds check and blanking as the From picker, applied to the To picker.
    ''' </summary>
    Public Sub CheckedInDateToFilterDatePicker_Leave(ByVal sender As Object, ByVal e As EventArgs)

        'This validation logic should be used on any date controls that don't automatically validate

        With _cfg.Fields
            If .CheckedInDateToFilterDatePicker.Value IsNot Nothing Then
                If .CheckedInDateToFilterDatePicker.Value < .CheckedInDateToFilterDatePicker.MinValue Then
                    MessageBoxHelper.ShowOK(String.Format("'Checked In Date To' cannot be before {0:dd/MM/yyyy}", .CheckedInDateToFilterDatePicker.MinValue), False)
                    .CheckedInDateToFilterDatePicker.Value = Nothing
                End If
            End If
            ' The value is tested again because the lower-bound check may have blanked it.
            If .CheckedInDateToFilterDatePicker.Value IsNot Nothing Then
                If .CheckedInDateToFilterDatePicker.Value > .CheckedInDateToFilterDatePicker.MaxValue Then
                    MessageBoxHelper.ShowOK(String.Format("'Checked In Date To' cannot be after {0:dd/MM/yyyy}", .CheckedInDateToFilterDatePicker.MaxValue), False)
                    .CheckedInDateToFilterDatePicker.Value = Nothing
                End If
            End If
        End With

    End Sub

#End Region

#Region "Non filter panel event methods"

    ''' <summary>
    ''' Rebuilds the service-contract list when the asset type changes. The current contract choice
    ''' is always cleared; the list is loaded and the combo enabled only when both AssetTypeID and
    ''' ConsignmentClientID are set, otherwise the combo is made read-only with its earlier items
    ''' left in place.
    ''' </summary>
    Public Sub AssetTypeID_TextChanged(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields

                'Reset dependent combobox
                .ServiceContractIDComboBox.SelectedValue = Nothing


                If (.AssetTypeID IsNot Nothing) And (.ConsignmentClientID IsNot Nothing) Then

                    .ServiceContractIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled

                    ' Contracts are fetched by asset type and consignment client; the other
                    ' positional arguments are passed as they stand.
                    SCREENDATA.ServiceContractIDComboBox_CACHEITEM = APSV.DataLayer.ServiceContract_SimpleList.Get(Nothing, .AssetTypeID, Nothing, .ConsignmentClientID, True, True, False, True)

                    ' A failed fetch aborts the screen through the catch below before the combo is
                    ' filled.
                    If Not SCREENDATA.ServiceContractIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.ServiceContractIDComboBox_CACHEITEM, False, False)


                    WFSV.IsSuppressEvents = True
                    .ServiceContractIDComboBox.Initialize(SCREENDATA.ServiceContractIDComboBox_CACHEITEM.Data, ServiceContract_SimpleList.Fields.SERVICECONTRACTID, ServiceContract_SimpleList.Fields.SERVICECONTRACTNAME)
                    WFSV.IsSuppressEvents = False

                Else
                    ' With either ID missing, the cleared combo cannot be changed, so no contract
                    ' can be picked and RefreshState keeps the assign button disabled.
                    .ServiceContractIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
                End If


            End With

        Catch credEx As ScreenDataException
            _cfg.SetAbortAndClose(credEx, credEx.Message, credEx.ParameterText, credEx.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Same body as AssetTypeID_TextChanged, so whichever ID is set last triggers the load once
    ''' both are present. Example: the client is chosen first and the combo stays read-only; the
    ''' type is chosen next and the list loads and is enabled.
    ''' </summary>
    Public Sub ConsignmentClientID_TextChanged(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields

                'Reset dependent combobox
                .ServiceContractIDComboBox.SelectedValue = Nothing


                If (.AssetTypeID IsNot Nothing) And (.ConsignmentClientID IsNot Nothing) Then

                    .ServiceContractIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled

                    SCREENDATA.ServiceContractIDComboBox_CACHEITEM = APSV.DataLayer.ServiceContract_SimpleList.Get(Nothing, .AssetTypeID, Nothing, .ConsignmentClientID, True, True, False, True)

                    If Not SCREENDATA.ServiceContractIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.ServiceContractIDComboBox_CACHEITEM, False, False)


                    WFSV.IsSuppressEvents = True
                    .ServiceContractIDComboBox.Initialize(SCREENDATA.ServiceContractIDComboBox_CACHEITEM.Data, ServiceContract_SimpleList.Fields.SERVICECONTRACTID, ServiceContract_SimpleList.Fields.SERVICECONTRACTNAME)
                    WFSV.IsSuppressEvents = False

                Else
                    .ServiceContractIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
                End If


            End With

        Catch credEx As ScreenDataException
            _cfg.SetAbortAndClose(credEx, credEx.Message, credEx.ParameterText, credEx.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Changing the contract refreshes what depends on it, in order: application-wide permissions
    ''' with NoAction, the assign button through RefreshState, then the IsSelected column through
    ''' RefreshState_Grid.
    ''' </summary>
    Public Sub ServiceContractIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields

                'Place code to handle if Item is changed on the screen here
                Grid_RefreshControlPermissions(UserInteractionType.NoAction, Nothing)
                RefreshState()
                RefreshState_Grid()

            End With

            ' A custom hook runs after the built-in refreshes. A ScreenDataException result aborts
            ' the screen, and a result with a message shows it to the user.
            _cfg.CustomMethodResult = _cfg.CustomMethods.ServiceContractIDComboBox_SelectedValueChanged(sender, e)

            If _cfg.CustomMethodResult.IsScreenDataException Then Throw New ScreenDataException(_cfg.CustomMethodResult)
            If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)

        Catch credEx As ScreenDataException
            _cfg.SetAbortAndClose(credEx, credEx.Message, credEx.ParameterText, credEx.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

#End Region

#Region "Methods to control permissions (screen specific settings plus Grid)"


    ''' <summary>
    ''' Keeps application-wide locking in step with unsaved edits. Despite its name, notEditing is
    ''' True when either the data binder or the grid is dirty. The large block runs only when that
    ''' value differs from previousNotEditing, so repeated calls in the same state do not reapply
    ''' menu and filter permissions, while Save and Cancel are recalculated on every call.
    ''' </summary>
    Public Sub Grid_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)

        With _cfg.Fields

            Dim notEditing = _cfg.DataBinder.IsDirty Or _cfg.Fields.Grid.IsDirty
            Dim validData = Grid_IsValid()
            ' A Static local keeps its value between calls on the same instance; it starts False,
            ' so a first call with clean data skips the block.
            Static previousNotEditing As Boolean

            ' Data ChangedIndicator
            If notEditing <> previousNotEditing Then
                previousNotEditing = notEditing

                ' ... ActiveWindow
                App.MainForm.IsModal = notEditing

                ' ... MainForm buttons
                Dim activeWindowsPermissionType As PermissionType, modalMenuPermissionType As PermissionType
                ' While dirty, the main form goes modal, other windows, menus and all filter
                ' inputs become read-only, and the Filter, Clear and assign buttons are disabled;
                ' once clean they all return to Enabled.
                If notEditing Then
                    activeWindowsPermissionType = PermissionType.ReadOnly
                    modalMenuPermissionType = PermissionType.Disabled
                Else
                    activeWindowsPermissionType = PermissionType.Enabled
                    modalMenuPermissionType = PermissionType.Enabled
                End If
                App.MainForm.SetNonActiveWindows(activeWindowsPermissionType)
                App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = activeWindowsPermissionType
                App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = activeWindowsPermissionType

                ' ... Filter buttons
                .ConsignmentClientIDFilterComboBox.ControlPermissions.ModalPermissionType = activeWindowsPermissionType
                .AssetTypeIDFilterComboBox.ControlPermissions.ModalPermissionType = activeWindowsPermissionType
                .ReturnReasonIDFilterComboBox.ControlPermissions.ModalPermissionType = activeWindowsPermissionType
                .AssetModelIDFilterComboBox.ControlPermissions.ModalPermissionType = activeWindowsPermissionType
                .ManufacturerIDFilterComboBox.ControlPermissions.ModalPermissionType = activeWindowsPermissionType
                .ManufactureYearFromFilterComboBox.ControlPermissions.ModalPermissionType = activeWindowsPermissionType
                .ManufactureYearToFilterComboBox.ControlPermissions.ModalPermissionType = activeWindowsPermissionType
                .BadgeClientIDFilterComboBox.ControlPermissions.ModalPermissionType = activeWindowsPermissionType
                .LabelClientIDFilterComboBox.ControlPermissions.ModalPermissionType = activeWindowsPermissionType
                .AssetSerialNoFilterTextBox.ControlPermissions.ModalPermissionType = activeWindowsPermissionType
                .StockCageStockLocationNameFilterTextBox.ControlPermissions.ModalPermissionType = activeWindowsPermissionType
                .CheckedInDateFromFilterDatePicker.ControlPermissions.ModalPermissionType = activeWindowsPermissionType
                .CheckedInDateToFilterDatePicker.ControlPermissions.ModalPermissionType = activeWindowsPermissionType
                ' Buttons use the Disabled value while dirty, whereas inputs use ReadOnly.
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = modalMenuPermissionType
                .FilterPanelClearButton.ControlPermissions.ModalPermissionType = modalMenuPermissionType

                ' ... non-filter combobox
                .ServiceContractIDComboBox.ControlPermissions.ModalPermissionType = activeWindowsPermissionType
                ' The grid's own modal permission changes only for NoAction or Save, so an Edit
                ' that first makes the grid dirty does not turn the grid read-only under the user.
                If userInteractionType = RalnoRo.WinForms.Constants.UserInteractionType.NoAction OrElse userInteractionType = RalnoRo.WinForms.Constants.UserInteractionType.Save Then
                    .Grid.ControlPermissions.ModalPermissionType = activeWindowsPermissionType
                End If

                ' ... Grid dependent orphan buttons
                .Grid_ServiceContractAssignButton.ControlPermissions.ModalPermissionType = modalMenuPermissionType

            End If


            ' Save buttons
            If notEditing AndAlso validData Then
                ' Save needs unsaved edits that also pass Grid_IsValid.
                .GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                .GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If

            ' Cancel buttons
            If notEditing Then
                ' Cancel needs only unsaved edits.
                .GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                .GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If

            ' Grid
            .Grid.ApplyPermissionType()

        End With

    End Sub

    Public Function Grid_IsValid() As Boolean

        'Returns False if 1 or more rows are in an Invalid state (ie. ISVALID = 0), or if current row has unsaved changes and is invalid,
        'otherwise returns True i.e. when all rows are valid, or the only invalid row is the current row and it has no unsaved changes
        'Rows that have been deleted are not considered, as they have no unsaved changes

        With _cfg.Fields

            ' A disabled grid or one with no data counts as valid, so the save state is not held
            ' back by a grid the user cannot use.
            If (.Grid.ControlPermissions.CurrentPermissionType = PermissionType.Disabled) OrElse (.Grid.Data Is Nothing) Then
                Return True
            End If


            ' 1 or more rows are in Invalid state?
            Dim isInInvalid = (From row In .Grid.Data _
                                Where row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName) = False _
                            ).Any()

            ' With no row stored as invalid, a dirty grid is judged by its current data-bound row
            ' alone. Example: the grid is dirty, every row is valid and there is no current row,
            ' so the result is False and Save stays disabled.
            If Not isInInvalid AndAlso .Grid.IsDirty Then
                Return Grid_RowIsValid(.Grid.CurrentRow(True)) 'Note that for BaseGrids, passing True to this method returns just the current DataBound row
            Else
                Return Not isInInvalid
            End If
        End With

    End Function

    ''' <summary>
    ''' Decides a row's validity both for stamping COLUMN_ISVALID and for checking the current row;
    ''' at present only a missing row is invalid.
    ''' </summary>
    Public Function Grid_RowIsValid(ByVal row As GridRow) As Boolean

        With _cfg.Fields

            'Place row isValid logic here
            'Enter Type validation code in the Business Layer instead to aid performance

            If row Is Nothing Then
                Return False
            End If

            Return True
        End With

    End Function

#End Region

#Region "Save/Cancel button event methods"

    ''' <summary>
    ''' Builds a State from two flags: whether Grid_DATA.CacheItem is Nothing, which filter changes
    ''' and the filter buttons cause, and whether the service-contract combo has no value.
    ''' </summary>
    Protected Function GetState() As State

        With _cfg.Fields
            Return New State(Grid_DATA.CacheItem Is Nothing,
                             Not .ServiceContractIDComboBox.SelectedValue.HasValue)
        End With

    End Function


    ''' <summary>
    ''' Captures the State into _currentState and applies it. The assign button is reset and then
    ''' disabled if the grid data is not cached or no contract is chosen; either condition alone is
    ''' enough. Example: a contract is chosen but a filter just changed, so CacheItem is Nothing and
    ''' the button stays disabled until the data is reloaded.
    ''' </summary>
    Public Sub RefreshState()

        Try

            With _cfg.Fields
                _currentState = GetState()

                ' GridTab is reset here and reapplied at the end, with no state of its own set in
                ' between.
                .GridTab.ControlPermissions.ResetState()

                ''Place code to set the screen and each tabs own state here...
                .Grid_ServiceContractAssignButton.ControlPermissions.ResetState()
                If _currentState.HasInvalidGrid Then
                    .Grid_ServiceContractAssignButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                End If
                If _currentState.HasNoServiceContractID Then
                    .Grid_ServiceContractAssignButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                End If

                ' The button is applied before the tab that contains it.
                .Grid_ServiceContractAssignButton.ControlPermissions.ApplyPermissionType()

                .GridTab.ControlPermissions.ApplyPermissionType()

            End With

        Catch credEx As ScreenDataException
            _cfg.SetAbortAndClose(credEx, credEx.Message, credEx.ParameterText, credEx.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' isSaveAllowed and allRowsWereSavedOrDeleted both start True and nothing changes them before
    ''' Grid_Save, so a click while Save is Enabled always calls Grid_Save and keeps its result.
    ''' </summary>
    Public Sub GridSaveButton_Click(sender As Object, e As EventArgs)

        Dim isSaveAllowed = True
        Dim allRowsWereSavedOrDeleted As Boolean = True

        With _cfg.Fields
            If .GridSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then

                If isSaveAllowed Then
                    If allRowsWereSavedOrDeleted Then
                        allRowsWereSavedOrDeleted = _cfg.DataBinder.Grid_Save()
                    End If
                    ' The error text is built from Grid.ErrorCount; for example, an ErrorCount of
                    ' 2 gives "2 record(s) could not be saved. ..."; with no errors the text is
                    ' cleared.
                    If .Grid.HasError Then
                        .Grid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .Grid.ErrorCount)
                    Else
                        .Grid.SaveErrorMessage = Nothing
                    End If
                End If

                ' Full success reloads the whole screen through _cfg.Refresh; otherwise only the
                ' grid is rebound, and the stored error text is shown if rows are still in error.
                If isSaveAllowed AndAlso allRowsWereSavedOrDeleted Then
                    _cfg.Refresh()

                ElseIf isSaveAllowed Then
                    _cfg.DataBinder.Refresh_Grid()
                    If .Grid.HasError Then
                        MessageBoxHelper.ShowOK(.Grid.SaveErrorMessage, False)
                    End If

                End If
            End If
        End With

    End Sub

    ''' <summary>
    ''' Makes no change of its own; it leaves the whole reload to _cfg.Refresh.
    ''' </summary>
    Public Sub CancelButton_Click(sender As Object, e As EventArgs)

        With _cfg.Fields
            _cfg.Refresh()
        End With

    End Sub

    ''' <summary>
    ''' Leaving the grid while it is invalid deletes the current row when that row is new, so an
    ''' unfinished new row is not left behind.
    ''' </summary>
    Friend Sub Grid_Leave(sender As Object, e As System.EventArgs)

        With _cfg.Fields
            If (Not Grid_IsValid()) _
            AndAlso (.Grid.CurrentRow(False) IsNot Nothing) _
            AndAlso (.Grid.CurrentRow(False).IsNewRow) Then

                .Grid.DeleteCurrentRow()
            End If
        End With

    End Sub

    ''' <summary>
    ''' Assigns the selected service contract to the assets matched by the current filters, after a
    ''' Yes/No confirmation. Returns False when no contract is chosen, when the user answers No, or
    ''' when the call fails.
    ''' </summary>
    Friend Function SalesOrderLine_ServiceContractID() As Boolean

        Dim Result As ProcResult

        With _cfg.Fields
            If .ServiceContractIDComboBox.SelectedValue Is Nothing Then
                MessageBoxHelper.ShowOK("ServiceContractID is NULL", False)
                Return False
            End If

            ' Message the User
            Dim message = String.Format("Are you sure you want to assign the Service Contract '{0}' to these Assets?", .ServiceContractIDComboBox.SelectedText)

            ' The message always has text, so the IsNullOrEmpty test never skips the confirmation.
            If Not String.IsNullOrEmpty(message) _
            AndAlso MessageBoxHelper.ShowYesNo(message, False) = System.Windows.Forms.DialogResult.No Then Return False

            ' The call receives the contract and the filter values read straight from the controls
            ' at this moment; the return-reason, badge-client and label-client filters are not
            ' among them, and the last three arguments are Nothing.
            Dim success As Boolean = True

            ' Cache item retrieval
            Result = APSV.DataLayer.SalesOrderLine_ServiceContractID.Execute(.ServiceContractIDComboBox.SelectedValue,
                                                                             .AssetModelIDFilterComboBox.SelectedValue,
                                                                             .AssetSerialNoFilterTextBox.Value,
                                                                             .AssetTypeIDFilterComboBox.SelectedValue,
                                                                             .CheckedInDateFromFilterDatePicker.Value,
                                                                             .CheckedInDateToFilterDatePicker.Value,
                                                                             .ConsignmentClientIDFilterComboBox.SelectedValue,
                                                                             .ManufacturerIDFilterComboBox.SelectedValue,
                                                                             .ManufactureYearFromFilterComboBox.SelectedValue,
                                                                             .ManufactureYearToFilterComboBox.SelectedValue,
                                                                             .StockCageStockLocationNameFilterTextBox.Value,
                                                                             Nothing,
                                                                             Nothing,
                                                                             Nothing)

            If Not Result.Success Then
                success = False
                ' Only non-validation failures are logged, but every failure shows the user its
                ' message.
                If Result.IsNotValidation Then
                    MainForm.LogScreenProcResultError(Result)
                End If
                MessageBoxHelper.ShowOK(Result.UserErrorMessage(Nothing, Nothing), False)
            End If

            ' The screen is reloaded whether or not the call succeeded, so grid and state are
            ' rebuilt after any attempt that got past the confirmation.
            _cfg.Refresh()

            Return success

        End With

    End Function

#End Region

End Class
End Namespace
