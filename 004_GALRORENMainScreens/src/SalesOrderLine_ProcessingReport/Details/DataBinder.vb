' Loads the filter controls of the sales order line processing screen, sets their defaults and
' decides whether the filter button is shown, then fills the summary grid from the data layer
' using the current filter values. RefreshMainFilters fills the combo boxes, enables or locks the
' dependent ones, and calls Filters_IsValid to set the filter button's permission.
' Refresh_SalesOrderLine_ProcessingSummaryGrid reads those same filter controls to fetch grid
' data, merges any error rows still held by the grid into the new table, and then rebinds. Both
' methods work on the controls reached through the shared Configuration's Fields.
Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings

Namespace SalesOrderLine_ProcessingReport.Details

    ''' <summary>
    ''' Holds no data of its own beyond the configuration; every control it reads or writes is
    ''' reached through _cfg.Fields.
    ''' </summary>
    Public Class DataBinder

        ''' <summary>
        ''' Shared screen configuration giving access to the filter and grid controls, the
        ''' initialisation and spawn state, and the abort-and-close handling used by the grid
        ''' refresh.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Sub New(ByVal configuration As Configuration)
            MyBase.New()
            _cfg = configuration
        End Sub

        Public Property IsDirty As Boolean = False

        Public Sub Refresh_SalesOrderLine_ProcessingSummaryGrid()
            With _cfg.Fields
                Try
                    ' The seven filter values are passed straight through, so unset combo boxes or
                    ' date pickers reach the data layer as Nothing.
                    SalesOrderLine_ProcessingSummaryGrid_DATA.CacheItem = APSV.DataLayer.SalesOrderLine_ProcessingSummaryList.Get(
                        .DateFromFilterDatePicker.Value,
                        .DateToFilterDatePicker.Value,
                        .AssetModelIDFilterComboBox.SelectedValue,
                        .AssetTypeIDFilterComboBox.SelectedValue,
                        .ConsignmentClientIDFilterComboBox.SelectedValue,
                        .ServiceContractIDFilterComboBox.SelectedValue,
                        .ServiceTypeIDFilterComboBox.SelectedValue
                    )
                    ' A failed fetch is turned into a ScreenDataException so the first Catch below
                    ' can pass its message, parameter text and user message to SetAbortAndClose.
                    If Not SalesOrderLine_ProcessingSummaryGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(SalesOrderLine_ProcessingSummaryGrid_DATA.CacheItem, False, False)
                    ' The grid is set to EDIT at runtime before binding; the new permission only
                    ' takes effect when ApplyPermissionType runs after RefreshGrid.
                    .SalesOrderLine_ProcessingSummaryGrid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.EDIT
                    Dim dataToSet As DataTable = SalesOrderLine_ProcessingSummaryGrid_DATA.CacheItem.Data

                    'NOTE: some columns (that may contain user edited data but are not databound to any visible field) need to be deliberately added below. This ensures that the column only exists once on the datatable
                    dataToSet.Columns.Add(New DataColumn(Fields.SalesOrderLine_ProcessingSummaryGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                    ' The default values matter because fetched rows get these values in the added
                    ' columns, so each row starts valid, not deleted, unchanged and without an
                    ' error.
                    dataToSet.Columns.Add(New DataColumn(Fields.SalesOrderLine_ProcessingSummaryGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    dataToSet.Columns.Add(New DataColumn(Fields.SalesOrderLine_ProcessingSummaryGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    dataToSet.Columns.Add(New DataColumn(Fields.SalesOrderLine_ProcessingSummaryGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    dataToSet.Columns.Add(New DataColumn(Fields.SalesOrderLine_ProcessingSummaryGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                    'grid errors to refernce back to grid data table if this applies
                    If .SalesOrderLine_ProcessingSummaryGrid.ErrorData IsNot Nothing Then
                        Dim ls As New List(Of String)
                        For Each errRow As DataRow In .SalesOrderLine_ProcessingSummaryGrid.ErrorData.Rows
                            ' Error rows are matched to fetched rows by ConsignmentClientID, which
                            ' serves as the row key here.
                            Dim errRow_ConsignmentClientID As Integer? = errRow.Field(Of Integer?)(Fields.SalesOrderLine_ProcessingSummaryGrid_Columns.ConsignmentClientID.ColumnName)
                            If errRow_ConsignmentClientID IsNot Nothing Then
                                ' Rows whose own ConsignmentClientID is Nothing cannot equal a
                                ' non-null error key, so they are never selected as a match.
                                Dim existingRowsFound = From row In dataToSet.Rows.Cast(Of Object)() Let row_ConsignmentClientID = CType(row, DataRow).Field(Of Integer?)(Fields.SalesOrderLine_ProcessingSummaryGrid_Columns.ConsignmentClientID.ColumnName) Where row_ConsignmentClientID = errRow_ConsignmentClientID Select row
                                If existingRowsFound.Any Then
                                    ' Only the first matching row is overwritten, with the error
                                    ' row's values copied by position. ErrorData is therefore
                                    ' expected to have the same columns in the same order as the
                                    ' fetched table, including the five columns added above.
                                    dataToSet.Rows(dataToSet.Rows.IndexOf(existingRowsFound.ElementAt(0))).ItemArray = errRow.ItemArray
                                Else
                                    ' An unmatched keyed error row is collected with its key and
                                    ' error text so the user can be told about it, and it is not
                                    ' shown in the grid.
                                    ls.Add($"{Fields.SalesOrderLine_ProcessingSummaryGrid_Columns.ConsignmentClientID.ColumnName}: {errRow_ConsignmentClientID}{vbNewLine}{errRow.Field(Of String)(Fields.SalesOrderLine_ProcessingSummaryGrid_Columns.COLUMN_ERRORTEXT.ColumnName) & vbNewLine}")
                                End If
                            Else
                                ' An error row without a ConsignmentClientID cannot be matched, so
                                ' a copy of it is inserted at the top of the table, and it counts
                                ' as displayed.
                                Dim newErrRow As DataRow = dataToSet.NewRow()
                                newErrRow.ItemArray = errRow.ItemArray
                                dataToSet.Rows.InsertAt(newErrRow, 0)
                            End If
                        Next
                        'If any error rows could not be displayed on the error data rows above, display warning to user:
                        If ls.Count > 0 Then MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine}{vbNewLine}Rows affected:{vbNewLine}{vbNewLine}" & String.Join(vbNewLine, ls.ToArray), False)
                        ' The error button is shown read-only when at least one error row was
                        ' placed in the table, and hidden otherwise. For example, 3 error rows
                        ' with 1 unmatched gives 3 > 1, so READONLY. 2 error rows with both
                        ' unmatched gives 2 > 2, which is false, so NOTVISIBLE.
                        If .SalesOrderLine_ProcessingSummaryGrid.ErrorData.Rows.Count > ls.Count Then
                            Fields.SalesOrderLine_ProcessingSummaryGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.READONLY
                        Else
                            Fields.SalesOrderLine_ProcessingSummaryGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.NOTVISIBLE
                        End If
                        ' After error rows are restored the grid is marked dirty, and it is marked
                        ' clean when there were none.
                        .SalesOrderLine_ProcessingSummaryGrid.IsDirty = True
                    Else
                        Fields.SalesOrderLine_ProcessingSummaryGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.NOTVISIBLE
                        .SalesOrderLine_ProcessingSummaryGrid.IsDirty = False
                    End If
                    ' ErrorData is cleared before rebinding so a later refresh does not apply the
                    ' same error rows again.
                    .SalesOrderLine_ProcessingSummaryGrid.ErrorData = Nothing
                    .SalesOrderLine_ProcessingSummaryGrid.RefreshGrid(dataToSet, Nothing)
                    .SalesOrderLine_ProcessingSummaryGrid.ControlPermissions.ApplyPermissionType()
                Catch ex_cache As ScreenDataException
                    ' Both handlers only record the abort; the Finally block acts on it.
                    _cfg.SetAbortAndClose(ex_cache, ex_cache.Message, ex_cache.ParameterText, ex_cache.UserErrorMessage, Nothing)
                Catch ex As Exception
                    _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
                Finally
                    ' This also runs when no exception occurred, so an abort flag set earlier on
                    ' the configuration still triggers the critical error handling here.
                    If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
                End Try
            End With
        End Sub

        ''' <summary>
        ''' Exceptions thrown here, including ScreenDataException for failed list loads, are not
        ''' caught in this method and reach the caller; only the event suppression flag is restored.
        ''' </summary>
        Public Sub RefreshMainFilters()
            With _cfg.Fields
                ' Events are suppressed while values are reset and combo boxes are reinitialised,
                ' so their change handlers do not run in the middle of the refresh; the Finally
                ' block turns suppression off again even on failure.
                WFSV.IsSuppressEvents = True
                Try
                ' Filters are cleared only before the screen is initialised, so later refreshes
                ' keep the user's current selections.
                If Not _cfg.IsInitialised Then
                    .DateFromFilterDatePicker.Value = Nothing
                    .DateToFilterDatePicker.Value = Nothing
                    .ConsignmentClientIDFilterComboBox.SelectedValue = Nothing
                    .ServiceTypeIDFilterComboBox.SelectedValue = Nothing
                    .ServiceContractIDFilterComboBox.SelectedValue = Nothing
                    .AssetTypeIDFilterComboBox.SelectedValue = Nothing
                    .AssetModelIDFilterComboBox.SelectedValue = Nothing
                End If
                If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then
                    ' The default range runs from one month before SysDate to SysDate, and only
                    ' when the screen was not opened with a spawn value. AddMonths clamps to the
                    ' last day of the shorter month, and if SysDate is Nothing the conditional
                    ' access leaves both dates as Nothing.
                    .DateFromFilterDatePicker.Value = APSV.SysDate?.AddMonths(-1)
                End If
                If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then
                    .DateToFilterDatePicker.Value = APSV.SysDate
                End If

                FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM = APSV.DataLayer.Client_SimpleList.Get(Nothing, False, False, False, False, False, False, False, False, Nothing)
                If Not FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM, False, False)
                .ConsignmentClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.Client_SimpleList.Fields.CLIENTID, GALROREN.Common.DAL.Silos.Client_SimpleList.Fields.CLIENTNAME)
                FILTER_PANEL_DATA.ServiceTypeID_CACHEITEM = APSV.DataLayer.ServiceType.Get(servicetypeID:=Nothing)
                If Not FILTER_PANEL_DATA.ServiceTypeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ServiceTypeID_CACHEITEM, False, False)
                .ServiceTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ServiceTypeID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.ServiceType.Fields.SERVICETYPEID, GALROREN.Common.DAL.Silos.ServiceType.Fields.SERVICETYPENAME)
                FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = APSV.DataLayer.AssetType_SimpleList.Get(assettypeid:=Nothing)
                If Not FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM, False, False)
                .AssetTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.AssetType_SimpleList.Fields.ASSETTYPEID, GALROREN.Common.DAL.Silos.AssetType_SimpleList.Fields.ASSETTYPENAME)

                ' The service contract list depends on both the client and the service type, so it
                ' is loaded and made editable only when both are selected; otherwise it is cleared
                ' and made read-only. The parent combo boxes are initialised above, before their
                ' values are read here.
                If .ConsignmentClientIDFilterComboBox.SelectedValue IsNot Nothing And .ServiceTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
                    FILTER_PANEL_DATA.ServiceContractID_CACHEITEM = APSV.DataLayer.ServiceContract_SimpleList.Get(servicetypeID:=.ServiceTypeIDFilterComboBox.SelectedValue, clientID:=.ConsignmentClientIDFilterComboBox.SelectedValue)
                    If Not FILTER_PANEL_DATA.ServiceContractID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ServiceContractID_CACHEITEM, False, False)
                    .ServiceContractIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ServiceContractID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.ServiceContract_SimpleList.Fields.SERVICECONTRACTID, GALROREN.Common.DAL.Silos.ServiceContract_SimpleList.Fields.SERVICECONTRACTNAME)
                    .ServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.EDIT
                Else
                    .ServiceContractIDFilterComboBox.SelectedValue = Nothing
                    .ServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.READONLY
                End If
                ' The asset model list is filtered by the selected asset type; with no asset type
                ' selected, the model selection is cleared and locked read-only.
                If .AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
                    FILTER_PANEL_DATA.AssetModelID_CACHEITEM = APSV.DataLayer.AssetModel_SimpleList.Get(assetmodelID:=Nothing, assettypeID:=.AssetTypeIDFilterComboBox.SelectedValue)
                    If Not FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.AssetModelID_CACHEITEM, False, False)
                    .AssetModelIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.AssetModel_SimpleList.Fields.ASSETMODELID, GALROREN.Common.DAL.Silos.AssetModel_SimpleList.Fields.ASSETMODELNAME)
                    .AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.EDIT
                Else
                    .AssetModelIDFilterComboBox.SelectedValue = Nothing
                    .AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.READONLY
                End If
                Finally
                    WFSV.IsSuppressEvents = False
                End Try
                ' This runs after the Finally block, so it is skipped when a list load throws. The
                ' filter button is shown only when the filters pass validation.
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.EDIT
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.NOTVISIBLE
                End If

            End With
        End Sub

        ''' <summary>
        ''' Returns True only when both dates and a consignment client are set and each date lies
        ''' within its own picker's MinValue and MaxValue. The other combo boxes are optional, and
        ''' any missing required value returns False.
        ''' </summary>
        Public Function Filters_IsValid() As Boolean
            With _cfg.Fields
                If Not .DateFromFilterDatePicker.Value Is Nothing AndAlso
                   Not .DateToFilterDatePicker.Value Is Nothing AndAlso
                   Not .ConsignmentClientIDFilterComboBox.SelectedValue Is Nothing Then
                    If .DateFromFilterDatePicker.Value IsNot Nothing AndAlso .DateFromFilterDatePicker.Value < .DateFromFilterDatePicker.MinValue Then Return False
                    If .DateFromFilterDatePicker.Value IsNot Nothing AndAlso .DateFromFilterDatePicker.Value > .DateFromFilterDatePicker.MaxValue Then Return False
                    If .DateToFilterDatePicker.Value IsNot Nothing AndAlso .DateToFilterDatePicker.Value < .DateToFilterDatePicker.MinValue Then Return False
                    If .DateToFilterDatePicker.Value IsNot Nothing AndAlso .DateToFilterDatePicker.Value > .DateToFilterDatePicker.MaxValue Then Return False
                    Return True
                End If
                Return False
            End With
        End Function

    End Class

End Namespace
