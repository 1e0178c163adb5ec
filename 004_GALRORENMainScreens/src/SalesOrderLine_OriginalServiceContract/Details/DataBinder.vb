Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Filters
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes.TextBox
Imports RalnoRo.WinForms.Controls.Checkboxes
Imports RalnoRo.WinForms.Controls.DateTimePickers.DateTimePicker
Imports RalnoRo.WinForms.Controls.Navigators.Buttons
Imports RalnoRo.WinForms.Helpers
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms.Structures
Imports GALROREN.Common.Structures

Namespace SalesOrderLine_OriginalServiceContract.Details
  Public Class DataBinder

#Region " Data Items "
    Dim _cfg As Configuration
    ''' <summary>
    ''' Returns true if a datalayer update is required prior to save.
    ''' </summary>
    Public Property IsDirty As Boolean = False
#End Region

#Region " Methods "
    ''' <summary>
    ''' The configuration object holds the screen's fields, spawn parameters, custom save handlers
    ''' and abort state, and every method below reads or writes through it.
    ''' </summary>
    Public Sub New(configuration As Configuration)
      _cfg = configuration
    End Sub

    ''' <summary>
    ''' Recalculates the asset type and client IDs from the filter combos, then loads or disables
    ''' the original service contract combo, which depends on both. There is no Try here, so a
    ''' failed read escapes as a ScreenDataException to whoever called this method.
    ''' </summary>
    Public Sub RefreshControls()

      With _cfg.Fields

        ' Events are suppressed while values and lists are set programmatically, so change
        ' handlers do not fire and start another refresh partway through.
        WFSV.IsSuppressEvents = True

        ' Data
        If _cfg.IsInitialised = False Then

          ' Data only primed on first run. On subsequent runs, the strong relationship between filters, when they change
          '  are responsible for clearing down all data.
          .AssetTypeID = Nothing
          ' On later runs these values are kept, because clearing them would wipe the user's
          ' dependent selection every time the controls refresh.
          .ConsignmentClientID = Nothing
          .OriginalServiceContractIDComboBox.SelectedValue = Nothing

        End If

        ' AssetTypeID (Field referenced by ComboBox dependancy below)
        If .OriginalAssetTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
          ' Reads the asset type record for the selected filter value and takes its AssetTypeID,
          ' which is then passed to the service contract list below. If nothing is selected, the
          ' previous value is kept.
          .AssetTypeID = APSV.DataLayer.AssetType.Get(.OriginalAssetTypeIDFilterComboBox.SelectedValue).
                    GetSingleValue(Of Nullable(Of Integer))(GALROREN.Common.DAL.Silos.AssetType.Fields.AssetTypeID)
        End If

        ' ConsignmentClientID (Field referenced by ComboBox dependancy below)
        If .ConsignmentClientIDFilterComboBox.SelectedValue IsNot Nothing Then
          ' Same lookup as above, but for the consignment client record, so the contract list can
          ' be limited to that client.
          .ConsignmentClientID = APSV.DataLayer.Client.Get(.ConsignmentClientIDFilterComboBox.SelectedValue).
                    GetSingleValue(Of Nullable(Of Integer))(GALROREN.Common.DAL.Silos.Client.Fields.ClientID)
        End If

        ' The contract combo is only enabled when both IDs are known. For example, with an asset
        ' type chosen but no client, the else branch disables it and its list is not reloaded.
        If .AssetTypeID.HasValue And .ConsignmentClientID.HasValue Then

          .OriginalServiceContractIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled

          ' Dependant ComboBox Call
          SCREENDATA.OriginalServiceContractIDComboBox_CACHEITEM =
            APSV.DataLayer.ServiceContract_SimpleList.Get(Nothing, .AssetTypeID, Nothing, .ConsignmentClientID, True, True, False, True)
          ' A failed read stops the refresh here, before the combo is initialised, so the combo
          ' never binds to a failed result.
          If SCREENDATA.OriginalServiceContractIDComboBox_CACHEITEM.Success = False Then
            Throw New ScreenDataException(SCREENDATA.OriginalServiceContractIDComboBox_CACHEITEM)
          End If
          ' The combo binds ServiceContractID as its value and ServiceContractName as the text
          ' shown to the user.
          .OriginalServiceContractIDComboBox.Initialize(SCREENDATA.OriginalServiceContractIDComboBox_CACHEITEM.Data,
                        ServiceContract_SimpleList.Fields.ServiceContractID, ServiceContract_SimpleList.Fields.ServiceContractName)
        Else
          .OriginalServiceContractIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
        End If

      End With

      ' Events are turned back on only after all the dependent values are consistent.
      WFSV.IsSuppressEvents = False

      ' A refresh leaves the controls matching the data layer, so there is nothing pending to
      ' save.
      IsDirty = False

    End Sub

    Public Sub SetControlInitialValues()

    End Sub

    ''' <summary>
    ''' Reloads the grid from the data layer using the current filters. Any row errors left by
    ''' Grid_Save are then merged back in, so failed edits stay visible instead of being replaced by
    ''' fresh data.
    ''' </summary>
    Public Sub Refresh_Grid()

      Try

        With _cfg.Fields

          ' The five filter combo values and SalesOrderID are passed straight through as the list
          ' parameters. A combo with no selection passes Nothing.
          Grid_DATA.CacheItem =
          APSV.DataLayer.SalesOrderLine_OriginalServiceContractList.Get(
          .ConsignmentClientIDFilterComboBox.SelectedValue,
          .OriginalAssetModelIDFilterComboBox.SelectedValue,
          .OriginalAssetTypeIDFilterComboBox.SelectedValue,
          .OriginalManufacturerIDFilterComboBox.SelectedValue,
          .OriginalManufactureYearFilterComboBox.SelectedValue,
          .SalesOrderID
          )

          ' On failure the exception is caught below and turned into an abort-and-close of the
          ' screen.
          If Grid_DATA.CacheItem.Success = False Then
            Throw New ScreenDataException(Grid_DATA.CacheItem)
          End If

          ' Setting Permissions before Grid initialisation so that the sort dropdown can be populated
          .Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled

          ' If the back end read does not return any data, the initialisation will use the dummy data in the Grid property.
          Dim gridDataTable As DataTable = Grid_DATA.CacheItem.Data

          ' Add the custom columns not returned by the datalayer
          gridDataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
          ' These state columns do not come from the data layer. Their defaults mean every freshly
          ' read row starts valid, not deleted, unchanged and error free, so Grid_Save skips it
          ' until it is edited.
          gridDataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          gridDataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})

          ' The error flag and text columns are where Grid_Save records a failed row, and they are
          ' what the merge below copies back.
          gridDataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          gridDataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

          ' Check if there are any Grid errors and add them to the grid data
          If .Grid.ErrorData IsNot Nothing Then
            ' Collects a description of each failed row that has a key but is no longer in the
            ' reloaded data, so the user can be told about them in one message.
            Dim rowsNotFoundOnGrid As New List(Of String)
            ' ErrorData holds copies of the rows that failed in the last Grid_Save, with their
            ' edited values and error text.
            For Each row As DataRow In .Grid.ErrorData.Rows
              ' Check if the row had a save attempt. Check if the grid has grid used id or primary key
              Dim primaryKey As Nullable(Of Integer) = row.Field(Of Nullable(Of Integer))(Fields.Grid_Columns.SalesOrderLineID.ColumnName)
              ' A key means the row already existed in the database, so it is matched against the
              ' reloaded data. A row with no key is a new row that was never saved.
              If primaryKey.HasValue = True Then
                Dim row1 = row
                ' Finds the reloaded row with the same SalesOrderLineID as the failed row.
                Dim rows = gridDataTable.Rows.Cast(Of DataRow)().Where(Function(editRow) editRow.Field(Of Nullable(Of Integer))(Fields.Grid_Columns.SalesOrderLineID.ColumnName) = primaryKey).Select(Function(r) r)

                If rows.Any() = False Then
                  ' Unable to display the error message
                  Dim errorText As String = row1.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                  ' Only the part of the error text from its first asterisk onward is shown, after
                  ' the row's key.
                  rowsNotFoundOnGrid.Add($"{Fields.Grid_Columns.SalesOrderLineID.ColumnName}: {primaryKey}{vbNewLine}{errorText.Substring(errorText.IndexOf("*"c)) & vbNewLine}")
                Else
                  ' Display the error message
                  gridDataTable.Rows(gridDataTable.Rows.IndexOf(rows(0))).ItemArray = row1.ItemArray
                End If
              Else
                ' Unsaved new rows are copied in at the top of the table, because there is no
                ' reloaded row for them to replace.
                Dim copyRow = gridDataTable.NewRow
                copyRow.ItemArray = row.ItemArray
                gridDataTable.Rows.InsertAt(copyRow, 0)
              End If
            Next
            If rowsNotFoundOnGrid.Count > 0 Then
              ' Shown once after the loop, listing every row whose error could not be placed on
              ' the grid.
              MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}Rows affected:{vbNewLine & vbNewLine}{String.Join(vbNewLine, rowsNotFoundOnGrid.ToArray())}")
            End If

            ' The error button column is shown as soon as at least one error row was placed on the
            ' grid. For example, with 3 error rows and 1 not found, 3 > 1 gives Disabled
            ' (visible). With 2 error rows and both not found, the column is Hidden.
            If .Grid.ErrorData.Rows.Count > rowsNotFoundOnGrid.Count Then
              Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
            Else
              Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
            End If
            ' The merged rows still hold unsaved changes, so the grid stays dirty and the next
            ' Grid_Save will try them again.
            .Grid.IsDirty = True
          Else
            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
            .Grid.IsDirty = False
          End If

          ' Cleared so the same errors are not merged in again on the next refresh.
          .Grid.ErrorData = Nothing
          ' The grid is rebuilt only after all merging is done, so it shows the combined data.
          .Grid.RefreshGrid(gridDataTable)

          ' Applied after the refresh so the runtime permission set above takes effect on the
          ' rebuilt grid.
          .Grid.ControlPermissions.ApplyPermissionType()

        End With

      Catch ex As ScreenDataException
                ' A ScreenDataException passes along its message, parameter text and user-facing
                ' message, so the abort carries the details of the failed read.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception
                _cfg.SetAbortAndClose(ex)

      Finally

        ' Finally runs after success and after either catch, so the critical-error path is taken
        ' whenever the configuration has been flagged to abort.
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If

      End Try

    End Sub

    ''' <summary>
    ''' Reloads every filter combo's list, applies spawn parameters on the first run, and enables or
    ''' hides dependent filters. It then decides whether the Filter button can be used.
    ''' </summary>
    Public Sub RefreshMainFilters()

      With _cfg.Fields

        WFSV.IsSuppressEvents = True

        ' Data
        If _cfg.IsInitialised = False Then

          ' Data only primed on first run. On subsequent runs, the strong relationship between filters, when they change
          '  are responsible for clearing down all data.
          .ConsignmentClientIDFilterComboBox.SelectedValue = Nothing
          ' On later runs the filters keep their values, so a refresh does not undo the user's
          ' choices.
          .SalesOrderID = Nothing
          .OriginalAssetTypeIDFilterComboBox.SelectedValue = Nothing
          .OriginalAssetModelIDFilterComboBox.SelectedValue = Nothing
          .OriginalManufacturerIDFilterComboBox.SelectedValue = Nothing
          .OriginalManufactureYearFilterComboBox.SelectedValue = Nothing

        End If

        ' ConsignmentClientID
        FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM = APSV.DataLayer.Client_SimpleList.Get()
        If FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM.Success = False Then
          Throw New ScreenDataException(FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM)
        End If
        .ConsignmentClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM.Data,
              Client_SimpleList.Fields.ClientID, Client_SimpleList.Fields.ClientName)
        ' Spawn values are applied only on the first run. Later refreshes keep whatever the user
        ' has chosen since.
        If _cfg.IsInitialised = False AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then
          .ConsignmentClientIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.ConsignmentClientID
        End If

        ' OriginalAssetTypeID
        FILTER_PANEL_DATA.OriginalAssetTypeID_CACHEITEM = APSV.DataLayer.AssetType_SimpleList.Get()
        If FILTER_PANEL_DATA.OriginalAssetTypeID_CACHEITEM.Success = False Then
          Throw New ScreenDataException(FILTER_PANEL_DATA.OriginalAssetTypeID_CACHEITEM)
        End If
        .OriginalAssetTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.OriginalAssetTypeID_CACHEITEM.Data,
              AssetType_SimpleList.Fields.AssetTypeID, AssetType_SimpleList.Fields.AssetTypeName)

        ' OriginalManufacturerID
        FILTER_PANEL_DATA.OriginalManufacturerID_CACHEITEM = APSV.DataLayer.Manufacturer_InclUnknown.Get()
        If FILTER_PANEL_DATA.OriginalManufacturerID_CACHEITEM.Success = False Then
          Throw New ScreenDataException(FILTER_PANEL_DATA.OriginalManufacturerID_CACHEITEM)
        End If
        .OriginalManufacturerIDFilterComboBox.Initialize(FILTER_PANEL_DATA.OriginalManufacturerID_CACHEITEM.Data,
        Manufacturer_InclUnknown.Fields.ManufacturerID, Manufacturer_InclUnknown.Fields.ManufacturerName)

        ' OriginalManufactureYear
        FILTER_PANEL_DATA.OriginalManufactureYear_CACHEITEM = APSV.DataLayer.ManufactureYear.Get()
        If FILTER_PANEL_DATA.OriginalManufactureYear_CACHEITEM.Success = False Then
          Throw New ScreenDataException(FILTER_PANEL_DATA.OriginalManufactureYear_CACHEITEM)
        End If
        .OriginalManufactureYearFilterComboBox.Initialize(FILTER_PANEL_DATA.OriginalManufactureYear_CACHEITEM.Data,
        ManufactureYear.Fields.ManufactureYear, ManufactureYear.Fields.ManufactureYearText)

        ' SalesOrderID
        If .ConsignmentClientIDFilterComboBox.SelectedValue IsNot Nothing Then
          ' The sales order taken from the spawn call is applied only when a client is selected,
          ' which matches the selector button being shown only in that case.
          If _cfg.IsInitialised = False AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then
            .SalesOrderID = _cfg.SpawnParameters.SalesOrderID
          End If
          .SalesOrderIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
        Else
          ' Without a client the sales order selector is hidden. SalesOrderID itself is left as it
          ' is.
          .SalesOrderIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
        End If
        ' Dependent Filter
        If .OriginalAssetTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
          ' The model list depends on the chosen asset type, so it is reloaded with that type each
          ' time this method runs.
          FILTER_PANEL_DATA.OriginalAssetModelID_CACHEITEM = APSV.DataLayer.AssetModel_InclUnknown.Get(.OriginalAssetTypeIDFilterComboBox.SelectedValue,
          False)
          If FILTER_PANEL_DATA.OriginalAssetModelID_CACHEITEM.Success = False Then
            Throw New ScreenDataException(FILTER_PANEL_DATA.OriginalAssetModelID_CACHEITEM)
          End If
          .OriginalAssetModelIDFilterComboBox.Initialize(FILTER_PANEL_DATA.OriginalAssetModelID_CACHEITEM.Data,
     AssetModel_InclUnknown.Fields.AssetModelID, AssetModel_InclUnknown.Fields.AssetModelName)
          .OriginalAssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
        Else
          ' Clearing the model when there is no asset type stops a model from a previous type
          ' being left selected while the combo is disabled.
          .OriginalAssetModelIDFilterComboBox.SelectedValue = Nothing
          .OriginalAssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
        End If

        ' Refreshes the selector's text after SalesOrderID may have been set from spawn parameters
        ' above.
        SalesOrderIDFilterSelector_SetDisplayValue()

      End With

      ' Events are turned back on before the Filter button check, which only reads values.
      WFSV.IsSuppressEvents = False

      ' Default Filter Button to enabled if all mandatory filter fields set
      If _cfg.DataBinder.Filters_IsValid Then
        ' The Filter button is only usable once the mandatory filters are set. Otherwise it is
        ' hidden.
        _cfg.Fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
      Else
        _cfg.Fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
      End If


    End Sub

    ''' <summary>
    ''' Repeats the asset type and client ID lookups from RefreshControls, without clearing anything
    ''' on the first run and without reloading the contract combo.
    ''' </summary>
    Public Sub RefreshTabDataChildFilters_GridTab()

      With _cfg.Fields

        WFSV.IsSuppressEvents = True

        ' AssetTypeID
        If .OriginalAssetTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
          .AssetTypeID = APSV.DataLayer.AssetType.Get(.OriginalAssetTypeIDFilterComboBox.SelectedValue).
                  GetSingleValue(Of Nullable(Of Integer))(GALROREN.Common.DAL.Silos.AssetType.Fields.AssetTypeID)
        End If

        ' ConsignmentClientID
        If .ConsignmentClientIDFilterComboBox.SelectedValue IsNot Nothing Then
          .ConsignmentClientID = APSV.DataLayer.Client.Get(.ConsignmentClientIDFilterComboBox.SelectedValue).
        GetSingleValue(Of Nullable(Of Integer))(GALROREN.Common.DAL.Silos.Client.Fields.ClientID)
        End If

      End With

      WFSV.IsSuppressEvents = False

    End Sub

    ''' <summary>
    ''' Client, sales order and asset type are mandatory. Model, manufacturer and year are optional.
    ''' For example, a client and an asset type with no sales order gives False.
    ''' </summary>
    Public Function Filters_IsValid() As Boolean

      With _cfg.Fields

        If .ConsignmentClientIDFilterComboBox.SelectedValue Is Nothing Then
          Return False
        End If

        If .SalesOrderID Is Nothing Then
          Return False
        End If

        If .OriginalAssetTypeIDFilterComboBox.SelectedValue Is Nothing Then
          Return False
        End If

        Return True

      End With

    End Function

    ''' <summary>
    ''' Shows the selected sales order's full name in the selector, read fresh from the database.
    ''' When there is no ID or no matching row, the display is cleared.
    ''' </summary>
    Public Sub SalesOrderIDFilterSelector_SetDisplayValue()

      With _cfg.Fields

        If .SalesOrderID IsNot Nothing Then
          ' Get the value from the database so it is current
          Dim cacheItem As CacheItem = APSV.DataLayer.SalesOrder_Search.Get(Nothing, Nothing, .SalesOrderID, False, False, False, False)
          ' A failed read throws. An empty but successful read is handled below instead.
          If cacheItem.Success = False Then
            Throw New ScreenDataException(cacheItem)
          Else
            If cacheItem.IsEmpty = False Then
              ' Only the first returned row is used for the display name.
              .SalesOrderIDFilterSelector.Value = cacheItem.Data.Rows(0).Field(Of String)(SalesOrder_Search.Fields.SalesOrderFullName)
            Else
              .SalesOrderIDFilterSelector.Value = Nothing
            End If
          End If
        Else
          .SalesOrderIDFilterSelector.Value = Nothing
        End If

      End With

    End Sub

    ''' <summary>
    ''' Saves each changed, non-deleted grid row through the screen's custom save handler. It counts
    ''' successes and failures and keeps copies of failed rows in ErrorData, which the next
    ''' Refresh_Grid merges back into the grid.
    ''' </summary>
    Public Function Grid_Save() As Boolean

      With _cfg.Fields

        ' ReSharper disable EnumUnderlyingTypeIsInt32
        If .Grid.IsDirty Then

          ' Counts are reset so that the success result reflects only this save pass.
          .Grid.ResetCounts()

          For Each row As DataRow In (From changedRow In .Grid.Data
                                      Where changedRow.Field(Of Nullable(Of Boolean))(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName) = True _
                                        AndAlso
                                          ' A null IsDeleted makes the comparison Nothing, which
                                          ' the If turns into False. So only rows explicitly
                                          ' marked not deleted, and with HasChanged True, are
                                          ' saved.
                                          If(changedRow.Field(Of Nullable(Of Boolean))(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName) = False,
                                            False)
                                      Select changedRow)

            ' Call the User Grid Save Handler
            Dim result As ProcResult = _cfg.CustomMethods.Grid_GridSave(row)

            If result.Success = False Then

              ' Log the error if this is not a validation message in the case of fault trapping for business rules.
              If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)

              ' Record the error against the specific row
              row.SetField(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage())
              ' The flag and text are set on the row before it is copied, so the copy in ErrorData
              ' carries the error into Refresh_Grid.
              row.SetField(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
              ' The table is created on the first failure only. DataTable.Clone copies the
              ' structure and not the rows, so ImportRow can then add each failed row.
              If .Grid.ErrorData Is Nothing Then .Grid.ErrorData = .Grid.Data.Clone
              .Grid.ErrorData.ImportRow(row)
              ' Each failed row adds one to ErrorCount. Successful rows add one to SuccessCount
              ' instead.
              .Grid.ErrorCount += 1

            Else

              .Grid.SuccessCount += 1

            End If
          Next
        End If
        ' ReSharper restore EnumUnderlyingTypeIsInt32

        Return .Grid.IsSuccess

      End With

    End Function

#End Region

  End Class
End Namespace
