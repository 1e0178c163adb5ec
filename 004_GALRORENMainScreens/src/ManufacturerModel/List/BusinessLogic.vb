' Drives an editable grid whose rows link an asset type, an asset model and a manufacturer,
' together with a filter panel that limits which rows are loaded. All shared state sits on the
' Configuration held in _cfg, and each handler works through its Fields, its DataBinder and its
' flags. A grid edit stamps the row's validity through Grid_GridChanged and Grid_RowIsValid, then
' calls Grid_RefreshControlPermissions, which switches the main form into or out of modal mode and
' sets Save and Cancel. A filter change clears the grid cache and hides the content until Filter
' is clicked again. Keyboard shortcuts call the same click handlers, and exceptions in KeyDown and
' the filter handlers are turned into an abort through SetAbortAndClose and
' MainForm.ScreenCriticalError.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.Base
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Interfaces
Imports GALROREN.Common.DAL.Silos
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.Login.Constants
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports GALROREN.Main

Namespace ManufacturerModel.List
    ''' <summary>
    ''' Keeps no screen data of its own apart from the modality flag _isModal; all other state lives
    ''' on the Configuration given to the constructor.
    ''' </summary>
    Public Class BusinessLogic
        Private ReadOnly _cfg As Configuration
        Public Sub New(config As Configuration)

            _cfg = config

        End Sub
        ''' <summary>
        ''' F12 and F11 only move focus to Save or Cancel, and only on the Grid tab. Alt+S and Alt+C
        ''' also run the click handler, but only when that button's current permission is Enabled,
        ''' so a shortcut cannot act through a disabled button. Handlers are called with Nothing for
        ''' sender and args because their bodies do not read them.
        ''' </summary>
        Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)

            Try

                With _cfg

                    If e.KeyCode = Keys.F12 Then

                        If .Fields.Tabs.SelectedTab = "Grid" Then

                            _cfg.Fields.GridSaveButton.Select()

                        End If

                    ElseIf e.Alt And e.KeyCode = Keys.S Then

                        If .Fields.GridSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "Grid" Then
                            .Fields.GridSaveButton.Select()
                            .BusinessLogic.GridSaveButton_Click(Nothing, Nothing)
                        End If

                    ElseIf e.KeyCode = Keys.F11 Then

                        If .Fields.Tabs.SelectedTab = "Grid" Then
                            _cfg.Fields.GridCancelButton.Select()
                        End If

                    ElseIf e.Alt And e.KeyCode = Keys.C Then

                        If .Fields.GridCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "Grid" Then
                            .Fields.GridCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If

                    ElseIf e.KeyCode = Keys.F4 Then

                        ' A width of 0 on the expanded filter column means the panel is collapsed,
                        ' so F4 highlights Expand; any other width highlights Collapse.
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

                ' ScreenDataException carries its own parameter text and user message, which are
                ' passed on so the abort can show them.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

            Finally

                ' Finally runs after either catch, and also when nothing was thrown, so an abort
                ' flag set earlier on _cfg is escalated here too.
                If _cfg.IsAbortAndClose Then

                    MainForm.ScreenCriticalError(_cfg)

                End If

            End Try

        End Sub
        ''' <summary>
        ''' The grid is initialised lazily on the first visit to the tab. It is rebound only when
        ''' the screen is not yet initialised, the grid has unsaved edits, or Grid_DATA reports
        ''' invalid data; afterwards the grid is enabled through its dependency permission.
        ''' </summary>
        Public Sub RefreshGrids_GridTab(sender As Object, e As System.EventArgs)

            If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()

            If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then

                _cfg.DataBinder.Refresh_Grid()
                _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

            End If

        End Sub
#Region "Grid"
        ''' <summary>
        ''' Writes the row's validity into the hidden COLUMN_ISVALID column so Grid_IsValid can scan
        ''' stored flags. With a Nothing row, the stamp is skipped but permissions are still
        ''' refreshed.
        ''' </summary>
        Public Sub Grid_GridChanged(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)

            If Not row Is Nothing Then row.Value(Fields.Grid_Columns.COLUMN_ISVALID) = Grid_RowIsValid(row)

            Grid_RefreshControlPermissions(UserInteractionType.ControlValueChange, _cfg.Fields.Grid.Name)

        End Sub
        Public Sub Grid_CellValueChanged(sender As Object, column As RalnoRo.WinForms.Controls.Grids.GridColumn, row As RalnoRo.WinForms.Controls.Grids.GridRow)

            Dim screenFields = _cfg.Fields

            Grid_GridChanged(sender, row)

            ' The model list depends on the asset type, so a type change clears the model. The
            ' nested call passes the AssetModelID column, which does not match AssetTypeID, so it
            ' recurses only one level; a type change therefore runs Grid_GridChanged three times.
            If column.ColumnName = Fields.Grid_Columns.AssetTypeID.ColumnName Then
                row.Value(Fields.Grid_Columns.AssetModelID) = Nothing
                Grid_CellValueChanged(sender, Fields.Grid_Columns.AssetModelID, row)
                Grid_GridChanged(sender, row)
            End If

        End Sub
        Public Sub Grid_CellEditorInitialised(sender As Object, column As RalnoRo.WinForms.Controls.Grids.GridColumn, row As RalnoRo.WinForms.Controls.Grids.GridRow)

            With _cfg.Fields

                ' When the model editor opens, its drop-down is rebuilt from the models of that
                ' row's asset type; with no type chosen, the combo is bound to Nothing and offers
                ' no models.
                If column.ColumnName = Fields.Grid_Columns.AssetModelID.ColumnName Then

                    If row.Value(Fields.Grid_Columns.AssetTypeID) IsNot Nothing Then

                        Dim cacheItem = APSV.DataLayer.AssetModel_SimpleList.Get(Nothing, row.Value(Fields.Grid_Columns.AssetTypeID), True)
                        If cacheItem.Success Then
                            .Grid.RebindCombo(cacheItem.Data)
                        Else
                            ' This method has no catch of its own, so a failed lookup propagates
                            ' to whatever raised the grid event.
                            Throw New ScreenDataException(cacheItem)
                        End If

                    Else

                        .Grid.RebindCombo(Nothing)

                    End If

                End If

            End With

        End Sub
        Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As RalnoRo.WinForms.Controls.Grids.GridRow)

            With _cfg.Fields

                Select Case buttonName

                    Case "GRID_DELETEBUTTON"

                        ' A row that is neither newly added nor has a ManufacturerModelID cannot
                        ' be deleted. Example: a row whose ID is DBNull is not Nothing, so it
                        ' passes this test and is then removed outright by the next branch.
                        If Not .Grid.CurrentRow.IsAdded AndAlso .Grid.CurrentRow.Value(Fields.Grid_Columns.ManufacturerModelID) Is Nothing Then

                            MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database")

                        Else

                            ' Rows with no stored ID are removed from the grid. Rows with an ID
                            ' only have COLUMN_ISDELETED toggled, so a second click on the same
                            ' row restores it.
                            If .Grid.CurrentRow.Value(Fields.Grid_Columns.ManufacturerModelID) Is Nothing OrElse .Grid.CurrentRow.Value(Fields.Grid_Columns.ManufacturerModelID) Is DBNull.Value Then

                                .Grid.DeleteCurrentRow()

                            Else

                                .Grid.CurrentRow.Value(Fields.Grid_Columns.COLUMN_ISDELETED) = Not .Grid.CurrentRow.Value(Fields.Grid_Columns.COLUMN_ISDELETED)

                            End If

                            ' Marking the grid dirty and calling Grid_GridChanged makes the main
                            ' form modal and re-evaluates Save, because Grid_RowIsValid treats
                            ' flagged rows as valid.
                            .Grid.RepaintCurrentRow()
                            .Grid.IsDirty = True
                            Grid_GridChanged(.Grid, .Grid.CurrentRow)

                        End If

                End Select

            End With

        End Sub
        Friend Sub Grid_RowClick(sender As Object, column As RalnoRo.WinForms.Controls.Grids.GridColumn, row As RalnoRo.WinForms.Controls.Grids.GridRow)

            With _cfg.Fields

                ' Responds only to clicks on the error-button column of rows whose error flag is
                ' set; any other click is ignored.
                If column.Equals(Fields.Grid_Columns.COLUMN_ERRORBUTTON) AndAlso row.Value(Fields.Grid_Columns.COLUMN_ERRORFLAG) Then

                    If row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT) <> "" Then
                        MessageBoxHelper.ShowOK(CStr(row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT)))
                    Else
                        MessageBoxHelper.ShowOK("The error message could not be retrieved")
                    End If

                End If

            End With

        End Sub
#End Region

#Region "Filter Panel"
        'Filter button
        Public Sub FilterButton_Click(sender As System.Object, e As System.EventArgs)

            ' Clearing CacheItem makes the refresh fetch data again. The flag is set before
            ' Refresh so the refresh runs with the filter applied.
            Dim screenFields = _cfg.Fields

            Grid_DATA.CacheItem = Nothing
            _cfg.IsFilterButtonClicked = True
            _cfg.Refresh()

        End Sub
        'Clear button
        Public Sub ClearFilterButton_Click(sender As System.Object, e As System.EventArgs)

            With _cfg.Fields

                Grid_DATA.CacheItem = Nothing
                ' Resets the spawn parameters and all three filter combos. If setting
                ' SelectedValue raises the change handlers below, they also clear the cache and
                ' the flag, and the flag is then set False here before the final Refresh.
                _cfg.SpawnParameters = New SpawnParameters
                .AssetTypeIDFilterComboBox.SelectedValue = Nothing
                .AssetModelIDFilterComboBox.SelectedValue = Nothing
                .ManufacturerIDFilterComboBox.SelectedValue = Nothing
                _cfg.IsFilterButtonClicked = False
                _cfg.Refresh()

            End With

        End Sub
        Public Sub CollapseFilterButton_Click(sender As Object, e As System.EventArgs)

            ' After collapsing, focus moves to the first control of the content panel so keyboard
            ' input stays on the screen; expanding instead puts focus on the first filter.
            App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL), TableLayoutPanel).Controls(0), True)

        End Sub
        Public Sub ExpandFilterButton_Click(sender As Object, e As System.EventArgs)

            App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectFirstFilter()

        End Sub
        'Asset Type filter
        Public Sub AssetTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)

            Try

                ' The Filter button follows DataBinder.Filters_IsValid on every selection change,
                ' so an incomplete filter set disables it.
                With _cfg.Fields

                    'Disable Filter button if required
                    If _cfg.DataBinder.Filters_IsValid Then .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled Else .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled

                    ' The old model choice may not belong to the new type, so it is cleared before
                    ' the model list is rebuilt.
                    .AssetModelIDFilterComboBox.SelectedValue = Nothing
                    If .AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing Then

                        FILTER_PANEL_DATA.AssetModelID_CACHEITEM = APSV.DataLayer.AssetModel_SimpleList.Get(Nothing, .AssetTypeIDFilterComboBox.SelectedValue, False)
                        If FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Success Then
                            ' Events are suppressed while the model combo is filled, so loading
                            ' its items does not run
                            ' AssetModelIDFilterComboBox_SelectedValueChanged.
                            WFSV.IsSuppressEvents = True
                            .AssetModelIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Data,
                                                 AssetModel_SimpleList.Fields.ASSETMODELID,
                                                 AssetModel_SimpleList.Fields.ASSETMODELNAME)
                            WFSV.IsSuppressEvents = False

                            .AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                        Else
                            Throw New ScreenDataException(FILTER_PANEL_DATA.AssetModelID_CACHEITEM)
                        End If

                    Else
                        ' With no asset type selected, the model filter is emptied and hidden
                        ' rather than showing models of every type.
                        .AssetModelIDFilterComboBox.Clear()
                        .AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Hidden
                    End If

                    ' Any filter change drops the cached grid data. Once the screen is
                    ' initialised, the content panel is also hidden and the filter flag reset, so
                    ' rows from the old filter are not shown until Filter is clicked again. During
                    ' initialisation the panel is left alone.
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

                If _cfg.IsAbortAndClose Then

                    MainForm.ScreenCriticalError(_cfg)

                End If

            End Try

        End Sub
        'Model filter
        Public Sub AssetModelIDFilterComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)

            Try

                With _cfg.Fields

                    'Disable Filter button if required
                    If _cfg.DataBinder.Filters_IsValid Then .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled Else .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled

                    ' The same cache and visibility reset as the asset type filter; the model
                    ' filter drives no dependent combo.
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

                If _cfg.IsAbortAndClose Then

                    MainForm.ScreenCriticalError(_cfg)

                End If

            End Try

        End Sub
        'Manufacturer filter
        Public Sub ManufacturerIDFilterComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)

            Try

                With _cfg.Fields

                    'Disable Filter button if required
                    If _cfg.DataBinder.Filters_IsValid Then .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled Else .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled

                    ' The same cache and visibility reset as the other filters, so the grid stays
                    ' hidden until Filter is clicked.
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

                If _cfg.IsAbortAndClose Then

                    MainForm.ScreenCriticalError(_cfg)

                End If

            End Try

        End Sub
#End Region

#Region "Control Permissions"
        'Enable/Disable buttons, filters etc
        Private _isModal As Boolean
        ''' <summary>
        ''' The screen counts as modal when the DataBinder or the grid has unsaved changes. Menus,
        ''' other windows and filters are touched only when that state flips, compared with
        ''' _isModal, while Save and Cancel are recalculated on every call. Example: the first edit
        ''' flips false to true, so the menus and filter combos become Hidden, Filter and Clear
        ''' become Disabled, Cancel becomes Enabled, and Save becomes Enabled only if Grid_IsValid
        ''' passes.
        ''' </summary>
        Public Sub Grid_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)

            Dim screenFieldPermission As PermissionType
            Dim screenFilterPermission As PermissionType

            With _cfg.Fields

                Dim newIsModal As Boolean = _cfg.DataBinder.IsDirty
                If _cfg.Fields.Grid.IsDirty Then newIsModal = True
                Dim gridIsValid As Boolean = True
                If Not Grid_IsValid() Then gridIsValid = False

                'Set window modality if modality has changed
                If newIsModal <> _isModal Then

                    _isModal = newIsModal

                    App.MainForm.IsModal = newIsModal

                    If newIsModal Then
                        screenFieldPermission = PermissionType.Hidden
                        screenFilterPermission = PermissionType.Disabled
                    Else
                        screenFieldPermission = PermissionType.Enabled
                        screenFilterPermission = PermissionType.Enabled
                    End If

                    App.MainForm.SetNonActiveWindows(screenFieldPermission)
                    App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = screenFieldPermission
                    App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = screenFieldPermission
                    .AssetTypeIDFilterComboBox.ControlPermissions.ModalPermissionType = screenFieldPermission
                    .AssetModelIDFilterComboBox.ControlPermissions.ModalPermissionType = screenFieldPermission
                    .ManufacturerIDFilterComboBox.ControlPermissions.ModalPermissionType = screenFieldPermission
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = screenFilterPermission
                    .FilterPanelClearButton.ControlPermissions.ModalPermissionType = screenFilterPermission

                End If

                ' Save needs both pending changes and a valid grid; Cancel below needs only
                ' pending changes.
                If newIsModal AndAlso gridIsValid Then
                    .GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                If newIsModal Then
                    .GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                ' Applies the permission values set above to the grid itself.
                .Grid.ApplyPermissionType()

            End With

        End Sub
#End Region

#Region "Validation"
        Public Function Grid_IsValid() As Boolean

            With _cfg.Fields

                ' A disabled grid, or one with no data table, counts as valid, so it never blocks
                ' Save.
                If .Grid.ControlPermissions.CurrentPermissionType = PermissionType.Disabled OrElse .Grid.Data Is Nothing Then Return True

                ' Reads the COLUMN_ISVALID flags stamped by Grid_GridChanged, so the stored flags,
                ' not a fresh check of every row, decide the result.
                Dim isInvalid As Boolean = .Grid.Data.AsEnumerable.Any(Function(row) Not row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName))
                ' When no stored flag fails and the grid is dirty, the current row is checked
                ' again through its ValidationValue values, and that check alone decides the
                ' result.
                If Not isInvalid AndAlso .Grid.IsDirty Then Return Grid_RowIsValid(.Grid.CurrentRow(True))

                Return Not isInvalid

            End With

        End Function
        ''' <summary>
        ''' A Nothing row is invalid. A row flagged deleted is valid even with empty fields. Any
        ''' other row needs an asset type, an asset model and a manufacturer. Example: after a type
        ''' change clears the model, a row with type and manufacturer still returns False until a
        ''' model is chosen.
        ''' </summary>
        Public Function Grid_RowIsValid(row As RalnoRo.WinForms.Controls.Grids.GridRow) As Boolean

            With _cfg.Fields

                If row Is Nothing Then
                    Return False
                ElseIf CBool(row.ValidationValue(Fields.Grid_Columns.COLUMN_ISDELETED)) Then
                    Return True
                ElseIf row.ValidationValue(Fields.Grid_Columns.AssetTypeID) Is Nothing Then
                    Return False
                ElseIf row.ValidationValue(Fields.Grid_Columns.AssetModelID) Is Nothing Then
                    Return False
                ElseIf row.ValidationValue(Fields.Grid_Columns.ManufacturerID) Is Nothing Then
                    Return False
                Else
                    Return True
                End If

            End With

        End Function

#End Region

#Region "Saving"
        Public Sub GridSaveButton_Click(sender As Object, e As System.EventArgs)

            Dim dataSaved As Boolean = True
            Dim dataRefreshed As Boolean = True

            With _cfg.Fields

                ' Checked again here because the Alt+S path and the button both call this method.
                If .GridSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then

                    If dataSaved Then

                        ' Grid_Save's result decides how much is reloaded: True leads to a full
                        ' _cfg.Refresh, False only rebinds the grid and shows the error text.
                        If dataRefreshed Then dataRefreshed = _cfg.DataBinder.Grid_Save()
                        If .Grid.IsPartialSuccess Then
                        End If

                        If .Grid.HasError Then
                            ' The message includes the grid's error count, e.g. 2 failed rows give
                            ' "2 record(s) could not be saved...", and it is shown after the grid
                            ' is rebound.
                            .Grid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .Grid.ErrorCount)
                        Else
                            .Grid.SaveErrorMessage = Nothing
                        End If

                    End If

                    If dataSaved And dataRefreshed Then
                        _cfg.Refresh()
                    ElseIf dataSaved Then
                        _cfg.DataBinder.Refresh_Grid()
                        If .Grid.HasError Then
                            MessageBoxHelper.ShowOK(.Grid.SaveErrorMessage)
                        End If
                    End If

                End If

            End With

        End Sub
#End Region

#Region "Cancel"
        ''' <summary>
        ''' Cancel consists only of a full _cfg.Refresh, the same call that ends a successful save.
        ''' </summary>
        Public Sub CancelButton_Click(sender As Object, e As System.EventArgs)

            With _cfg.Fields
                _cfg.Refresh()
            End With

        End Sub
#End Region

        ''' <summary>
        ''' Runs when focus leaves the grid and removes the current row only if it is the editor's
        ''' new row and fails Grid_RowIsValid, e.g. a new row with only an asset type chosen.
        ''' Existing rows and valid new rows are kept.
        ''' </summary>
        Friend Sub Grid_Leave(sender As Object, e As EventArgs)
            With _cfg.Fields
                ' Grid_RowIsValid covers only this row, so an invalid row elsewhere does not
                ' remove a valid current new row when focus leaves the grid.
                If .Grid.CurrentRow IsNot Nothing AndAlso .Grid.CurrentRow.IsNewRow AndAlso Not Grid_RowIsValid(.Grid.CurrentRow) Then
                    .Grid.DeleteCurrentRow()
                End If
            End With
        End Sub

    End Class

End Namespace
