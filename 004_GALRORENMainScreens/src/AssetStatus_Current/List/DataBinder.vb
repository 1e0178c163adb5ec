Imports RalnoRo.WinForms.Controls
Imports GALROREN.Common.DAL.Silos

Namespace AssetStatus_Current.List

''' <summary>
''' Binds the current asset status grid and its filter panel through the fields held by the
''' Configuration. Errors are recorded on that Configuration and passed to
''' MainForm.ScreenCriticalError.
''' </summary>
Public Class DataBinder

    Private ReadOnly _cfg As Configuration
    Public Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)
        _cfg = configuration
    End Sub


    ''' <summary>
    ''' Reads the current filters and data-binds the AssetStatus grid.
    ''' On error, makes the error (or the lack of an error message in the form of a customised exception) known in:
    ''' -Configuration.ErrorMessage
    ''' -Configuration.ErrorParameterName
    ''' -Configuration.AbortAndClose
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Refresh_Grid()

        With _cfg.Fields
            Try
                'Read filter arguments and store in Grid CacheItem
                Grid_DATA.CacheItem =
                Common.Helpers.APSV.DataLayer.AssetStatus_CurrentList.Get(
                        .AssetStatusIDFilterComboBox.SelectedValue,
                        .AssetTypeIDFilterComboBox.SelectedValue,
                        .ConsignmentClientIDFilterComboBox.SelectedValue,
                        .OwnerClientIDFilterComboBox.SelectedValue,
                        .IsNotPendingDeliveryFilterCheckBox.IsChecked.Value,
                        .ServiceTypeIDFilterComboBox.SelectedValue,
                        .ConsignmentArrivalFromDateFilterDatePicker.Value,
                        .ConsignmentArrivalToDateFilterDatePicker.Value,
                        .ProcessingCompleteFromDateFilterDatePicker.Value,
                        .ProcessingCompleteToDateFilterDatePicker.Value,
                        .AssetModelIDFilterComboBox.SelectedValue,
                        .ManufacturerIDFilterComboBox.SelectedValue
                        )

                'Did the command complete successfully
                If Not Grid_DATA.CacheItem.Success Then Throw New Common.Structures.ScreenDataException(Grid_DATA.CacheItem, False, False)

                'Load Grid
                .Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled  'need to reset this
                ' The columns below must exist before the ErrorData rows are copied in. A
                ' DataRow.ItemArray holding more values than the table has columns throws an
                ' ArgumentException.
                Dim DataTable = Grid_DATA.CacheItem.Data
                '--- Initialise ControlItem columns
                'Is the row valid:
                DataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                'Is the row deleted:
                DataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                'Flag that the row has changed since the Grid was populated (or last applied):
                DataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                'Error flag and associated error text (if there is an error) - columns are initialised here as the processing is done later:
                DataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                ' Defaults to an empty string rather than DBNull, so a freshly loaded row carries
                ' no error text.
                DataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                ''--- Revert any modified rows of the grid to their previous error state (if there is an ErrorData table
                '   (including ControlItems MUST be the last part of this process)
                If .Grid.ErrorData IsNot Nothing Then
                    'An ErrorData table exists 
                    'Set up a bucket for any rows whose source rows no longer exist
                    Dim rowsWithNoSource As List(Of String) = New List(Of String)
                    ' Each saved error row is either laid back over its reloaded grid row, matched
                    ' on AssetStatusID, or re-inserted as a new row.
                    For Each row As DataRow In .Grid.ErrorData.Rows
                        'Get the (unique cross-grid) identifying field:
                        Dim fldForThisRow_AssetStatusID = row.Field(Of Integer?)(Fields.Grid_Columns.AssetStatusID.ColumnName)
                        ' A null AssetStatusID marks a row the user added and that was never
                        ' saved, so it can have no match in the reloaded data.
                        If fldForThisRow_AssetStatusID.HasValue Then
                            'POPULATED Primary Key (i.e an existing grid row that is being updated)
                            'Get the grid row that matches the error row
                            Dim matchingGridRow = (From gridRow In DataTable.Rows.Cast(Of Object)() _
                                                   Let r As DataRow = CType(gridRow, DataRow)
                                                   Where r.Field(Of Integer?)(Fields.Grid_Columns.AssetStatusID.ColumnName) = fldForThisRow_AssetStatusID _
                                                   Select r)
                            ' matchingGridRow is a deferred query. Any and ElementAt(0) each scan
                            ' DataTable again, and only the first match is used.
                            If Not matchingGridRow.Any Then
                                'No match - strange, but may occur if the row has been deleted (from grid and underlying table) or changed (indirectly) by another user
                                'Make a note of this row
                                Dim errorText As String = row.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                ' For ID 42 with error text "Save failed *Name required", the
                                ' entry is "<AssetStatusID column name>: 42", a line feed, then
                                ' "*Name required" and a line feed.
                                rowsWithNoSource.Add(String.Format("{0}: {1}{2}{3}", Fields.Grid_Columns.AssetStatusID.ColumnName,
                                                              fldForThisRow_AssetStatusID,
                                                              vbLf,
                                                              If(errorText IsNot Nothing AndAlso errorText.IndexOf("*"c) >= 0, errorText.Substring(errorText.IndexOf("*"c)) & vbLf, "")))
                            Else
                                'Match
                                'Restore the row to its previous (error) state by copying from the ErrorData table
                                DataTable.Rows.Item(DataTable.Rows.IndexOf(matchingGridRow.ElementAt(0))).ItemArray = row.ItemArray
                            End If
                        Else
                            'UNPOPULATED primary key (i.e an existing grid row that has yet to be added)
                            'Restore the row to its previous (error) state by copying from the ErrorData table
                            '(because this row was added to the data table array in memory but not included in the Grid.Rows array, 
                            'all error processing information will be lost as the call to .RefreshGrid() regenerates the Grid.Rows array from the data table array in memory)
                            'Basically, we create new data table row ...
                            Dim userAddedRow As DataRow = DataTable.NewRow
                            'Copy the data from the ErrorData row to the new data table row ...
                            userAddedRow.ItemArray = row.ItemArray
                            'Insert a new row (with the contents of the copied ErrorData row) into the data table array in memory ...
                            DataTable.Rows.InsertAt(userAddedRow, 0)

                        End If
                    Next
                    ' All unmatched rows are reported together in one message once the loop has
                    ' finished, not one box per row.
                    If rowsWithNoSource.Count > 0 Then RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbLf & vbLf, vbLf & vbLf, String.Join(vbLf, rowsWithNoSource.ToArray)), False)
                    ''--- Set .Grid.IsDerty and the dirty (error) image of the row AFTER processing ALL error rows and THEN refreshing thew Grid
                    If .Grid.ErrorData.Rows.Count > rowsWithNoSource.Count Then
                        'A row error is recorded, so enable the Error Message button
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
                    Else
                        ' Every error row lacked a source, so there is no error text to open.
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
                    End If
                    ' Set whenever ErrorData existed, even if every one of its rows was unmatched.
                    .Grid.IsDirty = True   'makes Saves available for error rows
                Else
                    'No error data table for this grid, so make the Error Message grid column invisible.
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
                    ' With no ErrorData, the reloaded grid starts clean.
                    .Grid.IsDirty = False
                End If

                ''--- Refresh Grid
                'Once all ErrorData and ControlItems have been refreshed in the DataTable, refresh the Grid and apply permissions:
                .Grid.ErrorData = Nothing
                ' ErrorData was cleared just above, so these rows are restored once. A later
                ' refresh restores them only if ErrorData is set again.
                .Grid.RefreshGrid(Grid_DATA.CacheItem.Data, Nothing) 'this call ReSORTS the DataTable if necessary 
                'Make Grid permissions work in screen (without this, permissions set in 'Refresh_Grid' do not work in screen - WHY?):
                .Grid.ControlPermissions.ApplyPermissionType()  'need to reset on all Refresh_Grid

            Catch ex As Common.Structures.ScreenDataException
                ' Carries the data-layer failure and its user message to the Configuration, so the
                ' Finally block ends the screen.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                ' Any other exception also marks the screen for abort and close.
                _cfg.SetAbortAndClose(ex)
            Finally
                ' This also runs when nothing was thrown, so an abort flag already set on the
                ' Configuration still ends the screen.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End With

    End Sub


    ''' <summary>Load (on startup and refresh) and apply default values to the filtering controls.</summary>
    Public Sub RefreshMainFilters()
        ' No handler is present here: a ScreenDataException from any data load below reaches the
        ' caller.
        With _cfg.Fields

            'Set the completion properties of the filter panel so that any change-event handlers within this sub are suppressed:
            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True

            ' Filters are cleared only on the first load. A later refresh keeps the user's
            ' selections and reloads only the dropdown lists.
            If Not _cfg.IsInitialised Then
                .AssetStatusIDFilterComboBox.SelectedValue = Nothing
                .AssetTypeIDFilterComboBox.SelectedValue = Nothing
                .AssetModelIDFilterComboBox.SelectedValue = Nothing
                .ManufacturerIDFilterComboBox.SelectedValue = Nothing
                .ConsignmentClientIDFilterComboBox.SelectedValue = Nothing
                .OwnerClientIDFilterComboBox.SelectedValue = Nothing
                .ServiceTypeIDFilterComboBox.SelectedValue = Nothing
                .ConsignmentArrivalFromDateFilterDatePicker.Value = Nothing
                .ConsignmentArrivalToDateFilterDatePicker.Value = Nothing
                .ProcessingCompleteFromDateFilterDatePicker.Value = Nothing
                .ProcessingCompleteToDateFilterDatePicker.Value = Nothing
                .IsNotPendingDeliveryFilterCheckBox.IsChecked = False
            End If


            'Populate the data of the filter dropdown
            FILTER_PANEL_DATA.AssetStatusID_CACHEITEM = Common.Helpers.APSV.DataLayer.AssetStatus.Get(Nothing, False, False, False, True, False, False, False)
            ' A failed load throws with its CacheItem before the dropdown is initialised, so a
            ' control is never bound to a failed result.
            If Not FILTER_PANEL_DATA.AssetStatusID_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.AssetStatusID_CACHEITEM, False, False)
            .AssetStatusIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetStatusID_CACHEITEM.Data, AssetStatus.Fields.ASSETSTATUSID, AssetStatus.Fields.ASSETSTATUSNAME)


            FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = Common.Helpers.APSV.DataLayer.AssetType_SimpleList.Get(Nothing, Nothing)
            If Not FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM, False, False)
            .AssetTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Data, AssetType_SimpleList.Fields.ASSETTYPEID, AssetType_SimpleList.Fields.ASSETTYPENAME)

            FILTER_PANEL_DATA.ManufacturerID_CACHEITEM = Common.Helpers.APSV.DataLayer.Manufacturer.Get()
            If Not FILTER_PANEL_DATA.ManufacturerID_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ManufacturerID_CACHEITEM, False, False)
            .ManufacturerIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ManufacturerID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.Manufacturer.Fields.MANUFACTURERID, GALROREN.Common.DAL.Silos.Manufacturer.Fields.MANUFACTURERNAME)

            FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM = Common.Helpers.APSV.DataLayer.Client_SimpleList.Get(Nothing, False, True, False, False, False, False, False, False, Nothing)
            If Not FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM, False, False)
            .ConsignmentClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM.Data, Client_SimpleList.Fields.CLIENTID, Client_SimpleList.Fields.CLIENTNAME)

            FILTER_PANEL_DATA.OwnerClientID_CACHEITEM = Common.Helpers.APSV.DataLayer.Client_OwnerList.Get(False, True, Nothing, Nothing)
            If Not FILTER_PANEL_DATA.OwnerClientID_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.OwnerClientID_CACHEITEM, False, False)
            .OwnerClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.OwnerClientID_CACHEITEM.Data, Client_OwnerList.Fields.CLIENTID, Client_OwnerList.Fields.CLIENTNAME)

            FILTER_PANEL_DATA.ServiceTypeID_CACHEITEM = Common.Helpers.APSV.DataLayer.ServiceType_All.Get()
            If Not FILTER_PANEL_DATA.ServiceTypeID_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ServiceTypeID_CACHEITEM, False, False)
            .ServiceTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ServiceTypeID_CACHEITEM.Data, ServiceType_All.Fields.SERVICETYPEID, ServiceType_All.Fields.SERVICETYPEFULLNAME)

            If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then
                .IsNotPendingDeliveryFilterCheckBox.IsChecked = False
            End If

            'AssetModel:
            If .AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
                ' The model list depends on the selected asset type and is read after the type
                ' dropdown is reloaded. On the first load the type was cleared above, so the model
                ' filter starts read-only.
                FILTER_PANEL_DATA.AssetModelID_CACHEITEM = Common.Helpers.APSV.DataLayer.AssetModel_SimpleList.Get(Nothing, .AssetTypeIDFilterComboBox.SelectedValue, False)
                If Not FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.AssetModelID_CACHEITEM, False, False)
                .AssetModelIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Data, AssetModel_SimpleList.Fields.ASSETMODELID, AssetModel_SimpleList.Fields.ASSETMODELNAME)
                .AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
            Else
                ' Clearing the model keeps a stale model out of the AssetModelID argument that
                ' Refresh_Grid passes with no type selected.
                .AssetModelIDFilterComboBox.SelectedValue = Nothing
                .AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
            End If
            'END AssetModel

            'APPLY FILTER BUTTON

            'Re-Enable the FilterPanelFilterButton if the filters are all valid
            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False  'needed for FilterPanelFilterButton value to be correct (i.e. YES, single click for Re-Enable)
            ' When any filter date is out of range, the button is hidden rather than disabled.
            If _cfg.DataBinder.Filters_IsValid Then
                'Re-enable the Filter PANEL button
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
            Else
                'Hide the Filter PANEL button
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
            End If

        End With
    End Sub


    ''' <summary>Returns True if valid, or False if a filter date is outside its allowed range</summary>
    Public Function Filters_IsValid() As Boolean
        ' Each picker is checked only against its own MinValue and MaxValue. A From date later
        ' than its matching To date is not checked here.
        With _cfg.Fields
            If .ConsignmentArrivalFromDateFilterDatePicker.Value < .ConsignmentArrivalFromDateFilterDatePicker.MinValue Then Return False
            If .ConsignmentArrivalFromDateFilterDatePicker.Value > .ConsignmentArrivalFromDateFilterDatePicker.MaxValue Then Return False
            If .ConsignmentArrivalToDateFilterDatePicker.Value < .ConsignmentArrivalToDateFilterDatePicker.MinValue Then Return False
            If .ConsignmentArrivalToDateFilterDatePicker.Value > .ConsignmentArrivalToDateFilterDatePicker.MaxValue Then Return False
            If .ProcessingCompleteFromDateFilterDatePicker.Value < .ProcessingCompleteFromDateFilterDatePicker.MinValue Then Return False
            If .ProcessingCompleteFromDateFilterDatePicker.Value > .ProcessingCompleteFromDateFilterDatePicker.MaxValue Then Return False
            If .ProcessingCompleteToDateFilterDatePicker.Value < .ProcessingCompleteToDateFilterDatePicker.MinValue Then Return False
            If .ProcessingCompleteToDateFilterDatePicker.Value > .ProcessingCompleteToDateFilterDatePicker.MaxValue Then Return False

        End With
        ' All eight bounds checks passed.
        Return True
    End Function

End Class
End Namespace
