Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms.Settings

Namespace SalesOrderLine_OperativeSummary.Details

    ''' <summary>
    ''' Loads the two summary grids and the filter panel for this screen, reading every control
    ''' through _cfg.Fields. The total and subtotal refreshes are the same steps on two grids and
    ''' should be kept in step.
    ''' </summary>
    Public Class DataBinder
        Private ReadOnly _cfg As Configuration
        Public Property IsDirty As Boolean = False

        Public Sub New(configuration As Configuration)
            _cfg = configuration
        End Sub

        Public Sub Refresh_SalesOrderLine_OperativeSummaryTotalGrid()
            Dim f As Fields = _cfg.Fields

            Try

                ' Both grids must be fetched with the same eight filter values, or totals and
                ' subtotals will disagree. The argument order is the data layer's (model, type,
                ' client, operative, contract, role), not the order of the filter panel.
                SalesOrderLine_OperativeSummaryTotalGrid_DATA.CacheItem = APSV.DataLayer.SalesOrderLine_OperativeSummaryTotalList.Get(f.DateFromFilterDatePicker.Value, f.DateToFilterDatePicker.Value, f.AssetModelIDFilterComboBox.SelectedValue, f.AssetTypeIDFilterComboBox.SelectedValue, f.ConsignmentClientIDFilterComboBox.SelectedValue, f.ProcessedByUIDFilterComboBox.SelectedValue, f.ServiceContractIDFilterComboBox.SelectedValue, f.UserRoleIDFilterComboBox.SelectedValue)

                ' A failed fetch ends the refresh here. The catch below flags the screen to abort,
                ' so neither the grid nor its permissions are touched.
                If Not SalesOrderLine_OperativeSummaryTotalGrid_DATA.CacheItem.Success Then Throw New Structures.ScreenDataException(SalesOrderLine_OperativeSummaryTotalGrid_DATA.CacheItem)

                ' This permission only takes effect through ApplyPermissionType after RefreshGrid.
                ' If anything between them throws, it is set but never applied.
                f.SalesOrderLine_OperativeSummaryTotalGrid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                Dim dt As DataTable = SalesOrderLine_OperativeSummaryTotalGrid_DATA.CacheItem.Data

                'IF NOT ALREADY ADDED: ADD COLUMNS THAT ARE USED AS PART OF THE UX AND DO NOT EXIST IN THE DB.

                'Since Is Valid, Is Deleted and Has Changed are normally columns that come from the DB and they are used as part of the UX, we use them as the key to
                ' know if we already went through adding columns. This is necessary because we keep a DataTable in memory after user's initial fetch of record(s), so
                ' on subsequent saves, when this method is called, the columns would already exists hence we ignore this code.
                If dt.Columns.IndexOf(Fields.SalesOrderLine_OperativeSummaryTotalGrid_Columns.COLUMN_ISVALID.ColumnName) = -1 Then dt.Columns.Add(New DataColumn(Fields.SalesOrderLine_OperativeSummaryTotalGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                If dt.Columns.IndexOf(Fields.SalesOrderLine_OperativeSummaryTotalGrid_Columns.COLUMN_ISDELETED.ColumnName) = -1 Then dt.Columns.Add(New DataColumn(Fields.SalesOrderLine_OperativeSummaryTotalGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                If dt.Columns.IndexOf(Fields.SalesOrderLine_OperativeSummaryTotalGrid_Columns.COLUMN_HASCHANGED.ColumnName) = -1 Then dt.Columns.Add(New DataColumn(Fields.SalesOrderLine_OperativeSummaryTotalGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                If dt.Columns.IndexOf(Fields.SalesOrderLine_OperativeSummaryTotalGrid_Columns.COLUMN_ERRORFLAG.ColumnName) = -1 Then dt.Columns.Add(New DataColumn(Fields.SalesOrderLine_OperativeSummaryTotalGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                ' Fresh rows get an empty error text and a False error flag. Only rows merged back
                ' from ErrorData carry real error values.
                If dt.Columns.IndexOf(Fields.SalesOrderLine_OperativeSummaryTotalGrid_Columns.COLUMN_ERRORTEXT.ColumnName) = -1 Then dt.Columns.Add(New DataColumn(Fields.SalesOrderLine_OperativeSummaryTotalGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                'ADD/REMOVE/UPDATE NEW DATA RECEIVED WITH ERROR DATA.

                If f.SalesOrderLine_OperativeSummaryTotalGrid.ErrorData IsNot Nothing Then
                    ' This collects only the error rows whose key is missing from the fresh data.
                    ' Rows without a key are never listed here, because they are always inserted.
                    Dim errorDesc As New List(Of String)

                    'So here we want to do 2 basic things:
                    ' - Add/Replace all new rows that did not already existed.
                    ' - Update all existing rows that exist with the same key as the row in the error data.
                    For Each errorRow As DataRow In f.SalesOrderLine_OperativeSummaryTotalGrid.ErrorData.Rows
                        ' ProcessedByUID is the only key used for matching. A Nothing key means
                        ' the row has no saved record yet.
                        Dim KeyValue As Integer? = errorRow.Field(Of Integer?)(Fields.SalesOrderLine_OperativeSummaryTotalGrid_Columns.ProcessedByUID.ColumnName)

                        If KeyValue.HasValue Then
                            'Here is the tricky part. We need to find an existing 'LIVE'/Current row in the grid that is not available in our error data and update it.
                            Dim dr = From row As DataRow In dt.Rows Where row.Field(Of Integer?)(Fields.SalesOrderLine_OperativeSummaryTotalGrid_Columns.ProcessedByUID.ColumnName) = KeyValue

                            If Not dr.Any Then
                                Dim errorText As String = errorRow.Field(Of String)(Fields.SalesOrderLine_OperativeSummaryTotalGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                ' The error text must contain "*": the message shows the text from
                                ' the first "*" onward. The text must also not be Nothing.
                                errorDesc.Add($"{Fields.SalesOrderLine_OperativeSummaryTotalGrid_Columns.ProcessedByUID.ColumnName}: {KeyValue}{ControlChars.NewLine}{errorText.Substring(errorText.IndexOf("*"c)) + ControlChars.NewLine}")
                            Else
                                'No check of the RowState is done since the row has previously committed and its RowState it Unchanged. Since this is a change from the 
                                'database, we can force it to changed.  This is only triggered if the row is not in the error data.
                                dt.Rows(dt.Rows.IndexOf(dr.ElementAt(0))).ItemArray = errorRow.ItemArray
                            End If

                        Else
                            'The row does not have a Primary Key value (new record). It will always be added.
                            Dim dr As DataRow = dt.NewRow
                            dr.ItemArray = errorRow.ItemArray
                            ' Keyless error rows go to the top of the grid, so the user sees the
                            ' unsaved new records first.
                            dt.Rows.InsertAt(dr, 0)

                        End If

                    Next

                    'In the possibility the row does not exist in the grid anymore (may have been deleted by another user), we must advise the user that the record could not be updated. I would know how to do it
                    'but there are always the possibility that two or more rows matched so the logic is a little bit more complex.  At the minimum, the code below enlist all the rows
                    'that could not be updated due to the fact that the corresponding key values no longer exists in the grid.
                    If errorDesc.Count > 0 Then
                        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{ControlChars.NewLine & ControlChars.NewLine}Rows affected:{ControlChars.NewLine & ControlChars.NewLine}{String.Join(ControlChars.NewLine, errorDesc.ToArray)}")
                    End If

                    ' Worked example: 3 error rows, 2 of them with keys no longer present, gives 3
                    ' > 2. At least one error is visible, so the error button column is shown
                    ' disabled. When every error row was unmatched, there is nothing to show and
                    ' the column is hidden.
                    If f.SalesOrderLine_OperativeSummaryTotalGrid.ErrorData.Rows.Count > errorDesc.Count Then
                        Fields.SalesOrderLine_OperativeSummaryTotalGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled

                    Else
                        Fields.SalesOrderLine_OperativeSummaryTotalGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible

                    End If

                    ' Rows from the failed save are now back in the grid, so the grid must count
                    ' as having unsaved changes.
                    f.SalesOrderLine_OperativeSummaryTotalGrid.IsDirty = True

                Else
                    ' With no error data the grid holds exactly what was fetched, so it is clean
                    ' and needs no error column.
                    Fields.SalesOrderLine_OperativeSummaryTotalGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
                    f.SalesOrderLine_OperativeSummaryTotalGrid.IsDirty = False

                End If

                ' ErrorData is cleared before the grid is redrawn, so a later refresh cannot merge
                ' the same rows a second time. It is cleared only on this path; if anything above
                ' throws, ErrorData is kept.
                f.SalesOrderLine_OperativeSummaryTotalGrid.ErrorData = Nothing
                f.SalesOrderLine_OperativeSummaryTotalGrid.RefreshGrid(dt)
                f.SalesOrderLine_OperativeSummaryTotalGrid.ControlPermissions.ApplyPermissionType()

            Catch ex As Structures.ScreenDataException
                ' The parameter text and user message are passed on from the failed cache item, so
                ' the abort can show what was asked for.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)

            Finally
                ' This runs on every exit from the Try. The critical-error handling fires only
                ' when the abort flag is set.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        ''' <summary>
        ''' This mirrors the total grid refresh above, with the same filters, the same
        ''' ProcessedByUID key and the same error merge rules. Only the data source and the grid
        ''' differ.
        ''' </summary>
        Public Sub Refresh_SalesOrderLine_OperativeSummarySubTotalGrid()
            Dim f As Fields = _cfg.Fields

            Try

                SalesOrderLine_OperativeSummarySubTotalGrid_DATA.CacheItem = APSV.DataLayer.SalesOrderLine_OperativeSummarySubTotalList.Get(f.DateFromFilterDatePicker.Value, f.DateToFilterDatePicker.Value, f.AssetModelIDFilterComboBox.SelectedValue, f.AssetTypeIDFilterComboBox.SelectedValue, f.ConsignmentClientIDFilterComboBox.SelectedValue, f.ProcessedByUIDFilterComboBox.SelectedValue, f.ServiceContractIDFilterComboBox.SelectedValue, f.UserRoleIDFilterComboBox.SelectedValue)

                If Not SalesOrderLine_OperativeSummarySubTotalGrid_DATA.CacheItem.Success Then Throw New Structures.ScreenDataException(SalesOrderLine_OperativeSummarySubTotalGrid_DATA.CacheItem)

                f.SalesOrderLine_OperativeSummarySubTotalGrid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                Dim dt As DataTable = SalesOrderLine_OperativeSummarySubTotalGrid_DATA.CacheItem.Data

                'IF NOT ALREADY ADDED: ADD COLUMNS THAT ARE USED AS PART OF THE UX AND DO NOT EXIST IN THE DB.

                'Since Is Valid, Is Deleted and Has Changed are normally columns that come from the DB and they are used as part of the UX, we use them as the key to
                ' know if we already went through adding columns. This is necessary because we keep a DataTable in memory after user's initial fetch of record(s), so
                ' on subsequent saves, when this method is called, the columns would already exists hence we ignore this code.
                If dt.Columns.IndexOf(Fields.SalesOrderLine_OperativeSummarySubTotalGrid_Columns.COLUMN_ISVALID.ColumnName) = -1 Then dt.Columns.Add(New DataColumn(Fields.SalesOrderLine_OperativeSummarySubTotalGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                If dt.Columns.IndexOf(Fields.SalesOrderLine_OperativeSummarySubTotalGrid_Columns.COLUMN_ISDELETED.ColumnName) = -1 Then dt.Columns.Add(New DataColumn(Fields.SalesOrderLine_OperativeSummarySubTotalGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                If dt.Columns.IndexOf(Fields.SalesOrderLine_OperativeSummarySubTotalGrid_Columns.COLUMN_HASCHANGED.ColumnName) = -1 Then dt.Columns.Add(New DataColumn(Fields.SalesOrderLine_OperativeSummarySubTotalGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                If dt.Columns.IndexOf(Fields.SalesOrderLine_OperativeSummarySubTotalGrid_Columns.COLUMN_ERRORFLAG.ColumnName) = -1 Then dt.Columns.Add(New DataColumn(Fields.SalesOrderLine_OperativeSummarySubTotalGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                If dt.Columns.IndexOf(Fields.SalesOrderLine_OperativeSummarySubTotalGrid_Columns.COLUMN_ERRORTEXT.ColumnName) = -1 Then dt.Columns.Add(New DataColumn(Fields.SalesOrderLine_OperativeSummarySubTotalGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                'ADD/REMOVE/UPDATE NEW DATA RECEIVED WITH ERROR DATA.

                If f.SalesOrderLine_OperativeSummarySubTotalGrid.ErrorData IsNot Nothing Then
                    Dim errorDesc As New List(Of String)

                    'So here we want to do 2 basic things:
                    ' - Add/Replace all new rows that did not already existed.
                    ' - Update all existing rows that exist with the same key as the row in the error data.
                    For Each errorRow As DataRow In f.SalesOrderLine_OperativeSummarySubTotalGrid.ErrorData.Rows
                        Dim KeyValue As Integer? = errorRow.Field(Of Integer?)(Fields.SalesOrderLine_OperativeSummarySubTotalGrid_Columns.ProcessedByUID.ColumnName)

                        If KeyValue.HasValue Then
                            'Here is the tricky part. We need to find an existing 'LIVE'/Current row in the grid that is not available in our error data and update it.
                            Dim dr = From row As DataRow In dt.Rows Where row.Field(Of Integer?)(Fields.SalesOrderLine_OperativeSummarySubTotalGrid_Columns.ProcessedByUID.ColumnName) = KeyValue

                            If Not dr.Any Then
                                Dim errorText As String = errorRow.Field(Of String)(Fields.SalesOrderLine_OperativeSummarySubTotalGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                errorDesc.Add($"{Fields.SalesOrderLine_OperativeSummarySubTotalGrid_Columns.ProcessedByUID.ColumnName}: {KeyValue}{ControlChars.NewLine}{errorText.Substring(errorText.IndexOf("*"c)) + ControlChars.NewLine}")
                            Else
                                'No check of the RowState is done since the row has previously committed and its RowState it Unchanged. Since this is a change from the 
                                'database, we can force it to changed.  This is only triggered if the row is not in the error data.
                                dt.Rows(dt.Rows.IndexOf(dr.ElementAt(0))).ItemArray = errorRow.ItemArray
                            End If

                        Else
                            'The row does not have a Primary Key value (new record). It will always be added.
                            Dim dr As DataRow = dt.NewRow
                            dr.ItemArray = errorRow.ItemArray
                            dt.Rows.InsertAt(dr, 0)

                        End If

                    Next

                    'In the possibility the row does not exist in the grid anymore (may have been deleted by another user), we must advise the user that the record could not be updated. I would know how to do it
                    'but there are always the possibility that two or more rows matched so the logic is a little bit more complex.  At the minimum, the code below enlist all the rows
                    'that could not be updated due to the fact that the corresponding key values no longer exists in the grid.
                    If errorDesc.Count > 0 Then
                        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{ControlChars.NewLine & ControlChars.NewLine}Rows affected:{ControlChars.NewLine & ControlChars.NewLine}{String.Join(ControlChars.NewLine, errorDesc.ToArray)}")
                    End If

                    If f.SalesOrderLine_OperativeSummarySubTotalGrid.ErrorData.Rows.Count > errorDesc.Count Then
                        Fields.SalesOrderLine_OperativeSummarySubTotalGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled

                    Else
                        Fields.SalesOrderLine_OperativeSummarySubTotalGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible

                    End If

                    f.SalesOrderLine_OperativeSummarySubTotalGrid.IsDirty = True

                Else
                    Fields.SalesOrderLine_OperativeSummarySubTotalGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
                    f.SalesOrderLine_OperativeSummarySubTotalGrid.IsDirty = False

                End If

                f.SalesOrderLine_OperativeSummarySubTotalGrid.ErrorData = Nothing
                f.SalesOrderLine_OperativeSummarySubTotalGrid.RefreshGrid(dt)
                f.SalesOrderLine_OperativeSummarySubTotalGrid.ControlPermissions.ApplyPermissionType()

            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)

            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        ''' <summary>
        ''' Rebuilds the filter lists. A failed lookup throws ScreenDataException to the caller; it
        ''' is not caught in this method.
        ''' </summary>
        Public Sub RefreshMainFilters()
            Dim f As Fields = _cfg.Fields

            ' Every value and list set below happens while this flag is on. It is cleared after
            ' all lists are loaded, or when a lookup fails.
            WFSV.IsSuppressEvents = True
            Try

            ' Filters are blanked only on first load. On later calls the current selections are
            ' kept and the lists are reloaded around them.
            If Not _cfg.IsInitialised Then
                f.DateFromFilterDatePicker.Value = Nothing
                f.DateToFilterDatePicker.Value = Nothing
                f.UserRoleIDFilterComboBox.SelectedValue = Nothing
                f.ProcessedByUIDFilterComboBox.SelectedValue = Nothing
                f.ConsignmentClientIDFilterComboBox.SelectedValue = Nothing
                f.AssetTypeIDFilterComboBox.SelectedValue = Nothing
                f.AssetModelIDFilterComboBox.SelectedValue = Nothing
                f.ServiceContractIDFilterComboBox.SelectedValue = Nothing

            End If

            ' On a first load without spawn values, both dates default to the day before SysDate:
            ' a SysDate of day N gives day N-1 for both From and To. If SysDate is Nothing, the
            ' dates stay Nothing and Filters_IsValid returns False.
            If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then f.DateFromFilterDatePicker.Value = APSV.SysDate?.AddDays(-1)
            If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then f.DateToFilterDatePicker.Value = APSV.SysDate?.AddDays(-1)

            'UserRoleID Filter (This is not an 'actual' value - used as a 'Filter By')
            FILTER_PANEL_DATA.UserRoleID_CACHEITEM = APSV.DataLayer.DBUserRole.Get(True, Nothing, True)
            If Not FILTER_PANEL_DATA.UserRoleID_CACHEITEM.Success Then Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.UserRoleID_CACHEITEM)
            f.UserRoleIDFilterComboBox.Initialize(FILTER_PANEL_DATA.UserRoleID_CACHEITEM.Data, DAL.Silos.DBUserRole.Fields.USERROLEID, DAL.Silos.DBUserRole.Fields.USERROLENAME)


            'ConsignmentClientID Filter (This is not an 'actual' value - used as a 'Filter By')
            FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM = APSV.DataLayer.Client_SimpleList.Get(Nothing, False, False, False, False, True, False, False, False, Nothing)
            If Not FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM.Success Then Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM)
            f.ConsignmentClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM.Data, DAL.Silos.Client_SimpleList.Fields.CLIENTID, DAL.Silos.Client_SimpleList.Fields.CLIENTNAME)


            'AssetTypeID Filter (This is not an 'actual' value - used as a 'Filter By')
            FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = APSV.DataLayer.AssetType_SimpleList.Get(Nothing, Nothing)
            If Not FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Success Then Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM)
            f.AssetTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Data, DAL.Silos.AssetType_SimpleList.Fields.ASSETTYPEID, DAL.Silos.AssetType_SimpleList.Fields.ASSETTYPENAME)

            'ProcessedByUID Filter (This is not an 'actual' value - used as a 'Filter By')
            FILTER_PANEL_DATA.ProcessedByUID_CACHEITEM = APSV.DataLayer.DBUser_SimpleList.Get(True, f.UserRoleIDFilterComboBox.SelectedValue, True, False)
            If Not FILTER_PANEL_DATA.ProcessedByUID_CACHEITEM.Success Then Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.ProcessedByUID_CACHEITEM)
            f.ProcessedByUIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ProcessedByUID_CACHEITEM.Data, DAL.Silos.DBUser_SimpleList.Fields.DBUSERID, DAL.Silos.DBUser_SimpleList.Fields.USERINITIALS)

            ' Asset models are listed only for a chosen asset type. With no type, any model
            ' selection is cleared and the combo is disabled, so a model cannot filter on its own.
            If f.AssetTypeIDFilterComboBox.SelectedValue.HasValue Then
                'AssetModelID Filter (This is not an 'actual' value - used as a 'Filter By')
                FILTER_PANEL_DATA.AssetModelID_CACHEITEM = APSV.DataLayer.AssetModel_SimpleList.Get(Nothing, f.AssetTypeIDFilterComboBox.SelectedValue, False)
                If Not FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Success Then Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.AssetModelID_CACHEITEM)
                f.AssetModelIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Data, DAL.Silos.AssetModel_SimpleList.Fields.ASSETMODELID, DAL.Silos.AssetModel_SimpleList.Fields.ASSETMODELNAME)
                f.AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled

            Else
                f.AssetModelIDFilterComboBox.SelectedValue = Nothing
                f.AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled

            End If

            ' Service contracts need both an asset type and a consignment client. If either is
            ' missing, the contract selection is cleared and the combo is disabled.
            If f.AssetTypeIDFilterComboBox.SelectedValue.HasValue And f.ConsignmentClientIDFilterComboBox.SelectedValue.HasValue Then

                'ServiceContractID Filter (This is not an 'actual' value - used as a 'Filter By')
                FILTER_PANEL_DATA.ServiceContractID_CACHEITEM = APSV.DataLayer.ServiceContract_SimpleList.Get(Nothing, f.AssetTypeIDFilterComboBox.SelectedValue, Nothing, f.ConsignmentClientIDFilterComboBox.SelectedValue, False, False, False, False)
                If Not FILTER_PANEL_DATA.ServiceContractID_CACHEITEM.Success Then Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.ServiceContractID_CACHEITEM)
                f.ServiceContractIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ServiceContractID_CACHEITEM.Data, DAL.Silos.ServiceContract_SimpleList.Fields.SERVICECONTRACTID, DAL.Silos.ServiceContract_SimpleList.Fields.SERVICECONTRACTNAME)
                f.ServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled

            Else
                f.ServiceContractIDFilterComboBox.SelectedValue = Nothing
                f.ServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled

            End If


            Finally
                WFSV.IsSuppressEvents = False
            End Try

            ' The filter button is hidden rather than disabled while the filters are invalid. This
            ' check runs after event suppression ends.
            If _cfg.DataBinder.Filters_IsValid Then
                f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
            Else
                f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
            End If

        End Sub

        ''' <summary>
        ''' Both dates must be set and must lie within their own picker's MinValue and MaxValue. The
        ''' two dates are not compared with each other, and the combo filters are not checked at
        ''' all.
        ''' </summary>
        Public Function Filters_IsValid() As Boolean
            Dim f As Fields = _cfg.Fields

            If f.DateFromFilterDatePicker.Value Is Nothing Then Return False

            If f.DateToFilterDatePicker.Value Is Nothing Then Return False

            If f.DateFromFilterDatePicker.Value IsNot Nothing AndAlso f.DateFromFilterDatePicker.Value < f.DateFromFilterDatePicker.MinValue Then Return False
            If f.DateFromFilterDatePicker.Value IsNot Nothing AndAlso f.DateFromFilterDatePicker.Value > f.DateFromFilterDatePicker.MaxValue Then Return False
            If f.DateToFilterDatePicker.Value IsNot Nothing AndAlso f.DateToFilterDatePicker.Value < f.DateToFilterDatePicker.MinValue Then Return False
            If f.DateToFilterDatePicker.Value IsNot Nothing AndAlso f.DateToFilterDatePicker.Value > f.DateToFilterDatePicker.MaxValue Then Return False

            Return True

        End Function


    End Class

End Namespace
