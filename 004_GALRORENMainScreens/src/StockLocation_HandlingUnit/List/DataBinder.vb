' Loads the filter panel and the result grid for a stock location list screen, using the controls
' and state held in the shared configuration. RefreshMainFilters reloads the combo box sources
' and, on the first load only, applies default filter values while events are suppressed. It then
' shows or hides the filter button through Filters_IsValid. Refresh_Grid passes the current filter
' values to the data layer, adds grid-management columns and merges back error rows the grid kept
' from an earlier attempt before rebinding. A failed data-layer result becomes a
' ScreenDataException, which is turned into an abort-and-close on the configuration and reported
' as a critical screen error.
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Utils
Imports System.Linq

Namespace StockLocation_HandlingUnit.List
    Public Class DataBinder
        ''' <summary>
        ''' Shared screen configuration that supplies the filter and grid controls, the
        ''' initialisation and spawn flags, and the abort state that every method here reads or
        ''' sets.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        Public Property IsDirty As Boolean = False

#Region " Constructor "

        Public Sub New(ByVal configuration As Configuration)
            _cfg = configuration
        End Sub

#End Region

        ''' <summary>
        ''' The filter controls must already be populated (normally by RefreshMainFilters), because
        ''' their current values become the query arguments.
        ''' </summary>
        Public Sub Refresh_Grid()
            With _cfg.Fields
                Try
                    ' The result is stored in Grid_DATA.CacheItem and not only in a local, so the
                    ' data the grid is bound to stays available through that member after this
                    ' method returns.
                    Grid_DATA.CacheItem = APSV.DataLayer.StockLocation_HandlingUnitList.Get(.IsActiveFilterCheckBox.IsChecked.Value, .LocationIDFilterComboBox.SelectedValue, .ParentStockLocationIDFilterComboBox.SelectedValue, CStr(.StockLocationNameFilterTextBox.Value), .ConsignmentClientIDFilterComboBox.SelectedValue, .IsInternalFilterCheckBox.IsChecked.Value, False)
                    ' Throwing with the failed result lets the ScreenDataException catch below
                    ' pass the result's message, parameter text and user message to
                    ' SetAbortAndClose.
                    If Not Grid_DATA.CacheItem.Success Then
                        Throw New ScreenDataException(Grid_DATA.CacheItem, False, False)
                    End If

                    ' Get access to the datatable returned by the DB
                    .Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                    Dim data As DataTable = Grid_DATA.CacheItem.Data

                    ' Add columns to the datatable for grid management
                    data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                    ' The ItemArray copies below match values by position, so these columns must
                    ' be added before the merge and in this order. The defaults leave each freshly
                    ' loaded row marked valid, not deleted, unchanged and without an error.
                    data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                    'Work out if any changes need to be reflected on the grid
                    If .Grid.ErrorData IsNot Nothing Then
                        ' Collects one message for each error row whose StockLocationID is missing
                        ' from the newly loaded rows.
                        Dim rowsNoLongerOnGrid As New List(Of String)
                        For Each dr As DataRow In .Grid.ErrorData.Rows

                            'If any errors exist for this row then copy them across to the grid
                            'First locate the row from the new dataset and only continue if found
                            Dim gridRowId As Integer? = dr.Field(Of Integer?)(Fields.Grid_Columns.StockLocationID.ColumnName)
                            ' A null StockLocationID marks a row that has no key in the database
                            ' yet, so it cannot be matched and goes to the Else branch.
                            If gridRowId IsNot Nothing Then
                                ' Linear search of the new rows by key. If the key appears more
                                ' than once, only the first match (drNew(0)) receives the error
                                ' row.
                                Dim drNew As IEnumerable(Of DataRow) = From row As DataRow In data.Rows Where row.Field(Of Integer?)(Fields.Grid_Columns.StockLocationID.ColumnName) = gridRowId Select row
                                ' Assigning the whole ItemArray replaces every column, not only
                                ' the error flags. The user's edited values from the error row
                                ' therefore overwrite the values just loaded.
                                If drNew.Any Then
                                    'Copy error flags across
                                    data.Rows(data.Rows.IndexOf(drNew(0))).ItemArray = dr.ItemArray
                                Else
                                    Dim errorText As String = dr.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                    ' For ID 42 this adds the key column name, a colon and 42,
                                    ' then on the next line the error text starting from its first
                                    ' asterisk.
                                    rowsNoLongerOnGrid.Add(String.Format("{0}: {1}{2}{3}", Fields.Grid_Columns.StockLocationID.ColumnName, gridRowId, vbNewLine, $"{errorText.Substring(errorText.IndexOf("*"c))}{vbNewLine}"))
                                End If
                            Else
                                'All the error data from the grid will be at the top (rows will be removed as they are refreshed)
                                'If there is no PK then need to add a dummy record in order to maintain integrity
                                Dim ds As DataRow = data.NewRow
                                ' Each keyless row is inserted at index 0, so the rows come out in
                                ' reverse order. Error rows A then B end up as B above A at the
                                ' top of the grid.
                                ds.ItemArray = dr.ItemArray
                                data.Rows.InsertAt(ds, 0)
                            End If
                        Next

                        'Warn the user that some rows to reinstate errors can no longer be found
                        If rowsNoLongerOnGrid.Count > 0 Then
                            ' All lost rows are reported together in a single message after the
                            ' loop, not one message per row.
                            MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbNewLine & vbNewLine, vbNewLine & vbNewLine, String.Join(vbNewLine, rowsNoLongerOnGrid.ToArray)), False)
                        End If

                        'Work out whether there are any remaining error rows to action
                        If .Grid.ErrorData.Rows.Count > rowsNoLongerOnGrid.Count Then
                            ' Keyless rows count as remaining. With 3 error rows of which 1 was
                            ' lost, 3 > 1 keeps the error button visible as read-only. If all 3
                            ' were lost, 3 > 3 is false and the button is hidden.
                            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
                        Else
                            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
                        End If

                        'Mark the grid as dirty to ensure it is not refreshed again when next in focus
                        .Grid.IsDirty = True

                    Else
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
                        ' With no carried-over errors, the grid is not marked dirty, so a later
                        ' refresh is not held back.
                        .Grid.IsDirty = False
                    End If

                    'Wipe out the any error information
                    .Grid.ErrorData = Nothing

                    'Refresh the grid
                    .Grid.RefreshGrid(data, Nothing)

                    'Set the delete button accordingly
                    .Grid.ControlPermissions.ApplyPermissionType()

                Catch ex As ScreenDataException
                    ' A ScreenDataException carries the failed result's details, so they are
                    ' passed along instead of the bare exception.
                    _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

                Catch ex As Exception
                    _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

                Finally
                    ' The flag is checked in Finally, so the critical error is raised after either
                    ' catch. It is also raised if the flag was already set on the configuration.
                    If _cfg.IsAbortAndClose Then
                        MainForm.ScreenCriticalError(_cfg)
                    End If
                End Try
            End With
        End Sub

        ''' <summary>
        ''' Order matters here. The parent stock location list depends on the selected location, so
        ''' it is reloaded after the location combo has been initialised and auto-populated.
        ''' Exceptions are not caught in this method, so the filter button step at the end is
        ''' skipped when a load fails.
        ''' </summary>
        Public Sub RefreshMainFilters()
            With _cfg.Fields
                ' Suppressing events stops the programmatic value changes below from triggering
                ' change handlers. Finally turns suppression back on even when a load throws.
                WFSV.IsSuppressEvents = True
                Try

                'Set the auto filters if not initialised (first form load in this session)
                If _cfg.IsInitialised = False Then
                    .StockLocationNameFilterTextBox.Value = Nothing
                    .LocationIDFilterComboBox.SelectedValue = Nothing
                    .ParentStockLocationIDFilterComboBox.SelectedValue = Nothing
                    .IsInternalFilterCheckBox.IsChecked = False
                    .ConsignmentClientIDFilterComboBox.SelectedValue = Nothing
                    ' The checkbox is cleared here, but on a first load with no spawn value it is
                    ' set to True further down. It therefore stays False only when the screen was
                    ' spawned.
                    .IsActiveFilterCheckBox.IsChecked = False
                End If

                'Reload Location Filter
                FILTER_PANEL_DATA.LocationID_CACHEITEM = APSV.DataLayer.Location.Get(Nothing)
                If Not FILTER_PANEL_DATA.LocationID_CACHEITEM.Success Then
                    Throw New ScreenDataException(FILTER_PANEL_DATA.LocationID_CACHEITEM, False, False)
                End If

                .LocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.LocationID_CACHEITEM.Data, Silos.Location.Fields.LocationID, Silos.Location.Fields.LocationName)

                'Set the auto filter if not initialised (first form load in this session)
                If _cfg.IsInitialised = False Then
                    ' A spawned screen keeps the location it was given. Otherwise the location
                    ' comes from FilterAutoPopulateHelper. In both cases the resulting selection
                    ' is written back to the helper.
                    If _cfg.SpawnParameters.HasSpawnCallValue = False Then
                        .LocationIDFilterComboBox.SelectedValue = FilterAutoPopulateHelper.LocationID
                    End If
                    FilterAutoPopulateHelper.LocationID = .LocationIDFilterComboBox.SelectedValue
                End If

                'Set the auto filter if not initialised (first form load in this session)
                If _cfg.IsInitialised = False AndAlso _cfg.SpawnParameters.HasSpawnCallValue = False Then
                    .IsInternalFilterCheckBox.IsChecked = False
                End If

                'Reload Client Filter
                FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM = APSV.DataLayer.Client_SimpleList.Get(Nothing, False, False, False, False, True, False, False, False, Nothing)
                If Not FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM.Success Then
                    Throw New ScreenDataException(FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM, False, False)
                End If
                .ConsignmentClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM.Data, Silos.Client_SimpleList.Fields.ClientID, Silos.Client_SimpleList.Fields.ClientName)

                'Set the auto filter if not initialised (first form load in this session)
                If _cfg.IsInitialised = False AndAlso _cfg.SpawnParameters.HasSpawnCallValue = False Then
                    .IsActiveFilterCheckBox.IsChecked = True
                End If

                'Reload ParentStockLocation_StockLocationList Filter
                If .LocationIDFilterComboBox.SelectedValue IsNot Nothing Then
                    FILTER_PANEL_DATA.ParentStockLocationID_CACHEITEM = APSV.DataLayer.StockLocation_StockLocationList.Get(False, .LocationIDFilterComboBox.SelectedValue, Nothing, False, Nothing, Nothing)
                    If Not FILTER_PANEL_DATA.ParentStockLocationID_CACHEITEM.Success Then
                        Throw New ScreenDataException(FILTER_PANEL_DATA.ParentStockLocationID_CACHEITEM, False, False)
                    End If
                    .ParentStockLocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ParentStockLocationID_CACHEITEM.Data, Silos.StockLocation_StockLocationList.Fields.StockLocationID, Silos.StockLocation_StockLocationList.Fields.StockLocationName)
                    .ParentStockLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                Else
                    .ParentStockLocationIDFilterComboBox.SelectedValue = Nothing
                    .ParentStockLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
                End If

                Finally
                    WFSV.IsSuppressEvents = False
                End Try

                ' Runs after suppression is lifted. Filters_IsValid also updates the validation
                ' label, so the message is refreshed together with the button.
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
                End If
            End With
        End Sub

        ''' <summary>
        ''' Only Filters_IsSelected is checked at present. A False result hides the filter button in
        ''' RefreshMainFilters.
        ''' </summary>
        Public Function Filters_IsValid() As Boolean
            With _cfg.Fields

                'Ensure filters have been selected
                If Not Filters_IsSelected() Then
                    Return False
                End If

                Return True

            End With
        End Function

        ''' <summary>
        ''' Returns True as soon as any one filter differs from its unset state. The label is
        ''' cleared first so that a True result leaves no stale message.
        ''' </summary>
        Public Function Filters_IsSelected() As Boolean
            With _cfg.Fields

                .Filter_ValidationLabel.Caption = ""

                If .StockLocationNameFilterTextBox.Value IsNot Nothing Then
                    Return True
                End If

                If .LocationIDFilterComboBox.SelectedValue IsNot Nothing Then
                    Return True
                End If

                If .ParentStockLocationIDFilterComboBox.SelectedValue IsNot Nothing Then
                    Return True
                End If

                ' The internal checkbox counts as a filter only when ticked.
                If .IsInternalFilterCheckBox.IsChecked = True Then
                    Return True
                End If

                If .ConsignmentClientIDFilterComboBox.SelectedValue IsNot Nothing Then
                    Return True
                End If

                ' The active checkbox is inverted compared with the internal one: ticked is the
                ' first-load default, so only an unticked box counts as a chosen filter.
                If .IsActiveFilterCheckBox.IsChecked = False Then
                    Return True
                End If

                ' Reached only when every filter is unset. The message is set before returning
                ' False so the user sees why the filter button is hidden.
                .Filter_ValidationLabel.Caption = "Please select at least one filter"
                Return False

            End With
        End Function

    End Class

End Namespace
