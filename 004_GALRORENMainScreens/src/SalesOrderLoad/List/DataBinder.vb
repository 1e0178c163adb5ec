' Binds the sales order load list screen to its data: it fills the filter panel dropdowns and
' their defaults, checks filter ranges, and reloads the grid from the data layer using the current
' filter values. RefreshMainFilters runs its lookups with control events suppressed. On first
' initialisation it blanks every filter before applying defaults, then sets the filter button
' permission from Filters_IsValid. Refresh_Grid reads the same filter controls, adds control
' columns to the result, and merges back rows that previously failed validation before handing the
' table to the grid. All state is reached through the shared Configuration, and data-layer
' failures go to its abort-and-close handling.
Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Silos
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.FilterSelectors

Namespace SalesOrderLoad.List
''' <summary>
''' Keeps no screen data of its own; every method reads and writes the screen controls through the
''' Fields of the configuration passed to the constructor.
''' </summary>
Public Class DataBinder

#Region "CLASS PRIVATE"
    ''' <summary>
    ''' Gives access to the screen Fields, the initialisation and spawn state, and the abort flag
    ''' that Refresh_Grid's Finally block checks.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
#End Region

#Region "PUBLIC PROPERTIES"
    Public Property IsDirty As Boolean = False
#End Region

#Region "NEW"
    Public Sub New(configuration As Configuration)
        _cfg = configuration
    End Sub
#End Region

#Region "DOIT"
    ''' <summary>
    ''' Reloads the grid from the current filter values. Rows held in Grid.ErrorData from an earlier
    ''' failed save are laid over the fresh results, so the user's rejected edits and their error
    ''' text stay visible.
    ''' </summary>
    Public Sub Refresh_Grid()

        Const SOURCE_FILE As String = "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLoad\SalesOrderLoad.List\DataBinder.vb"
        Const SOURCE_METHOD As String = "Refresh_Grid"

        ' Every filter argument below is taken from these controls as they stand, so
        ' RefreshMainFilters must have set them up first.
        Dim screenFields As Fields = _cfg.Fields

        Try

            'IF AN ERROR IS CAUGHT THEN WILL BE RE-INITED WITH ERRORS ADDED
            Grid_DATA.CacheItem = APSV.DataLayer.SalesOrderLoad_List.Get(
                                        screenFields.FilterSalesOrderID,
                                        screenFields.HaulierIDFilterComboBox.SelectedValue,
                                        screenFields.HaulierTypeIDFilterComboBox.SelectedValue,
                                        screenFields.LoadNoFilterTextBox.Value,
                                        screenFields.LoadTypeIDFilterComboBox.SelectedValue,
                                        screenFields.FilterConsignmentClientIDFilterComboBox.SelectedValue,
                                        screenFields.FilterSalesOrderLoadStatusIDFilterComboBox.SelectedValue,
                                        screenFields.ScheduledDeliveryDateFromFilterDatePicker.Value,
                                        screenFields.ScheduledDeliveryDateToFilterDatePicker.Value
                                        )

            ' A failed fetch becomes a ScreenDataException, so the catch below passes its
            ' parameter and user texts to SetAbortAndClose.
            If Not Grid_DATA.CacheItem.Success Then Throw New Structures.ScreenDataException(Grid_DATA.CacheItem)

            screenFields.Grid.ControlPermissions.RuntimePermissionType = Security.PermissionType.Allow

            ' The control columns are added straight onto this fetched table, which is the one
            ' stored in the cache item.
            Dim dt As DataTable = Grid_DATA.CacheItem.Data

            'ADD CONTROL COLUMNS
            dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
            dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

            'INSERT ROWS WITH VALIDATION ERRORS
            If screenFields.Grid.ErrorData IsNot Nothing Then

                ' Collects one message for each error row whose load ID no longer appears in the
                ' fresh results.
                Dim messages As New List(Of String)
                For Each row As DataRow In screenFields.Grid.ErrorData.Rows

                    'some rows may have already been updated so try to find the corresponding data row for update
                    'if it is not in the results anymore, then either updated or deleted by the user so can't find so
                    'just create a warning popup
                    Dim id As Integer? = row.Field(Of Integer?)(Fields.Grid_Columns.SalesOrderLoadID.ColumnName)
                    ' An error row with a load ID is an edit to an existing record. One without an
                    ' ID is a new, unsaved row.
                    If id.HasValue Then
                        ' Finds the fetched row with the same SalesOrderLoadID. Only the first
                        ' match is used below.
                        Dim dataRow = From row2 As DataRow In dt.Rows
                                      Where row2.Field(Of Integer?)(Fields.Grid_Columns.SalesOrderLoadID.ColumnName) = id
                                      Select row2

                        If dataRow.Any = False Then
                            Dim message As String = row.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                            ' Keeps the error text from the first asterisk onwards and ends it
                            ' with a line break, ready for the popup list.
                            message = message.Substring(message.IndexOf("*"c)) & vbCrLf
                            messages.Add($"{Fields.Grid_Columns.SalesOrderLoadID.ColumnName}: {id}{vbCrLf}{message}{vbNullString}")
                        Else
                            ' Overwrites the whole fetched row with the error row's values, so the
                            ' user's unsaved values and error columns replace what was just
                            ' loaded.
                            dt.Rows(dt.Rows.IndexOf(dataRow(0))).ItemArray = row.ItemArray
                        End If
                    Else
                        Dim newrow As DataRow = dt.NewRow
                        newrow.ItemArray = row.ItemArray
                        ' Each new row goes in at the top. For example, unsaved error rows A then
                        ' B end up as B, A above the fetched rows.
                        dt.Rows.InsertAt(newrow, 0)
                    End If
                Next

                'if some rows with errors could not be merged then must tell the user about it as they will have been lost (deleted or updated by
                'another user due to timeout popup and the user has just re-authenticated and a new data load was done and those records were impacted)
                If messages.Count > 0 Then
                    ' Lists the unmatched rows in a single popup, since those errors cannot be
                    ' shown on the grid.
                    MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}Rows affected:{vbCrLf}{vbCrLf}{String.Join(vbCrLf, messages.ToArray)}")
                End If

                ' If at least one error row was merged or inserted, the error button column is set
                ' to Disallow; if every error row was unmatched, it is removed. For example, 3
                ' error rows with 1 unmatched gives 3 > 1, so Disallow.
                If screenFields.Grid.ErrorData.Rows.Count > messages.Count Then
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Disallow
                Else
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Remove
                End If
                ' The grid holds unsaved edits again, so it is marked dirty. With no error data, a
                ' clean reload leaves it not dirty.
                screenFields.Grid.IsDirty = True
            Else
                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Remove
                screenFields.Grid.IsDirty = False
            End If

            'PRIMARY NEW DATA IS NOW PULLED BACK SO CAN ERROR DATA BE CLEARED
            screenFields.Grid.ErrorData = Nothing

            'POPULATE THE GRID
            screenFields.Grid.RefreshGrid(dt)

            ' Applies the Allow permission set before the grid was filled.
            screenFields.Grid.ControlPermissions.ApplyPermissionType()

        Catch ex As Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, SOURCE_FILE, SOURCE_METHOD)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, SOURCE_FILE, SOURCE_METHOD)
        Finally

            ' Runs on both the success and the error path, so any abort flagged on the
            ' configuration, including by the catches above, ends in the critical-error screen
            ' handling.
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub
#End Region

#Region "DEFAULTS"
    ''' <summary>
    ''' Load the raw data for filter panel dropdown lists and setup default filter values
    ''' </summary>
    Public Sub RefreshMainFilters()

        ' Loads the lookup tables for the filter dropdowns and sets default filter values. Errors
        ' are not caught here; they reach the caller after events are switched back on.
        Dim screenFields As Fields = _cfg.Fields

        ' Stops the filter controls' change events from firing while values and data sources are
        ' set; the Finally block restores this even when a lookup fails.
        WFSV.IsSuppressEvents = True
        Try

        ' Before initialisation, every filter is blanked so that the defaults below start from an
        ' empty state.
        If _cfg.IsInitialised = False Then
            'everything must be in a reset state (ie everything is blank) prior to
            'establishing any proactive default values
            screenFields.LoadNoFilterTextBox.Value = Nothing
            screenFields.FilterSalesOrderLoadStatusIDFilterComboBox.SelectedValue = Nothing
            screenFields.LoadTypeIDFilterComboBox.SelectedValue = Nothing
            screenFields.HaulierTypeIDFilterComboBox.SelectedValue = Nothing
            screenFields.HaulierIDFilterComboBox.SelectedValue = Nothing
            screenFields.FilterConsignmentClientIDFilterComboBox.SelectedValue = Nothing
            screenFields.FilterSalesOrderID = Nothing
            screenFields.ScheduledDeliveryDateFromFilterDatePicker.Value = Nothing
            screenFields.ScheduledDeliveryDateToFilterDatePicker.Value = Nothing
        End If

        FILTER_PANEL_DATA.FilterSalesOrderLoadStatusID_CACHEITEM = APSV.DataLayer.SalesOrderLoadStatus.Get()
        If FILTER_PANEL_DATA.FilterSalesOrderLoadStatusID_CACHEITEM.Success = False Then Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.FilterSalesOrderLoadStatusID_CACHEITEM, False, False)
        screenFields.FilterSalesOrderLoadStatusIDFilterComboBox.Initialize(FILTER_PANEL_DATA.FilterSalesOrderLoadStatusID_CACHEITEM.Data, SalesOrderLoadStatus.Fields.SALESORDERLOADSTATUSID, SalesOrderLoadStatus.Fields.SALESORDERLOADSTATUSNAME)

        ' The status default applies only on first load and only when the screen was not opened
        ' with a spawn value.
        If _cfg.IsInitialised = False AndAlso _cfg.SpawnParameters.HasSpawnCallValue = False Then
            'ONLY PROACTIVELY DEFAULT THE OPEN ITEMS FILTER IF NOT SPAWNED FROM ANOTHER SCREEN. OTHERWISE, A DRILL WOULD NOT BRING BACK THE SPAWNED DATA
            Const OPEN_ITEMS As Integer = -1
            screenFields.FilterSalesOrderLoadStatusIDFilterComboBox.SelectedValue = OPEN_ITEMS
        End If

        FILTER_PANEL_DATA.LoadTypeID_CACHEITEM = APSV.DataLayer.LoadType.Get()
        If FILTER_PANEL_DATA.LoadTypeID_CACHEITEM.Success = False Then Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.LoadTypeID_CACHEITEM, False, False)
        screenFields.LoadTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.LoadTypeID_CACHEITEM.Data, LoadType.Fields.LOADTYPEID, LoadType.Fields.LOADTYPENAME)

        FILTER_PANEL_DATA.HaulierTypeID_CACHEITEM = APSV.DataLayer.HaulierType.Get()
        If FILTER_PANEL_DATA.HaulierTypeID_CACHEITEM.Success = False Then Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.HaulierTypeID_CACHEITEM, False, False)
        screenFields.HaulierTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.HaulierTypeID_CACHEITEM.Data, HaulierType.Fields.HAULIERTYPEID, HaulierType.Fields.HAULIERTYPENAME)

        FILTER_PANEL_DATA.FilterConsignmentClientID_CACHEITEM = APSV.DataLayer.Client_SimpleList.Get(Nothing, False, False, False, False, True, False, False, False, Nothing)
        If FILTER_PANEL_DATA.FilterConsignmentClientID_CACHEITEM.Success = False Then Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.FilterConsignmentClientID_CACHEITEM, False, False)
        screenFields.FilterConsignmentClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.FilterConsignmentClientID_CACHEITEM.Data, Client_SimpleList.Fields.CLIENTID, Client_SimpleList.Fields.CLIENTNAME)

        ' The haulier list is filtered by whatever haulier type is selected at this point, which
        ' is blank on first load after the reset above.
        FILTER_PANEL_DATA.HaulierID_CACHEITEM = APSV.DataLayer.Haulier.Get(screenFields.HaulierTypeIDFilterComboBox.SelectedValue, False)
        If FILTER_PANEL_DATA.HaulierID_CACHEITEM.Success = False Then Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.HaulierID_CACHEITEM, False, False)
        screenFields.HaulierIDFilterComboBox.Initialize(FILTER_PANEL_DATA.HaulierID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.Haulier.Fields.HAULIERID, GALROREN.Common.DAL.Silos.Haulier.Fields.HAULIERNAME)

        'FilterSalesOrderIDFilterSelector
        FilterSalesOrderIDFilterSelector_SetDisplayValue()

        Finally
            WFSV.IsSuppressEvents = False
        End Try

        ' Checked after events are switched back on. Valid filters enable the filter button
        ' through its modal permission; invalid ones remove it.
        If _cfg.DataBinder.Filters_IsValid Then
            screenFields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Allow
        Else
            screenFields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Remove
        End If

    End Sub
#End Region

#Region "FILTERS - IsValid"
    ''' <summary>
    ''' Checks the value of all filter panel settings are valid (they are in min max range)
    ''' </summary>
    Public Function Filters_IsValid() As Boolean

        ' Returns False at the first filter outside its control's own MinValue and MaxValue. An
        ' empty filter always passes. For example, if the load number box had MinValue 1, a value
        ' of 0 would return False. Each date picker is checked only against its own bounds.
        Dim screenFields As Fields = _cfg.Fields

        If screenFields.LoadNoFilterTextBox.Value IsNot Nothing AndAlso screenFields.LoadNoFilterTextBox.Value < screenFields.LoadNoFilterTextBox.MinValue Then
            Return False
        ElseIf screenFields.LoadNoFilterTextBox.Value IsNot Nothing AndAlso screenFields.LoadNoFilterTextBox.Value > screenFields.LoadNoFilterTextBox.MaxValue Then
            Return False
        ElseIf screenFields.ScheduledDeliveryDateFromFilterDatePicker.Value IsNot Nothing AndAlso screenFields.ScheduledDeliveryDateFromFilterDatePicker.Value < screenFields.ScheduledDeliveryDateFromFilterDatePicker.MinValue Then
            Return False
        ElseIf screenFields.ScheduledDeliveryDateFromFilterDatePicker.Value IsNot Nothing AndAlso screenFields.ScheduledDeliveryDateFromFilterDatePicker.Value > screenFields.ScheduledDeliveryDateFromFilterDatePicker.MaxValue Then
            Return False
        ElseIf screenFields.ScheduledDeliveryDateToFilterDatePicker.Value IsNot Nothing AndAlso screenFields.ScheduledDeliveryDateToFilterDatePicker.Value < screenFields.ScheduledDeliveryDateToFilterDatePicker.MinValue Then
            Return False
        ElseIf screenFields.ScheduledDeliveryDateToFilterDatePicker.Value IsNot Nothing AndAlso screenFields.ScheduledDeliveryDateToFilterDatePicker.Value > screenFields.ScheduledDeliveryDateToFilterDatePicker.MaxValue Then
            Return False
        Else
            Return True
        End If

    End Function
#End Region

#Region "FilterSalesOrderIDFilterSelector - SetDisplayValue"
    ''' <summary>
    ''' Sets the sales order selector's display text from FilterSalesOrderID by looking up that
    ''' order. It shows the full name from the first row found, or clears the selector when no ID is
    ''' set or no order matches.
    ''' </summary>
    Public Sub FilterSalesOrderIDFilterSelector_SetDisplayValue()

        Dim screenFields As Fields = _cfg.Fields
        If screenFields.FilterSalesOrderID IsNot Nothing Then
            Dim cacheitem As DAL.Framework.CacheItem = APSV.DataLayer.SalesOrder_Search.Get(vbNullString, New Integer?,
                                                                                                screenFields.FilterSalesOrderID, False, False, False, False)
            ' A failed search throws instead of leaving the selector showing an old name.
            If Not cacheitem.Success Then Throw New Structures.ScreenDataException(cacheitem, False, False)
            If cacheitem.IsEmpty = False Then
                screenFields.FilterSalesOrderIDFilterSelector.Value = cacheitem.Data.Rows(0).Field(Of String)(SalesOrder_Search.Fields.SALESORDERFULLNAME)
            Else
                screenFields.FilterSalesOrderIDFilterSelector.Value = Nothing
            End If
        Else
            screenFields.FilterSalesOrderIDFilterSelector.Value = Nothing
        End If

    End Sub
#End Region

End Class
End Namespace
