' Loads the asset list screen: it fills the filter panel's combo boxes from data layer queries,
' checks whether the current filters allow a search, and loads the grid from those filter values.
' RefreshMainFilters resets every filter on the first pass and then applies spawn parameters. It
' fills parent filters before their dependents, and only then turns the filter button on or off
' through Filters_IsValid, which ends in Filters_IsSelected. Refresh_Grid reads the same filter
' controls into one Asset_List query and adds five row-state columns. It then merges any pending
' rows from Grid.ErrorData before binding. All state is reached through the Configuration held in
' _cfg: the field controls, IsInitialised, SpawnParameters, and the FILTER_PANEL_DATA and
' Grid_DATA cache items. The filters must be populated before Refresh_Grid runs, because the query
' takes its arguments straight from their current values.
Imports System.Data
Imports System.Linq
Imports GALROREN.Common
Imports GALROREN.Common.Structures
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.DAL.Framework
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers
Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms.Extensions

Namespace Asset.List
''' <summary>
''' Holds no data of its own beyond the configuration; every method reads and writes controls and
''' cache items reached through _cfg.Fields or the FILTER_PANEL_DATA and Grid_DATA holders, so calls
''' on one instance act on whichever screen that configuration belongs to.
''' </summary>
Public Class DataBinder

#Region " Constructor "
    ''' <summary>
    ''' Shared screen context: controls under Fields, initialisation and abort flags, spawn
    ''' parameters, and the DataBinder reference that RefreshMainFilters uses to reach
    ''' Filters_IsValid.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Separate from _cfg.Fields.Grid.IsDirty, which Refresh_Grid sets according to whether pending
    ''' error rows were present.
    ''' </summary>
    Public Property IsDirty As Boolean = False

    ''' <summary>
    ''' The configuration is stored as given and never replaced, so all later calls work against the
    ''' same screen fields.
    ''' </summary>
    Sub New(ByVal configuration As Configuration)
        _cfg = configuration
    End Sub
#End Region

#Region " Get Data "
    ''' <summary>
    ''' Runs the asset list query with the current filter values, adds row-state columns, overlays
    ''' pending error rows, and binds the result. Any failure is routed to SetAbortAndClose, and the
    ''' finally block raises the critical-error path whenever the configuration has been flagged to
    ''' abort.
    ''' </summary>
    Public Sub Refresh_Grid()
        ' Passed unchanged as the last argument of both SetAbortAndClose calls below.
        Dim sBreadCrumb As String = "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.List\DataBinder.vb"
        With _cfg.Fields
            ' Everything from the query to the final permission pass sits inside one Try, so a
            ' failed load, a failed merge or a failed bind all end in the same abort handling.
            Try
                ' Load Data
                Grid_DATA.CacheItem = APSV.DataLayer.Asset_List.Get(
                                            .AssetModelIDFilterComboBox.SelectedValue,
                                            .AssetSerialNoFilterTextBox.Value,
                                            .AssetTypeIDFilterComboBox.SelectedValue,
                                            .LocationIDFilterComboBox.SelectedValue,
                                            .ManufactureYearFilterComboBox.SelectedValue,
                                            .DeliveryFromDateFilterDatePicker.Value,
                                            .DeliveryToDateFilterDatePicker.Value,
                                            .FilterAssetStatusIDFilterComboBox.SelectedValue,
                                            .ManufacturerIDFilterComboBox.SelectedValue,
                                            .BadgeClientIDFilterComboBox.SelectedValue,
                                            .LabelClientIDFilterComboBox.SelectedValue,
                                            .IsInStorageFilterCheckBox.IsChecked.Value,
                                            .IsNotInStorageFilterCheckBox.IsChecked.Value,
                                            .SalesOrderID,
                                            .ConsignmentClientIDFilterComboBox.SelectedValue,
                                            .ServiceContractIDFilterComboBox.SelectedValue,
                                            .FilterServiceTypeIDFilterComboBox.SelectedValue,
                                            .HasNoManufactureYearFilterCheckBox.IsChecked.Value,
                                            .CriticalFailureCategoryIDFilterComboBox.SelectedValue,
                                            .InStockHandlingUnitStockLocationNameFilterTextBox.Value,
                                            .InStockStockLocationStockLocationIDFilterComboBox.SelectedValue,
                                            .FilterAssetMatchTypeIDFilterComboBox.SelectedValue,
                                            .InStockStockLocationNameFilterTextBox.Value,
                                            .InStockStockLocationNoFilterTextBox.Value,
                                            .CompositeOwnerClientIDFilterComboBox.SelectedValue,
                                            .ReturnReasonIDFilterComboBox.SelectedValue,
                                            .ModelGroupIDFilterComboBox.SelectedValue,
                                            .WorkflowTypeIDFilterComboBox.SelectedValue
                                        )
                ' A result that is not Success is turned into a ScreenDataException, which the
                ' first Catch below unpacks for its message, parameter text and user message.
                If Not Grid_DATA.CacheItem.Success Then
                    Throw New ScreenDataException(Grid_DATA.CacheItem)
                End If

                ' Apply any permission restrictions as to what data is loaded
                .Grid.ControlPermissions.RuntimePermissionType = PermissionType.Full

                ' Populate Grid Control
                Dim data = Grid_DATA.CacheItem.Data
                ' The five columns are added to the table the query just returned, so they are not
                ' part of the server result. Each has a default: valid True, deleted False,
                ' changed False, error flag False, error text empty. Rows created later through
                ' NewRow start in that state until their ItemArray is overwritten.
                With data

                    ' Add Grid Columns
                    .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                    .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                    ' Set row error values
                    If _cfg.Fields.Grid.ErrorData IsNot Nothing Then

                        ' Collects one message per error row whose AssetID no longer matches any
                        ' freshly loaded row; these messages are shown together after the loop.
                        Dim arr As New List(Of String)

                        ' Error rows come from the grid's ErrorData table and are matched to the
                        ' new data by the AssetID column only.
                        For Each errorRow As DataRow In _cfg.Fields.Grid.ErrorData.Rows
                            ' AssetID is read as nullable. A null ID takes the Else branch below,
                            ' where the error row is added as a new row rather than matched.
                            Dim errorID As Integer? = errorRow.Field(Of Integer?)(Fields.Grid_Columns.AssetID.ColumnName)
                            If errorID.HasValue Then
                                ' Lazy LINQ query over the current rows. Any() and the indexing
                                ' below each enumerate it, and the rows inserted at position 0 by
                                ' earlier iterations are part of what it scans.
                                Dim matchingRows = From row As DataRow In .Rows
                                                   Where row.Field(Of Integer?)(Fields.Grid_Columns.AssetID.ColumnName) = errorID
                                                   Select row
                                ' No match means the asset row has left the result since the error
                                ' was recorded, so the error is reported in the message box
                                ' instead of being placed on the grid.
                                If Not matchingRows.Any() Then
                                    ' The message keeps only the error text from its first
                                    ' asterisk onward. For AssetID 42 with text "Row 3 *Serial
                                    ' required" the entry reads "<AssetID column name>: 42", a new
                                    ' line, then "*Serial required" and a new line.
                                    Dim errorText = errorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                    arr.Add(String.Format(
                                            "{0}: {1}{2}{3}",
                                            Fields.Grid_Columns.AssetID.ColumnName,
                                            errorID,
                                            vbNewLine,
                                            String.Format(
                                                "{0}{1}",
                                                errorText.Substring(errorText.IndexOf("*"c)),
                                                vbNewLine
                                            ) & ""
                                        )
                                    )
                                Else
                                    ' Only the first matching row is used. Its position is looked
                                    ' up so the whole row can be replaced in place.
                                    Dim i As Integer = .Rows.IndexOf(matchingRows(0))
                                    ' ItemArray is assigned by position, so the error row's
                                    ' columns must line up with the loaded columns plus the five
                                    ' added above. The replacement carries the error flags and
                                    ' edited values back onto the grid.
                                    .Rows(i).ItemArray = errorRow.ItemArray
                                End If
                            Else
                                ' Error rows with no AssetID are inserted at index 0, so they
                                ' appear above the loaded data. When there are several, the last
                                ' one processed ends up on top.
                                Dim r As DataRow = .NewRow
                                r.ItemArray = errorRow.ItemArray
                                .Rows.InsertAt(r, 0)
                            End If
                        Next errorRow

                        ' Shown only when at least one error row could not be placed. All unplaced
                        ' entries are joined by new lines under the explanatory text.
                        If arr.Count > 0 Then
                            MessageBoxHelper.ShowOK(
                                "Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user." &
                                String.Format("{0}Rows affected:", vbNewLine & vbNewLine) & vbNewLine & vbNewLine &
                                String.Join(vbNewLine, arr.ToArray())
                            )
                        End If

                        ' The error button column is shown when some error rows were placed.
                        ' Example: 3 error rows with 1 unplaced gives 3 > 1, so the permission is
                        ' Full. With 2 error rows and both unplaced, 2 > 2 is false and the column
                        ' gets NoAccess.
                        If _cfg.Fields.Grid.ErrorData.Rows.Count > arr.Count Then
                            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Full
                        Else
                            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.NoAccess
                        End If
                        ' The grid is marked dirty whenever error data existed, including the case
                        ' where none of its rows could be placed.
                        _cfg.Fields.Grid.IsDirty = True
                    Else
                        ' With no pending error rows, the error button column is hidden and the
                        ' grid is marked clean.
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.NoAccess
                        _cfg.Fields.Grid.IsDirty = False
                    End If

                    ' Bind data to grid
                    _cfg.Fields.Grid.ErrorData = Nothing
                    ' ErrorData has just been cleared, so the next refresh starts from server data
                    ' alone. The merged table is bound here, and the permission pass that follows
                    ' applies the Full runtime permission set before the merge.
                    _cfg.Fields.Grid.RefreshGrid(data, Nothing)

                    ' Apply permissiosn
                    _cfg.Fields.Grid.ControlPermissions.ApplyPermissionType()

                End With
            Catch ex As ScreenDataException
                ' Data-layer failures carry their own message, parameter text and user message
                ' into the abort record.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, sBreadCrumb)
            Catch ex As Exception
                ' Any other exception is recorded with only the exception and the path string; the
                ' optional arguments are left at their defaults.
                _cfg.SetAbortAndClose(ex, , , , , sBreadCrumb)
            Finally
                If _cfg.IsAbortAndClose Then
                    ' Runs after success or after either catch, and acts whenever the abort flag
                    ' is set on the configuration, including when it was set before this call.
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Fills every filter combo box from the data layer and applies first-load resets and spawn
    ''' values. It then resolves the cascading filters, where each child list is fetched only if its
    ''' parent has a value, and finally sets the filter button's visibility. Any unsuccessful fetch
    ''' throws ScreenDataException to the caller, because this method has no Try of its own.
    ''' </summary>
    Public Sub RefreshMainFilters()
        With _cfg.Fields
            ' Programmatic SelectedValue and IsChecked changes below would otherwise reach the
            ' controls' change handlers. If an exception is thrown before suppression is switched
            ' back off, it remains on.
            WFSV.IsSuppressEvents = True

            ' Only on the screen's first pass are all filters cleared. On later calls the user's
            ' current selections survive and feed the cascade lookups below.
            If Not _cfg.IsInitialised Then
                .AssetSerialNoFilterTextBox.Value = Nothing
                .LocationIDFilterComboBox.SelectedValue = Nothing
                .InStockStockLocationStockLocationIDFilterComboBox.SelectedValue = Nothing
                .InStockHandlingUnitStockLocationNameFilterTextBox.Value = Nothing
                .InStockStockLocationNameFilterTextBox.Value = Nothing
                .InStockStockLocationNoFilterTextBox.Value = Nothing
                .AssetTypeIDFilterComboBox.SelectedValue = Nothing
                .AssetModelIDFilterComboBox.SelectedValue = Nothing
                .CompositeOwnerClientIDFilterComboBox.SelectedValue = Nothing
                .ConsignmentClientIDFilterComboBox.SelectedValue = Nothing
                .SalesOrderID = Nothing
                .ServiceContractIDFilterComboBox.SelectedValue = Nothing
                .WorkflowTypeIDFilterComboBox.SelectedValue = Nothing
                .ModelGroupIDFilterComboBox.SelectedValue = Nothing
                .ManufacturerIDFilterComboBox.SelectedValue = Nothing
                .BadgeClientIDFilterComboBox.SelectedValue = Nothing
                .LabelClientIDFilterComboBox.SelectedValue = Nothing
                .ManufactureYearFilterComboBox.SelectedValue = Nothing
                .FilterAssetStatusIDFilterComboBox.SelectedValue = Nothing
                .ReturnReasonIDFilterComboBox.SelectedValue = Nothing
                .FilterAssetMatchTypeIDFilterComboBox.SelectedValue = Nothing
                .FilterServiceTypeIDFilterComboBox.SelectedValue = Nothing
                .CriticalFailureCategoryIDFilterComboBox.SelectedValue = Nothing
                .DeliveryFromDateFilterDatePicker.Value = Nothing
                .DeliveryToDateFilterDatePicker.Value = Nothing
                .HasNoManufactureYearFilterCheckBox.IsChecked = False
                .IsInStorageFilterCheckBox.IsChecked = False
                .IsNotInStorageFilterCheckBox.IsChecked = False
            End If

            ' Load APSV Filter ComboBox Data Providers
            FILTER_PANEL_DATA.LocationID_CACHEITEM = APSV.DataLayer.Location.Get(Nothing) 'No parameters needed, this is root level
            ' Each list fetch follows the same rule: fetch, throw on failure, then Initialize with
            ' value and display columns. A throw leaves later filters unpopulated.
            If Not FILTER_PANEL_DATA.LocationID_CACHEITEM.Success Then
                Throw New ScreenDataException(FILTER_PANEL_DATA.LocationID_CACHEITEM)
            End If

            ' Initialize takes the data table plus the column used as the value and the column
            ' shown as text.
            .LocationIDFilterComboBox.Initialize(
             FILTER_PANEL_DATA.LocationID_CACHEITEM.Data,
             Location.Fields.LOCATIONID,
             Location.Fields.LOCATIONNAME
             )

            ' Location is restored from FilterAutoPopulateHelper only when the screen was not
            ' spawned. In both cases the final selection is written back to the helper. A spawned
            ' first load therefore stores the cleared value, so Nothing replaces whatever the
            ' helper held.
            If Not _cfg.IsInitialised Then
                ' We need to handle cascading filter from spawn, if required
                If Not _cfg.SpawnParameters.HasSpawnCallValue Then
                    .LocationIDFilterComboBox.SelectedValue = FilterAutoPopulateHelper.LocationID
                End If
                FilterAutoPopulateHelper.LocationID = .LocationIDFilterComboBox.SelectedValue
            End If

            ' Load APSV Filter ComboBox Data Providers
            FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = APSV.DataLayer.AssetType_SimpleList.Get(Nothing, Nothing) 'No parameters needed, this is root level
            ' The asset type list is fetched with both arguments Nothing.
            If Not FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Success Then
                Throw New ScreenDataException(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM)
            End If

            .AssetTypeIDFilterComboBox.Initialize(
                FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Data,
                AssetType_SimpleList.Fields.ASSETTYPEID,
                AssetType_SimpleList.Fields.ASSETTYPENAME
            )

            ' We need to handle cascading filter from spawn, if required
            If Not _cfg.IsInitialised Then
                ' A spawn value is applied after Initialize, so the combo already has its data. It
                ' must be set before the asset model cascade further down reads AssetTypeID.
                If _cfg.SpawnParameters.HasSpawnCallValue Then
                    .AssetTypeIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.AssetTypeID
                End If
            End If

            ' Load APSV Filter ComboBox Data Providers
            FILTER_PANEL_DATA.CompositeOwnerClientID_CACHEITEM = APSV.DataLayer.Client_OwnerList.Get(
                        False,
                        True,
                        Nothing,
                        Nothing
                    )
            ' The composite owner, badge and label filters each make an identical Client_OwnerList
            ' call with (False, True, Nothing, Nothing), storing it in a separate cache item.
            If Not FILTER_PANEL_DATA.CompositeOwnerClientID_CACHEITEM.Success Then
                Throw New ScreenDataException(FILTER_PANEL_DATA.CompositeOwnerClientID_CACHEITEM)
            End If

            .CompositeOwnerClientIDFilterComboBox.Initialize(
                FILTER_PANEL_DATA.CompositeOwnerClientID_CACHEITEM.Data,
                Client_OwnerList.Fields.CLIENTID,
                Client_OwnerList.Fields.CLIENTNAME
            )

            ' We need to handle cascading filter from spawn, if required
            If Not _cfg.IsInitialised Then
                ' The spawned owner client is applied before the model group lookup, which passes
                ' this value through.
                If _cfg.SpawnParameters.HasSpawnCallValue Then
                    .CompositeOwnerClientIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.CompositeOwnerClientID
                End If
            End If

            ' Load APSV Filter ComboBox Data Providers
            FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM = APSV.DataLayer.Client_SimpleList.Get(
                    Nothing,
                    False,
                    False,
                    False,
                    False,
                    True,
                    False,
                    False,
                    False,
                    Nothing
            )
            ' The consignment client list uses a fixed set of flags, with only the sixth argument
            ' True.
            If Not FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM.Success Then
                Throw New ScreenDataException(FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM)
            End If

            .ConsignmentClientIDFilterComboBox.Initialize(
                FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM.Data,
                Client_SimpleList.Fields.CLIENTID,
                Client_SimpleList.Fields.CLIENTNAME
            )

            ' We need to handle cascading filter from spawn, if required
            If Not _cfg.IsInitialised Then
                If _cfg.SpawnParameters.HasSpawnCallValue Then
                    ' Must be set before the service contract cascade, which is enabled only when
                    ' this combo has a value.
                    .ConsignmentClientIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.ConsignmentClientID
                End If
            End If

            ' Load APSV Filter ComboBox Data Providers
            FILTER_PANEL_DATA.WorkflowTypeID_CACHEITEM = APSV.DataLayer.WorkflowType.Get()
            ' Workflow type has no spawn value. A selection here, together with an asset type, is
            ' what enables the model group lookup.
            If Not FILTER_PANEL_DATA.WorkflowTypeID_CACHEITEM.Success Then
                Throw New ScreenDataException(FILTER_PANEL_DATA.WorkflowTypeID_CACHEITEM)
            End If

            .WorkflowTypeIDFilterComboBox.Initialize(
                FILTER_PANEL_DATA.WorkflowTypeID_CACHEITEM.Data,
                WorkflowType.Fields.WORKFLOWTYPEID,
                WorkflowType.Fields.WORKFLOWTYPENAME
            )

            ' Load APSV Filter ComboBox Data Providers
            FILTER_PANEL_DATA.ManufacturerID_CACHEITEM = APSV.DataLayer.Manufacturer.Get()
            If Not FILTER_PANEL_DATA.ManufacturerID_CACHEITEM.Success Then
                Throw New ScreenDataException(FILTER_PANEL_DATA.ManufacturerID_CACHEITEM)
            End If

            .ManufacturerIDFilterComboBox.Initialize(
                FILTER_PANEL_DATA.ManufacturerID_CACHEITEM.Data,
                GALROREN.Common.DAL.Silos.Manufacturer.Fields.MANUFACTURERID,
                GALROREN.Common.DAL.Silos.Manufacturer.Fields.MANUFACTURERNAME
            )

            ' We need to handle any cascading filters, if required
            If Not _cfg.IsInitialised Then
                ' The manufacturer is restored from spawn parameters only on a spawned first load.
                If _cfg.SpawnParameters.HasSpawnCallValue Then
                    .ManufacturerIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.ManufacturerID
                End If
            End If

            ' Load APSV Filter ComboBox Data Providers
            ' Note: we use hard coded Client Type parameters.
            FILTER_PANEL_DATA.BadgeClientID_CACHEITEM = APSV.DataLayer.Client_OwnerList.Get(
                        False,
                        True,
                        Nothing,
                        Nothing
                    )
            ' The badge filter has no spawn handling, so on first load it keeps the Nothing set by
            ' the reset block.
            If Not FILTER_PANEL_DATA.BadgeClientID_CACHEITEM.Success Then
                Throw New ScreenDataException(FILTER_PANEL_DATA.BadgeClientID_CACHEITEM)
            End If

            .BadgeClientIDFilterComboBox.Initialize(
                FILTER_PANEL_DATA.BadgeClientID_CACHEITEM.Data,
                Client_OwnerList.Fields.CLIENTID,
                Client_OwnerList.Fields.CLIENTNAME
            )

            ' Load APSV Filter ComboBox Data Providers
            ' Note: we use hard coded Client Type parameters.
            FILTER_PANEL_DATA.LabelClientID_CACHEITEM = APSV.DataLayer.Client_OwnerList.Get(
                        False,
                        True,
                        Nothing,
                        Nothing
                    )
            ' The label client list is fetched separately, with the same parameters as the badge
            ' list.
            If Not FILTER_PANEL_DATA.LabelClientID_CACHEITEM.Success Then
                Throw New ScreenDataException(FILTER_PANEL_DATA.LabelClientID_CACHEITEM)
            End If

            .LabelClientIDFilterComboBox.Initialize(
                FILTER_PANEL_DATA.LabelClientID_CACHEITEM.Data,
                Client_OwnerList.Fields.CLIENTID,
                Client_OwnerList.Fields.CLIENTNAME
            )

            ' Load APSV Filter ComboBox Data Providers
            FILTER_PANEL_DATA.ManufactureYear_CACHEITEM = APSV.DataLayer.ManufactureYear.Get(True)
            ' The manufacture year list is fetched with True as its only argument; values come
            ' from MANUFACTUREYEAR and the displayed text from MANUFACTUREYEARTEXT.
            If Not FILTER_PANEL_DATA.ManufactureYear_CACHEITEM.Success Then
                Throw New ScreenDataException(FILTER_PANEL_DATA.ManufactureYear_CACHEITEM)
            End If

            .ManufactureYearFilterComboBox.Initialize(
                FILTER_PANEL_DATA.ManufactureYear_CACHEITEM.Data,
                ManufactureYear.Fields.MANUFACTUREYEAR,
                ManufactureYear.Fields.MANUFACTUREYEARTEXT
            )

            ' Load APSV Filter ComboBox Data Providers
            FILTER_PANEL_DATA.FilterAssetStatusID_CACHEITEM = APSV.DataLayer.AssetStatus.Get(Nothing, False, True, False, False, False, False, False)
            ' Asset status is fetched with Nothing followed by seven flags, of which only the
            ' second is True.
            If Not FILTER_PANEL_DATA.FilterAssetStatusID_CACHEITEM.Success Then
                Throw New ScreenDataException(FILTER_PANEL_DATA.FilterAssetStatusID_CACHEITEM)
            End If

            .FilterAssetStatusIDFilterComboBox.Initialize(
                FILTER_PANEL_DATA.FilterAssetStatusID_CACHEITEM.Data,
                AssetStatus.Fields.ASSETSTATUSID,
                AssetStatus.Fields.ASSETSTATUSNAME
            )

            ' We need to handle any cascading filters, if required
            If Not _cfg.IsInitialised Then
                If _cfg.SpawnParameters.HasSpawnCallValue Then
                    ' The spawned asset status is applied after the list exists, so the selection
                    ' refers to loaded data.
                    .FilterAssetStatusIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.FilterAssetStatusID
                End If
            End If

            ' Load APSV Filter ComboBox Data Providers
            FILTER_PANEL_DATA.ReturnReasonID_CACHEITEM = APSV.DataLayer.ReturnReason.Get(False)
            ' The return reason list is fetched with False and, like match type, gets no spawn
            ' value.
            If Not FILTER_PANEL_DATA.ReturnReasonID_CACHEITEM.Success Then
                Throw New ScreenDataException(FILTER_PANEL_DATA.ReturnReasonID_CACHEITEM)
            End If

            .ReturnReasonIDFilterComboBox.Initialize(
                FILTER_PANEL_DATA.ReturnReasonID_CACHEITEM.Data,
                GALROREN.Common.DAL.Silos.ReturnReason.Fields.RETURNREASONID,
                GALROREN.Common.DAL.Silos.ReturnReason.Fields.RETURNREASONNAME
            )

            ' Load APSV Filter ComboBox Data Providers
            FILTER_PANEL_DATA.FilterAssetMatchTypeID_CACHEITEM = APSV.DataLayer.AssetMatchType.Get(True)
            ' The asset match type list is fetched with True.
            If Not FILTER_PANEL_DATA.FilterAssetMatchTypeID_CACHEITEM.Success Then
                Throw New ScreenDataException(FILTER_PANEL_DATA.FilterAssetMatchTypeID_CACHEITEM)
            End If

            .FilterAssetMatchTypeIDFilterComboBox.Initialize(
                FILTER_PANEL_DATA.FilterAssetMatchTypeID_CACHEITEM.Data,
                AssetMatchType.Fields.ASSETMATCHTYPEID,
                AssetMatchType.Fields.ASSETMATCHTYPENAME
            )

            ' Load APSV Filter ComboBox Data Providers
            FILTER_PANEL_DATA.FilterServiceTypeID_CACHEITEM = APSV.DataLayer.ServiceType_All.Get()
            ' The service type list takes no arguments; a spawned value is applied just after it
            ' is initialised.
            If Not FILTER_PANEL_DATA.FilterServiceTypeID_CACHEITEM.Success Then
                Throw New ScreenDataException(FILTER_PANEL_DATA.FilterServiceTypeID_CACHEITEM)
            End If

            .FilterServiceTypeIDFilterComboBox.Initialize(
                FILTER_PANEL_DATA.FilterServiceTypeID_CACHEITEM.Data,
                ServiceType_All.Fields.SERVICETYPEID,
                ServiceType_All.Fields.SERVICETYPENAME
            )

            ' We need to handle any cascading filters, if required
            If Not _cfg.IsInitialised Then
                If _cfg.SpawnParameters.HasSpawnCallValue Then
                    .FilterServiceTypeIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.FilterServiceTypeID
                End If
            End If

            ' Load APSV Filter ComboBox Data Providers
            FILTER_PANEL_DATA.CriticalFailureCategoryID_CACHEITEM = APSV.DataLayer.FailureCategory_List.Get(
                Nothing,
                False,
                Nothing,
                Nothing
            )
            ' The failure category list is fetched with Nothing, False, Nothing, Nothing; no spawn
            ' value is applied to it.
            If Not FILTER_PANEL_DATA.CriticalFailureCategoryID_CACHEITEM.Success Then
                Throw New ScreenDataException(FILTER_PANEL_DATA.CriticalFailureCategoryID_CACHEITEM)
            End If

            .CriticalFailureCategoryIDFilterComboBox.Initialize(
                FILTER_PANEL_DATA.CriticalFailureCategoryID_CACHEITEM.Data,
                FailureCategory_List.Fields.FAILURECATEGORYID,
                FailureCategory_List.Fields.FAILURECATEGORYNAME
            )

            ' We need to handle any cascading filters, if required
            If Not _cfg.IsInitialised Then
                If _cfg.SpawnParameters.HasSpawnCallValue Then
                    ' Dates come straight from the spawn parameters with no range check. An
                    ' out-of-range date is caught later by Filters_IsValid, which then hides the
                    ' filter button.
                    .DeliveryFromDateFilterDatePicker.Value = _cfg.SpawnParameters.DeliveryFromDate
                End If
            End If

            ' We need to handle cascading filter from spawn, if required
            If Not _cfg.IsInitialised Then
                If _cfg.SpawnParameters.HasSpawnCallValue Then
                    .DeliveryToDateFilterDatePicker.Value = _cfg.SpawnParameters.DeliveryToDate
                End If
            End If

            ' We need to handle cascading filter from spawn, if required
            If Not _cfg.IsInitialised Then
                ' For the three checkboxes, the spawned branch is empty. A spawned first load
                ' keeps the False set in the reset block, and a normal first load sets False again
                ' here.
                If _cfg.SpawnParameters.HasSpawnCallValue Then
                Else
                    .HasNoManufactureYearFilterCheckBox.IsChecked = False
                End If
            End If

            ' We need to handle cascading filter from spawn, if required
            If Not _cfg.IsInitialised Then
                If _cfg.SpawnParameters.HasSpawnCallValue Then
                Else
                    .IsInStorageFilterCheckBox.IsChecked = False
                End If
            End If

            ' We need to handle cascading filter from spawn, if required
            If Not _cfg.IsInitialised Then
                If _cfg.SpawnParameters.HasSpawnCallValue Then
                Else
                    .IsNotInStorageFilterCheckBox.IsChecked = False
                End If
            End If

            ' Cascading filter scenario: Location ID >> Stock Location ID
            ' ********************************************************************************************************************************************
            If (.LocationIDFilterComboBox.SelectedValue.HasValue) Then
                ' Stock locations are listed only for the selected location. Because of that, this
                ' block has to run after the location combo is restored above.
                FILTER_PANEL_DATA.InStockStockLocationStockLocationID_CACHEITEM = APSV.DataLayer.StockLocation_StockLocationList.Get(
                    False,
                    .LocationIDFilterComboBox.SelectedValue,
                    Nothing,
                    False,
                    Nothing,
                    Nothing
                )
                If Not FILTER_PANEL_DATA.InStockStockLocationStockLocationID_CACHEITEM.Success Then
                    Throw New ScreenDataException(FILTER_PANEL_DATA.InStockStockLocationStockLocationID_CACHEITEM)
                End If

                .InStockStockLocationStockLocationIDFilterComboBox.Initialize(
                    FILTER_PANEL_DATA.InStockStockLocationStockLocationID_CACHEITEM.Data,
                    StockLocation_StockLocationList.Fields.STOCKLOCATIONID,
                    StockLocation_StockLocationList.Fields.STOCKLOCATIONNAME
                )
                ' DependencyPermissionType Full enables the child combo. In the Else branch the
                ' child selection is cleared and the combo made ReadOnly, so a stale stock
                ' location can't outlive its parent.
                .InStockStockLocationStockLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Full
            Else
                .InStockStockLocationStockLocationIDFilterComboBox.SelectedValue = Nothing
                .InStockStockLocationStockLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
            End If

            ' Cascading filter scenario: AssetType ID >> Asset Model ID
            ' ********************************************************************************************************************************************
            If (.AssetTypeIDFilterComboBox.SelectedValue.HasValue) Then
                ' The model list depends on the selected asset type. Example: clearing the asset
                ' type leads to the Else branch, which sets the model to Nothing before the model
                ' group lookup reads it.
                FILTER_PANEL_DATA.AssetModelID_CACHEITEM = APSV.DataLayer.AssetModel_SimpleList.Get(
                    Nothing,
                    .AssetTypeIDFilterComboBox.SelectedValue,
                    False
                )
                If Not FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Success Then
                    Throw New ScreenDataException(FILTER_PANEL_DATA.AssetModelID_CACHEITEM)
                End If

                .AssetModelIDFilterComboBox.Initialize(
                    FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Data,
                    AssetModel_SimpleList.Fields.ASSETMODELID,
                    AssetModel_SimpleList.Fields.ASSETMODELNAME
                )

                ' Handle the spawn parameters.
                If Not _cfg.IsInitialised Then
                    If _cfg.SpawnParameters.HasSpawnCallValue Then
                        ' The spawned model is applied only when an asset type is present, since
                        ' without one no model list exists.
                        .AssetModelIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.AssetModelID
                    End If
                End If

                .AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Full
            Else
                .AssetModelIDFilterComboBox.SelectedValue = Nothing
                .AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
            End If

            ' Cascading filter scenario: Consignment Client >> Service Contract
            ' ********************************************************************************************************************************************
            If (.ConsignmentClientIDFilterComboBox.SelectedValue.HasValue) Then
                ' Contracts are filtered by the consignment client and also by the current asset
                ' type, which may be Nothing.
                FILTER_PANEL_DATA.ServiceContractID_CACHEITEM = APSV.DataLayer.ServiceContract_SimpleList.Get(
                    .ConsignmentClientIDFilterComboBox.SelectedValue,
                    .AssetTypeIDFilterComboBox.SelectedValue,
                    Nothing,
                    Nothing,
                    False,
                    False,
                    False,
                    False
                )
                If Not FILTER_PANEL_DATA.ServiceContractID_CACHEITEM.Success Then
                    Throw New ScreenDataException(FILTER_PANEL_DATA.ServiceContractID_CACHEITEM)
                End If

                .ServiceContractIDFilterComboBox.Initialize(
                    FILTER_PANEL_DATA.ServiceContractID_CACHEITEM.Data,
                    ServiceContract_SimpleList.Fields.SERVICECONTRACTID,
                    ServiceContract_SimpleList.Fields.SERVICECONTRACTNAME
                )

                ' Handle the spawn parameters.
                If Not _cfg.IsInitialised Then
                    If _cfg.SpawnParameters.HasSpawnCallValue Then
                        ' The spawned contract is applied only after the contract list has been
                        ' loaded for the chosen consignment client.
                        .ServiceContractIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.ServiceContractID
                    End If
                End If

                .ServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Full
            Else
                ' Clearing here means the model group lookup below receives Nothing for the
                ' contract.
                .ServiceContractIDFilterComboBox.SelectedValue = Nothing
                .ServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
            End If

            'Model Group
            If (.AssetTypeIDFilterComboBox.SelectedValue.HasValue And .WorkflowTypeIDFilterComboBox.SelectedValue.HasValue) Then
                ' Reached only when both asset type and workflow type have values. The lookup
                ' passes the model, consignment client, owner and contract selections resolved
                ' above, so the order of the cascades decides what it filters on. The model group
                ' has no spawn handling.
                FILTER_PANEL_DATA.ModelGroupID_CACHEITEM = APSV.DataLayer.ModelGroup_SimpleList.Get(
                    .AssetModelIDFilterComboBox.SelectedValue,
                    .AssetTypeIDFilterComboBox.SelectedValue,
                    .ConsignmentClientIDFilterComboBox.SelectedValue,
                    False,
                    .CompositeOwnerClientIDFilterComboBox.SelectedValue,
                    .ServiceContractIDFilterComboBox.SelectedValue,
                    .WorkflowTypeIDFilterComboBox.SelectedValue
                )
                If Not FILTER_PANEL_DATA.ModelGroupID_CACHEITEM.Success Then
                    Throw New ScreenDataException(FILTER_PANEL_DATA.ModelGroupID_CACHEITEM)
                End If

                .ModelGroupIDFilterComboBox.Initialize(
                    FILTER_PANEL_DATA.ModelGroupID_CACHEITEM.Data,
                    ModelGroup_SimpleList.Fields.MODELGROUPID,
                    ModelGroup_SimpleList.Fields.MODELGROUPNAME
                )

                .ModelGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Full
            Else
                ' Without both parents the model group is cleared and made read-only.
                .ModelGroupIDFilterComboBox.SelectedValue = Nothing
                .ModelGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
            End If

            ' Sales Order ID Filter Selector 
            SalesOrderIDFilterSelector_SetDisplayValue()

            ' Suppression ends only after every programmatic change above. The validity check that
            ' follows can then update the button without being undone by handlers.
            WFSV.IsSuppressEvents = False

            ' Suppresing events will prevent scenario where subsequebt handlers set filter-isvalid as invalid
            ' Here we therefore set it again now.
            ' Set Visibility of Filters button...
            If (_cfg.DataBinder.Filters_IsValid()) Then
                ' ModalPermissionType Full shows the filter button. NoAccess hides it whenever a
                ' value is out of range or no filter is set.
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
            Else
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.NoAccess
            End If
        End With
    End Sub

    ''' <summary>
    ''' Are all filters valid?
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Filters_IsValid() As Boolean
        ' Range checks come first and return False without touching the validation label. Only
        ' when every value is in range does the result come from Filters_IsSelected, which also
        ' sets or clears the label.
        With _cfg.Fields

            ' Check for any invalid selector text values...
            If (.InStockStockLocationNoFilterTextBox.Value IsNot Nothing) AndAlso (.InStockStockLocationNoFilterTextBox.Value < .InStockStockLocationNoFilterTextBox.MinValue) Then
                ' Both bounds of the stock location number are checked only when a value is
                ' entered; an empty box passes both checks.
                Return False
            End If
            If (.InStockStockLocationNoFilterTextBox.Value IsNot Nothing) AndAlso (.InStockStockLocationNoFilterTextBox.Value > .InStockStockLocationNoFilterTextBox.MaxValue) Then
                Return False
            End If

            ' Check for any invalid DateTime values...
            If (.DeliveryFromDateFilterDatePicker.Value IsNot Nothing) AndAlso (.DeliveryFromDateFilterDatePicker.Value < .DeliveryFromDateFilterDatePicker.MinValue) Then
                ' Each date picker's value is compared with that picker's own MinValue and
                ' MaxValue; an empty picker passes.
                Return False
            End If
            If (.DeliveryFromDateFilterDatePicker.Value IsNot Nothing) AndAlso (.DeliveryFromDateFilterDatePicker.Value > .DeliveryFromDateFilterDatePicker.MaxValue) Then
                Return False
            End If
            If (.DeliveryToDateFilterDatePicker.Value IsNot Nothing) AndAlso (.DeliveryToDateFilterDatePicker.Value < .DeliveryToDateFilterDatePicker.MinValue) Then
                Return False
            End If
            If (.DeliveryToDateFilterDatePicker.Value IsNot Nothing) AndAlso (.DeliveryToDateFilterDatePicker.Value > .DeliveryToDateFilterDatePicker.MaxValue) Then
                Return False
            End If

            ' Reaching here means every entered value is within bounds.
            Return Filters_IsSelected()

        End With
    End Function

    ''' <summary>
    ''' Is at least one filter selected?
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Filters_IsSelected() As Boolean
        ' The label is blanked first, so a True result always leaves it empty, and only the
        ' all-empty case writes the message.
        With _cfg.Fields
            ' Reset filter validation label...
            .Filter_ValidationLabel.Caption = ""

            ' Check if any regular filters selected ...
            If (.AssetSerialNoFilterTextBox.Value IsNot Nothing) Then Return True
            ' Combo filters count as set whenever SelectedValue has a value. Child combos cleared
            ' by the cascade therefore don't count.
            If (.LocationIDFilterComboBox.SelectedValue.HasValue) Then Return True
            If (.InStockStockLocationStockLocationIDFilterComboBox.SelectedValue.HasValue) Then Return True
            If (.InStockHandlingUnitStockLocationNameFilterTextBox.Value IsNot Nothing) Then Return True
            If (.InStockStockLocationNameFilterTextBox.Value IsNot Nothing) Then Return True
            If (.InStockStockLocationNoFilterTextBox.Value IsNot Nothing) Then Return True
            If (.AssetTypeIDFilterComboBox.SelectedValue.HasValue) Then Return True
            If (.AssetModelIDFilterComboBox.SelectedValue.HasValue) Then Return True
            If (.CompositeOwnerClientIDFilterComboBox.SelectedValue.HasValue) Then Return True
            If (.ConsignmentClientIDFilterComboBox.SelectedValue.HasValue) Then Return True
            ' SalesOrderID is a nullable field rather than a control, set outside the filter
            ' panel's reset path once initialised.
            If (.SalesOrderID.HasValue) Then Return True
            If (.ServiceContractIDFilterComboBox.SelectedValue.HasValue) Then Return True
            If (.WorkflowTypeIDFilterComboBox.SelectedValue.HasValue) Then Return True
            If (.ModelGroupIDFilterComboBox.SelectedValue.HasValue) Then Return True
            If (.ManufacturerIDFilterComboBox.SelectedValue.HasValue) Then Return True
            If (.BadgeClientIDFilterComboBox.SelectedValue.HasValue) Then Return True
            If (.LabelClientIDFilterComboBox.SelectedValue.HasValue) Then Return True
            If (.ManufactureYearFilterComboBox.SelectedValue.HasValue) Then Return True
            If (.FilterAssetStatusIDFilterComboBox.SelectedValue.HasValue) Then Return True
            If (.ReturnReasonIDFilterComboBox.SelectedValue.HasValue) Then Return True
            If (.FilterAssetMatchTypeIDFilterComboBox.SelectedValue.HasValue) Then Return True
            If (.FilterServiceTypeIDFilterComboBox.SelectedValue.HasValue) Then Return True
            If (.CriticalFailureCategoryIDFilterComboBox.SelectedValue.HasValue) Then Return True
            If (.DeliveryFromDateFilterDatePicker.Value IsNot Nothing) Then Return True
            If (.DeliveryToDateFilterDatePicker.Value IsNot Nothing) Then Return True
            ' A checkbox counts only when explicitly True; an unset (null) state is read as False
            ' by GetValueOrDefault.
            If (.HasNoManufactureYearFilterCheckBox.IsChecked.GetValueOrDefault() = True) Then Return True
            If (.IsInStorageFilterCheckBox.IsChecked.GetValueOrDefault() = True) Then Return True
            If (.IsNotInStorageFilterCheckBox.IsChecked.GetValueOrDefault() = True) Then Return True

            ' Otherwise, set invalid message ... 
            .Filter_ValidationLabel.Caption = "Please select at least one filter"

        End With
        ' Every filter was empty. The validation message was written just above, and the filter
        ' button will be hidden.
        Return False

    End Function
#End Region

#Region " APSV Filter Updates "
    ''' <summary>
    ''' Shows the sales order's full name in the selector for the current SalesOrderID. It throws
    ''' ScreenDataException on a failed lookup, and clears the selector when there is no ID or no
    ''' matching order.
    ''' </summary>
    Public Sub SalesOrderIDFilterSelector_SetDisplayValue()
        ' Called from RefreshMainFilters, so the displayed text follows SalesOrderID each time the
        ' filters are rebuilt.
        With _cfg.Fields
            ' Set Display Value of Filter Selector...
            If .SalesOrderID.HasValue Then
                ' Set the text
                Dim cacheItem As CacheItem = APSV.DataLayer.SalesOrder_Search.Get(
                        Nothing,
                        Nothing,
                        .SalesOrderID,
                        Nothing,
                        Nothing,
                        Nothing,
                        Nothing
                        )

                ' The exception propagates to the caller; this method has no handler of its own.
                If Not cacheItem.Success Then Throw New ScreenDataException(cacheItem)
                If Not cacheItem.IsEmpty Then
                    ' Only the first returned row is used. The search passes SalesOrderID as its
                    ' third argument and leaves every other criterion as Nothing.
                    .SalesOrderIDFilterSelector.Value = cacheItem.Data.Rows(0).Field(Of String)(
                        SalesOrder_Search.Fields.SALESORDERFULLNAME
                    )
                Else
                    .SalesOrderIDFilterSelector.Value = Nothing
                End If
            Else
                ' With no ID set, the selector text is cleared without any data layer call.
                .SalesOrderIDFilterSelector.Value = Nothing
            End If
        End With
    End Sub
#End Region


End Class
End Namespace
