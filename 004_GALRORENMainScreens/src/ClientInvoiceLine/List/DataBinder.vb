' Loads the client invoice line list screen: two grids filled from the current filter panel
' values, the panel's lookup lists and dependent selections, and the rule for when filtering may
' run. Refresh_Grid and Refresh_ClientInvoiceLine_ExportGrid each query the data layer with the
' same set of filters, append bookkeeping columns, put rows left in the grid's ErrorData back into
' the fresh table, then rebind and apply permissions. RefreshMainFilters fills the filter panel
' that both grid refreshes read. It clears everything on the first pass, reloads the lookups,
' applies spawn values once, and resets child filters whose parent is empty. Filters_IsValid,
' which calls Filters_IsSelected, decides whether the filter button is enabled. All state is
' shared through the Configuration's Fields.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.Helpers.APSV
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Controls.Grid
Imports RalnoRo.WinForms.Helpers


Namespace ClientInvoiceLine.List

    ''' <summary>
    ''' Keeps no data of its own beyond the configuration. Query results go to Grid_DATA,
    ''' ClientInvoiceLine_ExportGrid_DATA and FILTER_PANEL_DATA, and every control is reached
    ''' through _cfg.Fields.
    ''' </summary>
    Public Class DataBinder
        ''' <summary>
        ''' Screen configuration supplying Fields, SpawnParameters, the initialised flag and the
        ''' abort state. It also holds this binder, which RefreshMainFilters reaches through
        ''' _cfg.DataBinder.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Property IsDirty As Boolean = False

        Sub New(ByVal configuration As Configuration)
            _cfg = configuration
        End Sub

        ''' <summary>
        ''' Reloads the main grid using every filter value, then merges pending error rows into the
        ''' result. Failures are not rethrown: they are recorded on _cfg and escalated in the
        ''' Finally block.
        ''' </summary>
        Sub Refresh_Grid()
            With _cfg.Fields

                Try

                    ' Arguments are positional, so their order must follow this Get's parameter
                    ' list. The export list call below takes the same filters in a different
                    ' order.
                    Grid_DATA.CacheItem = DataLayer.ClientInvoiceLine.Get(
                                                                    .AssetModelIDFilterComboBox.SelectedValue,   '  AssetModel
                                                                    .AssetSerialNoFilterTextBox.Value,   '  Asset
                                                                    .AssetTypeIDFilterComboBox.SelectedValue,   '  AssetType
                                                                    .ClientIDFilterComboBox.SelectedValue,   '  Client
                                                                    .ClientPriceIDFilterComboBox.SelectedValue,   '  ClientPrice
                                                                    .DispatchOrderNoFilterTextBox.Value,   '  ClientInvoiceLine
                                                                    .HazardGroupIDFilterComboBox.SelectedValue,   '  HazardGroup
                                                                    .InvoiceLineTypeIDFilterComboBox.SelectedValue,   '  InvoiceLineType
                                                                    .ProcessedDateFilterDatePicker.Value,   '  ProcessedDate
                                                                    .SalesOrderID,   '  SalesOrder
                                                                    .ServiceContractIDFilterComboBox.SelectedValue,   '  ServiceContract
                                                                    .SmartMeterGroupIDFilterComboBox.SelectedValue,   '  SmartMeterGroup
                                                                    .CertificateNoFilterTextBox.Value,   '  StockLocation
                                                                    .DispatchLoadNoFilterTextBox.Value,   '  StockLocation
                                                                    .StockLocationNameFilterTextBox.Value,   '  StockLocation
                                                                    .ClientInvoiceID,   '  ClientInvoice
                                                                    .HazardousBatteryConsignmentClientIDFilterComboBox.SelectedValue,
                                                                    .HasClientPriceFilterCheckBox.IsChecked, .HasNoClientPriceFilterCheckBox.IsChecked,
                                                                    .ClientInvoiceGroupIDFilterComboBox.SelectedValue
                                                                    )

                    ' A failed fetch becomes a ScreenDataException so the first Catch can pass its
                    ' parameter text and user message on to SetAbortAndClose.
                    If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem)

                    ' Only recorded here; it takes effect when ApplyPermissionType runs after the
                    ' rebind.
                    .Grid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled

                    ' The fetched table is changed in place. DataColumnCollection.Add throws if a
                    ' column of the same name already exists, so the query result must not contain
                    ' these five columns.
                    Dim dt As DataTable = Grid_DATA.CacheItem.Data
                    ' The defaults make every fetched row start valid, not deleted, unchanged and
                    ' error-free with empty error text. The columns must be added before the merge
                    ' below, because ItemArray copies values by position and expects the same
                    ' layout as ErrorData, which includes the error text column.
                    dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                    dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})

                    dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                    ' ErrorData holds rows kept from the previous grid contents together with
                    ' their error columns. When present, those rows replace or extend the freshly
                    ' loaded data.
                    If Not .Grid.ErrorData Is Nothing Then

                        Dim errorList As New List(Of String)

                        ' Example: with three error rows, one whose ID is still in dt, one whose
                        ' ID is gone and one with no ID, the first overwrites its match, the
                        ' second goes into errorList, and the third is inserted at the top.
                        For Each errorRow As DataRow In .Grid.ErrorData.Rows

                            ' 
                            ' refresh affected row
                            ' 

                            Dim clientInvoiceLineID As Integer? = errorRow.Field(Of Integer?)(Fields.Grid_Columns.ClientInvoiceLineID.ColumnName)

                            ' Only a row with an ID can be matched against the fresh table; a row
                            ' without one has nothing to match and is added as a new row.
                            If clientInvoiceLineID.HasValue Then

                                ' Rows with a null ID compare as Nothing, which Where treats as no
                                ' match. If several rows match, only the first is overwritten.
                                Dim matched As IEnumerable(Of DataRow) = From row As DataRow In dt.Rows Where row.Field(Of Integer?)(Fields.Grid_Columns.ClientInvoiceLineID.ColumnName) = clientInvoiceLineID Select row

                                ' The row is absent from the fresh results, so its error cannot be
                                ' shown on the grid and is collected for the message box instead.
                                If matched.Any = False Then
                                    Dim errorText = errorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                    ' Builds the key column's name and value, then the error text
                                    ' from its first asterisk onward, each followed by a line
                                    ' break.
                                    errorList.Add($"{Fields.Grid_Columns.ClientInvoiceLineID.ColumnName}: {clientInvoiceLineID}{vbCrLf}{errorText.Substring(errorText.IndexOf("*"c))}{vbCrLf}" & "")
                                Else
                                    ' The error row's values, including its error flag and text,
                                    ' replace the fetched values of the matching row.
                                    dt.Rows(dt.Rows.IndexOf(matched(0))).ItemArray = errorRow.ItemArray
                                End If

                            Else

                                ' 
                                ' add new affected row
                                ' 

                                Dim NewRow As DataRow = dt.NewRow
                                ' dt.NewRow is needed because a row that belongs to ErrorData's
                                ' table cannot be added to dt directly. Its values are copied
                                ' across instead.
                                NewRow.ItemArray = errorRow.ItemArray
                                ' Inserting at position 0 places unmatched rows first, and each
                                ' later one lands above the previous, so their ErrorData order is
                                ' reversed.
                                dt.Rows.InsertAt(NewRow, 0)

                            End If

                        Next
                        ' The message box appears only when at least one error row had no matching
                        ' row left in the grid.
                        If errorList.Count > 0 Then
                            MessageBoxHelper.ShowOK(
                        $"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}Rows affected:{vbCrLf}{vbCrLf}{String.Join(vbCrLf, errorList.ToArray)}")
                        End If

                        ' The error button shows when at least one error row landed on the grid.
                        ' For example, 3 error rows with 1 unmatched gives 3 > 1, so it is
                        ' visible; 2 rows both unmatched gives 2 > 2, false, so it is hidden; an
                        ' empty ErrorData also hides it.
                        If .Grid.ErrorData.Rows.Count > errorList.Count Then
                            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Visible
                        Else
                            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                        End If
                        ' The grid is marked dirty whenever ErrorData was present, even if none of
                        ' its rows could be placed.
                        .Grid.IsDirty = True
                    Else
                        ' With no carried-over errors the grid shows exactly what was fetched, so
                        ' it starts clean and the error button is hidden.
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                        .Grid.IsDirty = False
                    End If
                    ' Cleared after the merge so the next refresh takes the Else branch instead of
                    ' merging the same rows again.
                    .Grid.ErrorData = Nothing
                    ' Binds the merged table, with error rows already in place.
                    .Grid.RefreshGrid(dt, Nothing)
                    ' Applies the Enabled runtime permission set before the merge, together with
                    ' the error column's design permission.
                    .Grid.ControlPermissions.ApplyPermissionType()

                Catch ex As ScreenDataException

                    ' Screen data failures pass their parameter text and user-facing message. Any
                    ' other exception goes through the single-argument overload below.
                    _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

                Catch ex As Exception

                    _cfg.SetAbortAndClose(ex)

                Finally
                    ' Tests the configuration's flag, not whether this call failed, so an abort
                    ' recorded earlier also raises the critical error here.
                    If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
                End Try

            End With
        End Sub

        ''' <summary>
        ''' Same pipeline as Refresh_Grid for the export grid. It uses the export list query and
        ''' matches error rows on ClientPriceID instead of the invoice line ID.
        ''' </summary>
        Sub Refresh_ClientInvoiceLine_ExportGrid()

            With _cfg.Fields

                Try

                    ' The argument order differs from Refresh_Grid's call, for example the
                    ' certificate number comes fourth and ClientInvoiceID sixth, following this
                    ' Get's own parameter list.
                    ClientInvoiceLine_ExportGrid_DATA.CacheItem = DataLayer.ClientInvoiceLine_ExportList.Get(
                                    .AssetModelIDFilterComboBox.SelectedValue,   '  AssetModel
                                    .AssetSerialNoFilterTextBox.Value,   '  Asset
                                    .AssetTypeIDFilterComboBox.SelectedValue,   '  AssetType
                                    .CertificateNoFilterTextBox.Value,   '  ClientBatteryCertificate
                                    .ClientIDFilterComboBox.SelectedValue,   '  Client
                                    .ClientInvoiceID,   '  ClientInvoice
                                    .ClientPriceIDFilterComboBox.SelectedValue,   '  ClientPrice
                                    .DispatchLoadNoFilterTextBox.Value,
                                    .DispatchOrderNoFilterTextBox.Value,
                                    .HazardGroupIDFilterComboBox.SelectedValue,   '  HazardGroup
                                    .HazardousBatteryConsignmentClientIDFilterComboBox.SelectedValue,   '  HazardousBatteryConsignment
                                    .InvoiceLineTypeIDFilterComboBox.SelectedValue,   '  InvoiceLineType
                                    .ProcessedDateFilterDatePicker.Value,   '  ProcessedDate
                                    .SalesOrderID,   '  SalesOrder
                                    .ServiceContractIDFilterComboBox.SelectedValue,   '  ServiceContract
                                    .SmartMeterGroupIDFilterComboBox.SelectedValue,   '  SmartMeterGroup
                                    .StockLocationNameFilterTextBox.Value,   '  StockLocation
                                    .HasClientPriceFilterCheckBox.IsChecked, .HasNoClientPriceFilterCheckBox.IsChecked,
                                    .ClientInvoiceGroupIDFilterComboBox.SelectedValue
                                    )

                    ' A failed fetch is turned into a ScreenDataException so the shared Catch can
                    ' report it.
                    If Not ClientInvoiceLine_ExportGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(ClientInvoiceLine_ExportGrid_DATA.CacheItem)

                    .ClientInvoiceLine_ExportGrid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled

                    ' The columns are appended before the merge for the same positional ItemArray
                    ' reason as in Refresh_Grid.
                    Dim dt As DataTable = ClientInvoiceLine_ExportGrid_DATA.CacheItem.Data
                    dt.Columns.Add(New DataColumn(Fields.ClientInvoiceLine_ExportGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                    dt.Columns.Add(New DataColumn(Fields.ClientInvoiceLine_ExportGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    dt.Columns.Add(New DataColumn(Fields.ClientInvoiceLine_ExportGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})

                    dt.Columns.Add(New DataColumn(Fields.ClientInvoiceLine_ExportGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    dt.Columns.Add(New DataColumn(Fields.ClientInvoiceLine_ExportGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                    ' ErrorData here belongs to the export grid, independently of the main grid's.
                    If Not .ClientInvoiceLine_ExportGrid.ErrorData Is Nothing Then

                        Dim errorList As New List(Of String)

                        For Each errorRow As DataRow In .ClientInvoiceLine_ExportGrid.ErrorData.Rows

                            ' 
                            ' refresh affected row
                            ' 

                            Dim ClientPriceID As Integer? = errorRow.Field(Of Integer?)(Fields.ClientInvoiceLine_ExportGrid_Columns.ClientPriceID.ColumnName)

                            If ClientPriceID.HasValue Then

                                ' ClientPriceID is the match key. If several fetched rows share
                                ' one price, only the first receives the error row's values and
                                ' the others keep what was fetched.
                                Dim matched As IEnumerable(Of DataRow) = From row As DataRow In dt.Rows Where row.Field(Of Integer?)(Fields.ClientInvoiceLine_ExportGrid_Columns.ClientPriceID.ColumnName) = ClientPriceID Select row

                                If matched.Any = False Then
                                    Dim errorText = errorRow.Field(Of String)(Fields.ClientInvoiceLine_ExportGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                    ' Same message format as the main grid, but keyed by
                                    ' ClientPriceID.
                                    errorList.Add($"{Fields.ClientInvoiceLine_ExportGrid_Columns.ClientPriceID.ColumnName}: {ClientPriceID}{vbCrLf}{errorText.Substring(errorText.IndexOf("*"c))}{vbCrLf}" & "")
                                Else
                                    dt.Rows(dt.Rows.IndexOf(matched(0))).ItemArray = errorRow.ItemArray
                                End If

                            Else

                                ' 
                                ' add new affected row
                                ' 

                                Dim NewRow As DataRow = dt.NewRow
                                ' Copied into a row created by dt, since ErrorData's own rows
                                ' cannot join dt.
                                NewRow.ItemArray = errorRow.ItemArray
                                dt.Rows.InsertAt(NewRow, 0)

                            End If

                        Next
                        If errorList.Count > 0 Then
                            MessageBoxHelper.ShowOK(
                        $"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}Rows affected:{vbCrLf}{vbCrLf}{String.Join(vbCrLf, errorList.ToArray)}")
                        End If

                        ' Same visibility rule as the main grid: the button shows only if at least
                        ' one error row was placed.
                        If .ClientInvoiceLine_ExportGrid.ErrorData.Rows.Count > errorList.Count Then
                            Fields.ClientInvoiceLine_ExportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Visible
                        Else
                            Fields.ClientInvoiceLine_ExportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                        End If
                        ' Marked dirty whenever ErrorData existed, matching Refresh_Grid.
                        .ClientInvoiceLine_ExportGrid.IsDirty = True
                    Else
                        Fields.ClientInvoiceLine_ExportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                        .ClientInvoiceLine_ExportGrid.IsDirty = False
                    End If
                    ' Cleared so these error rows are merged only once.
                    .ClientInvoiceLine_ExportGrid.ErrorData = Nothing
                    .ClientInvoiceLine_ExportGrid.RefreshGrid(dt, Nothing)
                    .ClientInvoiceLine_ExportGrid.ControlPermissions.ApplyPermissionType()

                Catch ex As ScreenDataException

                    _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

                Catch ex As Exception

                    _cfg.SetAbortAndClose(ex)

                Finally
                    ' Raised whenever the abort flag is set, including by an earlier failure.
                    If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
                End Try

            End With
        End Sub

        ''' <summary>
        ''' Rebuilds the filter panel: it resets values on the first pass, reloads each lookup list,
        ''' applies spawn values once, and enables or clears child filters according to their
        ''' parents. Unlike the grid refreshes it has no Try, so a failed lookup reaches the caller
        ''' as a ScreenDataException.
        ''' </summary>
        Sub RefreshMainFilters()

            With _cfg.Fields

                ' Kept raised while controls are reset and populated. It is lowered only after the
                ' selector display values are set, just before validation.
                Settings.WFSV.IsSuppressEvents = True

                ' On the first pass every filter starts empty, so only the spawn parameters
                ' applied below can pre-select anything. Later passes keep the user's current
                ' choices.
                If Not _cfg.IsInitialised Then
                    .ClientIDFilterComboBox.SelectedValue = New Integer?
                    .ClientInvoiceID = New Integer?
                    .InvoiceLineTypeIDFilterComboBox.SelectedValue = New Integer?
                    .ProcessedDateFilterDatePicker.Value = New Date?
                    .HazardousBatteryConsignmentClientIDFilterComboBox.SelectedValue = New Integer?
                    .AssetTypeIDFilterComboBox.SelectedValue = New Integer?
                    .AssetModelIDFilterComboBox.SelectedValue = New Integer?
                    .SmartMeterGroupIDFilterComboBox.SelectedValue = New Integer?
                    .HazardGroupIDFilterComboBox.SelectedValue = New Integer?
                    .ClientPriceIDFilterComboBox.SelectedValue = New Integer?
                    .HasClientPriceFilterCheckBox.IsChecked = False
                    .HasNoClientPriceFilterCheckBox.IsChecked = False
                    .AssetSerialNoFilterTextBox.Value = Nothing
                    .ServiceContractIDFilterComboBox.SelectedValue = New Integer?
                    .SalesOrderID = New Integer?
                    .ClientInvoiceGroupIDFilterComboBox.SelectedValue = New Integer?
                    .DispatchOrderNoFilterTextBox.Value = Nothing
                    .DispatchLoadNoFilterTextBox.Value = Nothing
                    .CertificateNoFilterTextBox.Value = Nothing
                    .StockLocationNameFilterTextBox.Value = Nothing
                End If

                ' The ten empty arguments take Get's defaults. The same client list is fetched a
                ' second time for the consignment client combo.
                FILTER_PANEL_DATA.ClientID_CACHEITEM = DataLayer.Client_SimpleList.Get(, , , , , , , , , )
                If Not FILTER_PANEL_DATA.ClientID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ClientID_CACHEITEM)
                .ClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ClientID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.Client_SimpleList.Fields.ClientID, GALROREN.Common.DAL.Silos.Client_SimpleList.Fields.ClientName)
                ' Spawn values apply only before the configuration is initialised and only for a
                ' spawn call, so a later reload never overrides the user's selections. The same
                ' guard repeats for each filter below.
                If Not _cfg.IsInitialised Then
                    If _cfg.SpawnParameters.HasSpawnCallValue Then
                        .ClientIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.ClientID
                    End If
                End If

                FILTER_PANEL_DATA.InvoiceLineTypeID_CACHEITEM = DataLayer.InvoiceLineType_SimpleList.Get()
                If Not FILTER_PANEL_DATA.InvoiceLineTypeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.InvoiceLineTypeID_CACHEITEM)
                .InvoiceLineTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.InvoiceLineTypeID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.InvoiceLineType_SimpleList.Fields.InvoiceLineTypeID, GALROREN.Common.DAL.Silos.InvoiceLineType_SimpleList.Fields.InvoiceLineTypeName)
                If Not _cfg.IsInitialised Then
                    If _cfg.SpawnParameters.HasSpawnCallValue Then
                        .InvoiceLineTypeIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.InvoiceLineTypeID
                    End If
                End If

                ' The date picker has no lookup list, so only its spawn value is applied.
                If Not _cfg.IsInitialised Then
                    If _cfg.SpawnParameters.HasSpawnCallValue Then
                        .ProcessedDateFilterDatePicker.Value = _cfg.SpawnParameters.ProcessedDate
                    End If
                End If

                FILTER_PANEL_DATA.HazardousBatteryConsignmentClientID_CACHEITEM = DataLayer.Client_SimpleList.Get(, , , , , , , , , )
                If Not FILTER_PANEL_DATA.HazardousBatteryConsignmentClientID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.HazardousBatteryConsignmentClientID_CACHEITEM)
                .HazardousBatteryConsignmentClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.HazardousBatteryConsignmentClientID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.Client_SimpleList.Fields.ClientID, GALROREN.Common.DAL.Silos.Client_SimpleList.Fields.ClientName)
                If Not _cfg.IsInitialised Then
                    If _cfg.SpawnParameters.HasSpawnCallValue Then
                        .HazardousBatteryConsignmentClientIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.HazardousBatteryConsignmentClientID
                    End If
                End If

                ' Asset type and the consignment client must be loaded and pre-selected before the
                ' asset model and service contract blocks below read them.
                FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = DataLayer.AssetType_SimpleList.Get(, )
                If Not FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM)
                .AssetTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.AssetType_SimpleList.Fields.AssetTypeID, GALROREN.Common.DAL.Silos.AssetType_SimpleList.Fields.AssetTypeName)
                If Not _cfg.IsInitialised Then
                    If _cfg.SpawnParameters.HasSpawnCallValue Then
                        .AssetTypeIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.AssetTypeID
                    End If
                End If

                FILTER_PANEL_DATA.SmartMeterGroupID_CACHEITEM = DataLayer.SmartMeterGroup.Get()
                If Not FILTER_PANEL_DATA.SmartMeterGroupID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.SmartMeterGroupID_CACHEITEM)
                .SmartMeterGroupIDFilterComboBox.Initialize(FILTER_PANEL_DATA.SmartMeterGroupID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.SmartMeterGroup.Fields.SmartMeterGroupID, GALROREN.Common.DAL.Silos.SmartMeterGroup.Fields.SmartMeterGroupName)
                If Not _cfg.IsInitialised Then
                    If _cfg.SpawnParameters.HasSpawnCallValue Then
                        .SmartMeterGroupIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.SmartMeterGroupID
                    End If
                End If

                FILTER_PANEL_DATA.HazardGroupID_CACHEITEM = DataLayer.HazardGroup.Get()
                If Not FILTER_PANEL_DATA.HazardGroupID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.HazardGroupID_CACHEITEM)
                .HazardGroupIDFilterComboBox.Initialize(FILTER_PANEL_DATA.HazardGroupID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.HazardGroup.Fields.HazardGroupID, GALROREN.Common.DAL.Silos.HazardGroup.Fields.HazardGroupName)
                If Not _cfg.IsInitialised Then
                    If _cfg.SpawnParameters.HasSpawnCallValue Then
                        .HazardGroupIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.HazardGroupID
                    End If
                End If

                ' Both price checkboxes are forced to False on the first pass when there is no
                ' spawn call; no spawn value is applied to them.
                If Not _cfg.IsInitialised Then
                    If Not _cfg.SpawnParameters.HasSpawnCallValue Then
                        .HasClientPriceFilterCheckBox.IsChecked = False
                    End If
                End If

                If Not _cfg.IsInitialised Then
                    If Not _cfg.SpawnParameters.HasSpawnCallValue Then
                        .HasNoClientPriceFilterCheckBox.IsChecked = False
                    End If
                End If

                ' The client invoice filter depends on the client. Its spawn value is taken only
                ' when a client is selected, and its selector button is hidden otherwise.
                If .ClientIDFilterComboBox.SelectedValue.HasValue Then
                    If Not _cfg.IsInitialised Then
                        If _cfg.SpawnParameters.HasSpawnCallValue Then
                            .ClientInvoiceID = _cfg.SpawnParameters.ClientInvoiceID
                        End If
                    End If
                    .ClientInvoiceIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                Else
                    .ClientInvoiceIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Hidden
                End If

                ' The asset model list is narrowed to the selected asset type. Without a type, the
                ' model selection is cleared and the combo is left visible but not enabled, so a
                ' stale model never reaches the grid queries.
                If .AssetTypeIDFilterComboBox.SelectedValue.HasValue Then
                    FILTER_PANEL_DATA.AssetModelID_CACHEITEM = DataLayer.AssetModel_SimpleList.Get(, .AssetTypeIDFilterComboBox.SelectedValue, False)
                    If Not FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.AssetModelID_CACHEITEM)
                    .AssetModelIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.AssetModel_SimpleList.Fields.AssetModelID, GALROREN.Common.DAL.Silos.AssetModel_SimpleList.Fields.AssetModelName)
                    If Not _cfg.IsInitialised Then
                        If _cfg.SpawnParameters.HasSpawnCallValue Then
                            .AssetModelIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.AssetModelID
                        End If
                    End If
                    .AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                Else
                    .AssetModelIDFilterComboBox.SelectedValue = New Integer?
                    .AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Visible
                End If

                ' The service contract list needs both an asset type and a consignment client. And
                ' evaluates both sides, which has no effect here because HasValue has no side
                ' effects. No spawn value is applied to this filter.
                If .AssetTypeIDFilterComboBox.SelectedValue.HasValue And .HazardousBatteryConsignmentClientIDFilterComboBox.SelectedValue.HasValue Then
                    FILTER_PANEL_DATA.ServiceContractID_CACHEITEM = DataLayer.ServiceContract_SimpleList.Get(, .AssetTypeIDFilterComboBox.SelectedValue, , .HazardousBatteryConsignmentClientIDFilterComboBox.SelectedValue, False, False, False, False)
                    If Not FILTER_PANEL_DATA.ServiceContractID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ServiceContractID_CACHEITEM)
                    .ServiceContractIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ServiceContractID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.ServiceContract_SimpleList.Fields.ServiceContractID, GALROREN.Common.DAL.Silos.ServiceContract_SimpleList.Fields.ServiceContractName)
                    .ServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                Else
                    .ServiceContractIDFilterComboBox.SelectedValue = New Integer?
                    .ServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Visible
                End If

                ' Sales order selection is offered only once a consignment client is chosen.
                If .HazardousBatteryConsignmentClientIDFilterComboBox.SelectedValue.HasValue Then
                    .SalesOrderIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                Else
                    .SalesOrderIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Hidden
                End If

                ' Invoice groups are loaded per selected client; without a client, the group is
                ' cleared and the combo is not enabled.
                If .ClientIDFilterComboBox.SelectedValue.HasValue Then
                    FILTER_PANEL_DATA.ClientInvoiceGroupID_CACHEITEM = DataLayer.ClientInvoiceGroup.Get(.ClientIDFilterComboBox.SelectedValue, False)
                    If Not FILTER_PANEL_DATA.ClientInvoiceGroupID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ClientInvoiceGroupID_CACHEITEM)
                    .ClientInvoiceGroupIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ClientInvoiceGroupID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.ClientInvoiceGroup.Fields.ClientInvoiceGroupID, GALROREN.Common.DAL.Silos.ClientInvoiceGroup.Fields.ClientInvoiceGroupName)
                    .ClientInvoiceGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                Else
                    .ClientInvoiceGroupIDFilterComboBox.SelectedValue = New Integer?
                    .ClientInvoiceGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Visible
                End If

                ' The client price list needs both a client and an invoice line type. It is also
                ' passed the asset model, asset type, hazard group and smart meter group
                ' selections, which is why those blocks run first.
                If .ClientIDFilterComboBox.SelectedValue.HasValue And .InvoiceLineTypeIDFilterComboBox.SelectedValue.HasValue Then
                    FILTER_PANEL_DATA.ClientPriceID_CACHEITEM = DataLayer.ClientPrice_SimpleList.Get(.AssetModelIDFilterComboBox.SelectedValue, .AssetTypeIDFilterComboBox.SelectedValue, .ClientIDFilterComboBox.SelectedValue, .HazardGroupIDFilterComboBox.SelectedValue, .InvoiceLineTypeIDFilterComboBox.SelectedValue, .SmartMeterGroupIDFilterComboBox.SelectedValue)
                    If Not FILTER_PANEL_DATA.ClientPriceID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ClientPriceID_CACHEITEM)
                    .ClientPriceIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ClientPriceID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.ClientPrice_SimpleList.Fields.ClientPriceID, GALROREN.Common.DAL.Silos.ClientPrice_SimpleList.Fields.ClientPriceRef)
                    If Not _cfg.IsInitialised Then
                        If _cfg.SpawnParameters.HasSpawnCallValue Then
                            .ClientPriceIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.ClientPriceID
                        End If
                    End If
                    .ClientPriceIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                Else
                    .ClientPriceIDFilterComboBox.SelectedValue = New Integer?
                    .ClientPriceIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Visible
                End If

                ' Display text is refreshed only after all IDs are final, while events are still
                ' suppressed.
                ClientInvoiceIDFilterSelector_SetDisplayValue()
                SalesOrderIDFilterSelector_SetDisplayValue()

                ' Lowered before validation, so the filter button update below runs with events
                ' active again.
                Settings.WFSV.IsSuppressEvents = False

                ' The filter button is enabled only when the range checks pass and at least one
                ' filter is set; otherwise it is hidden.
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                End If

            End With
        End Sub

        ''' <summary>
        ''' Runs range checks on the processed date and the three number boxes, then the
        ''' at-least-one-filter rule. An empty date picker compares as Nothing, which If treats as
        ''' False, so an empty date passes; the text boxes are checked only when they hold a value.
        ''' </summary>
        Function Filters_IsValid() As Boolean
            With _cfg.Fields

                ' A failed range check returns before Filters_IsSelected runs, so the validation
                ' label keeps whatever caption it had.
                If .ProcessedDateFilterDatePicker.Value < .ProcessedDateFilterDatePicker.MinValue Then
                    Return False
                ElseIf .ProcessedDateFilterDatePicker.Value > .ProcessedDateFilterDatePicker.MaxValue Then
                    Return False
                ElseIf .DispatchOrderNoFilterTextBox.Value IsNot Nothing AndAlso .DispatchOrderNoFilterTextBox.Value < .DispatchOrderNoFilterTextBox.MinValue Then
                    Return False
                ElseIf .DispatchOrderNoFilterTextBox.Value IsNot Nothing AndAlso .DispatchOrderNoFilterTextBox.Value > .DispatchOrderNoFilterTextBox.MaxValue Then
                    Return False
                ElseIf .DispatchLoadNoFilterTextBox.Value IsNot Nothing AndAlso .DispatchLoadNoFilterTextBox.Value < .DispatchLoadNoFilterTextBox.MinValue Then
                    Return False
                ElseIf .DispatchLoadNoFilterTextBox.Value IsNot Nothing AndAlso .DispatchLoadNoFilterTextBox.Value > .DispatchLoadNoFilterTextBox.MaxValue Then
                    Return False
                ElseIf .CertificateNoFilterTextBox.Value IsNot Nothing AndAlso .CertificateNoFilterTextBox.Value < .CertificateNoFilterTextBox.MinValue Then
                    Return False
                ElseIf .CertificateNoFilterTextBox.Value IsNot Nothing AndAlso .CertificateNoFilterTextBox.Value > .CertificateNoFilterTextBox.MaxValue Then
                    Return False
                End If

                ' Checked last, so it only decides the result once every range is within bounds.
                If Not Filters_IsSelected() Then Return False

            End With

            Return True
        End Function

        ''' <summary>
        ''' Every branch is empty on purpose. The first filter found set falls through to Return
        ''' True, and only when all of them are empty does the Else branch set the message and
        ''' return False. For example, with only a stock location name typed, the last ElseIf
        ''' matches and the result is True with an empty label.
        ''' </summary>
        Function Filters_IsSelected() As Boolean
            With _cfg.Fields

                ' Cleared first so an earlier "select a filter" message does not linger once a
                ' filter is set.
                .Filter_ValidationLabel.Caption = ""

                If .ClientIDFilterComboBox.SelectedValue.HasValue Then

                ElseIf .ClientInvoiceID.HasValue Then

                ElseIf .InvoiceLineTypeIDFilterComboBox.SelectedValue.HasValue Then

                ElseIf .ProcessedDateFilterDatePicker.Value.HasValue Then

                ElseIf .HazardousBatteryConsignmentClientIDFilterComboBox.SelectedValue.HasValue Then

                ElseIf .AssetTypeIDFilterComboBox.SelectedValue.HasValue Then

                ElseIf .AssetModelIDFilterComboBox.SelectedValue.HasValue Then

                ElseIf .SmartMeterGroupIDFilterComboBox.SelectedValue.HasValue Then

                ElseIf .HazardGroupIDFilterComboBox.SelectedValue.HasValue Then

                ElseIf .ClientPriceIDFilterComboBox.SelectedValue.HasValue Then

                ElseIf .HasClientPriceFilterCheckBox.IsChecked Then

                ElseIf .HasNoClientPriceFilterCheckBox.IsChecked Then

                ElseIf Not .AssetSerialNoFilterTextBox.Value Is Nothing Then

                ElseIf .ServiceContractIDFilterComboBox.SelectedValue.HasValue Then

                ElseIf .SalesOrderID.HasValue Then

                ElseIf .ClientInvoiceGroupIDFilterComboBox.SelectedValue.HasValue Then

                ElseIf Not .DispatchOrderNoFilterTextBox.Value Is Nothing Then

                ElseIf Not .DispatchLoadNoFilterTextBox.Value Is Nothing Then

                ElseIf Not .CertificateNoFilterTextBox.Value Is Nothing Then

                ElseIf Not .StockLocationNameFilterTextBox.Value Is Nothing Then

                Else

                    ' This is the only place in the shown code that sets this caption.
                    .Filter_ValidationLabel.Caption = "Please select at least one filter"
                    Return False

                End If

                ' Reached whenever any one of the listed filters holds a value.
                Return True

            End With
        End Function

        ''' <summary>
        ''' Turns the selected ClientInvoiceID into the invoice reference shown on the selector. An
        ''' unknown ID, or no ID, blanks the display without changing ClientInvoiceID itself. A
        ''' failed lookup throws ScreenDataException, which RefreshMainFilters does not catch.
        ''' </summary>
        Sub ClientInvoiceIDFilterSelector_SetDisplayValue()
            With _cfg.Fields
                If .ClientInvoiceID.HasValue Then
                    ' Only the ID argument is given; the two leading parameters take their
                    ' defaults.
                    Dim cacheItem = DataLayer.ClientInvoice_Search.Get(, , .ClientInvoiceID)
                    If Not cacheItem.Success Then Throw New ScreenDataException(cacheItem)
                    ' Only the first returned row's InvoiceRef is used.
                    If Not cacheItem.IsEmpty Then
                        .ClientInvoiceIDFilterSelector.Value = cacheItem.Data.Rows(0).Field(Of String)(GALROREN.Common.DAL.Silos.ClientInvoice_Search.Fields.InvoiceRef)
                    Else
                        .ClientInvoiceIDFilterSelector.Value = Nothing
                    End If
                Else
                    .ClientInvoiceIDFilterSelector.Value = Nothing
                End If
            End With
        End Sub

        ''' <summary>
        ''' Turns the selected SalesOrderID into the sales order full name shown on the selector,
        ''' following the same rules as the client invoice selector above.
        ''' </summary>
        Sub SalesOrderIDFilterSelector_SetDisplayValue()
            With _cfg.Fields
                If .SalesOrderID.HasValue Then
                    ' The ID is the third argument; the four trailing False values are passed
                    ' explicitly.
                    Dim cacheItem = DataLayer.SalesOrder_Search.Get(, , .SalesOrderID, False, False, False, False)
                    If Not cacheItem.Success Then Throw New ScreenDataException(cacheItem)
                    ' An empty result clears the display text but leaves SalesOrderID set, so
                    ' Filters_IsSelected still counts it as a filter.
                    If Not cacheItem.IsEmpty Then
                        .SalesOrderIDFilterSelector.Value = cacheItem.Data.Rows(0).Field(Of String)(GALROREN.Common.DAL.Silos.SalesOrder_Search.Fields.SalesOrderFullName)
                    Else
                        .SalesOrderIDFilterSelector.Value = Nothing
                    End If
                Else
                    .SalesOrderIDFilterSelector.Value = Nothing
                End If
            End With
        End Sub

    End Class

End Namespace
