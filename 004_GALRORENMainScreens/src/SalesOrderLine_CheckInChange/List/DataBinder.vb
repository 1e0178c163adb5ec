' Written for SalesOrderLine_CheckInChange.List from its callers (Configuration, BusinessLogic), following
' the DataBinder of the sibling list screen AssetStatus_Current.List.
Imports GALROREN.Common.DAL.Silos

Namespace SalesOrderLine_CheckInChange.List

''' <summary>
''' Loads the check-in differences list: RefreshMainFilters sets up the filter controls and the
''' Filter button, and Refresh_Grid fetches rows for the current filter values and binds them to the
''' grid.
''' </summary>
Public Class DataBinder

    Private ReadOnly _cfg As Configuration
    Public Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)
        _cfg = configuration
    End Sub

    ''' <summary>Reads the current filters and data-binds the check in differences grid.</summary>
    Public Sub Refresh_Grid()

        With _cfg.Fields
            Try
                ' IsChecked.Value needs the check box to hold True or False; before
                ' initialisation, RefreshMainFilters sets it to False.
                Grid_DATA.CacheItem = Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckInChangeList.Get(
                        .SalesOrderID,
                        .ConsignmentClientIDFilterComboBox.SelectedValue,
                        .CheckedInDateFromFilterDatePicker.Value,
                        .CheckedInDateToFilterDatePicker.Value,
                        .IsServiceContractDiffFilterCheckBox.IsChecked.Value)

                ' A failed fetch is raised as a ScreenDataException, so the Catch below sends it
                ' down the abort-and-close path instead of binding empty data.
                If Not Grid_DATA.CacheItem.Success Then Throw New Common.Structures.ScreenDataException(Grid_DATA.CacheItem, False, False)

                .Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                Dim DataTable = Grid_DATA.CacheItem.Data
                ' These five columns are not in the fetched data. Their defaults give every row a
                ' starting state of valid, not deleted, unchanged, no error flag and empty error
                ' text.
                DataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                DataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                DataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                DataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                DataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                ' The error button column is hidden at design level for this list.
                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
                ' The dirty flag and error data are cleared before rebinding, so state from an
                ' earlier load does not carry over to the new rows.
                .Grid.IsDirty = False
                .Grid.ErrorData = Nothing
                .Grid.RefreshGrid(Grid_DATA.CacheItem.Data, Nothing)
                ' Runs last, so the permission changes made above take effect on the grid.
                .Grid.ControlPermissions.ApplyPermissionType()

            Catch ex As Common.Structures.ScreenDataException
                ' This Catch must stay ahead of the general one, because VB uses the first
                ' matching Catch. Only this one passes on the parameter text and user message.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' Runs on success and failure alike. Whenever the abort flag is set, the main form
                ' is told of a critical screen error.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End With

    End Sub

    ''' <summary>Load (on startup and refresh) and apply default values to the filtering controls.</summary>
    Public Sub RefreshMainFilters()
        With _cfg.Fields

            ' Events are suppressed while the filters are set in code, so their change handlers do
            ' not fire part-way through. They are switched back on once the filter list is loaded.
            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True

            ' Defaults are applied only before the screen is initialised. Later refreshes keep the
            ' user's filter choices.
            If Not _cfg.IsInitialised Then
                .ConsignmentClientIDFilterComboBox.SelectedValue = Nothing
                .SalesOrderID = Nothing
                .SalesOrderIDFilterSelector.Value = Nothing
                .CheckedInDateFromFilterDatePicker.Value = Nothing
                .CheckedInDateToFilterDatePicker.Value = Nothing
                .IsServiceContractDiffFilterCheckBox.IsChecked = False
            End If

            ' The client list is fetched again on every call and fed into the combo box. A failed
            ' fetch throws, as in Refresh_Grid.
            FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM = Common.Helpers.APSV.DataLayer.Client_SimpleList.Get(Nothing, False, False, False, False, True, False, False, False, Nothing)
            If Not FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM, False, False)
            .ConsignmentClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM.Data, Client_SimpleList.Fields.CLIENTID, Client_SimpleList.Fields.CLIENTNAME)

            ' The order selector needs a client, because the dialog is pre-filtered by it.
            If .ConsignmentClientIDFilterComboBox.SelectedValue IsNot Nothing Then
                .SalesOrderIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Active
            Else
                .SalesOrderIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
            End If

            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
            ' Out-of-range dates hide the Filter button instead of disabling it.
            If _cfg.DataBinder.Filters_IsValid Then
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
            Else
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
            End If

        End With
    End Sub

    ''' <summary>Returns True if valid, or False if a filter date is outside its allowed range</summary>
    Public Function Filters_IsValid() As Boolean
        With _cfg.Fields
            ' Each picker is checked against its own minimum and maximum, and the first bound that
            ' is broken returns False.
            If .CheckedInDateFromFilterDatePicker.Value < .CheckedInDateFromFilterDatePicker.MinValue Then Return False
            If .CheckedInDateFromFilterDatePicker.Value > .CheckedInDateFromFilterDatePicker.MaxValue Then Return False
            If .CheckedInDateToFilterDatePicker.Value < .CheckedInDateToFilterDatePicker.MinValue Then Return False
            If .CheckedInDateToFilterDatePicker.Value > .CheckedInDateToFilterDatePicker.MaxValue Then Return False
        End With
        Return True
    End Function

End Class
End Namespace
