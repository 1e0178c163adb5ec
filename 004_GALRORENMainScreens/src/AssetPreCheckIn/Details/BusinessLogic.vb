' Runs a details screen that lists asset pre-check-in records in one grid, filtered by a
' consignment client combo box. Screen events reach this class through the configuration object.
' The handlers open editor dialogs, delete items, save the grid or revert it through the data
' binder, and reload the screen with the configuration's Refresh. Two pieces of state are kept
' between calls: a snapshot of filter and cache state, which drives the Add button, and a
' pending-changes flag. When that flag flips, the rest of the main form is locked or unlocked.
' Handlers that can fail record the error on the configuration and escalate it as a critical
' screen error.
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Structures
Imports RalnoRo.WinForms.Controls.Menus
Imports RalnoRo.WinForms.Controls.Bars
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Structures.Relationships
Imports RalnoRo.WinForms.Structures.Parents
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common

Namespace AssetPreCheckIn.Details

    ''' <summary>
    ''' Holds no data of its own beyond the configuration, a state snapshot and the pending flag;
    ''' every action reaches controls and data through _cfg.
    ''' </summary>
    Public Class BusinessLogic

        ''' <summary>
        ''' Screen configuration shared by every handler; it supplies the fields, the data binder,
        ''' spawn parameters, the Refresh call and the abort flags.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Snapshot rebuilt by RefreshState from the current cache and filter; it keeps its default
        ''' value until RefreshState first runs.
        ''' </summary>
        Private _currentState As State
        ''' <summary>
        ''' Last pending-changes value applied by AssetPreCheckIn_RefreshControlPermissions. It
        ''' starts False, so the first call with no changes leaves modal permissions alone, and only
        ''' a change of value locks or unlocks the main form.
        ''' </summary>
        Private pd As Boolean

#Region "Constructors"

        ''' <summary>
        ''' Only stores the configuration; permissions and state are set later by the refresh and
        ''' state methods.
        ''' </summary>
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

#End Region


#Region "Properties"

        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property

#End Region


#Region "Add Pre Check In"

        ''' <summary>
        ''' Opens the pre-check-in editor for the client chosen in the filter, then reacts to the
        ''' dialog result unless the data binder holds unsaved changes, so a reload does not run
        ''' over pending grid edits.
        ''' </summary>
        Public Sub ADDASSETPRECHECKINBUTTON_Click(sender As System.Object, e As System.EventArgs)
            With _cfg.Fields
                Dim screenResult As ScreenResult = App.MainForm.OpenDialog(GetType(AssetPreCheckIn.Editor.Configuration), New AssetPreCheckIn.Editor.SpawnParameters With {.ConsignmentClientID = _cfg.Fields.ConsignmentClientIDFilterComboBox.SelectedValue})

                If Not _cfg.DataBinder.IsDirty Then
                    ' A saved dialog, or a cancelled one that reports a row-version check, reloads
                    ' the screen. For example, Cancel with HasRowVersionValidation set both
                    ' reloads and refocuses the first filter.
                    If screenResult.Result <> System.Windows.Forms.DialogResult.Cancel OrElse screenResult.HasRowVersionValidation Then
                        _cfg.Refresh()
                    End If

                    ' After a plain cancel, focus goes back to the filter panel instead of staying
                    ' on the toolbar.
                    If screenResult.Result = System.Windows.Forms.DialogResult.Cancel Then
                        _cfg.SelectFirstFilter()
                    End If
                End If
            End With

        End Sub

#End Region


#Region "Key down"


        ''' <summary>
        ''' Maps keyboard shortcuts to screen actions. F12 and F11 only move focus to Save or Cancel
        ''' on the AssetPreCheckIn tab, while Alt+S and Alt+C also run those handlers when the
        ''' button is enabled. F4 highlights the filter toggle, and Alt+F and Alt+L run filter and
        ''' clear.
        ''' </summary>
        Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)
            Try
                With _cfg
                    ' In VB the comparison binds tighter than And, so each Alt test below reads as
                    ' e.Alt And (KeyCode = key).
                    If e.KeyCode = System.Windows.Forms.Keys.F12 Then
                        If .Fields.Tabs.SelectedTab = "AssetPreCheckIn" Then
                            _cfg.Fields.AssetPreCheckInSaveButton.Select()
                        End If
                    ElseIf e.Alt And e.KeyCode = Global.System.Windows.Forms.Keys.S Then
                        If .Fields.AssetPreCheckInSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "AssetPreCheckIn" Then
                            .Fields.AssetPreCheckInSaveButton.Select()
                            ' The handlers are given Nothing for sender and arguments, which they
                            ' do not read, so the shortcut behaves like a click.
                            .BusinessLogic.AssetPreCheckInSaveButton_Click(Nothing, Nothing)
                        End If
                    ElseIf e.KeyCode = Global.System.Windows.Forms.Keys.F11 Then
                        If .Fields.Tabs.SelectedTab = "AssetPreCheckIn" Then
                            _cfg.Fields.AssetPreCheckInCancelButton.Select()
                        End If
                    ElseIf e.Alt And e.KeyCode = Global.System.Windows.Forms.Keys.C Then
                        If .Fields.AssetPreCheckInCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "AssetPreCheckIn" Then
                            .Fields.AssetPreCheckInCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                    ElseIf e.KeyCode = Global.System.Windows.Forms.Keys.F4 Then
                        ' A zero-width expanded filter column means the panel is collapsed, so the
                        ' expand button is highlighted; any other width highlights collapse.
                        If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                            _cfg.Fields.FilterPanelExpandButton.Highlight()
                        Else
                            _cfg.Fields.FilterPanelCollapseButton.Highlight()
                        End If
                    ElseIf e.Alt And e.KeyCode = Global.System.Windows.Forms.Keys.F Then
                        If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
                            .Fields.FilterPanelFilterButton.Select()
                            .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                        End If
                    ElseIf e.Alt And e.KeyCode = Global.System.Windows.Forms.Keys.L Then
                        If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
                            .Fields.FilterPanelClearButton.Select()
                            .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                        End If
                    End If
                End With
            Catch screenDataException As ScreenDataException
                ' A ScreenDataException carries its own parameter text and user message into the
                ' abort record, while other exceptions pass only the exception.
                _cfg.SetAbortAndClose(screenDataException, screenDataException.Message, screenDataException.ParameterText, screenDataException.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
            Finally
                ' Escalation sits in Finally so it runs after either catch branch has set the
                ' abort flag.
                If (_cfg.IsAbortAndClose) Then
                    MainForm.ScreenCriticalError(CType(_cfg, RalnoRo.WinForms.Base.Configuration))
                End If
            End Try

            ' Runs after the built-in handling even when that block aborted, and a failure here is
            ' only logged.
            Try
                ' Functionality cannot be guaranteed here so make sure any errors encountered here do not prevent any further actions.
                _cfg.CustomMethods.KeyDown(e)
            Catch ex As System.Exception
                MainForm.LogCustomMethodException(ex)
            End Try
        End Sub
#End Region

#Region "Refresh Grids"

        ''' <summary>
        ''' Initialises the grid on first use of the tab. It reloads the grid when the screen is not
        ''' yet initialised, the grid has edits or the cached grid data is not valid, then enables
        ''' the grid's dependency permission.
        ''' </summary>
        Public Sub RefreshGrids_AssetPreCheckInTab(sender As System.Object, e As System.EventArgs)
            If Not _cfg.Fields.AssetPreCheckInGrid.IsInitialised Then
                _cfg.Fields.AssetPreCheckInGrid.Initialise()
            End If

            If Not _cfg.IsInitialised OrElse _cfg.Fields.AssetPreCheckInGrid.IsDirty OrElse Not AssetPreCheckInGrid_DATA.IsValid Then
                _cfg.DataBinder.Refresh_AssetPreCheckInGrid()
                _cfg.Fields.AssetPreCheckInGrid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
            End If

        End Sub

#End Region

#Region "Grid Event"

        ''' <summary>
        ''' Called after any grid edit. It stores the row's validity in its hidden ISVALID column
        ''' and then recalculates screen permissions; a Nothing row skips the first step but still
        ''' refreshes permissions.
        ''' </summary>
        Public Sub AssetPreCheckInGrid_GridChanged(sender As System.Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)
            If Not row Is Nothing Then
                ' AssetPreCheckInGrid_IsValid scans this column, so writing it here keeps the Save
                ' button's validity check current.
                row.Value(Fields.AssetPreCheckInGrid_Columns.COLUMN_ISVALID) = AssetPreCheckInGrid_RowIsValid(row)
            End If

            AssetPreCheckIn_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Grid, _cfg.Fields.AssetPreCheckInGrid.Name)
        End Sub

#End Region

#Region "Grid Button Click"

#Region "AssetPreCheckInGrid"

        ''' <summary>
        ''' Dispatches grid button clicks by button name; a name that matches no case does nothing.
        ''' </summary>
        Public Sub AssetPreCheckInGrid_ButtonClick(sender As System.Object, buttonName As System.String, row As RalnoRo.WinForms.Controls.Grids.GridRow)
            With _cfg.Fields
                Select Case buttonName
                    Case "ASSETPRECHECKINGRID_ADDASSETPRECHECKINITEMBUTTON"
                        ' Adding an item needs the parent record's ID. The screen reloads whatever
                        ' the dialog returns, unlike the edit case below.
                        If Not row.Value(Fields.AssetPreCheckInGrid_Columns.AssetPreCheckInID) Is Nothing Then
                            Dim screenResult As ScreenResult = App.MainForm.OpenDialog(GetType(AssetPreCheckInItem.Editor.Configuration), New AssetPreCheckInItem.Editor.SpawnParameters With {.AssetPreCheckInID = row.Value(Fields.AssetPreCheckInGrid_Columns.AssetPreCheckInID)})

                            _cfg.Refresh()
                        End If

                    Case "ASSETPRECHECKINGRID_EDITASSETPRECHECKINBUTTON"
                        If Not row.Value(Fields.AssetPreCheckInGrid_Columns.AssetPreCheckInID) Is Nothing Then
                            Dim screenResult As ScreenResult = App.MainForm.OpenDialog(GetType(AssetPreCheckIn.Editor.Configuration), New AssetPreCheckIn.Editor.SpawnParameters With {.AssetPreCheckInID = row.Value(Fields.AssetPreCheckInGrid_Columns.AssetPreCheckInID)})

                            ' Edit reloads only on a non-cancel result or a row-version check, the
                            ' same rule the top Add button uses.
                            If screenResult.Result <> System.Windows.Forms.DialogResult.Cancel OrElse screenResult.HasRowVersionValidation Then
                                _cfg.Refresh()
                            End If
                        End If
                    Case "ASSETPRECHECKINGRID_DELETEBUTTON"
                        ' Delete works on the grid's current row, not the row argument. A row that
                        ' was not added in this session and has no ID is refused with a message.
                        If Not .AssetPreCheckInGrid.CurrentRow(False).IsAdded AndAlso .AssetPreCheckInGrid.CurrentRow(False).Value(Fields.AssetPreCheckInGrid_Columns.AssetPreCheckInID) Is Nothing Then

                            MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database", False)

                        Else

                            ' A row with a real database ID is only flagged, and clicking again
                            ' clears the flag. For example, ISDELETED False becomes True and then
                            ' False again. A row whose ID is Nothing or DBNull is removed from the
                            ' grid outright.
                            If Not .AssetPreCheckInGrid.CurrentRow(False).Value(Fields.AssetPreCheckInGrid_Columns.AssetPreCheckInID) Is Nothing AndAlso Not .AssetPreCheckInGrid.CurrentRow(False).Value(Fields.AssetPreCheckInGrid_Columns.AssetPreCheckInID) Is DBNull.Value Then
                                .AssetPreCheckInGrid.CurrentRow(False).Value(Fields.AssetPreCheckInGrid_Columns.COLUMN_ISDELETED) = Not (.AssetPreCheckInGrid.CurrentRow(False).Value(Fields.AssetPreCheckInGrid_Columns.COLUMN_ISDELETED))
                            Else
                                .AssetPreCheckInGrid.DeleteCurrentRow()
                            End If

                            .AssetPreCheckInGrid.RepaintCurrentRow()
                            ' Marking the grid dirty and replaying GridChanged makes the pending
                            ' flag, validity and Save/Cancel permissions pick up the delete.
                            .AssetPreCheckInGrid.IsDirty = True
                            AssetPreCheckInGrid_GridChanged(.AssetPreCheckInGrid, .AssetPreCheckInGrid.CurrentRow(False))

                        End If
                    Case "ASSETPRECHECKINGRID_DELETEASSETPRECHECKINITEMBUTTON"
                        ' Item deletion goes straight to the database through the helper below,
                        ' not through the grid's pending changes.
                        _cfg.BusinessLogic.AssetPreCheckInGrid_DeleteAssetPreCheckInItem(row)

                End Select
            End With
        End Sub


        ''' <summary>
        ''' Only a click on the error-button column of a row whose error flag is set shows anything;
        ''' it shows that row's stored save error, or a fallback text when the error text is empty.
        ''' </summary>
        Friend Sub AssetPreCheckInGrid_RowClick(sender As Object, column As GridColumn, row As GridRow)
            With _cfg.Fields
                If column.Equals(Fields.AssetPreCheckInGrid_Columns.COLUMN_ERRORBUTTON) AndAlso row.Value(Fields.AssetPreCheckInGrid_Columns.COLUMN_ERRORFLAG) Then
                    If row.Value(Fields.AssetPreCheckInGrid_Columns.COLUMN_ERRORTEXT) <> "" Then
                        MessageBoxHelper.ShowOK(CStr(row.Value(Fields.AssetPreCheckInGrid_Columns.COLUMN_ERRORTEXT)), False)
                    Else
                        MessageBoxHelper.ShowOK("The error message could not be retrieved", False)
                    End If
                End If
            End With

        End Sub
        ''' <summary>
        ''' Double-click acts as the Edit button if that button is enabled. It also acts as Edit
        ''' when the button's permission is Dependency and the button is neither a data action nor
        ''' modal, so double-click never bypasses the button's own permission.
        ''' </summary>
        Friend Sub AssetPreCheckInGrid_RowDoubleClick(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)
            With _cfg.Fields
                If _
                    ((Fields.AssetPreCheckInGrid_Columns.EditAssetPreCheckInButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled) OrElse _
                    (Fields.AssetPreCheckInGrid_Columns.EditAssetPreCheckInButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Dependency AndAlso _
                    Not Fields.AssetPreCheckInGrid_Columns.EditAssetPreCheckInButton.IsDataAction AndAlso _
                    Not Fields.AssetPreCheckInGrid_Columns.EditAssetPreCheckInButton.ControlPermissions.IsModal)) Then
                    AssetPreCheckInGrid_ButtonClick(sender, "ASSETPRECHECKINGRID_EDITASSETPRECHECKINBUTTON", row)
                End If
            End With

        End Sub
#End Region

#End Region

#Region "Filter Events"

        Public Sub FilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                ' Dropping the cached grid data forces a fresh load, and until the cache is filled
                ' again GetState reports an invalid grid.
                AssetPreCheckInGrid_DATA.CacheItem = Nothing

                ' The flag is set before Refresh so the reload runs as an explicit filter request.
                _cfg.IsFilterButtonClicked = True
                _cfg.Refresh()
            End With
        End Sub


        Public Sub ClearFilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                AssetPreCheckInGrid_DATA.CacheItem = Nothing

                ' Fresh spawn parameters discard any filter values the screen was opened with, so
                ' the reload uses only the cleared combo box.
                _cfg.SpawnParameters = New SpawnParameters()

                .ConsignmentClientIDFilterComboBox.SelectedValue = Nothing

                _cfg.IsFilterButtonClicked = False
                _cfg.Refresh()
            End With
        End Sub


        Public Sub CollapseFilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
            ' Collapsing the filter panel moves focus into the content panel, starting from its
            ' first control, so focus does not stay on a hidden filter.
            _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing), System.Windows.Forms.TableLayoutPanel).Controls.Item(0), True)
        End Sub

        Public Sub ExpandFilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectFirstFilter()
        End Sub

        ''' <summary>
        ''' Runs whenever the client filter changes. The Filter button is enabled only while the
        ''' binder reports valid filters, and the cached results are dropped.
        ''' </summary>
        Public Sub ConsignmentClientIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                    End If

                    AssetPreCheckInGrid_DATA.CacheItem = Nothing

                    ' Once the screen is initialised, a new filter hides the content and resets
                    ' the filter-clicked flag, so results for the old client are not shown under
                    ' the new one; during setup the content is left alone.
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    ' Refreshing state here makes the Add button follow the new selection, since
                    ' Add needs a chosen client.
                    RefreshState()

                End With
            Catch screenDataException As ScreenDataException
                _cfg.SetAbortAndClose(screenDataException, screenDataException.Message, screenDataException.ParameterText, screenDataException.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
            Finally
                If (_cfg.IsAbortAndClose) Then
                    MainForm.ScreenCriticalError(CType(_cfg, RalnoRo.WinForms.Base.Configuration))
                End If
            End Try
        End Sub


#End Region

#Region "Screen Access"

        ''' <summary>
        '''   Update control permissions
        ''' </summary>
        Public Sub AssetPreCheckIn_RefreshControlPermissions(ByVal userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)
            ' Pending means either the data binder or the grid reports unsaved changes.
            Dim temp_pd As Boolean

            With _cfg.Fields
                temp_pd = _cfg.DataBinder.IsDirty

                If _cfg.Fields.AssetPreCheckInGrid.IsDirty Then
                    temp_pd = True
                End If

                ' Grid validity only gates the Save button; it never affects the form-wide lock
                ' below.
                Dim validateScreenFields As Boolean = True

                If Not AssetPreCheckInGrid_IsValid() Then
                    validateScreenFields = False
                End If

                ' The lock or unlock runs once per transition rather than on every grid edit. For
                ' example, the first edit flips pending from False to True and locks the form, and
                ' a Refresh after save that leaves nothing dirty unlocks it.
                If temp_pd <> Me.pd Then
                    Me.pd = temp_pd

                    App.MainForm.IsModal = temp_pd

                    Dim dialogBoxModalPermission As PermissionType
                    Dim filterModalPermission As PermissionType

                    ' While changes are pending, menus, other windows, the filter combo and the
                    ' grid row buttons drop to Dependency, and the filter, clear and add buttons
                    ' become Disabled, so the user must save or cancel before leaving the data.
                    If temp_pd Then

                        dialogBoxModalPermission = PermissionType.Dependency
                        filterModalPermission = PermissionType.Disabled

                    Else

                        dialogBoxModalPermission = PermissionType.Enabled
                        filterModalPermission = PermissionType.Enabled

                    End If

                    App.MainForm.SetNonActiveWindows(dialogBoxModalPermission)

                    App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = dialogBoxModalPermission
                    App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = dialogBoxModalPermission
                    .ConsignmentClientIDFilterComboBox.ControlPermissions.ModalPermissionType = dialogBoxModalPermission

                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = filterModalPermission
                    .FilterPanelClearButton.ControlPermissions.ModalPermissionType = filterModalPermission

                    'Button(s)
                    .AddAssetPreCheckInButton.ControlPermissions.ModalPermissionType = filterModalPermission
                    Fields.AssetPreCheckInGrid_Columns.AddAssetPreCheckInItemButton.ControlPermissions.ModalPermissionType = dialogBoxModalPermission
                    Fields.AssetPreCheckInGrid_Columns.EditAssetPreCheckInButton.ControlPermissions.ModalPermissionType = dialogBoxModalPermission
                    Fields.AssetPreCheckInGrid_Columns.Child.DeleteAssetPreCheckInItemButton.ControlPermissions.ModalPermissionType = dialogBoxModalPermission

                End If

                ' Save needs both pending changes and a valid grid. Cancel needs only pending
                ' changes, so an invalid edit can still be discarded.
                If (temp_pd AndAlso validateScreenFields) Then
                    .AssetPreCheckInSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .AssetPreCheckInSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                If (temp_pd) Then
                    .AssetPreCheckInCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .AssetPreCheckInCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                ' Applies the updated row button permissions to the grid itself.
                .AssetPreCheckInGrid.ApplyPermissionType()
            End With

        End Sub

#End Region

#Region "Validation"

        ''' <summary>
        ''' Treats a disabled grid or one with no data as valid. Otherwise any row whose ISVALID
        ''' value is False makes the grid invalid; a null ISVALID gives a null condition, which the
        ''' Where clause treats as no match.
        ''' </summary>
        Public Function AssetPreCheckInGrid_IsValid() As Boolean

            With _cfg.Fields
                If .AssetPreCheckInGrid.ControlPermissions.CurrentPermissionType = PermissionType.Disabled OrElse .AssetPreCheckInGrid.Data Is Nothing Then
                    Return True
                Else

                    Dim hasInvalidRows As Boolean = (From row In .AssetPreCheckInGrid.Data Where Not row.Field(Of Boolean?)(Fields.AssetPreCheckInGrid_Columns.COLUMN_ISVALID.ColumnName)).Any()
                    ' With no stored invalid rows but unsaved edits, the current row is checked
                    ' directly, because its flag may not have been written yet.
                    If hasInvalidRows = False AndAlso .AssetPreCheckInGrid.IsDirty Then
                        Return AssetPreCheckInGrid_RowIsValid(.AssetPreCheckInGrid.CurrentRow(True))
                    Else
                        Return Not hasInvalidRows
                    End If

                End If
            End With
        End Function

        ''' <summary>
        ''' Reports a missing row as invalid and any supplied row as valid. The deleted flag is read
        ''' through ValidationValue and converted with CBool, which throws if the stored value
        ''' cannot convert.
        ''' </summary>
        Public Function AssetPreCheckInGrid_RowIsValid(ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow) As Boolean
            With _cfg.Fields
                If row Is Nothing Then
                    Return False
                Else
                    Dim temp_isDeleted As Boolean = CBool(row.ValidationValue(Fields.AssetPreCheckInGrid_Columns.COLUMN_ISDELETED))

                    Return True

                End If
            End With
        End Function


#End Region

#Region "State"

        ''' <summary>
        ''' Builds the state from two checks: the grid counts as invalid while no cached data
        ''' exists, and the filter counts as missing while the client combo's nullable SelectedValue
        ''' has no value.
        ''' </summary>
        Protected Function GetState() As State
            With _cfg.Fields
                Dim hasInvalidGrid As Boolean = AssetPreCheckInGrid_DATA.CacheItem Is Nothing
                Dim hasNoConsignmentClientIDFilter As Boolean = Not .ConsignmentClientIDFilterComboBox.SelectedValue.HasValue

                Return New State(hasInvalidGrid, hasNoConsignmentClientIDFilter)
            End With
        End Function

        ''' <summary>
        ''' Resets the state permissions of the tab and the Add button before applying new ones, so
        ''' a disablement from an earlier state does not linger. Either flag alone disables Add; for
        ''' example, a chosen client with the cache just cleared still leaves Add disabled.
        ''' </summary>
        Public Sub RefreshState()
            Try
                With _cfg.Fields
                    _currentState = GetState()

                    .AssetPreCheckInTab.ControlPermissions.ResetState()

                    .AddAssetPreCheckInButton.ControlPermissions.ResetState()

                    'Update sub part of state.
                    If _currentState.HasInvalidGrid Then
                        .AddAssetPreCheckInButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                    End If

                    If _currentState.HasNoConsignmentClientIDFilter Then
                        .AddAssetPreCheckInButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                    End If

                    'Applying state to real
                    .AddAssetPreCheckInButton.ControlPermissions.ApplyPermissionType()

                    .AssetPreCheckInTab.ControlPermissions.ApplyPermissionType()
                End With
            Catch screenDataException As ScreenDataException
                _cfg.SetAbortAndClose(screenDataException, screenDataException.Message, screenDataException.ParameterText, screenDataException.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
            Finally
                If (_cfg.IsAbortAndClose) Then
                    MainForm.ScreenCriticalError(CType(_cfg, RalnoRo.WinForms.Base.Configuration))
                End If
            End Try
        End Sub


#End Region

#Region "Save, Cancel"

        ''' <summary>
        ''' Saves the grid's pending changes through the data binder. It runs only while the Save
        ''' button is enabled, which also guards calls that bypass the button.
        ''' </summary>
        Public Sub AssetPreCheckInSaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

            Dim structureDone As Boolean = True
            Dim saveAssetPreCheckInGridSuccess As Boolean = True

            With _cfg.Fields
                If .AssetPreCheckInSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then


                    If (structureDone) Then
                        If (saveAssetPreCheckInGridSuccess) Then
                            saveAssetPreCheckInGridSuccess = _cfg.DataBinder.AssetPreCheckInGrid_Save()
                        End If
                        If .AssetPreCheckInGrid.HasError Then
                            ' The message shows the failed-row count; with an ErrorCount of 2 it
                            ' reads "2 record(s) could not be saved..."
                            .AssetPreCheckInGrid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .AssetPreCheckInGrid.ErrorCount)
                        Else
                            .AssetPreCheckInGrid.SaveErrorMessage = Nothing
                        End If
                    End If

                    ' A full save reloads the whole screen. A failed save reloads only the grid,
                    ' then shows the stored message if the grid still reports errors.
                    If structureDone And saveAssetPreCheckInGridSuccess Then
                        _cfg.Refresh()

                    ElseIf structureDone Then

                        _cfg.DataBinder.Refresh_AssetPreCheckInGrid()
                        If .AssetPreCheckInGrid.HasError Then
                            MessageBoxHelper.ShowOK(.AssetPreCheckInGrid.SaveErrorMessage, False)
                        End If

                    End If

                End If
            End With

        End Sub

        ''' <summary>
        ''' Discards pending edits by reloading the screen, without asking for confirmation.
        ''' </summary>
        Public Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                _cfg.Refresh()

            End With
        End Sub
#End Region


#Region "AssetPreCheckIn"

        Friend Sub AssetPreCheckInGrid_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                ' Leaving the grid removes a new row while that row is invalid, so a half-filled
                ' row is not left behind.
                If Not .AssetPreCheckInGrid.CurrentRow(False) Is Nothing AndAlso .AssetPreCheckInGrid.CurrentRow(False).IsNewRow() AndAlso Not AssetPreCheckInGrid_RowIsValid(.AssetPreCheckInGrid.CurrentRow(False)) Then
                    .AssetPreCheckInGrid.DeleteCurrentRow()
                End If

            End With
        End Sub


#End Region

#Region "RM - RiskModule"
        ''' <summary>
        ''' Asks for confirmation, then deletes one pre-check-in item directly through the data
        ''' layer using the row's child item ID. It returns False when the user declines or the
        ''' delete fails, and True otherwise.
        ''' </summary>
        Friend Function AssetPreCheckInGrid_DeleteAssetPreCheckInItem(ByVal row As GridRow) As Boolean
            With _cfg.Fields
                Dim messageText As String = "Are you sure want to delete this Asset Pre Check In?"

                If Not String.IsNullOrEmpty(messageText) Then
                    If MessageBoxHelper.ShowYesNo(messageText, False) = System.Windows.Forms.DialogResult.No Then
                        Return False
                    End If
                End If

                Dim allDeleted As Boolean = True
                Dim result As ProcResult

                result = GALROREN.Common.Helpers.APSV.DataLayer.AssetPreCheckInItem.Delete(row.Value(Fields.AssetPreCheckInGrid_Columns.Child.AssetPreCheckInItemID))

                ' Only failures that are not validation errors are logged. Every failure shows its
                ' user message.
                If Not result.Success Then
                    allDeleted = False

                    If result.IsNotValidation Then
                        MainForm.LogScreenProcResultError(result)
                    End If

                    MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
                End If

                ' The screen reloads after any attempted delete, so the grid reflects the database
                ' whether or not the delete succeeded.
                _cfg.Refresh()

                Return allDeleted
            End With
        End Function

#End Region

    End Class

End Namespace
