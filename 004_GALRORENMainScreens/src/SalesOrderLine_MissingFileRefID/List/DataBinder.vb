' Loads and binds the data for a sales order line list screen. Refresh_Grid fetches rows using the
' current filter-panel values, adds five status columns, merges back any rows kept in the grid's
' ErrorData, and then hands the table to the grid. RefreshMainFilters fills each filter list with
' events suppressed and applies first-load defaults. It then enables or hides the filter button
' according to Filters_IsValid. All three members reach the controls through the shared
' Configuration's Fields, and Refresh_Grid routes failures to SetAbortAndClose followed by
' MainForm.ScreenCriticalError.
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.DAL.Silos


Namespace SalesOrderLine_MissingFileRefID.List


    Public Class DataBinder

        ''' <summary>
        ''' Set once in the constructor; supplies Fields, the DataBinder, the spawn parameters, the
        ''' initialised flag and the abort state used throughout.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#Region "Properties"

        Public Property IsDirty As Boolean = False

#End Region


        Public Sub New(configuration As Configuration)
            _cfg = configuration
        End Sub


        ''' <summary>
        ''' Failures in the fetch or the merge never escape; they end in SetAbortAndClose, and the
        ''' Finally block escalates any abort to the main form.
        ''' </summary>
        Public Sub Refresh_Grid()

            Dim screenFields = _cfg.Fields

            Try
                ' Twelve filter values are passed positionally, so their order must match the Get
                ' signature; the result is kept in GRID_DATA.CacheItem rather than in a local.
                GRID_DATA.CacheItem = Common.Helpers.APSV.DataLayer.SalesOrderLine_MissingFileRefID.Get(
                                                                  screenFields.AssetModelIDFilterComboBox.SelectedValue,
                                                                  screenFields.AssetSerialNoFilterTextBox.Value,
                                                                  screenFields.AssetStatusIDFilterComboBox.SelectedValue,
                                                                  screenFields.AssetTypeIDFilterComboBox.SelectedValue,
                                                                  screenFields.ConsignmentClientIDFilterComboBox.SelectedValue,
                                                                  screenFields.ManufacturerIDFilterComboBox.SelectedValue,
                                                                  screenFields.OwnerClientIDFilterComboBox.SelectedValue,
                                                                  screenFields.CheckedInDateFromFilterDatePicker.Value,
                                                                  screenFields.CheckedInDateToFilterDatePicker.Value,
                                                                  screenFields.StockCageStockLocationNameFilterTextBox.Value,
                                                                  screenFields.StockLayerStockLocationNameFilterTextBox.Value,
                                                                  screenFields.LocationIDFilterComboBox.SelectedValue)

                ' A failed fetch throws before the grid or its permissions are touched; the first
                ' Catch below passes the exception's own texts on.
                If GRID_DATA.CacheItem.Success = False Then
                    Throw New Common.Structures.ScreenDataException(GRID_DATA.CacheItem, False, False)
                End If

                screenFields.Grid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled

                Dim _dt As DataTable = GRID_DATA.CacheItem.Data

                ' With these defaults every fetched row starts valid, not deleted, unchanged and
                ' error-free. The ItemArray copies below assume ErrorData has these same columns
                ' in the same order, because whole rows are copied by position.
                _dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                _dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                _dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                _dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                _dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                'START: Reconstruct error message data

                If screenFields.Grid.ErrorData IsNot Nothing Then

                    ' Collects one display entry per error row whose SalesOrderLineID no longer
                    ' exists in the freshly fetched table.
                    Dim _missingErrorRows As New List(Of String)

                    For Each _errorRow As DataRow In screenFields.Grid.ErrorData.Rows

                        With _errorRow
                            ' Field(Of Integer?) turns a DBNull key into Nothing, and a null key
                            ' selects the insert branch further down.
                            Dim _pk_SalesOrderLineID = .Field(Of Integer?)(Fields.Grid_Columns.SalesOrderLineID.ColumnName)

                            If _pk_SalesOrderLineID IsNot Nothing Then

                                ' A fetched row with a null key compares as Nothing rather than
                                ' True, so the Where clause never matches it. Only keyed rows can
                                ' be overwritten.
                                Dim _errorRows = (From row As DataRow In _dt.Rows
                                                  Where row.Field(Of Integer?)(Fields.Grid_Columns.SalesOrderLineID.ColumnName) = _pk_SalesOrderLineID
                                                  Select row)

                                If _errorRows.Any = False Then

                                    Dim originalErrorMessage = .Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                    ' Keeps the message from its first "*" onward. For example,
                                    ' key 42 with the text "Save failed *Qty required" becomes
                                    ' "SalesOrderLineID: 42", a line break, and then "*Qty
                                    ' required". A message without "*" gives IndexOf -1, which
                                    ' makes Substring throw, and the general Catch handles that.
                                    _missingErrorRows.Add($"{Fields.Grid_Columns.SalesOrderLineID.ColumnName}: {_pk_SalesOrderLineID}{vbCrLf}{originalErrorMessage.Substring(originalErrorMessage.IndexOf("*"c)) & vbCrLf}")

                                Else

                                    ' Only the first matching row is replaced. Its whole value set
                                    ' is overwritten by the error row, so the held values and
                                    ' error flags take the place of the freshly fetched ones.
                                    _dt.Rows(_dt.Rows.IndexOf(_errorRows(0))).ItemArray = _errorRow.ItemArray

                                End If

                            Else

                                ' Error rows without a key cannot be matched, so each one is
                                ' copied into a new row inserted at position 0. Each insert goes
                                ' above the one before it.
                                Dim newRow As DataRow = _dt.NewRow
                                newRow.ItemArray = _errorRow.ItemArray
                                _dt.Rows.InsertAt(newRow, 0)

                            End If

                        End With

                    Next

                    ' A single message box lists every unmatched row, separated by line breaks.
                    If _missingErrorRows.Count > 0 Then
                        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, _missingErrorRows.ToArray)}", False)
                    End If

                    ' Rows without a key count toward Rows.Count but are never missing. For
                    ' example, 3 error rows with 1 missing gives 3 > 1, so the button is ReadOnly.
                    ' With 2 error rows and 2 missing, the button is Hidden.
                    If screenFields.Grid.ErrorData.Rows.Count > _missingErrorRows.Count Then
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
                    Else
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                    End If

                    ' Restored error rows carry values that were not saved, so the grid is marked
                    ' dirty whenever ErrorData was present, even if every row was missing.
                    screenFields.Grid.IsDirty = True

                Else

                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                    screenFields.Grid.IsDirty = False

                End If

                ' Cleared here so that the next refresh does not apply the same error rows a
                ' second time.
                screenFields.Grid.ErrorData = Nothing

                screenFields.Grid.RefreshGrid(_dt, Nothing)

                ' Applied after binding, so both the runtime Enabled setting made earlier and the
                ' error button's design setting take effect together.
                screenFields.Grid.ControlPermissions.ApplyPermissionType()

                'END:   Reconstruct error message data

            Catch ex As Common.Structures.ScreenDataException

                ' Passes on the message, parameter text and user message that the
                ' ScreenDataException already carries.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

            Catch ex As Exception

                ' Any other exception, including a failed Substring or ItemArray copy during the
                ' merge, is recorded without extra texts.
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

            Finally

                ' Runs on success as well; IsAbortAndClose may also have been set before this
                ' call.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub


        ''' <summary>
        ''' Unlike Refresh_Grid, this method has no Catch, so a failed list load throws out to the
        ''' caller once the Finally has restored events.
        ''' </summary>
        Public Sub RefreshMainFilters()

            Dim screenFields = _cfg.Fields

            ' Set before any filter is cleared or a list is initialised, so every value change
            ' made below happens while this setting is True.
            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
            Try

            ' Only before the screen is initialised are all filters reset to Nothing, after which
            ' the defaults below are applied.
            If _cfg.IsInitialised = False Then

                screenFields.LocationIDFilterComboBox.SelectedValue = Nothing

                screenFields.StockCageStockLocationNameFilterTextBox.Value = Nothing
                screenFields.StockLayerStockLocationNameFilterTextBox.Value = Nothing

                screenFields.CheckedInDateFromFilterDatePicker.Value = Nothing
                screenFields.CheckedInDateToFilterDatePicker.Value = Nothing

                screenFields.ConsignmentClientIDFilterComboBox.SelectedValue = Nothing

                screenFields.AssetStatusIDFilterComboBox.SelectedValue = Nothing
                screenFields.OwnerClientIDFilterComboBox.SelectedValue = Nothing
                screenFields.AssetTypeIDFilterComboBox.SelectedValue = Nothing
                screenFields.AssetModelIDFilterComboBox.SelectedValue = Nothing
                screenFields.ManufacturerIDFilterComboBox.SelectedValue = Nothing
                screenFields.AssetSerialNoFilterTextBox.Value = Nothing

            End If


            FILTER_PANEL_DATA.LocationID_CACHEITEM = Common.Helpers.APSV.DataLayer.Location.Get(Nothing)
            If FILTER_PANEL_DATA.LocationID_CACHEITEM.Success = False Then
                Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.LocationID_CACHEITEM, False, False)
            End If
            screenFields.LocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.LocationID_CACHEITEM.Data, Location.Fields.LOCATIONID, Location.Fields.LOCATIONNAME)
            ' On first load without a spawn value, the location comes from the shared
            ' FilterAutoPopulateHelper. The selected location, whether spawned or remembered, is
            ' then written back to the helper.
            If _cfg.IsInitialised = False Then
                If _cfg.SpawnParameters.HasSpawnCallValue = False Then
                    screenFields.LocationIDFilterComboBox.SelectedValue = Common.Helpers.FilterAutoPopulateHelper.LocationID
                End If
                Common.Helpers.FilterAutoPopulateHelper.LocationID = screenFields.LocationIDFilterComboBox.SelectedValue
            End If


            ' On first load without a spawn value, the range covers SysDate minus one day through
            ' SysDate; for example, day D gives D-1 to D. If SysDate is Nothing, the ?. leaves
            ' both pickers empty.
            If _cfg.IsInitialised = False AndAlso _cfg.SpawnParameters.HasSpawnCallValue = False Then
                screenFields.CheckedInDateFromFilterDatePicker.Value = Common.Helpers.APSV.SysDate?.AddDays(-1)
            End If
            If _cfg.IsInitialised = False AndAlso _cfg.SpawnParameters.HasSpawnCallValue = False Then
                screenFields.CheckedInDateToFilterDatePicker.Value = Common.Helpers.APSV.SysDate
            End If

            FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM = Common.Helpers.APSV.DataLayer.Client_SimpleList.Get(Nothing, False, False, False, False, True, False, False, False, Nothing)
            If FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM.Success = False Then
                Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM, False, False)
            End If
            screenFields.ConsignmentClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM.Data, Client_SimpleList.Fields.CLIENTID, Client_SimpleList.Fields.CLIENTNAME)


            FILTER_PANEL_DATA.AssetStatusID_CACHEITEM = Common.Helpers.APSV.DataLayer.AssetStatus.Get(Nothing, False, True, False, False, False, False, False)
            If FILTER_PANEL_DATA.AssetStatusID_CACHEITEM.Success = False Then
                Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.AssetStatusID_CACHEITEM, False, False)
            End If
            screenFields.AssetStatusIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetStatusID_CACHEITEM.Data, AssetStatus.Fields.ASSETSTATUSID, AssetStatus.Fields.ASSETSTATUSNAME)


            FILTER_PANEL_DATA.OwnerClientID_CACHEITEM = Common.Helpers.APSV.DataLayer.Client_OwnerList.Get(False, True, Nothing, Nothing)
            If FILTER_PANEL_DATA.OwnerClientID_CACHEITEM.Success = False Then
                Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.OwnerClientID_CACHEITEM, False, False)
            End If
            screenFields.OwnerClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.OwnerClientID_CACHEITEM.Data, Client_OwnerList.Fields.CLIENTID, Client_OwnerList.Fields.CLIENTNAME)


            FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = Common.Helpers.APSV.DataLayer.AssetType_SimpleList.Get(Nothing, Nothing)
            If FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Success = False Then
                Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM, False, False)
            End If
            screenFields.AssetTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Data, AssetType_SimpleList.Fields.ASSETTYPEID, AssetType_SimpleList.Fields.ASSETTYPENAME)


            FILTER_PANEL_DATA.ManufacturerID_CACHEITEM = Common.Helpers.APSV.DataLayer.Manufacturer.Get()
            If FILTER_PANEL_DATA.ManufacturerID_CACHEITEM.Success = False Then
                Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ManufacturerID_CACHEITEM, False, False)
            End If
            screenFields.ManufacturerIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ManufacturerID_CACHEITEM.Data, Common.DAL.Silos.Manufacturer.Fields.MANUFACTURERID, Common.DAL.Silos.Manufacturer.Fields.MANUFACTURERNAME)


            ' The model list depends on the selected asset type. With no type, the model is
            ' cleared and made ReadOnly, which always happens on first load because the type was
            ' cleared above.
            If screenFields.AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
                FILTER_PANEL_DATA.AssetModelID_CACHEITEM = Common.Helpers.APSV.DataLayer.AssetModel_SimpleList.Get(Nothing, screenFields.AssetTypeIDFilterComboBox.SelectedValue, False)
                If FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Success = False Then
                    Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.AssetModelID_CACHEITEM, False, False)
                End If
                screenFields.AssetModelIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Data, AssetModel_SimpleList.Fields.ASSETMODELID, AssetModel_SimpleList.Fields.ASSETMODELNAME)
                screenFields.AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
            Else
                screenFields.AssetModelIDFilterComboBox.SelectedValue = Nothing
                screenFields.AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
            End If


            ' Events are turned back on only after every list is loaded. If one of the Throw lines
            ' above runs, they are still turned back on before the exception leaves this method.
            Finally
                RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
            End Try

            ' Evaluated after events are turned back on, so it sees the final filter values; an
            ' invalid set hides the filter button rather than disabling it.
            If _cfg.DataBinder.Filters_IsValid = True Then
                screenFields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                screenFields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
            End If

            screenFields = Nothing

        End Sub


        ''' <summary>
        ''' Location is the only required filter; each date may be empty but must otherwise lie
        ''' within its own picker's MinValue and MaxValue.
        ''' </summary>
        Public Function Filters_IsValid() As Boolean

            Dim screenFields = _cfg.Fields

            If screenFields.LocationIDFilterComboBox.SelectedValue Is Nothing Then
                Return False
            End If

            ' The AndAlso guard skips the range checks for an empty picker, so an empty date never
            ' fails validation.
            If screenFields.CheckedInDateFromFilterDatePicker.Value IsNot Nothing AndAlso screenFields.CheckedInDateFromFilterDatePicker.Value < screenFields.CheckedInDateFromFilterDatePicker.MinValue Then Return False
            If screenFields.CheckedInDateFromFilterDatePicker.Value IsNot Nothing AndAlso screenFields.CheckedInDateFromFilterDatePicker.Value > screenFields.CheckedInDateFromFilterDatePicker.MaxValue Then Return False


            If screenFields.CheckedInDateToFilterDatePicker.Value IsNot Nothing AndAlso screenFields.CheckedInDateToFilterDatePicker.Value < screenFields.CheckedInDateToFilterDatePicker.MinValue Then Return False
            If screenFields.CheckedInDateToFilterDatePicker.Value IsNot Nothing AndAlso screenFields.CheckedInDateToFilterDatePicker.Value > screenFields.CheckedInDateToFilterDatePicker.MaxValue Then Return False

            Return True

        End Function


    End Class

End Namespace
