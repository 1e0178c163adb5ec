' Loads the data for the stocktake list screen. It fills the filter lists from the data layer,
' checks the date filters, and fetches the grid rows that match the current filter values.
' RefreshMainFilters loads the lookup lists and sets defaults on first load, then enables or
' disables the filter button through Filters_IsValid. Refresh_Grid reads those same filter
' controls and merges any rows held in the grid's error data back into the freshly fetched table
' before rebinding. In Refresh_Grid a failed data call records an abort on the configuration,
' while RefreshMainFilters lets its exceptions propagate after re-enabling events.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common
Imports GALROREN.Common.Helpers

Namespace Stocktake.List

    Public Class DataBinder
        ''' <summary>
        ''' Shared screen configuration, set once in the constructor; it gives access to the
        ''' screen's fields, its initialised state, its spawn parameters and its abort-and-close
        ''' state.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Property IsDirty As Boolean = False

        Public Sub New(configuration As Configuration)
            _cfg = configuration
        End Sub

        ''' <summary>
        ''' Fetches rows using the seven filter values, adds client-side control columns, merges
        ''' error rows, rebinds the grid and sets the grid's dirty flag according to whether error
        ''' rows were merged.
        ''' </summary>
        Public Sub Refresh_Grid()
            With _cfg.Fields
                Try
                    '...run cache item
                    Grid_DATA.CacheItem = APSV.DataLayer.Stocktake_List.Get(.LocationIDFilterComboBox.SelectedValue,
                                                                                        .StocktakeRefFilterTextBox.Value,
                                                                                        .StocktakeTypeIDFilterComboBox.SelectedValue,
                                                                                        .DateFromFilterDatePicker.Value,
                                                                                        .DateToFilterDatePicker.Value,
                                                                                        .ConsignmentClientIDFilterComboBox.SelectedValue,
                                                                                        .StocktakeStatusIDFilterComboBox.SelectedValue)

                    ' A failed fetch becomes a ScreenDataException, so the first Catch passes its
                    ' parameter text and user message to SetAbortAndClose, and the Finally then
                    ' reports the critical error.
                    If Not Grid_DATA.CacheItem.Success Then Throw New Structures.ScreenDataException(Grid_DATA.CacheItem)

                    '...control pemissions
                    .Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Allowed

                    Dim vTable As DataTable = Grid_DATA.CacheItem.Data

                    '...add exra control columns
                    vTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})       'need to default to true when you are adding new rows
                    ' The four flag and text columns are not in the fetched data; the ItemArray
                    ' copies below rely on the error rows having these same columns in the same
                    ' order.
                    vTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    vTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    vTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    vTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                    '...if error data need to manually insert as either an update or new row into the main grid table, as to sustain the users view of edit/new rows
                    If Not .Grid.ErrorData Is Nothing Then
                        ' Collects one text entry for each error row whose StocktakeID no longer
                        ' appears in the fetched data; those rows are reported together in a
                        ' single message box instead of being shown on the grid.
                        Dim vProblemRows As New List(Of String)
                        For Each vErrorRow As DataRow In .Grid.ErrorData.Rows
                            '...try to find matching row in current data view
                            Dim vInsertRowID As Integer? = vErrorRow.Field(Of Integer?)(Fields.Grid_Columns.StocktakeID.ColumnName)

                            ' A null StocktakeID means the row has never been saved, so there is
                            ' nothing to match; it is inserted at index 0 so the new row appears
                            ' at the top with its error state.
                            If vInsertRowID Is Nothing Then
                                '...adding a new row, so just insert new row retaining the error state
                                Dim vNewRow As DataRow = vTable.NewRow
                                vNewRow.ItemArray = vErrorRow.ItemArray
                                vTable.Rows.InsertAt(vNewRow, 0)
                            Else
                                '...in theory we should be able to use Contains() to check the data table instead of looping it, but
                                '   even after overriding Equals it won't return true, so managed resorting to direct class methods.
                                Dim vExistingRows = vTable.Rows.Cast(Of Object).Select(Function(row) DirectCast(row, DataRow)).Where(Function(row) row.Field(Of Integer?)(Fields.Grid_Columns.StocktakeID.ColumnName) = vInsertRowID).Select(Function(row) row)
                                ' Only the first match is overwritten, so StocktakeID is treated
                                ' as unique. Example: an error row with ID 42 and a fetched row 42
                                ' at index 5 means index 5 takes every value of the error row,
                                ' including its error flag and text.
                                If Not vExistingRows.Any Then
                                    '...order row does not exist, it probably was modified by another user so leave error in error message collection
                                    Dim vErrorText As String = vErrorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                    ' The entry holds the ID column name, the ID, and the stored
                                    ' error text from its first '*' onward.
                                    vProblemRows.Add($"{Fields.Grid_Columns.StocktakeID.ColumnName}: {vInsertRowID}{vbNewLine}{vErrorText.Substring(vErrorText.IndexOf("*"c))}{vbNewLine}" & "")
                                Else
                                    '...update existing row in grid
                                    vTable.Rows(vTable.Rows.IndexOf(vExistingRows(0))).ItemArray = vErrorRow.ItemArray
                                End If

                            End If
                        Next

                        If vProblemRows.Count > 0 Then RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine}{vbNewLine}" + $"Rows affected:{vbNewLine}{vbNewLine}" + String.Join(vbNewLine, vProblemRows.ToArray))
                        ' Example: with 3 error rows and 1 missing, 3 > 1, so the error button
                        ' column requires action. With all 3 missing, 3 > 3 is false and the
                        ' button is denied because no error row is on the grid.
                        If .Grid.ErrorData.Rows.Count > vProblemRows.Count Then
                            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Requires_Action
                        Else
                            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Denied
                        End If

                        ' Merged error rows still represent unsaved edits, so the grid stays
                        ' dirty; without error data the freshly loaded grid is clean.
                        .Grid.IsDirty = True
                    Else
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Denied
                        .Grid.IsDirty = False
                    End If

                    ' Cleared before rebinding so a later refresh does not merge the same error
                    ' rows a second time.
                    .Grid.ErrorData = Nothing
                    .Grid.RefreshGrid(vTable)

                    '...apply control permissions
                    .Grid.ControlPermissions.ApplyPermissionType()
                Catch ex As Structures.ScreenDataException
                    _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
                Catch ex As Exception
                    _cfg.SetAbortAndClose(ex)
                Finally
                    ' Runs on success as well; the critical error is shown only when an abort has
                    ' been recorded on the configuration.
                    If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
                End Try
            End With
        End Sub

        ''' <summary>
        ''' Reloads the four filter lookup lists and, on first load, clears the filters and applies
        ''' defaults, then sets the filter button from Filters_IsValid. Any failed lookup throws out
        ''' of this method after events are re-enabled.
        ''' </summary>
        Public Sub RefreshMainFilters()
            With _cfg.Fields
                ' Events stay suppressed while filters are cleared and the lists are filled, so
                ' setting values does not fire change handlers. They are re-enabled once all four
                ' lists are loaded, or when a load fails.
                WFSV.IsSuppressEvents = True
                Try

                ' Filters are cleared only before the screen is initialised; later calls keep the
                ' user's current selections while the lists are reloaded.
                If Not _cfg.IsInitialised Then
                    .StocktakeRefFilterTextBox.Value = Nothing
                    .LocationIDFilterComboBox.SelectedValue = Nothing
                    .StocktakeTypeIDFilterComboBox.SelectedValue = Nothing
                    .ConsignmentClientIDFilterComboBox.SelectedValue = Nothing
                    .StocktakeStatusIDFilterComboBox.SelectedValue = Nothing
                    .DateFromFilterDatePicker.Value = Nothing
                    .DateToFilterDatePicker.Value = Nothing
                End If

                '...build binding list
                FILTER_PANEL_DATA.LocationID_CACHEITEM = APSV.DataLayer.Location.Get
                If Not FILTER_PANEL_DATA.LocationID_CACHEITEM.Success Then Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.LocationID_CACHEITEM)
                .LocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.LocationID_CACHEITEM.Data, DAL.Silos.Location.Fields.LOCATIONID, DAL.Silos.Location.Fields.LOCATIONNAME)
                If Not _cfg.IsInitialised Then
                    ' A spawn call value means the screen was opened with its own parameters, so
                    ' the stored location is not applied. Either way the resulting selection is
                    ' written back to FilterAutoPopulateHelper.LocationID.
                    If Not _cfg.SpawnParameters.HasSpawnCallValue Then .LocationIDFilterComboBox.SelectedValue = Helpers.FilterAutoPopulateHelper.LocationID
                    Helpers.FilterAutoPopulateHelper.LocationID = .LocationIDFilterComboBox.SelectedValue
                End If

                FILTER_PANEL_DATA.StocktakeTypeID_CACHEITEM = APSV.DataLayer.StocktakeType.Get
                If Not FILTER_PANEL_DATA.StocktakeTypeID_CACHEITEM.Success Then Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.StocktakeTypeID_CACHEITEM)
                .StocktakeTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.StocktakeTypeID_CACHEITEM.Data, DAL.Silos.StocktakeType.Fields.STOCKTAKETYPEID, DAL.Silos.StocktakeType.Fields.STOCKTAKETYPENAME)

                FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM = APSV.DataLayer.Client_SimpleList.Get(,,,,,,,,,)
                If Not FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM.Success Then Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM)
                .ConsignmentClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM.Data, DAL.Silos.Client_SimpleList.Fields.CLIENTID, DAL.Silos.Client_SimpleList.Fields.CLIENTNAME)

                FILTER_PANEL_DATA.StocktakeStatusID_CACHEITEM = APSV.DataLayer.StocktakeStatus.Get
                If Not FILTER_PANEL_DATA.StocktakeStatusID_CACHEITEM.Success Then Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.StocktakeStatusID_CACHEITEM)
                Me._cfg.Fields.StocktakeStatusIDFilterComboBox.Initialize(FILTER_PANEL_DATA.StocktakeStatusID_CACHEITEM.Data, DAL.Silos.StocktakeStatus.Fields.STOCKTAKESTATUSID, DAL.Silos.StocktakeStatus.Fields.STOCKTAKESTATUSNAME)
                If Not _cfg.IsInitialised Then
                    ' Status defaults to 1 only on first load without a spawn value; the type and
                    ' client lists get no default selection.
                    If Not _cfg.SpawnParameters.HasSpawnCallValue Then .StocktakeStatusIDFilterComboBox.SelectedValue = 1
                End If

                Finally
                    WFSV.IsSuppressEvents = False
                End Try

                ' Checked after events are re-enabled, so the filter button is allowed only when
                ' both dates are empty or within their pickers' ranges.
                If Me._cfg.DataBinder.Filters_IsValid Then
                    Me._cfg.Fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Allowed
                Else
                    Me._cfg.Fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Denied
                End If
            End With

        End Sub


        ''' <summary>
        ''' Exit Function returns the Boolean default, False, so any date filter outside its
        ''' picker's MinValue to MaxValue range makes the result false. An empty date always passes.
        ''' Example: a From date below MinValue exits at the first check and returns False.
        ''' </summary>
        Public Function Filters_IsValid() As Boolean
            With Me._cfg.Fields
                If (.DateFromFilterDatePicker.Value.HasValue AndAlso .DateFromFilterDatePicker.Value < .DateFromFilterDatePicker.MinValue) OrElse (.DateFromFilterDatePicker.Value.HasValue AndAlso .DateFromFilterDatePicker.Value > .DateFromFilterDatePicker.MaxValue) Then Exit Function
                If (.DateToFilterDatePicker.Value.HasValue AndAlso .DateToFilterDatePicker.Value < .DateToFilterDatePicker.MinValue) OrElse (.DateToFilterDatePicker.Value.HasValue AndAlso .DateToFilterDatePicker.Value > .DateToFilterDatePicker.MaxValue) Then Exit Function
            End With
            Return True
        End Function
    End Class

End Namespace
