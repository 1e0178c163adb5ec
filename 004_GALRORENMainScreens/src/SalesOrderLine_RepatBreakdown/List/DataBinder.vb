' ReSharper disable once CheckNamespace
Imports GALROREN.Main.Screens.SalesOrderLine_RepatBreakdown.List.Fields
Imports GALROREN.Common
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings

Namespace SalesOrderLine_RepatBreakdown.List
''' <summary>
''' Fills a list screen's filter panel and its main grid from data-layer calls, with every control
''' reached through the shared Configuration's Fields. RefreshMainFilters loads each lookup list
''' with events suppressed, clears or presets selections on first load, and enables the filter
''' button through Filters_IsValid. Refresh_Grid then queries with the current filter values, adds
''' five client-side tracking columns, merges any error rows handed over in Grid.ErrorData, and
''' passes the result to the grid. A failed data call becomes a ScreenDataException; Refresh_Grid
''' catches it and routes it to SetAbortAndClose, while RefreshMainFilters and
''' SalesOrderIDFilterSelector_SetDisplayValue let it reach their caller.
''' </summary>
Public Class DataBinder

    ''' <summary>
    ''' Shared screen configuration: supplies the controls (Fields), the first-load flag, the spawn
    ''' parameters and the abort-and-close state read in Refresh_Grid's Finally block.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)
        _cfg = configuration
    End Sub

    Public Sub Refresh_Grid()
        Dim ctrl = _cfg.Fields

        Try
            ' Eleven filter values are passed in a fixed order; SalesOrderID comes from a plain
            ' field rather than a control. The result is kept in Grid_DATA.CacheItem, so it is
            ' readable outside this method.
            Grid_DATA.CacheItem = APSV.DataLayer.SalesOrderLine_RepatList.Get(ctrl.AssetSerialNoFilterTextBox.Value, ctrl.AssetTypeIDFilterComboBox.SelectedValue, ctrl.CompositeOwnerClientIDFilterComboBox.SelectedValue, ctrl.LocationIDFilterComboBox.SelectedValue, ctrl.RepatAssetStatusIDFilterComboBox.SelectedValue, ctrl.SalesOrderID, ctrl.ConsignmentClientIDFilterComboBox.SelectedValue, ctrl.ModelGroupIDFilterComboBox.SelectedValue, ctrl.ReturnReasonIDFilterComboBox.SelectedValue, ctrl.DestructionApprovedFromDateFilterDatePicker.Value, ctrl.DestructionApprovedToDateFilterDatePicker.Value)
            ' An unsuccessful result is thrown with the cache item itself, so the catch below can
            ' pass its parameter text and user message on to SetAbortAndClose.
            If Not Grid_DATA.CacheItem.Success Then Throw New Structures.ScreenDataException(Grid_DATA.CacheItem)

            ' The runtime permission is only set here; it takes effect when ApplyPermissionType
            ' runs after the grid is refreshed.
            ctrl.Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled

            ' The columns added next exist only on the client side: a new row defaults to valid,
            ' not deleted, unchanged, no error flag and an empty error text. Error rows are copied
            ' below by ItemArray, column by column, so this table must end up with the same
            ' columns in the same order as those rows.
            Dim grid_DataTable = Grid_DATA.CacheItem.Data


            'Used to persist the new row from the Error Grid to the actual Grid (so that it survives row movement, and new row added after still results in a Validate/'tick column turning green)
            'We have a bit of complexity here, in that we are swapping out rows in the Grid, rather than the full Grid DataTable. Note this is only valid as we refresh everything, each time the Grid refreshes.

            grid_DataTable.Columns.Add(New DataColumn(Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) _
                       With {.DefaultValue = True})
            grid_DataTable.Columns.Add(New DataColumn(Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) _
                       With {.DefaultValue = False})
            grid_DataTable.Columns.Add(New DataColumn(Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) _
                       With {.DefaultValue = False})
            grid_DataTable.Columns.Add(New DataColumn(Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) _
                       With {.DefaultValue = False})
            grid_DataTable.Columns.Add(New DataColumn(Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) _
                       With {.DefaultValue = ""})


            ' Error rows are merged into the freshly fetched table, so the user sees them
            ' alongside the current database rows.
            If ctrl.Grid.ErrorData IsNot Nothing Then
                'Picks up where the parent form has passed a Grid (with  Error Rows) to the Child form (via Validate Multiple)

                Dim formerLoadError = New List(Of String)

                For Each row As DataRow In ctrl.Grid.ErrorData.Rows

                    ' A null ID marks a row that was never saved; a non-null ID is matched against
                    ' the fetched rows.
                    Dim SalesOrderLineID As Integer? = row.Field(Of Integer?)(Grid_Columns.SalesOrderLineID.ColumnName)

                    If SalesOrderLineID IsNot Nothing Then
                        ' The query is lazy and runs again for Any and for rowToReplace(0).
                        ' Comparing two Integer? values gives Nothing when either is null, and
                        ' Where treats that as no match, so fetched rows with a null ID are never
                        ' replaced.
                        Dim rowToReplace = (From row2 As DataRow In grid_DataTable.Rows
                                            Let row3 As DataRow = row2
                                            Where row2.Field(Of Integer?)(Grid_Columns.SalesOrderLineID.ColumnName) = SalesOrderLineID
                                            Select row3)

                        'No longer valid (probably deleted from DB _since_ Validate took place)
                        If rowToReplace.Any = False Then
                            ' Builds one entry of the message shown below. For ID 42 with error
                            ' text "Bad row *Qty required" the entry is "SalesOrderLineID: 42", a
                            ' line break, then "*Qty required" and a line break; with no asterisk
                            ' or a null text only the ID line appears.
                            Dim txt = row.Field(Of String)(Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                            formerLoadError.Add($"{Grid_Columns.SalesOrderLineID.ColumnName}: {SalesOrderLineID}{vbCrLf}{If(txt IsNot Nothing AndAlso txt.IndexOf("*"c) >= 0, txt.Substring(txt.IndexOf("*"c)) & vbCrLf, "")}")
                        Else
                            'replace row in _internal_ DataTable (not that internal DT is ever assigned to _external_ DT after Grid load; the external _is_ assigned but _never_ sees _internal_ updates)
                            grid_DataTable.Rows(grid_DataTable.Rows.IndexOf(rowToReplace(0))).ItemArray = row.ItemArray
                        End If
                    Else
                        'If SalesOrderLineID is blank, the row has not been saved yet (SalesOrderLineID is the Primary key). Insert a copy at the top of the grid.
                        Dim newDRfromBin = grid_DataTable.NewRow()
                        ' The copied values go into a row created by this table, so the row
                        ' carries this table's columns before it is inserted.
                        newDRfromBin.ItemArray = row.ItemArray
                        ' Each unsaved row goes to index 0, so these rows sit above the fetched
                        ' rows, and several of them end up in the reverse of their order in
                        ' ErrorData.
                        grid_DataTable.Rows.InsertAt(newDRfromBin, 0)

                    End If
                Next

                ' Shown only when at least one saved error row had no matching fetched row.
                If formerLoadError.Count > 0 Then
                    MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, formerLoadError.ToArray)}")
                End If

                ' Compares the error rows that reached the grid with those dropped. With 3 error
                ' rows and 1 dropped, the error button column becomes ReadOnly; with 3 rows and
                ' all 3 dropped, it becomes Disabled. This changes the shared column definition,
                ' not a single row.
                If ctrl.Grid.ErrorData.Rows.Count > formerLoadError.Count Then 'formatting fix, better ideas welcome
                    Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
                Else
                    Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                End If

                ' Merged error rows are unsaved edits, so the grid is marked dirty even though the
                ' data was just loaded.
                ctrl.Grid.IsDirty = True
            Else
                'Nothing to do if the Grid has no errors
                Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                ctrl.Grid.IsDirty = False
                'need this line as DataBinder may not know if it's dirty (eg. the previous grid may have been dirty and this may be a refresh that Is triggered from the Grid cancel, due to (non EF) table delete reversal. Never mind that there were no errors on the other grid then.
            End If

            ctrl.Grid.ErrorData = Nothing 'this ensures we set the DataBinder.IsDirty flag on retries (where errors are identically appearing on the Grid, so no change event fires

            ' The grid receives the merged table, so its contents match this DataTable, including
            ' the inserted and replaced rows.
            ctrl.Grid.RefreshGrid(grid_DataTable)

            ctrl.Grid.ControlPermissions.ApplyPermissionType()

        Catch curEx As Structures.ScreenDataException
            ' Screen data errors keep their message, parameter text and user message; any other
            ' exception is passed as it stands.
            _cfg.SetAbortAndClose(curEx, curEx.Message, curEx.ParameterText, curEx.UserErrorMessage)

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)

        Finally
            ' Runs after success and after failure alike; the critical-error path starts only when
            ' the shared abort flag is set.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    Public Sub RefreshMainFilters()
        Dim ctrl = _cfg.Fields

        ' Selected values and combo lists change while this flag is on; it is turned off again
        ' once the sales order text has been set.
        WFSV.IsSuppressEvents = True

        ' On first load every filter, including SalesOrderID and both dates, is cleared before any
        ' presets are applied.
        If Not _cfg.IsInitialised Then
            ctrl.CompositeOwnerClientIDFilterComboBox.SelectedValue = Nothing
            ctrl.RepatAssetStatusIDFilterComboBox.SelectedValue = Nothing
            ctrl.ReturnReasonIDFilterComboBox.SelectedValue = Nothing
            ctrl.AssetTypeIDFilterComboBox.SelectedValue = Nothing
            ctrl.ModelGroupIDFilterComboBox.SelectedValue = Nothing
            ctrl.AssetSerialNoFilterTextBox.Value = Nothing
            ctrl.LocationIDFilterComboBox.SelectedValue = Nothing
            ctrl.ConsignmentClientIDFilterComboBox.SelectedValue = Nothing
            ctrl.SalesOrderID = Nothing
            ctrl.DestructionApprovedFromDateFilterDatePicker.Value = Nothing
            ctrl.DestructionApprovedToDateFilterDatePicker.Value = Nothing
        End If


        ' Each lookup follows the same steps: fetch into FILTER_PANEL_DATA, throw if the fetch
        ' failed, then initialise the combo with the data, its value field and its display field.
        ' Nothing here catches the exception.
        FILTER_PANEL_DATA.CompositeOwnerClientID_CACHEITEM = APSV.DataLayer.Client_OwnerInclIndustryList.Get(False)
        If Not FILTER_PANEL_DATA.CompositeOwnerClientID_CACHEITEM.Success Then Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.CompositeOwnerClientID_CACHEITEM)
        ctrl.CompositeOwnerClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.CompositeOwnerClientID_CACHEITEM.Data, DAL.Silos.Client_OwnerInclIndustryList.Fields.CLIENTID, DAL.Silos.Client_OwnerInclIndustryList.Fields.CLIENTNAME)
        ' The owner client is preset from the spawn parameters only on first load and only when a
        ' spawn value exists.
        If _cfg.IsInitialised = False Then
            If _cfg.SpawnParameters.HasSpawnCallValue Then
                ctrl.CompositeOwnerClientIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.CompositeOwnerClientID
            End If
        End If


        FILTER_PANEL_DATA.RepatAssetStatusID_CACHEITEM = APSV.DataLayer.RepatAssetStatus.Get
        If Not FILTER_PANEL_DATA.RepatAssetStatusID_CACHEITEM.Success Then Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.RepatAssetStatusID_CACHEITEM)
        ctrl.RepatAssetStatusIDFilterComboBox.Initialize(FILTER_PANEL_DATA.RepatAssetStatusID_CACHEITEM.Data, DAL.Silos.RepatAssetStatus.Fields.REPATASSETSTATUSID, DAL.Silos.RepatAssetStatus.Fields.REPATASSETSTATUSNAME)


        FILTER_PANEL_DATA.ReturnReasonID_CACHEITEM = APSV.DataLayer.ReturnReason.Get()
        If Not FILTER_PANEL_DATA.ReturnReasonID_CACHEITEM.Success Then Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.ReturnReasonID_CACHEITEM)
        ctrl.ReturnReasonIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ReturnReasonID_CACHEITEM.Data, DAL.Silos.ReturnReason.Fields.RETURNREASONID, DAL.Silos.ReturnReason.Fields.RETURNREASONNAME)

        FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = APSV.DataLayer.AssetType_SimpleList.Get()
        If Not FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Success Then Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM)
        ctrl.AssetTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Data, DAL.Silos.AssetType_SimpleList.Fields.ASSETTYPEID, DAL.Silos.AssetType_SimpleList.Fields.ASSETTYPENAME)


        FILTER_PANEL_DATA.LocationID_CACHEITEM = APSV.DataLayer.Location.Get()
        If Not FILTER_PANEL_DATA.LocationID_CACHEITEM.Success Then Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.LocationID_CACHEITEM)
        ctrl.LocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.LocationID_CACHEITEM.Data, DAL.Silos.Location.Fields.LOCATIONID, DAL.Silos.Location.Fields.LOCATIONNAME)
        ' Without a spawn value, the location is restored from FilterAutoPopulateHelper. Either
        ' way the current selection is written back to it; with a spawn value that is the Nothing
        ' set above.
        If _cfg.IsInitialised = False Then
            If _cfg.SpawnParameters.HasSpawnCallValue = False Then
                ctrl.LocationIDFilterComboBox.SelectedValue = Helpers.FilterAutoPopulateHelper.LocationID
            End If
            Helpers.FilterAutoPopulateHelper.LocationID = ctrl.LocationIDFilterComboBox.SelectedValue
        End If


        FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM = APSV.DataLayer.Client_SimpleList.Get()
        If Not FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM.Success Then Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM)
        ctrl.ConsignmentClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM.Data, DAL.Silos.Client_SimpleList.Fields.CLIENTID, DAL.Silos.Client_SimpleList.Fields.CLIENTNAME)


        ' Model groups are fetched only when both asset type and owner client are selected, since
        ' both are passed to the query. Otherwise the selection is cleared and the combo is made
        ' read-only through its dependency permission.
        If ctrl.AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing And ctrl.CompositeOwnerClientIDFilterComboBox.SelectedValue IsNot Nothing Then
            FILTER_PANEL_DATA.ModelGroupID_CACHEITEM = APSV.DataLayer.ModelGroup.Get(, , ctrl.AssetTypeIDFilterComboBox.SelectedValue, ctrl.CompositeOwnerClientIDFilterComboBox.SelectedValue, False)
            If Not FILTER_PANEL_DATA.ModelGroupID_CACHEITEM.Success Then Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.ModelGroupID_CACHEITEM)
            ctrl.ModelGroupIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ModelGroupID_CACHEITEM.Data, DAL.Silos.ModelGroup.Fields.MODELGROUPID, DAL.Silos.ModelGroup.Fields.MODELGROUPNAME)
            ctrl.ModelGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
        Else
            ctrl.ModelGroupIDFilterComboBox.SelectedValue = Nothing
            ctrl.ModelGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
        End If

        ' May throw the same way as the lookups above, while events are still suppressed.
        SalesOrderIDFilterSelector_SetDisplayValue()

        WFSV.IsSuppressEvents = False

        ' Checked after events are switched back on. The filter button's modal permission follows
        ' the date-range check.
        If _cfg.DataBinder.Filters_IsValid = True Then
            ctrl.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
        Else
            ctrl.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
        End If
    End Sub

    Public Function Filters_IsValid() As Boolean

        With _cfg.Fields

            ' Each picker's value is checked only against that picker's own MinValue and MaxValue;
            ' the From and To dates are not compared with each other.
            If .DestructionApprovedFromDateFilterDatePicker.Value < .DestructionApprovedFromDateFilterDatePicker.MinValue Then Return False
            If .DestructionApprovedFromDateFilterDatePicker.Value > .DestructionApprovedFromDateFilterDatePicker.MaxValue Then Return False

            If .DestructionApprovedToDateFilterDatePicker.Value < .DestructionApprovedToDateFilterDatePicker.MinValue Then Return False
            If .DestructionApprovedToDateFilterDatePicker.Value > .DestructionApprovedToDateFilterDatePicker.MaxValue Then Return False


            Return True

        End With
    End Function

    Public Sub SalesOrderIDFilterSelector_SetDisplayValue()
        Dim ctrl = _cfg.Fields

        ' Looks up the sales order by ID and shows the full name from the first returned row. No
        ' ID or an empty result clears the selector, and a failed lookup throws.
        If ctrl.SalesOrderID IsNot Nothing Then
            Dim salesOrderSearchData = APSV.DataLayer.SalesOrder_Search.Get(, Nothing, ctrl.SalesOrderID)
            If Not salesOrderSearchData.Success Then Throw New Structures.ScreenDataException(salesOrderSearchData)
            If Not salesOrderSearchData.IsEmpty Then
                ctrl.SalesOrderIDFilterSelector.Value = salesOrderSearchData.Data.Rows(0).Field(Of String)(DAL.Silos.SalesOrder_Search.Fields.SALESORDERFULLNAME)
            Else
                ctrl.SalesOrderIDFilterSelector.Value = Nothing
            End If
        Else
            ctrl.SalesOrderIDFilterSelector.Value = Nothing
        End If
    End Sub

End Class
End Namespace
