' Loads the sales order list into the grid and fills the filter panel's lookup combos from the
' data layer. Everything goes through the Configuration passed in, which supplies the screen
' fields, spawn parameters, initialisation state and abort handling. RefreshMainFilters resets
' filters on first load, rebinds every combo, applies defaults or spawn values, and enables the
' filter button only when Filters_IsValid passes. Refresh_Grid queries with the current filter
' values and adds client-side tracking columns. It merges any rows held in the grid's ErrorData
' back into the fresh table before binding, then clears ErrorData.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.GridControls
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports GALROREN.Main.Screens.SalesOrder.List
Imports Telerik.WinControls.UI

Namespace SalesOrder.List

Public Class DataBinder

    ''' <summary>
    ''' Single source of the screen's fields, spawn parameters, IsInitialised flag and
    ''' abort-and-close state; every method reads the controls through it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    Public Property IsDirty As Boolean = False

    Sub New(configuration As Configuration)
        _cfg = configuration
    End Sub

    ''' <summary>
    ''' Rebuilds the grid from the database using the current filter values. Any failure is turned
    ''' into an abort-and-close on the configuration rather than escaping to the caller.
    ''' </summary>
    Public Sub Refresh_Grid()
        Dim fields As Fields = _cfg.Fields
        Try

            ' The twelve filter values are passed by position, so their order must match the
            ' parameter order of SalesOrder_List.Get. The result is kept in Grid_DATA.CacheItem,
            ' not in a local.
            Grid_DATA.CacheItem = DataLayer.SalesOrder_List.Get(
                    fields.DeliveryFromDateFilterDatePicker.Value,
                    fields.DeliveryToDateFilterDatePicker.Value,
                    fields.ConsignmentClientIDFilterComboBox.SelectedValue,
                    fields.OriginatorClientIDFilterComboBox.SelectedValue,
                    fields.FilterSalesOrderStatusIDFilterComboBox.SelectedValue,
                    fields.LocationIDFilterComboBox.SelectedValue,
                    fields.DBSearchTextFilterTextBox.Value,
                    fields.IsChargeableFilterCheckBox.IsChecked.Value,
                    fields.SalesOrderTypeIDFilterComboBox.SelectedValue,
                    fields.SalesOrderLoadID,
                    fields.ClientInvoiceGroupIDFilterComboBox.SelectedValue,
                    fields.ClientInvoiceGroupTypeIDFilterComboBox.SelectedValue)


            ' An unsuccessful fetch becomes a ScreenDataException, which the catch below turns
            ' into an abort-and-close.
            If Not Grid_DATA.CacheItem.Success Then
                Throw New ScreenDataException(Grid_DATA.CacheItem, False)
            End If

            fields.Grid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled

            Dim dt As DataTable = Grid_DATA.CacheItem.Data

            ' These five client-side tracking columns are not in the fetched data. Their defaults
            ' make every fetched row start valid, not deleted, unchanged, unflagged and with empty
            ' error text. DataColumnCollection.Add throws if a column of the same name already
            ' exists in the table.
            dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
            dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

            ' Rows held in the grid's ErrorData are merged into the fresh table so their values
            ' and error flags are shown again after the reload.
            If fields.Grid.ErrorData IsNot Nothing Then
                Dim mismatchIDs As New List(Of String)
                For Each row As DataRow In fields.Grid.ErrorData.Rows
                    ' A row with no SalesOrderID has nothing in the fetched data to match, so it
                    ' goes to the insert branch below.
                    Dim ID As Integer? = row.Field(Of Integer?)(Fields.Grid_Columns.SalesOrderID.ColumnName)

                    If ID IsNot Nothing Then
                        ' Each error row searches the whole table. A fetched row with a null
                        ' SalesOrderID never matches, because the lifted comparison yields Nothing
                        ' and the filter treats that as false.
                        Dim matchingRowsAsEnumerable = From dataRow In dt.Rows.Cast(Of DataRow)
                                                       Where dataRow.Field(Of Integer?)(Fields.Grid_Columns.SalesOrderID.ColumnName) = ID
                                                       Select dataRow

                        If Not matchingRowsAsEnumerable.Any Then
                            Dim errorText As String = row.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                            ' Builds one line per unmatched row: the ID column name, a colon and
                            ' the ID, then the error text from its first "*" onward. For example,
                            ' text "Row 3 *Qty missing" contributes "*Qty missing". The text is
                            ' expected to contain a "*".
                            mismatchIDs.Add($"{Fields.Grid_Columns.SalesOrderID.ColumnName}: {ID}{Environment.NewLine}{errorText.Substring(errorText.IndexOf("*"c)) & Environment.NewLine & ""}")
                        Else
                            Dim matchedRow As DataRow = matchingRowsAsEnumerable(0)
                            Dim index As Integer = dt.Rows.IndexOf(matchedRow)
                            ' The matched row is overwritten wholesale by the error row's values,
                            ' tracking columns included. The error table's columns must therefore
                            ' line up one for one with dt's.
                            dt.Rows(index).ItemArray = row.ItemArray
                        End If
                    Else
                        Dim newRow As DataRow = dt.NewRow
                        newRow.ItemArray = row.ItemArray
                        ' Rows with no ID are placed at the top of the grid.
                        dt.Rows.InsertAt(newRow, 0)
                    End If
                Next

                ' Lists the error rows whose sales order is no longer in the result, so the user
                ' knows those errors cannot be shown.
                If mismatchIDs.Count > 0 Then
                    MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{Environment.NewLine & Environment.NewLine}Rows affected:{Environment.NewLine & Environment.NewLine}{String.Join(Environment.NewLine, mismatchIDs.ToArray)}", False)
                End If

                ' The error button is shown only if at least one error row reached the grid. With
                ' 3 error rows and 3 mismatches it is hidden; with 3 rows and 1 mismatch it is
                ' shown.
                If fields.Grid.ErrorData.Rows.Count > mismatchIDs.Count Then
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Add
                Else
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                End If

                ' The merged rows differ from what the database returned, so the grid is marked
                ' dirty.
                fields.Grid.IsDirty = True

            Else
                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                fields.Grid.IsDirty = False
            End If

            ' ErrorData is cleared before binding so a later refresh does not merge the same rows
            ' a second time.
            fields.Grid.ErrorData = Nothing
            fields.Grid.RefreshGrid(dt)
            fields.Grid.ControlPermissions.ApplyPermissionType()

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)

        Finally
            ' Runs after either catch, and also sees an abort flag set anywhere else before this
            ' call.
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Rebinds every filter combo from fresh lookups and applies first-load defaults or spawn
    ''' values. A failed lookup throws ScreenDataException to the caller.
    ''' </summary>
    Public Sub RefreshMainFilters()
        Dim fields As Fields = _cfg.Fields

        ' Events are suppressed while filter values are set in code, and are turned back on only
        ' after the load display value has been set.
        WFSV.IsSuppressEvents = True

        ' Only on first load are all filters cleared, so later refreshes keep the user's
        ' selections.
        If Not _cfg.IsInitialised Then
            fields.DBSearchTextFilterTextBox.Value = Nothing
            fields.SalesOrderLoadID = Nothing
            fields.FilterSalesOrderStatusIDFilterComboBox.SelectedValue = Nothing
            fields.ConsignmentClientIDFilterComboBox.SelectedValue = Nothing
            fields.OriginatorClientIDFilterComboBox.SelectedValue = Nothing
            fields.LocationIDFilterComboBox.SelectedValue = Nothing
            fields.SalesOrderTypeIDFilterComboBox.SelectedValue = Nothing
            fields.ClientInvoiceGroupTypeIDFilterComboBox.SelectedValue = Nothing
            fields.ClientInvoiceGroupIDFilterComboBox.SelectedValue = Nothing
            fields.DeliveryFromDateFilterDatePicker.Value = Nothing
            fields.DeliveryToDateFilterDatePicker.Value = Nothing
            fields.IsChargeableFilterCheckBox.IsChecked = False
        End If

        ' Each lookup follows the same steps: fetch, throw on failure, then Initialize the combo
        ' with its data, value column and display column.
        FILTER_PANEL_DATA.FilterSalesOrderStatusID_CACHEITEM = DataLayer.SalesOrderStatus.Get
        If Not FILTER_PANEL_DATA.FilterSalesOrderStatusID_CACHEITEM.Success Then
            Throw New ScreenDataException(FILTER_PANEL_DATA.FilterSalesOrderStatusID_CACHEITEM)
        End If
        fields.FilterSalesOrderStatusIDFilterComboBox.Initialize(FILTER_PANEL_DATA.FilterSalesOrderStatusID_CACHEITEM.Data, SalesOrderStatus.Fields.SALESORDERSTATUSID, SalesOrderStatus.Fields.SALESORDERSTATUSNAME)
        If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then
            ' Status value -2 is preselected only on first load, and only when the screen was not
            ' opened with spawn values.
            fields.FilterSalesOrderStatusIDFilterComboBox.SelectedValue = -2
        End If

        FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM = DataLayer.Client_SimpleList.Get(Nothing, False, False, False, False, True, False, False, False, Nothing)
        If Not FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM.Success Then
            Throw New ScreenDataException(FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM)
        End If
        fields.ConsignmentClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM.Data, Client_SimpleList.Fields.CLIENTID, Client_SimpleList.Fields.CLIENTNAME)
        ' When spawned, the consignment client comes from the spawn parameters. The invoice group
        ' combo further down depends on this value.
        If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then
            fields.ConsignmentClientIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.ConsignmentClientID
        End If

        FILTER_PANEL_DATA.OriginatorClientID_CACHEITEM = DataLayer.Client_SimpleList.Get()
        If Not FILTER_PANEL_DATA.OriginatorClientID_CACHEITEM.Success Then
            Throw New ScreenDataException(FILTER_PANEL_DATA.OriginatorClientID_CACHEITEM)
        End If
        fields.OriginatorClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.OriginatorClientID_CACHEITEM.Data, Client_SimpleList.Fields.CLIENTID, Client_SimpleList.Fields.CLIENTNAME)

        FILTER_PANEL_DATA.LocationID_CACHEITEM = DataLayer.Location.Get()
        If Not FILTER_PANEL_DATA.LocationID_CACHEITEM.Success Then
            Throw New ScreenDataException(FILTER_PANEL_DATA.LocationID_CACHEITEM)
        End If
        fields.LocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.LocationID_CACHEITEM.Data, Location.Fields.LOCATIONID, Location.Fields.LOCATIONNAME)
        ' On first load without spawn values, the location comes from FilterAutoPopulateHelper. In
        ' every first-load case the chosen location is then written back to the helper, spawned or
        ' not.
        If Not _cfg.IsInitialised Then
            If Not _cfg.SpawnParameters.HasSpawnCallValue Then
                fields.LocationIDFilterComboBox.SelectedValue = FilterAutoPopulateHelper.LocationID
            End If
            FilterAutoPopulateHelper.LocationID = fields.LocationIDFilterComboBox.SelectedValue
        End If

        FILTER_PANEL_DATA.SalesOrderTypeID_CACHEITEM = DataLayer.SalesOrderType.Get()
        If Not FILTER_PANEL_DATA.SalesOrderTypeID_CACHEITEM.Success Then
            Throw New ScreenDataException(FILTER_PANEL_DATA.SalesOrderTypeID_CACHEITEM)
        End If
        fields.SalesOrderTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.SalesOrderTypeID_CACHEITEM.Data, SalesOrderType.Fields.SALESORDERTYPEID, SalesOrderType.Fields.SALESORDERTYPENAME)

        ' The first optional argument is omitted here, so only the second is passed.
        FILTER_PANEL_DATA.ClientInvoiceGroupTypeID_CACHEITEM = DataLayer.ClientInvoiceGroupType.Get(, True)
        If Not FILTER_PANEL_DATA.ClientInvoiceGroupTypeID_CACHEITEM.Success Then
            Throw New ScreenDataException(FILTER_PANEL_DATA.ClientInvoiceGroupTypeID_CACHEITEM)
        End If
        fields.ClientInvoiceGroupTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ClientInvoiceGroupTypeID_CACHEITEM.Data, ClientInvoiceGroupType.Fields.CLIENTINVOICEGROUPTYPEID, ClientInvoiceGroupType.Fields.CLIENTINVOICEGROUPTYPENAME)

        If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then
            fields.IsChargeableFilterCheckBox.IsChecked = False
        End If

        ' The invoice group combo is loaded only for the selected consignment client. With no
        ' client chosen it is cleared and hidden, so its spawn value can only be applied after a
        ' client is set.
        If fields.ConsignmentClientIDFilterComboBox.SelectedValue IsNot Nothing Then
            FILTER_PANEL_DATA.ClientInvoiceGroupID_CACHEITEM = DataLayer.ClientInvoiceGroup.Get(fields.ConsignmentClientIDFilterComboBox.SelectedValue, False)
            If Not FILTER_PANEL_DATA.ClientInvoiceGroupID_CACHEITEM.Success Then
                Throw New ScreenDataException(FILTER_PANEL_DATA.ClientInvoiceGroupID_CACHEITEM)
            End If
            fields.ClientInvoiceGroupIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ClientInvoiceGroupID_CACHEITEM.Data, ClientInvoiceGroup.Fields.CLIENTINVOICEGROUPID, ClientInvoiceGroup.Fields.CLIENTINVOICEGROUPNAME)
            If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then
                fields.ClientInvoiceGroupIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.ClientInvoiceGroupID
            End If

            fields.ClientInvoiceGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
        Else
            fields.ClientInvoiceGroupIDFilterComboBox.SelectedValue = Nothing
            fields.ClientInvoiceGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Hidden
        End If

        ' Turns the stored load ID into the load number shown in the selector; this runs while
        ' events are still suppressed.
        SalesOrderLoadIDFilterSelector_SetDisplayValue()

        WFSV.IsSuppressEvents = False

        ' The filter button's modal permission follows validity, so an invalid or empty filter set
        ' cannot be submitted.
        If _cfg.DataBinder.Filters_IsValid Then
            fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
            fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

    End Sub

    ''' <summary>
    ''' Valid means both delivery dates lie within their pickers' Min/Max range and at least one
    ''' filter is set. The date checks run first.
    ''' </summary>
    Public Function Filters_IsValid() As Boolean
        Dim fields As Fields = _cfg.Fields

        If fields.DeliveryFromDateFilterDatePicker.Value < fields.DeliveryFromDateFilterDatePicker.MinValue Then Return False
        If fields.DeliveryFromDateFilterDatePicker.Value > fields.DeliveryFromDateFilterDatePicker.MaxValue Then Return False

        If fields.DeliveryToDateFilterDatePicker.Value < fields.DeliveryToDateFilterDatePicker.MinValue Then Return False
        If fields.DeliveryToDateFilterDatePicker.Value > fields.DeliveryToDateFilterDatePicker.MaxValue Then Return False

        If Not Filters_IsSelected() Then Return False

        Return True
    End Function

    ''' <summary>
    ''' Returns True as soon as any filter has a value. It also sets the validation label as a side
    ''' effect: blank when a filter is found, a prompt when none is.
    ''' </summary>
    Public Function Filters_IsSelected() As Boolean
        Dim fields As Fields = _cfg.Fields

        ' Clearing the caption first removes a stale prompt once the user has picked a filter.
        fields.Filter_ValidationLabel.Caption = ""

        If fields.DBSearchTextFilterTextBox.Value IsNot Nothing Then Return True
        If fields.SalesOrderLoadID IsNot Nothing Then Return True
        If fields.FilterSalesOrderStatusIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
        If fields.ConsignmentClientIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
        If fields.OriginatorClientIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
        If fields.LocationIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
        If fields.SalesOrderTypeIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
        If fields.ClientInvoiceGroupTypeIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
        If fields.ClientInvoiceGroupIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
        If fields.DeliveryFromDateFilterDatePicker.Value IsNot Nothing Then Return True
        If fields.DeliveryToDateFilterDatePicker.Value IsNot Nothing Then Return True
        ' An unticked checkbox does not count as a filter; only True does.
        If fields.IsChargeableFilterCheckBox.IsChecked = True Then Return True

        fields.Filter_ValidationLabel.Caption = "Please select at least one filter"

        Return False
    End Function

    ''' <summary>
    ''' Shows the load number for the stored SalesOrderLoadID. It takes the LOADNO of the first
    ''' search row and clears the display when the ID is missing or finds no load.
    ''' </summary>
    Public Sub SalesOrderLoadIDFilterSelector_SetDisplayValue()
        Dim fields As Fields = _cfg.Fields
        If fields.SalesOrderLoadID IsNot Nothing Then
            Dim CACHEITEM As CacheItem = DataLayer.SalesOrderLoad_Search.Get(Nothing, False, fields.SalesOrderLoadID)
            ' A failed search throws to the caller. From RefreshMainFilters this happens while
            ' events are still suppressed.
            If Not CACHEITEM.Success Then
                Throw New ScreenDataException(CACHEITEM)
            End If
            If Not CACHEITEM.IsEmpty Then
                fields.SalesOrderLoadIDFilterSelector.Value = CACHEITEM.Data.Rows(0).Field(Of Integer?)(Silos.SalesOrderLoad_Search.Fields.LOADNO)
            Else
                fields.SalesOrderLoadIDFilterSelector.Value = Nothing
            End If
        Else
            fields.SalesOrderLoadIDFilterSelector.Value = Nothing
        End If
    End Sub

End Class

End Namespace
