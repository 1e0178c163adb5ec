' Drives the client price detail screen: keyboard shortcuts, the filter panel, the price-item
' grid, screen permissions and save/cancel. Every member works through the shared Configuration
' held in _cfg, which carries the fields, the data binder, the initialised and filter-clicked
' flags, and the abort state. Changing a filter combo discards the cached grid data and hides the
' content until the filter button calls _cfg.Refresh. Refreshing the grid applies column state,
' then reloads through the data binder. Grid edits update a per-row validity flag and call
' Main_RefreshControlPermissions, which locks the rest of the main form while anything is dirty.
' Handler failures go through SetAbortAndClose, then ScreenCriticalError.
#Region " Imports "

Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Constants
Imports GALROREN.Common
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Reporting
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.DAL.Silos.ENUM
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.TS.Reports
Imports GALROREN.Common.TS.Reports.ENUM
Imports GALROREN.Common.BL
Imports RalnoRo.WinForms.Controls.ComboBoxes

#End Region


Namespace ClientPrice.Details

    ''' <summary>
    ''' Has no state of its own apart from the configuration and the last computed State, so every
    ''' decision is read fresh from _cfg.Fields and _cfg.DataBinder.
    ''' </summary>
    Public Class BusinessLogic

#Region " Private variables "

    ''' <summary>
    ''' Shared with the rest of the screen, so changes made here (flags, spawn parameters,
    ''' permissions) are seen by the binder and view.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Written only by RefreshState and read through CurrentState. It stays Nothing until
    ''' RefreshState first runs.
    ''' </summary>
    Private _currentState As State

#End Region

#Region " Internal Properties "

    Friend ReadOnly Property CurrentState() As State
        Get
            Return _currentState
        End Get
    End Property

#End Region

    ''' <summary>
    ''' The configuration must already expose Fields, DataBinder and BusinessLogic, because every
    ''' handler dereferences them without checks.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Maps shortcuts to actions. Each matched key ends the method, so only one shortcut is handled
    ''' per key press. F12 and F11 only move focus to save or cancel. The Alt variants also run the
    ''' click, but only when the button's permission is Enabled and, for save and cancel, only on
    ''' the Main tab.
    ''' </summary>
    Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)

        Try

            With _cfg

                If e.KeyCode = Windows.Forms.Keys.F12 Then
                    If .Fields.Tabs.SelectedTab = "Main" Then
                        _cfg.Fields.MainSaveButton.Select()
                    End If
                    Exit Sub
                End If

                ' "=" binds tighter than "And", so this reads as Alt held And (KeyCode = S). The
                ' same holds for the other Alt checks.
                If e.Alt And e.KeyCode = Windows.Forms.Keys.S Then
                    If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                        If .Fields.Tabs.SelectedTab = "Main" Then
                            .Fields.MainSaveButton.Select()
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If
                    End If
                    Exit Sub
                End If

                If e.KeyCode = Windows.Forms.Keys.F11 Then
                    If .Fields.Tabs.SelectedTab = "Main" Then
                        _cfg.Fields.MainCancelButton.Select()
                    End If
                    Exit Sub
                End If

                If e.Alt And e.KeyCode = Windows.Forms.Keys.C Then
                    If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                        If .Fields.Tabs.SelectedTab = "Main" Then
                            .Fields.MainCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                    End If
                    Exit Sub
                End If

                ' A filter column width of 0 means the panel is collapsed, so F4 highlights the
                ' button that would toggle it from its current state.
                If e.KeyCode = Windows.Forms.Keys.F4 Then
                    If App.MainForm.ScreenDock.GetColumnByLayoutPanel(View.EXPANDED_FILTER_PANEL).Width = 0 Then
                        _cfg.Fields.FilterPanelExpandButton.Highlight()
                    Else
                        _cfg.Fields.FilterPanelCollapseButton.Highlight()
                    End If
                    Exit Sub
                End If

                If e.Alt And e.KeyCode = Windows.Forms.Keys.F Then
                    If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                        .Fields.FilterPanelFilterButton.Select()
                        .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                    End If
                    Exit Sub
                End If

                If e.Alt And e.KeyCode = Windows.Forms.Keys.L Then
                    If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                        .Fields.FilterPanelClearButton.Select()
                        .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                    End If
                    Exit Sub
                End If

            End With

        Catch ex As ScreenDataException
            ' ScreenDataException carries extra parameter and user-facing text, so it gets the
            ' fuller overload. Any other exception only records itself.
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            ' Runs in Finally, so the screen is torn down whenever the abort flag is set, even if
            ' it was set before this handler.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub

#Region " GRID "

    ''' <summary>
    ''' Initialises the grid lazily on first use and always reapplies column visibility. Data is
    ''' reloaded only when the screen is not yet initialised, the grid has unsaved edits, or the
    ''' cached grid data is not valid.
    ''' </summary>
    Public Sub RefreshGrids_MainTab(ByVal sender As Object, ByVal e As EventArgs)

        If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()

        _cfg.BusinessLogic.RefreshState_Grid()

        If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then
            _cfg.DataBinder.Refresh_Grid()
            ' A fresh reload makes the grid usable again, so its dependency permission is
            ' re-enabled with the data.
            _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
        End If

    End Sub

    ''' <summary>
    ''' Reads the state fresh rather than using _currentState, so the column choice follows the
    ''' latest cost-plus flags even if RefreshState has not run.
    ''' </summary>
    Public Sub RefreshState_Grid()

        Try

            With _cfg.Fields

                Dim currentState As State = Me.GetState

                .Grid.ControlPermissions.ResetState()
                Fields.Grid_Columns.ClientPrice.ControlPermissions.ResetState()
                Fields.Grid_Columns.MarkupPercent.ControlPermissions.ResetState()

                ' The two flags are tested independently. If only IsCostPlus matches True,
                ' ClientPrice is hidden and MarkupPercent is shown. If neither matches, both
                ' columns stay visible after the reset.
                If currentState.IsCostPlus Then
                    Fields.Grid_Columns.ClientPrice.ControlPermissions.StatePermissionType = PermissionType.Hidden
                End If
                If currentState.IsNotCostPlus Then
                    Fields.Grid_Columns.MarkupPercent.ControlPermissions.StatePermissionType = PermissionType.Hidden
                End If

                Fields.Grid_Columns.ClientPrice.ControlPermissions.ApplyPermissionType()
                Fields.Grid_Columns.MarkupPercent.ControlPermissions.ApplyPermissionType()

            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub

    ''' <summary>
    ''' Called after any grid change, including from the delete button. It stores the row's validity
    ''' in the hidden COLUMN_ISVALID cell, then recomputes the screen permissions as a grid
    ''' interaction.
    ''' </summary>
    Public Sub Grid_GridChanged(ByVal sender As Object, ByVal row As GridRow)

        If row IsNot Nothing Then
            row.Value(Fields.Grid_Columns.COLUMN_ISVALID) = Grid_RowIsValid(row)
        End If

        Main_RefreshControlPermissions(UserInteractionType.User_Grid, _cfg.Fields.Grid.Name)

    End Sub

    ''' <summary>
    ''' Fills the key columns of rows not yet saved (no ClientPriceItemID) from the screen's
    ''' ClientPriceID and the current filter selections. Each key is written only while empty, so
    ''' values already typed or set earlier are not overwritten.
    ''' </summary>
    Public Sub Grid_CellEditorInitialised(ByVal sender As Object, ByVal column As GridColumn, ByVal row As GridRow)

        With _cfg.Fields
            If row.Value(Fields.Grid_Columns.ClientPriceItemID) Is Nothing AndAlso row.Value(Fields.Grid_Columns.ClientPriceID) Is Nothing Then
                row.Value(Fields.Grid_Columns.ClientPriceID) = .ClientPriceID
            End If
            If row.Value(Fields.Grid_Columns.ClientPriceItemID) Is Nothing AndAlso row.Value(Fields.Grid_Columns.AssetModelID) Is Nothing Then
                row.Value(Fields.Grid_Columns.AssetModelID) = .AssetModelIDFilterComboBox.SelectedValue
            End If
            If row.Value(Fields.Grid_Columns.ClientPriceItemID) Is Nothing AndAlso row.Value(Fields.Grid_Columns.HazardGroupID) Is Nothing Then
                row.Value(Fields.Grid_Columns.HazardGroupID) = .HazardGroupIDFilterComboBox.SelectedValue
            End If
            If row.Value(Fields.Grid_Columns.ClientPriceItemID) Is Nothing AndAlso row.Value(Fields.Grid_Columns.SmartMeterGroupID) Is Nothing Then
                row.Value(Fields.Grid_Columns.SmartMeterGroupID) = .SmartMeterGroupIDFilterComboBox.SelectedValue
            End If
        End With

    End Sub

    ''' <summary>
    ''' Only GRID_DELETEBUTTON is handled. Other button names fall through without effect.
    ''' </summary>
    Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As GridRow)

        With _cfg.Fields

            Select Case buttonName
                Case Is = "GRID_DELETEBUTTON"
                    ' A row that is neither newly added nor carries a database id has nothing to
                    ' delete, so the user is told and the grid is left unchanged.
                    If Not .Grid.CurrentRow.IsAdded AndAlso .Grid.CurrentRow.Value(Fields.Grid_Columns.ClientPriceItemID) Is Nothing Then
                        MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database", False)
                    Else
                        ' Rows with no stored id exist only in the grid and are removed outright.
                        ' Saved rows instead flip COLUMN_ISDELETED, so a second click restores
                        ' them until the grid is saved.
                        If .Grid.CurrentRow.Value(Fields.Grid_Columns.ClientPriceItemID) Is Nothing OrElse .Grid.CurrentRow.Value(Fields.Grid_Columns.ClientPriceItemID) Is DBNull.Value Then
                            .Grid.DeleteCurrentRow()
                        Else
                            .Grid.CurrentRow.Value(Fields.Grid_Columns.COLUMN_ISDELETED) = Not .Grid.CurrentRow.Value(Fields.Grid_Columns.COLUMN_ISDELETED)
                        End If
                        .Grid.RepaintCurrentRow()
                        ' Marking the grid dirty before Grid_GridChanged makes the permission
                        ' refresh see modal mode, which enables save and locks the filters.
                        .Grid.IsDirty = True
                        Me.Grid_GridChanged(.Grid, .Grid.CurrentRow)
                    End If

            End Select

        End With

    End Sub

    ''' <summary>
    ''' Reacts only to clicks on the error button column of rows whose error flag is set. It shows
    ''' the stored save error text, or a fallback message when that text is empty.
    ''' </summary>
    Friend Sub Grid_RowClick(ByVal sender As Object, ByVal column As GridColumn, ByVal row As GridRow)

        With _cfg.Fields

            If column.Equals(Fields.Grid_Columns.COLUMN_ERRORBUTTON) AndAlso CBool(row.Value(Fields.Grid_Columns.COLUMN_ERRORFLAG)) Then
                If row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT) <> "" Then
                    MessageBoxHelper.ShowOK(CType(row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT), String), False)
                Else
                    MessageBoxHelper.ShowOK("The error message could not be retrieved", False)
                End If
            End If

        End With

    End Sub

#End Region

#Region " Filter Panel "

    ''' <summary>
    ''' Discards the cached grid data and records that filtering was requested before the full
    ''' screen refresh, which is what brings the content back after a filter change hid it.
    ''' </summary>
    Public Sub FilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        With _cfg.Fields
            Grid_DATA.CacheItem = Nothing
            _cfg.IsFilterButtonClicked = True
            _cfg.Refresh()
        End With
    End Sub

    ''' <summary>
    ''' Resets the spawn parameters as well as every filter combo, so a refresh cannot reapply
    ''' values the screen was opened with. The filter-clicked flag is cleared, so the refreshed
    ''' screen starts unfiltered.
    ''' </summary>
    Public Sub ClearFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)

        With _cfg.Fields

            Grid_DATA.CacheItem = Nothing

            _cfg.SpawnParameters = New SpawnParameters

            .ClientIDFilterComboBox.SelectedValue = Nothing
            .InvoiceLineTypeIDFilterComboBox.SelectedValue = Nothing
            .AssetTypeIDFilterComboBox.SelectedValue = Nothing
            .SmartMeterGroupIDFilterComboBox.SelectedValue = Nothing
            .HazardGroupIDFilterComboBox.SelectedValue = Nothing
            .AssetModelIDFilterComboBox.SelectedValue = Nothing
            _cfg.IsFilterButtonClicked = False
            _cfg.Refresh()

        End With
        
    End Sub

    ''' <summary>
    ''' Collapses the panel, then moves focus to the first control inside the content panel so the
    ''' keyboard is not left on a hidden control.
    ''' </summary>
    Public Sub CollapseFilterButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        App.MainForm.CollapseFilterPanel(Me._cfg.IsContentShowing)

        _cfg.SelectNextControl(_cfg.ScreenWindow.ScreenPanel.FindPanelById(View.CONTENT_PANEL).Controls.Item(0), True)

    End Sub

    ''' <summary>
    ''' Expands the panel and puts focus on the first filter so typing goes straight into it.
    ''' </summary>
    Public Sub ExpandFilterButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        App.MainForm.ExpandFilterPanel(Me._cfg.IsContentShowing)
        _cfg.SelectFirstFilter()

    End Sub

    ''' <summary>
    ''' Shows the filter button only while the binder reports the filter set as valid. Any change
    ''' discards the cached grid data.
    ''' </summary>
    Public Sub ClientIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

        Try

            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                End If

                Grid_DATA.CacheItem = Nothing
                ' During initialisation the content panel is left alone. Afterwards, any change
                ' hides the content and clears the filter-clicked flag, so the grid on show never
                ' disagrees with the filters until Filter is pressed again.
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub

    ''' <summary>
    ''' Follows the same steps as the client filter handler: it gates the filter button, discards
    ''' the cache and hides the content once initialised.
    ''' </summary>
    Public Sub InvoiceLineTypeIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

        Try

            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                End If

                Grid_DATA.CacheItem = Nothing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub

    ''' <summary>
    ''' Besides the common filter steps, the asset model list depends on the chosen asset type, so
    ''' this handler rebuilds or disables the model combo.
    ''' </summary>
    Public Sub AssetTypeIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

        Try

            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                End If

                ' The previous model may not belong to the new type, so the model selection is
                ' cleared before the list is rebuilt.
                .AssetModelIDFilterComboBox.SelectedValue = Nothing

                If .AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
                    FILTER_PANEL_DATA.AssetModelID_CACHEITEM = APSV.DataLayer.AssetModel_SimpleList.Get(Nothing, .AssetTypeIDFilterComboBox.SelectedValue, False)
                    ' An unsuccessful data call becomes a ScreenDataException, which the Catch
                    ' below turns into an abort and close of the screen.
                    If Not FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.AssetModelID_CACHEITEM)
                    ' Events are suppressed while the model combo is repopulated, so its own
                    ' SelectedValueChanged handler does not run for the load.
                    RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
                    .AssetModelIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Data, AssetModel_SimpleList.Fields.ASSETMODELID, AssetModel_SimpleList.Fields.ASSETMODELNAME)
                    RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
                    .AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                Else
                    ' With no asset type chosen, the model combo is emptied and disabled, because
                    ' models are listed only per type.
                    .AssetModelIDFilterComboBox.Clear()
                    .AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Disabled
                End If

                Grid_DATA.CacheItem = Nothing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub

    ''' <summary>
    ''' Same steps as the client filter handler.
    ''' </summary>
    Public Sub SmartMeterGroupIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

        Try

            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                End If

                Grid_DATA.CacheItem = Nothing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub

    ''' <summary>
    ''' Same steps as the client filter handler.
    ''' </summary>
    Public Sub HazardGroupIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

        Try

            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                End If

                Grid_DATA.CacheItem = Nothing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub

    ''' <summary>
    ''' Same steps as the client filter handler.
    ''' </summary>
    Public Sub AssetModelIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

        Try

            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                End If

                Grid_DATA.CacheItem = Nothing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub

#End Region

#Region " ControlPermissions "

    ''' <summary>
    ''' The screen is modal while either the binder or the grid is dirty. Entering or leaving modal
    ''' mode disables or re-enables the other windows, menus and filters. Save is enabled only while
    ''' modal and valid. Cancel is enabled while modal or while creating a new record.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)

        With _cfg.Fields

            Dim isModal As Boolean = _cfg.DataBinder.IsDirty
            If _cfg.Fields.Grid.IsDirty Then
                isModal = True
            End If

            Dim isValid As Boolean = True
            If Not Me.Grid_IsValid() Then
                isValid = False
            End If

            ' Static keeps the last mode between calls on this instance and starts False. A first
            ' call with nothing dirty therefore skips the block, and the heavy permission updates
            ' run only when the mode actually flips.
            Static lastModalState As Boolean
            If isModal <> lastModalState Then

                lastModalState = isModal
                App.MainForm.IsModal = isModal

                Dim modalPermissionType As PermissionType
                Dim filterPanelPermissionType As PermissionType
                If isModal Then
                    modalPermissionType = PermissionType.Disabled
                    filterPanelPermissionType = PermissionType.Hidden
                Else
                    modalPermissionType = PermissionType.Enabled
                    filterPanelPermissionType = PermissionType.Enabled
                End If

                App.MainForm.SetNonActiveWindows(modalPermissionType)
                App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = modalPermissionType
                App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = modalPermissionType

                .ClientIDFilterComboBox.ControlPermissions.ModalPermissionType = modalPermissionType
                .InvoiceLineTypeIDFilterComboBox.ControlPermissions.ModalPermissionType = modalPermissionType
                .AssetTypeIDFilterComboBox.ControlPermissions.ModalPermissionType = modalPermissionType
                .SmartMeterGroupIDFilterComboBox.ControlPermissions.ModalPermissionType = modalPermissionType
                .HazardGroupIDFilterComboBox.ControlPermissions.ModalPermissionType = modalPermissionType
                .AssetModelIDFilterComboBox.ControlPermissions.ModalPermissionType = modalPermissionType

                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = filterPanelPermissionType
                .FilterPanelClearButton.ControlPermissions.ModalPermissionType = filterPanelPermissionType

                ' For a grid interaction, the grid's own modal permission is left unchanged, so
                ' the grid the user is editing stays usable. Control and multi interactions apply
                ' the modal permission to the grid too.
                Select Case userInteractionType
                    Case UserInteractionType.User_Control
                        .Grid.ControlPermissions.ModalPermissionType = modalPermissionType
                    Case UserInteractionType.User_Grid
                    Case UserInteractionType.User_Multi
                        .Grid.ControlPermissions.ModalPermissionType = modalPermissionType
                    Case UserInteractionType.User_Unknow
                End Select

            End If

            If isModal AndAlso isValid Then
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
            End If

            ' With no ClientPriceID the record is new, and cancel stays available even when clean
            ' so the user can close the unsaved screen.
            If isModal OrElse Not .ClientPriceID.HasValue Then
                .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
            End If

            ' The grid permission is applied on every call, because the row flags and the grid
            ' state may have changed even when the modal mode did not.
            .Grid.ApplyPermissionType()

        End With

    End Sub

#End Region

#Region " Valid Rules "

    ''' <summary>
    ''' A hidden grid or one with no data counts as valid. Otherwise any row whose stored
    ''' COLUMN_ISVALID is False is an error.
    ''' </summary>
    Public Function Grid_IsValid() As Boolean

        With _cfg.Fields

            If .Grid.ControlPermissions.CurrentPermissionType = PermissionType.Hidden OrElse .Grid.Data Is Nothing Then Return True

            Dim hasError As Boolean
            ' Despite its name, this lambda returns True for rows whose validity flag is False, so
            ' the query below finds invalid rows.
            Dim isValid As Func(Of DataRow, Boolean) = Function(row As DataRow)
                Dim _isValid As Boolean? = row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName)
                _isValid = Not _isValid
                Return _isValid
            End Function
            Dim hasDirtyError As Boolean = (From row In .Grid.Data Where isValid(row)).Any
            ' When no stored flag fails and the grid is dirty, the current row is validated
            ' directly. For example, a row with a FromDate but a markup of -5 fails here and
            ' disables save.
            If Not hasDirtyError AndAlso .Grid.IsDirty Then hasError = Not Me.Grid_RowIsValid(.Grid.CurrentRow(True)) Else hasError = hasDirtyError

            Return Not hasError

        End With

    End Function

    ''' <summary>
    ''' A missing row fails. A row marked for deletion passes whatever its contents, since it will
    ''' not be saved as data. Otherwise the row needs a FromDate and a MarkupPercent that is not
    ''' negative.
    ''' </summary>
    Public Function Grid_RowIsValid(ByVal row As GridRow) As Boolean

        With _cfg.Fields

            If row Is Nothing Then Return False
            If CBool(row.ValidationValue(Fields.Grid_Columns.COLUMN_ISDELETED)) Then Return True
            If row.ValidationValue(Fields.Grid_Columns.FromDate) Is Nothing Then Return False
            If row.ValidationValue(Fields.Grid_Columns.MarkupPercent) < 0 Then Return False
            Return True

        End With

    End Function

#End Region

#Region " Screen Security State "

    ''' <summary>
    ''' Add and Edit are opposites, decided by whether the screen has a ClientPriceID. The cost-plus
    ''' flags count only when they are exactly True.
    ''' </summary>
    Protected Function GetState() As State

        With _cfg.Fields

            Return New State( _
                               Add:=Not .ClientPriceID.HasValue _
                             , Edit:=.ClientPriceID.HasValue _
                             , IsCostPlus:=.IsCostPlus.ExactMatch(True) _
                             , IsNotCostPlus:=.IsNotCostPlus.ExactMatch(True) _
                        )

        End With

    End Function

    ''' <summary>
    ''' Stores a fresh State for CurrentState, then resets and reapplies the main tab's permissions
    ''' so they match it.
    ''' </summary>
    Public Sub RefreshState()

        Try

            With _cfg.Fields

                _currentState = Me.GetState

                With .MainTab
                    .ControlPermissions.ResetState()
                    .ControlPermissions.ApplyPermissionType()
                End With

            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub

#End Region

#Region " MAIN TAB "

    ''' <summary>
    ''' Acts only when save is currently enabled, which Main_RefreshControlPermissions allows only
    ''' for dirty, valid data. The grid is saved through the binder.
    ''' </summary>
    Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)

        Dim mainTabValid As Boolean = True
        Dim gridValid As Boolean = True

        With _cfg.Fields

            If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then

                If mainTabValid Then
                    If gridValid Then gridValid = _cfg.DataBinder.Grid_Save()
                    Dim gridSucess As Boolean = .Grid.IsPartialSuccess
                    ' Builds the message from the grid's error count. For example, 2 failed rows
                    ' give "2 record(s) could not be saved…". A clean save clears any earlier
                    ' message.
                    If .Grid.HasError Then
                        .Grid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .Grid.ErrorCount)
                    Else
                        .Grid.SaveErrorMessage = Nothing
                    End If
                End If

                ' A full success refreshes the whole screen. On failure, only the grid is reloaded
                ' so the error rows stay marked, and the message is shown if errors were recorded.
                If mainTabValid And gridValid Then
                    Me._cfg.Refresh()
                ElseIf mainTabValid Then
                    _cfg.DataBinder.Refresh_Grid()
                    If .Grid.HasError Then MessageBoxHelper.ShowOK(.Grid.SaveErrorMessage)
                End If

            End If

        End With

    End Sub

    ''' <summary>
    ''' On a new record, cancel closes the screen. On an existing one, it throws away unsaved edits
    ''' by resetting the grid's counts and refreshing from the data source.
    ''' </summary>
    Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)

        With _cfg.Fields

            If Not .ClientPriceID.HasValue Then 'NEW

                ' The dirty flags are cleared and permissions are recomputed before closing, so the
                ' main form's modal lock is released from the new state.
                _cfg.DataBinder.IsDirty = False
                .Grid.IsDirty = False
                Main_RefreshControlPermissions(UserInteractionType.User_Multi)
                MainForm.CloseScreen(_cfg)

            Else 'EDIT cancel any changes

                .Grid.ResetCounts()
                Me._cfg.Refresh()

            End If

        End With

    End Sub

#End Region

#Region " External Events "

    Friend Sub Grid_Leave(sender As Object, e As EventArgs)

        With _cfg.Fields

            ' Leaving the grid while the new row fails validation drops that unfinished row. The
            ' check covers only this row, not the whole grid.
            If .Grid.CurrentRow IsNot Nothing AndAlso .Grid.CurrentRow.IsNewRow AndAlso Not Me.Grid_RowIsValid(.Grid.CurrentRow) Then
                Call .Grid.DeleteCurrentRow()
            End If

        End With

    End Sub

#End Region

End Class

End Namespace
