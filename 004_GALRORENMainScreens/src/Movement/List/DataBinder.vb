' Loads the movement list grid and its filter panel for one screen configuration, and decides
' whether the filter button may be used. RefreshMainFilters clears the filters on first load,
' binds every lookup combo from the data layer, and enables the service contract and model group
' filters only when their parent filters are set. It then calls Filters_IsValid to show or hide
' the filter button. Refresh_Grid passes the current filter values to the movement list query,
' adds row-state columns, merges any error rows the grid still holds into the new table, and binds
' the result. Both methods work through the shared Configuration fields and the Grid_DATA and
' FILTER_PANEL_DATA cache holders.
Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms

Namespace Movement.List
  ''' <summary>
  ''' Reads and writes controls only through the Configuration passed in, so one instance serves
  ''' exactly one screen.
  ''' </summary>
  Public Class DataBinder

#Region "Class Level Vars"

    ''' <summary>
    ''' Source of every control, spawn parameter and abort flag used below; set once in the
    ''' constructor and never replaced.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#End Region

#Region "Properties"

    Public Property IsDirty As Boolean = False

#End Region

#Region "New"

    ''' <summary>
    ''' Keeps the configuration; no control is touched until a refresh method is called.
    ''' </summary>
    Public Sub New(configuration As Configuration)
      _cfg = configuration
    End Sub

#End Region

#Region "Refresh"

    ''' <summary>
    ''' Rebuilds the grid from the current filter values. Any failure is turned into an abort on the
    ''' configuration instead of being thrown to the caller.
    ''' </summary>
    Public Sub Refresh_Grid()

      With _cfg.Fields
        Try
          ' The nineteen filter values are passed by position, so their order must match the
          ' parameter order of Movement_List.Get exactly; unset combos pass their empty
          ' SelectedValue.
          Grid_DATA.CacheItem = APSV.DataLayer.Movement_List.Get(.AddedFromDateFilterDatePicker.Value, .AddedToDateFilterDatePicker.Value, .AssetModelIDFilterComboBox.SelectedValue, .AssetSerialNoFilterTextBox.Value, .AssetTypeIDFilterComboBox.SelectedValue, .ConsignmentClientIDFilterComboBox.SelectedValue, .ManufacturerIDFilterComboBox.SelectedValue, .MovementTypeIDFilterComboBox.SelectedValue, .FromLocationIDFilterComboBox.SelectedValue, .ChargeableDispatchOrderIDFilterComboBox.SelectedValue, .DispatchOrderIDFilterComboBox.SelectedValue, .AddedByUIDFilterComboBox.SelectedValue, .FilterFromStockLocationNameFilterTextBox.Value, .FilterToStockLocationNameFilterTextBox.Value, .CompositeOwnerClientIDFilterComboBox.SelectedValue, .ReturnReasonIDFilterComboBox.SelectedValue, .ModelGroupIDFilterComboBox.SelectedValue, .WorkflowTypeIDFilterComboBox.SelectedValue, .ServiceContractIDFilterComboBox.SelectedValue)
          ' A failed data result is raised as ScreenDataException so the first Catch below can
          ' pass its parameter text and user message to SetAbortAndClose.
          If Not Grid_DATA.CacheItem.Success Then Throw New Structures.ScreenDataException(Grid_DATA.CacheItem)

          ' Only the runtime permission is set here; it takes effect when ApplyPermissionType runs
          ' after the data is bound.
          .Grid.ControlPermissions.RuntimePermissionType = Security.PermissionType.Enabled

          Dim dt As DataTable = Grid_DATA.CacheItem.Data

          ' Five row-state columns are appended to the fresh table, and their defaults make every
          ' loaded row valid, not deleted, unchanged and error-free. Error rows are later copied
          ' in by ItemArray, which is positional, so their table must have the same columns in the
          ' same order as this one.
          dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
          dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

          ' ErrorData holds rows the grid carried across the refresh. Each one is put back into
          ' the new table so its values and error state remain visible after reloading.
          If .Grid.ErrorData IsNot Nothing Then
            Dim sb As List(Of String) = New List(Of String)

            For Each errorRow As DataRow In .Grid.ErrorData.Rows
              ' MovementID is the match key; an error row with no ID is treated as a row that does
              ' not yet exist in the database.
              Dim key As Integer? = errorRow.Field(Of Integer?)(Fields.Grid_Columns.MovementID.ColumnName)
              If key.HasValue Then
                ' Linear scan of the new table for each error row, so the cost grows with error
                ' rows times loaded rows.
                Dim result = From row As DataRow In dt.Rows Where row.Field(Of Integer?)(Fields.Grid_Columns.MovementID.ColumnName) = key Select row
                ' No loaded row has this ID, so the error cannot be shown in the grid and is
                ' listed for the message instead. Only the part of the text from the first '*'
                ' onward is kept, so "Row 4 *Qty required" becomes "*Qty required".
                If result.Any = False Then
                  Dim text As String = errorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                  sb.Add($"{Fields.Grid_Columns.MovementID.ColumnName}: {key}{vbCrLf}{text.Substring(text.IndexOf("*"c)) & vbCrLf}")
                Else
                  ' Overwrites the whole matched row, including the five state columns, so the
                  ' grid shows the carried values and error flags instead of the freshly loaded
                  ' ones. Only the first match is used.
                  dt.Rows(dt.Rows.IndexOf(result(0))).ItemArray = errorRow.ItemArray
                End If
              Else
                ' Rows without an ID have nothing to match, so they are inserted at the top of the
                ' table rather than dropped.
                Dim dr = dt.NewRow
                dr.ItemArray = errorRow.ItemArray
                dt.Rows.InsertAt(dr, 0)
              End If
            Next

            ' One message lists every unmatched error, so the user sees a single dialog however
            ' many rows were lost.
            If sb.Count > 0 Then Helpers.MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, sb.ToArray)}", False)

            ' The error button column is visible only if at least one error row was placed in the
            ' table. For example, 3 error rows with 1 unmatched leaves it visible, and 3 error
            ' rows with 3 unmatched hides it. Rows without an ID count as placed.
            If .Grid.ErrorData.Rows.Count > sb.Count Then
              Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Visible
            Else
              Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
            End If

            ' Restored rows carry values that were not saved, so the grid is marked dirty.
            .Grid.IsDirty = True
          Else
            ' With no carried errors, the error column is hidden and the grid starts clean.
            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
            .Grid.IsDirty = False
          End If

          ' Cleared after merging so a later refresh does not merge the same errors a second time.
          .Grid.ErrorData = Nothing

          .Grid.RefreshGrid(dt, Nothing)

          ' Applied after binding so the enabled runtime permission set above covers the new rows.
          .Grid.ControlPermissions.ApplyPermissionType()

        Catch scrnError As Structures.ScreenDataException
          ' ScreenDataException keeps the data-layer detail and a user-facing message; any other
          ' exception is recorded with only the exception.
          _cfg.SetAbortAndClose(scrnError, scrnError.Message, scrnError.ParameterText, scrnError.UserErrorMessage)
        Catch ex As Exception
          _cfg.SetAbortAndClose(ex)
        Finally
          ' Runs after success as well as failure, but raises the critical screen error only when
          ' an abort has been recorded on the configuration.
          If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
      End With

    End Sub

    ''' <summary>
    ''' Rebinds every filter lookup and sets which dependent filters and buttons are usable. A
    ''' failed lookup throws ScreenDataException, which this method does not catch, so the caller
    ''' must handle it.
    ''' </summary>
    Public Sub RefreshMainFilters()

      With _cfg.Fields
        ' Events are suppressed while values are cleared and combos rebound, so filter change
        ' handlers do not run on the partly loaded panel.
        Settings.WFSV.IsSuppressEvents = True

        ' Only on first load are all nineteen filters emptied; on later calls the user's current
        ' selections stay in place through the rebinding.
        If _cfg.IsInitialised = False Then
          .FromLocationIDFilterComboBox.SelectedValue = Nothing
          .MovementTypeIDFilterComboBox.SelectedValue = Nothing
          .ConsignmentClientIDFilterComboBox.SelectedValue = Nothing
          .CompositeOwnerClientIDFilterComboBox.SelectedValue = Nothing
          .DispatchOrderIDFilterComboBox.SelectedValue = Nothing
          .ChargeableDispatchOrderIDFilterComboBox.SelectedValue = Nothing
          .AssetTypeIDFilterComboBox.SelectedValue = Nothing
          .AssetModelIDFilterComboBox.SelectedValue = Nothing
          .WorkflowTypeIDFilterComboBox.SelectedValue = Nothing
          .ServiceContractIDFilterComboBox.SelectedValue = Nothing
          .ModelGroupIDFilterComboBox.SelectedValue = Nothing
          .FilterFromStockLocationNameFilterTextBox.Value = Nothing
          .FilterToStockLocationNameFilterTextBox.Value = Nothing
          .AddedFromDateFilterDatePicker.Value = Nothing
          .AddedToDateFilterDatePicker.Value = Nothing
          .ReturnReasonIDFilterComboBox.SelectedValue = Nothing
          .ManufacturerIDFilterComboBox.SelectedValue = Nothing
          .AssetSerialNoFilterTextBox.Value = Nothing
          .AddedByUIDFilterComboBox.SelectedValue = Nothing
        End If

        'From Location
        FILTER_PANEL_DATA.FromLocationID_CACHEITEM = APSV.DataLayer.Location.Get()
        ' Each lookup below follows the same order: fetch into its cache item, throw if it failed,
        ' then bind the combo to the ID and display columns.
        If Not FILTER_PANEL_DATA.FromLocationID_CACHEITEM.Success Then Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.FromLocationID_CACHEITEM)
        .FromLocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.FromLocationID_CACHEITEM.Data, DAL.Silos.Location.Fields.LOCATIONID, DAL.Silos.Location.Fields.LOCATIONNAME)

        'Movement Type
        FILTER_PANEL_DATA.MovementTypeID_CACHEITEM = APSV.DataLayer.MovementType_SimpleList.Get(True, False)
        If Not FILTER_PANEL_DATA.MovementTypeID_CACHEITEM.Success Then Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.MovementTypeID_CACHEITEM)
        .MovementTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.MovementTypeID_CACHEITEM.Data, DAL.Silos.MovementType_SimpleList.Fields.MOVEMENTTYPEID, DAL.Silos.MovementType_SimpleList.Fields.MOVEMENTTYPENAME)
        ' Spawn values are applied only on first load, so a later refresh does not overwrite a
        ' movement type the user changed.
        If _cfg.IsInitialised = False AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then
          .MovementTypeIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.MovementTypeID
        End If

        'Consignment Client
        FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM = APSV.DataLayer.Client_SimpleList.Get()
        If Not FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM.Success Then Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM)
        .ConsignmentClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM.Data, DAL.Silos.Client_SimpleList.Fields.CLIENTID, DAL.Silos.Client_SimpleList.Fields.CLIENTNAME)

        'Composite Owner Client
        FILTER_PANEL_DATA.CompositeOwnerClientID_CACHEITEM = APSV.DataLayer.Client_OwnerList.Get(False, True)
        If Not FILTER_PANEL_DATA.CompositeOwnerClientID_CACHEITEM.Success Then Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.CompositeOwnerClientID_CACHEITEM)
        .CompositeOwnerClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.CompositeOwnerClientID_CACHEITEM.Data, DAL.Silos.Client_OwnerList.Fields.CLIENTID, DAL.Silos.Client_OwnerList.Fields.CLIENTNAME)

        'Dispatch Order
        FILTER_PANEL_DATA.DispatchOrderID_CACHEITEM = APSV.DataLayer.DispatchOrder_SimpleList.Get()
        If Not FILTER_PANEL_DATA.DispatchOrderID_CACHEITEM.Success Then Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.DispatchOrderID_CACHEITEM)
        .DispatchOrderIDFilterComboBox.Initialize(FILTER_PANEL_DATA.DispatchOrderID_CACHEITEM.Data, DAL.Silos.DispatchOrder_SimpleList.Fields.DISPATCHORDERID, DAL.Silos.DispatchOrder_SimpleList.Fields.DISPATCHORDERFULLNAME)

        'Chargeable Dispatch Order
        FILTER_PANEL_DATA.ChargeableDispatchOrderID_CACHEITEM = APSV.DataLayer.DispatchOrder_SimpleList.Get()
        ' Uses the same dispatch order list as the dispatch order filter but stores it in its own
        ' cache item.
        If Not FILTER_PANEL_DATA.ChargeableDispatchOrderID_CACHEITEM.Success Then Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.ChargeableDispatchOrderID_CACHEITEM)
        .ChargeableDispatchOrderIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ChargeableDispatchOrderID_CACHEITEM.Data, DAL.Silos.DispatchOrder_SimpleList.Fields.DISPATCHORDERID, DAL.Silos.DispatchOrder_SimpleList.Fields.DISPATCHORDERFULLNAME)
        ' Same first-load-only rule as the movement type spawn value.
        If _cfg.IsInitialised = False AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then
          .ChargeableDispatchOrderIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.ChargeableDispatchOrderID
        End If

        'Asset Type
        FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = APSV.DataLayer.AssetType_SimpleList.Get()
        If Not FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Success Then Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM)
        .AssetTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Data, DAL.Silos.AssetType_SimpleList.Fields.ASSETTYPEID, DAL.Silos.AssetType_SimpleList.Fields.ASSETTYPENAME)

        'Asset Model
        FILTER_PANEL_DATA.AssetModelID_CACHEITEM = APSV.DataLayer.AssetModel_SimpleList.Get()
        If Not FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Success Then Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.AssetModelID_CACHEITEM)
        .AssetModelIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Data, DAL.Silos.AssetModel_SimpleList.Fields.ASSETMODELID, DAL.Silos.AssetModel_SimpleList.Fields.ASSETMODELNAME)

        'Workflow Type
        FILTER_PANEL_DATA.WorkflowTypeID_CACHEITEM = APSV.DataLayer.WorkflowType.Get()
        If Not FILTER_PANEL_DATA.WorkflowTypeID_CACHEITEM.Success Then Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.WorkflowTypeID_CACHEITEM)
        .WorkflowTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.WorkflowTypeID_CACHEITEM.Data, DAL.Silos.WorkflowType.Fields.WORKFLOWTYPEID, DAL.Silos.WorkflowType.Fields.WORKFLOWTYPENAME)

        'Return Reason
        FILTER_PANEL_DATA.ReturnReasonID_CACHEITEM = APSV.DataLayer.ReturnReason.Get()
        If Not FILTER_PANEL_DATA.ReturnReasonID_CACHEITEM.Success Then Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.ReturnReasonID_CACHEITEM)
        .ReturnReasonIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ReturnReasonID_CACHEITEM.Data, DAL.Silos.ReturnReason.Fields.RETURNREASONID, DAL.Silos.ReturnReason.Fields.RETURNREASONNAME)

        'Manufacturer
        FILTER_PANEL_DATA.ManufacturerID_CACHEITEM = APSV.DataLayer.Manufacturer.Get()
        If Not FILTER_PANEL_DATA.ManufacturerID_CACHEITEM.Success Then Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.ManufacturerID_CACHEITEM)
        .ManufacturerIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ManufacturerID_CACHEITEM.Data, DAL.Silos.Manufacturer.Fields.MANUFACTURERID, DAL.Silos.Manufacturer.Fields.MANUFACTURERNAME)

        'Added By
        FILTER_PANEL_DATA.AddedByUID_CACHEITEM = APSV.DataLayer.DBUser_SimpleList.Get(True)
        If Not FILTER_PANEL_DATA.AddedByUID_CACHEITEM.Success Then Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.AddedByUID_CACHEITEM)
        .AddedByUIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AddedByUID_CACHEITEM.Data, DAL.Silos.DBUser_SimpleList.Fields.DBUSERID, DAL.Silos.DBUser_SimpleList.Fields.USERINITIALS)

        ' This runs after asset type and consignment client are bound, so it reads their current
        ' values. Without both, the contract value is cleared so a stale contract cannot reach the
        ' grid query, and the combo stays visible but not enabled.
        If .AssetTypeIDFilterComboBox.SelectedValue.HasValue And .ConsignmentClientIDFilterComboBox.SelectedValue.HasValue Then
          'Strict dependency, as AssetTypeID and ConsignmentClientID are mandatory
          FILTER_PANEL_DATA.ServiceContractID_CACHEITEM = APSV.DataLayer.ServiceContract_SimpleList.Get(Nothing, .AssetTypeIDFilterComboBox.SelectedValue, Nothing, .ConsignmentClientIDFilterComboBox.SelectedValue)
          If Not FILTER_PANEL_DATA.ServiceContractID_CACHEITEM.Success Then Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.ServiceContractID_CACHEITEM)
          .ServiceContractIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ServiceContractID_CACHEITEM.Data, DAL.Silos.ServiceContract_SimpleList.Fields.SERVICECONTRACTID, DAL.Silos.ServiceContract_SimpleList.Fields.SERVICECONTRACTNAME)
          .ServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled
        Else
          'Strict dependency, as AssetTypeID and ConsignmentClientID are mandatory
          .ServiceContractIDFilterComboBox.SelectedValue = Nothing
          .ServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Visible
        End If

        ' Comes after the service contract block because it passes the contract value that block
        ' may have just cleared. Asset type and workflow type must both be set, and the other
        ' arguments may be empty.
        If .AssetTypeIDFilterComboBox.SelectedValue.HasValue And .WorkflowTypeIDFilterComboBox.SelectedValue.HasValue Then
          FILTER_PANEL_DATA.ModelGroupID_CACHEITEM = APSV.DataLayer.ModelGroup_SimpleList.Get(.AssetModelIDFilterComboBox.SelectedValue,
                                                                                     .AssetTypeIDFilterComboBox.SelectedValue,
                                                                                     .ConsignmentClientIDFilterComboBox.SelectedValue, Nothing,
                                                                                     .CompositeOwnerClientIDFilterComboBox.SelectedValue,
                                                                                     .ServiceContractIDFilterComboBox.SelectedValue,
                                                                                     .WorkflowTypeIDFilterComboBox.SelectedValue)
          If Not FILTER_PANEL_DATA.ModelGroupID_CACHEITEM.Success Then Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.ModelGroupID_CACHEITEM)
          .ModelGroupIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ModelGroupID_CACHEITEM.Data, DAL.Silos.ModelGroup_SimpleList.Fields.MODELGROUPID, DAL.Silos.ModelGroup_SimpleList.Fields.MODELGROUPNAME)
          .ModelGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled
        Else
          .ModelGroupIDFilterComboBox.SelectedValue = Nothing
          .ModelGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Visible
        End If

        ' Events resume before validation so later user edits trigger handlers again.
        Settings.WFSV.IsSuppressEvents = False

        'To be done after all filters initialised and after applyPermission run (to avoid cross interference) 
        If _cfg.DataBinder.Filters_IsValid Then
          ' Filters_IsValid also sets the validation label text, so the button state and the
          ' message always change together.
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Hidden
        End If

      End With

    End Sub

#End Region

#Region "Filter"

    ''' <summary>
    ''' True only when both date pickers hold values inside their own Min and Max limits and at
    ''' least one filter is set. An out-of-range date returns False before the label is touched, so
    ''' the label keeps its previous caption.
    ''' </summary>
    Public Function Filters_IsValid() As Boolean
      With _cfg.Fields

        'Date checks
        If .AddedFromDateFilterDatePicker.Value.HasValue AndAlso .AddedFromDateFilterDatePicker.Value < .AddedFromDateFilterDatePicker.MinValue Then Return False
        If .AddedFromDateFilterDatePicker.Value.HasValue AndAlso .AddedFromDateFilterDatePicker.Value > .AddedFromDateFilterDatePicker.MaxValue Then Return False
        If .AddedToDateFilterDatePicker.Value.HasValue AndAlso .AddedToDateFilterDatePicker.Value < .AddedToDateFilterDatePicker.MinValue Then Return False
        If .AddedToDateFilterDatePicker.Value.HasValue AndAlso .AddedToDateFilterDatePicker.Value > .AddedToDateFilterDatePicker.MaxValue Then Return False

        ' Called last because it rewrites the validation label as a side effect.
        If Filters_IsSelected() = False Then Return False
        Return True
      End With
    End Function

    ''' <summary>
    ''' Clears the label, then returns True at the first filter that holds a value; text filters
    ''' count as soon as their value is not Nothing.
    ''' </summary>
    Public Function Filters_IsSelected() As Boolean
      With _cfg.Fields
        .Filter_ValidationLabel.Caption = ""
        If .FromLocationIDFilterComboBox.SelectedValue.HasValue Then Return True
        If .MovementTypeIDFilterComboBox.SelectedValue.HasValue Then Return True
        If .ConsignmentClientIDFilterComboBox.SelectedValue.HasValue Then Return True
        If .CompositeOwnerClientIDFilterComboBox.SelectedValue.HasValue Then Return True
        If .DispatchOrderIDFilterComboBox.SelectedValue.HasValue Then Return True
        If .ChargeableDispatchOrderIDFilterComboBox.SelectedValue.HasValue Then Return True
        If .AssetTypeIDFilterComboBox.SelectedValue.HasValue Then Return True
        If .AssetModelIDFilterComboBox.SelectedValue.HasValue Then Return True
        If .WorkflowTypeIDFilterComboBox.SelectedValue.HasValue Then Return True
        If .ServiceContractIDFilterComboBox.SelectedValue.HasValue Then Return True
        If .ModelGroupIDFilterComboBox.SelectedValue.HasValue Then Return True
        If .FilterFromStockLocationNameFilterTextBox.Value Is Nothing = False Then Return True
        If .FilterToStockLocationNameFilterTextBox.Value Is Nothing = False Then Return True
        If .AddedFromDateFilterDatePicker.Value.HasValue Then Return True
        If .AddedToDateFilterDatePicker.Value.HasValue Then Return True
        If .ReturnReasonIDFilterComboBox.SelectedValue.HasValue Then Return True
        If .ManufacturerIDFilterComboBox.SelectedValue.HasValue Then Return True
        If .AssetSerialNoFilterTextBox.Value Is Nothing = False Then Return True
        If .AddedByUIDFilterComboBox.SelectedValue.HasValue Then Return True

        ' Reached only when all nineteen filters are empty, which is the only case that shows this
        ' message.
        .Filter_ValidationLabel.Caption = "Please select at least one filter"
        Return False
      End With
    End Function

#End Region

  End Class
End Namespace
