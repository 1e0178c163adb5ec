' Loads a list screen: it fills the filter panel's combo boxes from data-layer lists, applies
' first-load defaults, checks the filters, and fetches the grid rows that match them.
' RefreshMainFilters fills and defaults the filter controls, then asks Filters_IsValid, which ends
' in Filters_IsSelected, whether the filter button may be used. Refresh_Grid reads the same filter
' values, adds bookkeeping columns, and merges any pending error rows held by the grid before
' binding. All state is reached through the Configuration given to the constructor and its Fields,
' plus the shared Grid_DATA and FILTER_PANEL_DATA holders. Each data-layer call result is checked
' for Success, and a failure becomes a ScreenDataException.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings

Namespace Asset_MissingStockLocationID.List

  ''' <summary>
  ''' Holds no data of its own beyond the configuration. Every control, cache item and flag it
  ''' touches is reached through that configuration or through the shared holders.
  ''' </summary>
  Public Class DataBinder

    Private ReadOnly _cfg As Configuration

    Public Property IsDirty As Boolean = False

    Public Sub New(ByVal configuration As Configuration)

      _cfg = configuration

    End Sub

    ''' <summary>
    ''' Fetches the rows for the current filter values and adds five bookkeeping columns. It
    ''' re-applies rows left in the grid's ErrorData, then binds the table and applies permissions.
    ''' Any exception is turned into an abort-and-close on the configuration instead of being
    ''' rethrown.
    ''' </summary>
    Public Sub Refresh_Grid()
      Try
        Dim screenFields As Fields = _cfg.Fields

        ' The fourteen filter values are passed by position, so their order must match the
        ' data-layer Get signature. Combo boxes give SelectedValue, while the serial text box and
        ' date pickers give Value.
        Grid_DATA.CacheItem = APSV.DataLayer.Asset_MissingStockLocationID.Get(screenFields.AssetModelIDFilterComboBox.SelectedValue, screenFields.AssetSerialNoFilterTextBox.Value, screenFields.AssetTypeIDFilterComboBox.SelectedValue, screenFields.ConsignmentClientIDFilterComboBox.SelectedValue, screenFields.OwnerClientIDFilterComboBox.SelectedValue, screenFields.LastProcessedByUIDFilterComboBox.SelectedValue, screenFields.LastProcessedDateFromFilterDatePicker.Value, screenFields.LastProcessedDateToFilterDatePicker.Value, screenFields.LocationIDFilterComboBox.SelectedValue, screenFields.ModelGroupIDFilterComboBox.SelectedValue, screenFields.ServiceContractIDFilterComboBox.SelectedValue, screenFields.FilterAssetStatusIDFilterComboBox.SelectedValue, screenFields.ReturnReasonIDFilterComboBox.SelectedValue, screenFields.WorkflowTypeIDFilterComboBox.SelectedValue)
        ' A failed result is wrapped so that its details reach SetAbortAndClose in the first Catch
        ' block below.
        If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem)

        ' Sets the runtime permission only. It takes effect when ApplyPermissionType runs after
        ' the grid has been refreshed.
        screenFields.Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Edit

        ' Columns are added to the cached table itself, so the cache item's Data gains the same
        ' columns.
        Dim dt As DataTable = Grid_DATA.CacheItem.Data

        'Add our extra virtual columns...
        dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
        ' With these defaults, every fetched row starts as valid, not deleted, unchanged and
        ' without an error flag. Each row's error text starts empty.
        dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
        dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
        dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
        dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

        ' Rows held in ErrorData are merged into the fresh table so that their values and error
        ' text stay on screen. Rows with an AssetID replace the matching fetched row. Rows without
        ' one are inserted as extra rows.
        If screenFields.Grid.ErrorData IsNot Nothing Then
          Dim eList As New List(Of String)
          For Each r As DataRow In screenFields.Grid.ErrorData.Rows
            ' AssetID is the key that matches an error row to a fetched row. An error row without
            ' one has no fetched counterpart.
            Dim tempErrorRowID = r.Field(Of Integer?)(Fields.Grid_Columns.AssetID.ColumnName)
            If tempErrorRowID.HasValue Then
              ' Looks for the fetched row with the same AssetID. The tempErrorRowID.HasValue check
              ' above means the comparison always has a value on the right.
              Dim result = From row As DataRow In dt.Rows Where row.Field(Of Integer?)(Fields.Grid_Columns.AssetID.ColumnName) = tempErrorRowID Select row
              ' The row has disappeared from the fresh data, so the error cannot be shown on the
              ' grid and is collected for a message box instead.
              If result.Any = False Then
                Dim errorText As String = r.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                ' Builds one entry per missing row from the AssetID column name, the id, and the
                ' error text from its first asterisk onward. For id 42 and error text "x * Serial
                ' required", the entry is that column name followed by ": 42", a line break, "*
                ' Serial required" and another line break.
                eList.Add(Fields.Grid_Columns.AssetID.ColumnName & ": " & tempErrorRowID & vbCrLf & errorText.Substring(errorText.IndexOf("*"c)) & vbCrLf & "")

              Else
                ' Overwrites the whole fetched row in column order. This relies on the error rows
                ' having the same column layout as this table, including the five added columns.
                Dim dRow As DataRow = dt.Rows(dt.Rows.IndexOf(result(0)))
                dRow.ItemArray = r.ItemArray()
              End If

            Else
              ' An error row without an AssetID is added at the top of the grid with all of its
              ' stored values.
              Dim dRow As DataRow = dt.NewRow
              dRow.ItemArray = r.ItemArray()
              dt.Rows.InsertAt(dRow, 0)
            End If

          Next

          ' One message box lists every error that could not be placed, joined by line breaks.
          If eList.Count > 0 Then
            MessageBoxHelper.ShowOK("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user." & vbCrLf & vbCrLf & "Rows affected:" & vbCrLf & vbCrLf & String.Join(vbCrLf, eList.ToArray))
          End If

          ' The error button shows only if at least one error row reached the grid. With 3 error
          ' rows of which 1 is missing, 3 > 1 gives View; if all 3 are missing, 3 = 3 gives Hide.
          ' Rows without an AssetID never enter eList, so they always count toward View.
          If screenFields.Grid.ErrorData.Rows.Count > eList.Count Then
            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.View
          Else
            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hide
          End If

          ' Merged error rows carry values that differ from the fetched data, so the grid is
          ' marked dirty. Without error rows it is marked clean.
          screenFields.Grid.IsDirty = True
        Else
          Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hide
          screenFields.Grid.IsDirty = False
        End If

        ' Clearing ErrorData stops the next refresh from merging the same rows again.
        screenFields.Grid.ErrorData = Nothing

        screenFields.Grid.RefreshGrid(dt)
        screenFields.Grid.ControlPermissions.ApplyPermissionType()

      Catch sdex As ScreenDataException
        ' Passes the data-layer details carried by the exception to the configuration, which
        ' records the abort.
        _cfg.SetAbortAndClose(sdex, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage)

      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)

      Finally
        ' Runs on every exit. It raises the critical-error screen whenever the abort flag is set,
        ' including one that was already set before this call.
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

      End Try
    End Sub

    ''' <summary>
    ''' Populates every filter list and, on first load only, sets the default selections. Lists that
    ''' depend on other filters are loaded after those filters have their values. A
    ''' ScreenDataException from any load leaves this method unhandled, after the Finally block has
    ''' run.
    ''' </summary>
    Public Sub RefreshMainFilters()
      Dim screenFields As Fields = _cfg.Fields

      ' Events stay suppressed while defaults and lists are assigned. The flag is cleared near the
      ' end of this method, also when a list fails to load.
      WFSV.IsSuppressEvents = True
      Try

      ' On first load every filter is cleared before any defaults are applied, so stale values
      ' from the controls are not carried over.
      If _cfg.IsInitialised = False Then
        screenFields.LastProcessedDateFromFilterDatePicker.Value = Nothing
        screenFields.LastProcessedDateToFilterDatePicker.Value = Nothing
        screenFields.LastProcessedByUIDFilterComboBox.SelectedValue = Nothing
        screenFields.LocationIDFilterComboBox.SelectedValue = Nothing
        screenFields.AssetTypeIDFilterComboBox.SelectedValue = Nothing
        screenFields.AssetModelIDFilterComboBox.SelectedValue = Nothing
        screenFields.ConsignmentClientIDFilterComboBox.SelectedValue = Nothing
        screenFields.OwnerClientIDFilterComboBox.SelectedValue = Nothing
        screenFields.ServiceContractIDFilterComboBox.SelectedValue = Nothing
        screenFields.WorkflowTypeIDFilterComboBox.SelectedValue = Nothing
        screenFields.ModelGroupIDFilterComboBox.SelectedValue = Nothing
        screenFields.FilterAssetStatusIDFilterComboBox.SelectedValue = Nothing
        screenFields.ReturnReasonIDFilterComboBox.SelectedValue = Nothing
        screenFields.AssetSerialNoFilterTextBox.Value = Nothing
      End If

      ' The default date range runs from yesterday to today, and it applies only when the screen
      ' was not opened with a spawn call value. If SysDate is Nothing, the null-conditional
      ' AddDays gives Nothing and the date stays empty.
      If _cfg.IsInitialised = False AndAlso _cfg.SpawnParameters.HasSpawnCallValue = False Then
        screenFields.LastProcessedDateFromFilterDatePicker.Value = APSV.SysDate?.AddDays(-1)

      End If

      If _cfg.IsInitialised = False AndAlso _cfg.SpawnParameters.HasSpawnCallValue = False Then
        screenFields.LastProcessedDateToFilterDatePicker.Value = APSV.SysDate
      End If

      ' The user list must be bound before its default is chosen, because SelectedValue refers to
      ' items in that list.
      FILTER_PANEL_DATA.LastProcessedByUID_CACHEITEM = APSV.DataLayer.DBUser_SimpleList.Get(True, Nothing, True)
      If Not FILTER_PANEL_DATA.LastProcessedByUID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.LastProcessedByUID_CACHEITEM)
      screenFields.LastProcessedByUIDFilterComboBox.Initialize(FILTER_PANEL_DATA.LastProcessedByUID_CACHEITEM.Data, Silos.DBUser_SimpleList.Fields.DBUSERID, Silos.DBUser_SimpleList.Fields.USERINITIALS)

      If _cfg.IsInitialised = False AndAlso _cfg.SpawnParameters.HasSpawnCallValue = False Then
        ' Operatives default to themselves as the last-processed-by filter. Every other role
        ' starts with no user selected.
        screenFields.LastProcessedByUIDFilterComboBox.SelectedValue = If(WFSV.CurrentUser.UserRoleID = CInt(Common.DAL.Constants.Enums.DBUserRole.Operative), WFSV.CurrentUser.UserID, Nothing)
      End If

      FILTER_PANEL_DATA.LocationID_CACHEITEM = APSV.DataLayer.Location.Get()
      If Not FILTER_PANEL_DATA.LocationID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.LocationID_CACHEITEM)
      screenFields.LocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.LocationID_CACHEITEM.Data, Silos.Location.Fields.LOCATIONID, Silos.Location.Fields.LOCATIONNAME)

      If _cfg.IsInitialised = False Then
        If _cfg.SpawnParameters.HasSpawnCallValue = False Then
          screenFields.LocationIDFilterComboBox.SelectedValue = FilterAutoPopulateHelper.LocationID
        End If
        ' Writes the selection back to the auto-populate helper on first load, including a
        ' spawn-provided location, so the helper holds whatever location this screen started with.
        FilterAutoPopulateHelper.LocationID = screenFields.LocationIDFilterComboBox.SelectedValue
      End If

      ' The asset type, client, workflow type, asset status and return reason lists do not depend
      ' on other filter values. Their order among themselves does not matter.
      FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = APSV.DataLayer.AssetType_SimpleList.Get(Nothing, Nothing)
      If Not FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM)
      screenFields.AssetTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Data, Silos.AssetType_SimpleList.Fields.ASSETTYPEID, Silos.AssetType_SimpleList.Fields.ASSETTYPENAME)

      FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM = APSV.DataLayer.Client_SimpleList.Get(Nothing, False, False, False, False, True, False, False, False, Nothing)
      If Not FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM)
      screenFields.ConsignmentClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM.Data, Silos.Client_SimpleList.Fields.CLIENTID, Silos.Client_SimpleList.Fields.CLIENTNAME)

      FILTER_PANEL_DATA.OwnerClientID_CACHEITEM = APSV.DataLayer.Client_OwnerList.Get(False, True, Nothing, Nothing)
      If Not FILTER_PANEL_DATA.OwnerClientID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.OwnerClientID_CACHEITEM)
      screenFields.OwnerClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.OwnerClientID_CACHEITEM.Data, Silos.Client_OwnerList.Fields.CLIENTID, Silos.Client_OwnerList.Fields.CLIENTNAME)

      FILTER_PANEL_DATA.WorkflowTypeID_CACHEITEM = APSV.DataLayer.WorkflowType.Get()
      If Not FILTER_PANEL_DATA.WorkflowTypeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.WorkflowTypeID_CACHEITEM)
      screenFields.WorkflowTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.WorkflowTypeID_CACHEITEM.Data, Silos.WorkflowType.Fields.WORKFLOWTYPEID, Silos.WorkflowType.Fields.WORKFLOWTYPENAME)

      FILTER_PANEL_DATA.FilterAssetStatusID_CACHEITEM = APSV.DataLayer.AssetStatus.Get(Nothing, False, True, False, False, False, False, False)
      If Not FILTER_PANEL_DATA.FilterAssetStatusID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.FilterAssetStatusID_CACHEITEM)
      screenFields.FilterAssetStatusIDFilterComboBox.Initialize(FILTER_PANEL_DATA.FilterAssetStatusID_CACHEITEM.Data, Silos.AssetStatus.Fields.ASSETSTATUSID, Silos.AssetStatus.Fields.ASSETSTATUSNAME)

      FILTER_PANEL_DATA.ReturnReasonID_CACHEITEM = APSV.DataLayer.ReturnReason.Get(False)
      If Not FILTER_PANEL_DATA.ReturnReasonID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ReturnReasonID_CACHEITEM)
      screenFields.ReturnReasonIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ReturnReasonID_CACHEITEM.Data, Silos.ReturnReason.Fields.RETURNREASONID, Silos.ReturnReason.Fields.RETURNREASONNAME)


      ' The model list is narrowed by the chosen asset type. It therefore has to come after the
      ' asset type combo has its value.
      If screenFields.AssetTypeIDFilterComboBox.SelectedValue.HasValue Then
        'AssetTypeID selected - set AssetModelID to optional.
        FILTER_PANEL_DATA.AssetModelID_CACHEITEM = APSV.DataLayer.AssetModel_SimpleList.Get(Nothing, screenFields.AssetTypeIDFilterComboBox.SelectedValue, False)
        If Not FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.AssetModelID_CACHEITEM)
        screenFields.AssetModelIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Data, Silos.AssetModel_SimpleList.Fields.ASSETMODELID, Silos.AssetModel_SimpleList.Fields.ASSETMODELNAME)

        screenFields.AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit
      Else
        'AssetTypeID not selected - must reset AssetModelID and set to disabled.
        screenFields.AssetModelIDFilterComboBox.SelectedValue = Nothing
        ' With no asset type, the model selection is cleared and the combo becomes view-only. A
        ' model left over from an earlier type therefore cannot stay in the filter.
        screenFields.AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.View
      End If

      ' Service contracts are narrowed by asset type and consignment client, so this load must
      ' follow both of those combos.
      FILTER_PANEL_DATA.ServiceContractID_CACHEITEM = APSV.DataLayer.ServiceContract_SimpleList.Get(Nothing, screenFields.AssetTypeIDFilterComboBox.SelectedValue, Nothing, screenFields.ConsignmentClientIDFilterComboBox.SelectedValue, False, False, False, False)
      If Not FILTER_PANEL_DATA.ServiceContractID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ServiceContractID_CACHEITEM)
      screenFields.ServiceContractIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ServiceContractID_CACHEITEM.Data, Silos.ServiceContract_SimpleList.Fields.SERVICECONTRACTID, Silos.ServiceContract_SimpleList.Fields.SERVICECONTRACTNAME)

      ' Model groups are loaded only when both asset type and workflow type are chosen. The query
      ' also uses the model, client and service contract values, so it must run after all of them.
      If screenFields.AssetTypeIDFilterComboBox.SelectedValue.HasValue And screenFields.WorkflowTypeIDFilterComboBox.SelectedValue.HasValue Then

        FILTER_PANEL_DATA.ModelGroupID_CACHEITEM = APSV.DataLayer.ModelGroup_SimpleList.Get(screenFields.AssetModelIDFilterComboBox.SelectedValue, screenFields.AssetTypeIDFilterComboBox.SelectedValue, screenFields.ConsignmentClientIDFilterComboBox.SelectedValue, False, screenFields.OwnerClientIDFilterComboBox.SelectedValue, screenFields.ServiceContractIDFilterComboBox.SelectedValue, screenFields.WorkflowTypeIDFilterComboBox.SelectedValue)
        If Not FILTER_PANEL_DATA.ModelGroupID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ModelGroupID_CACHEITEM)
        screenFields.ModelGroupIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ModelGroupID_CACHEITEM.Data, Silos.ModelGroup_SimpleList.Fields.MODELGROUPID, Silos.ModelGroup_SimpleList.Fields.MODELGROUPNAME)

        screenFields.ModelGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit
      Else

        screenFields.ModelGroupIDFilterComboBox.SelectedValue = Nothing
        ' Without both parents, the model group selection is cleared and locked to view-only, just
        ' as the model combo is above.
        screenFields.ModelGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.View
      End If

      Finally
      WFSV.IsSuppressEvents = False
      End Try

      ' The check runs after events are resumed. Its result decides whether the filter button is
      ' editable or hidden.
      If _cfg.DataBinder.Filters_IsValid() Then
        screenFields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit
      Else
        screenFields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Hide
      End If

    End Sub

    ''' <summary>
    ''' Returns False if either date lies outside its picker's MinValue to MaxValue range. An empty
    ''' date passes. Otherwise the result is that of Filters_IsSelected.
    ''' </summary>
    Public Function Filters_IsValid() As Boolean

      With _cfg.Fields

        'Last Processed Date From
        If .LastProcessedDateFromFilterDatePicker.Value.HasValue AndAlso .LastProcessedDateFromFilterDatePicker.Value.Value < .LastProcessedDateFromFilterDatePicker.MinValue Then Return False
        If .LastProcessedDateFromFilterDatePicker.Value.HasValue AndAlso .LastProcessedDateFromFilterDatePicker.Value.Value > .LastProcessedDateFromFilterDatePicker.MaxValue Then Return False
        'Last Processed Date To
        If .LastProcessedDateToFilterDatePicker.Value.HasValue AndAlso .LastProcessedDateToFilterDatePicker.Value.Value < .LastProcessedDateToFilterDatePicker.MinValue Then Return False
        If .LastProcessedDateToFilterDatePicker.Value.HasValue AndAlso .LastProcessedDateToFilterDatePicker.Value.Value > .LastProcessedDateToFilterDatePicker.MaxValue Then Return False


        Return Filters_IsSelected()

      End With
    End Function

    ''' <summary>
    ''' Returns True as soon as any one filter has a value. The empty branches exist only to test
    ''' for a value, so their order does not change the result. The validation label is cleared
    ''' first and is set only when nothing is chosen.
    ''' </summary>
    Public Function Filters_IsSelected() As Boolean

      With _cfg.Fields

        .Filter_ValidationLabel.Caption = ""

        If .LastProcessedDateFromFilterDatePicker.Value.HasValue Then

        ElseIf .LastProcessedDateToFilterDatePicker.Value.HasValue Then

        ElseIf .LastProcessedByUIDFilterComboBox.SelectedValue.HasValue Then

        ElseIf .LocationIDFilterComboBox.SelectedValue.HasValue Then

        ElseIf .AssetTypeIDFilterComboBox.SelectedValue.HasValue Then

        ElseIf .AssetModelIDFilterComboBox.SelectedValue.HasValue Then

        ElseIf .ConsignmentClientIDFilterComboBox.SelectedValue.HasValue Then

        ElseIf .OwnerClientIDFilterComboBox.SelectedValue.HasValue Then

        ElseIf .ServiceContractIDFilterComboBox.SelectedValue.HasValue Then

        ElseIf .WorkflowTypeIDFilterComboBox.SelectedValue.HasValue Then

        ElseIf .ModelGroupIDFilterComboBox.SelectedValue.HasValue Then

        ElseIf .FilterAssetStatusIDFilterComboBox.SelectedValue.HasValue Then

        ElseIf .ReturnReasonIDFilterComboBox.SelectedValue.HasValue Then

        ' The serial text box is tested against Nothing rather than with HasValue, because its
        ' Value is a reference rather than a nullable.
        ElseIf .AssetSerialNoFilterTextBox.Value IsNot Nothing Then

        Else
          .Filter_ValidationLabel.Caption = "Please select at least one filter"
          Return False

        End If

      End With

      Return True

    End Function

  End Class
End Namespace
