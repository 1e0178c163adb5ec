' Loads, filters and saves the sales order lines of a single dispatch order, where saving runs an
' approve-dispatch procedure with each changed row's Undo flag. RefreshControls copies the
' dispatch order's header values into the shared configuration fields. RefreshMainFilters fills
' the filter controls and decides whether filtering may run.
' Refresh_SalesOrderLine_UndoDispatchApprovalGrid queries the lines using those filters and the
' DispatchOrderID set by RefreshControls, so RefreshControls must run first. All state goes
' through the configuration's Fields, and the grid's ErrorData carries rows that failed in a save
' into the next grid refresh, where they are merged back.
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Structures
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Structures
Imports GALROREN.Main.Screens.SalesOrderLine_UndoDispatchApproval
Imports GALROREN.Main.Screens.SalesOrderLine_UndoDispatchApproval.Details
Imports GALROREN.Common.Helpers
Imports GALROREN.Common


Namespace SalesOrderLine_UndoDispatchApproval.Details
''' <summary>
''' Code to populate controls and perform actions
''' </summary>
Public Class DataBinder

  ''' <summary>
  ''' The screen configuration. Its Fields hold every control and value this class reads or writes,
  ''' and it also carries the spawn parameters, the initialisation flag and the abort state.
  ''' </summary>
  Private ReadOnly _cfg As Configuration


  ''' <summary>
  ''' Cleared at construction and at the end of each RefreshControls pass. Nothing in this class
  ''' sets it to True.
  ''' </summary>
  Public Property IsDirty As Boolean = False

  Public Sub New(configuration As Configuration)
    _cfg = configuration
    IsDirty = False
  End Sub

#Region " Populate screen data not exposed directly on fields "

  ''' <summary>
  ''' Fills SCREENDATA.CacheItem with the dispatch order row for the current DispatchOrderID, or
  ''' with Nothing when no ID is set. Any ScreenDataException is not caught here and passes up to
  ''' the caller of RefreshControls.
  ''' </summary>
  Private Sub LoadScreenData()

    With _cfg.Fields

      If .DispatchOrderID.HasValue Then
        Dim dispatchOrderItem As CacheItem = APSV.DataLayer.DispatchOrder.Get(.DispatchOrderID)
        ' A failed fetch and a fetch that did not return exactly one row both abort the load. The
        ' second case passes True so the exception can tell the two apart.
        If Not dispatchOrderItem.Success Then
          Throw New ScreenDataException(dispatchOrderItem)
        ElseIf Not dispatchOrderItem.IsSingleRow Then
          Throw New ScreenDataException(dispatchOrderItem, True)
        End If
        SCREENDATA.CacheItem = dispatchOrderItem
      Else
        ' Clearing the cache item means no earlier order's data can be read. The reads in
        ' RefreshControls are guarded by the same DispatchOrderID check for this reason.
        SCREENDATA.CacheItem = Nothing
      End If

    End With
  End Sub
#End Region

#Region " Refresh controls not causing a DB trip "

  ''' <summary>
  ''' Copies header values from the loaded dispatch order into the fields while events are
  ''' suppressed, so setting them does not fire change handlers. On the first pass every field is
  ''' cleared first, so a screen without a dispatch order keeps these defaults.
  ''' </summary>
  Public Sub RefreshControls()
    With _cfg.Fields

      WFSV.IsSuppressEvents = True

      'If this is the first pass then set defaults for fields
      If Not _cfg.IsInitialised Then
        .ConsignmentClientID = Nothing
        .DispatchOrderID = Nothing
        .HasNoUndoDispatchApprovalImport = False
        .HasUndoDispatchApprovalImport = False
        .IsComplete = False
        .IsMixedRepatStockCage = False
        .IsSingle = False
        .SubtitleText = Nothing
        ' This line runs after the clearing above, so the DispatchOrderID comes from the spawn
        ' parameters and the load that follows uses it.
        .DispatchOrderID = _cfg.SpawnParameters.DispatchOrderID

      End If

      LoadScreenData()

      ' Event suppression is switched off again before leaving early, so the screen is not left
      ' with its handlers silenced.
      If _cfg.IsAbortAndClose Then
        WFSV.IsSuppressEvents = False
        Exit Sub
      End If

      ' From "DispatchOrderDETAIL_GETDATA" LUP
      If .DispatchOrderID IsNot Nothing Then
        ' Each read below is guarded by the DispatchOrderID check, because the cache item is
        ' Nothing when no order is set.
        .ConsignmentClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.DispatchOrder.Fields.ConsignmentClientID)
      End If

      ' From "DispatchOrderDETAIL_GETDATA" LUP
      If .DispatchOrderID IsNot Nothing Then
        .HasNoUndoDispatchApprovalImport = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.DispatchOrder.Fields.HasNoUndoDispatchApprovalImport)
      End If

      ' From "DispatchOrderDETAIL_GETDATA" LUP
      If .DispatchOrderID IsNot Nothing Then
        .HasUndoDispatchApprovalImport = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.DispatchOrder.Fields.HasUndoDispatchApprovalImport)
      End If

      ' From "DispatchOrderDETAIL_GETDATA" LUP
      If .DispatchOrderID IsNot Nothing Then
        .IsComplete = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.DispatchOrder.Fields.IsComplete)
      End If

      ' From "DispatchOrderDETAIL_GETDATA" LUP
      If .DispatchOrderID IsNot Nothing Then
        .IsMixedRepatStockCage = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.DispatchOrder.Fields.IsMixedRepatStockCage)
      End If

      ' From "DispatchOrderDETAIL_GETDATA" LUP
      If .DispatchOrderID IsNot Nothing Then
        .IsSingle = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.DispatchOrder.Fields.IsSingle)
      End If

      ' From "DispatchOrderDETAIL_GETDATA" LUP
      If .DispatchOrderID IsNot Nothing Then
        .SubtitleText = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.DispatchOrder.Fields.SubtitleText)
      End If

      ' IsDirty is reset last, because the assignments above are a load and not user edits.
      WFSV.IsSuppressEvents = False
      Me.IsDirty = False
    End With
  End Sub

  Public Sub SetControlInitialValues()
  End Sub
#End Region

#Region " Refresh Grid "

  ''' <summary>
  ''' Queries the grid lines using every filter value plus SalesOrderID and DispatchOrderID. It then
  ''' adds tracking columns, merges back rows that failed in the previous save, and binds the
  ''' result. Errors are not rethrown: they set the configuration's abort state and raise the
  ''' critical-error handling.
  ''' </summary>
  Public Sub Refresh_SalesOrderLine_UndoDispatchApprovalGrid()

    With _cfg.Fields
      'Perform pre-load actions here (set defaults etc.)

      Try

        ' Without a dispatch order the query does not run and the grid is hidden.
        If .DispatchOrderID IsNot Nothing Then

          SalesOrderLine_UndoDispatchApprovalGrid_DATA.CacheItem =
            APSV.DataLayer.SalesOrderLine_UndoDispatchApprovalList.Get(
              .AssetModelIDFilterComboBox.SelectedValue,
              .AssetSerialNoFilterTextBox.Value,
              .AssetTypeIDFilterComboBox.SelectedValue,
              .DispatchApprovedDateFilterDatePicker.Value,
              .IsInStorageFilterCheckBox.IsChecked,
              .IsNotInStorageFilterCheckBox.IsChecked,
              .LocationIDFilterComboBox.SelectedValue,
              .ManufacturerIDFilterComboBox.SelectedValue,
              .SalesOrderID,
              .DispatchOrderID,
              .DispatchApprovedByUIDFilterComboBox.SelectedValue,
              .HandlingUnitStockLocationNameFilterTextBox.Value,
              .RepatAssetDecisionIDFilterComboBox.SelectedValue,
              .CriticalFailureCategoryIDFilterComboBox.SelectedValue,
              .ConsignmentClientIDFilterComboBox.SelectedValue,
              .StockLocationNameFilterTextBox.Value)

          If Not SalesOrderLine_UndoDispatchApprovalGrid_DATA.CacheItem.Success Then
            Throw New ScreenDataException(SalesOrderLine_UndoDispatchApprovalGrid_DATA.CacheItem)
          End If

          .SalesOrderLine_UndoDispatchApprovalGrid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled

          Dim dt As DataTable = SalesOrderLine_UndoDispatchApprovalGrid_DATA.CacheItem.Data
          ' These bookkeeping columns are not in the query result. Their defaults (valid, not
          ' deleted, unchanged, no error, empty text) give every fetched row a clean state, so the
          ' save's filter on the changed and deleted columns gets non-null values.
          dt.Columns.Add(New DataColumn(Fields.SalesOrderLine_UndoDispatchApprovalGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
          dt.Columns.Add(New DataColumn(Fields.SalesOrderLine_UndoDispatchApprovalGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          dt.Columns.Add(New DataColumn(Fields.SalesOrderLine_UndoDispatchApprovalGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          dt.Columns.Add(New DataColumn(Fields.SalesOrderLine_UndoDispatchApprovalGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          dt.Columns.Add(New DataColumn(Fields.SalesOrderLine_UndoDispatchApprovalGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

          'Merge the ErrorData (if any) into the returned results
          'Unresolved row errors will be re-shown at the end
          If .SalesOrderLine_UndoDispatchApprovalGrid.ErrorData IsNot Nothing Then
            ' Collects a description of each error row whose key was not found among the freshly
            ' queried rows, so the user can be told about them.
            Dim unresolvedRowKeys As New List(Of String)

            For Each errRow As DataRow In .SalesOrderLine_UndoDispatchApprovalGrid.ErrorData.Rows
              'Lookup the grid PK value to try to find the row
              Dim pkvalue As Integer? = errRow.Field(Of Integer?)(Fields.SalesOrderLine_UndoDispatchApprovalGrid_Columns.SalesOrderLineID.ColumnName)

              ' A null SalesOrderLineID marks a row that was never stored. It cannot be matched,
              ' so it is inserted at the top of the grid instead.
              If pkvalue IsNot Nothing Then
                Dim existingRow = From row As DataRow In dt.Rows Where row.Field(Of Integer?)(Fields.SalesOrderLine_UndoDispatchApprovalGrid_Columns.SalesOrderLineID.ColumnName) = pkvalue Select row

                ' Example: ErrorData holds rows with IDs 10, 12 and null, and the query returned
                ' 10 but not 12. Row 10 is overwritten with its error copy, 12 goes into the
                ' unresolved list, and the null row is inserted at position 0.
                If Not existingRow.Any() Then
                  Dim errors As String = errRow.Field(Of String)(Fields.SalesOrderLine_UndoDispatchApprovalGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                  ' The message shows the key and the stored error text from the first ChrW(42)
                  ' character onwards.
                  unresolvedRowKeys.Add($"{Fields.SalesOrderLine_UndoDispatchApprovalGrid_Columns.SalesOrderLineID.ColumnName}: {pkvalue}{vbNewLine}{errors.Substring(errors.IndexOf(ChrW(42)))}{vbNewLine}")
                Else
                  'Replace it and assume any error marker / text will also be set
                  dt.Rows(dt.Rows.IndexOf(existingRow(0))).ItemArray = errRow.ItemArray
                End If
              Else
                'We can add it back since it's new
                Dim newRow = dt.NewRow()
                newRow.ItemArray = errRow.ItemArray
                ' Copying the ItemArray keeps the row's error flag and text, so the row shows its
                ' error again after the rebind.
                dt.Rows.InsertAt(newRow, 0)
              End If
            Next

            If unresolvedRowKeys.Count > 0 Then
              RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine}{vbNewLine}Rows affected:{vbNewLine}{vbNewLine}{String.Join(vbNewLine, unresolvedRowKeys.ToArray())}")
            End If

            ' The error button stays visible only if at least one error row got onto the grid.
            ' With 3 error rows and 1 unresolved, 3 > 1 gives View. With 2 rows and both
            ' unresolved, 2 > 2 is false, so the button is hidden.
            If .SalesOrderLine_UndoDispatchApprovalGrid.ErrorData.Rows.Count > unresolvedRowKeys.Count Then
              Fields.SalesOrderLine_UndoDispatchApprovalGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.View
            Else
              Fields.SalesOrderLine_UndoDispatchApprovalGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
            End If

            ' The grid is marked dirty so the merged rows still carry pending changes and a later
            ' save will go over them again.
            .SalesOrderLine_UndoDispatchApprovalGrid.IsDirty = True
          Else
            Fields.SalesOrderLine_UndoDispatchApprovalGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
            .SalesOrderLine_UndoDispatchApprovalGrid.IsDirty = False
          End If

          'Refresh the grid
          .SalesOrderLine_UndoDispatchApprovalGrid.ErrorData = Nothing
          ' ErrorData is cleared before the rebind, so the same failures are merged only once.
          .SalesOrderLine_UndoDispatchApprovalGrid.RefreshGrid(dt)
          .SalesOrderLine_UndoDispatchApprovalGrid.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
        Else
          .SalesOrderLine_UndoDispatchApprovalGrid.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
        End If
      Catch ex As ScreenDataException
        ' The exception's parameter text and user message are passed on, so the abort can report
        ' them. Other exceptions pass only the exception itself.
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        ' This runs after either catch has set the abort state, and also when the abort state was
        ' already set.
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

      ' This is applied outside the Try, so the permission change from either branch takes effect
      ' even after an abort.
      .SalesOrderLine_UndoDispatchApprovalGrid.ControlPermissions.ApplyPermissionType()

    End With
  End Sub

#End Region

#Region " Populate filter panel controls "

  ''' <summary>
  ''' Loads the lookup lists behind each filter control. On the first pass it also resets the
  ''' filters and applies spawn or remembered values. Afterwards it enables dependent controls and
  ''' the filter button according to the current selections. Failed lookups throw
  ''' ScreenDataException, which is not caught here.
  ''' </summary>
  Public Sub RefreshMainFilters()

    With _cfg.Fields

      WFSV.IsSuppressEvents = True

      ' The reset only happens on the first pass, so later refreshes keep whatever the user has
      ' chosen.
      If Not _cfg.IsInitialised Then
        .ConsignmentClientIDFilterComboBox.SelectedValue = Nothing
        .AssetTypeIDFilterComboBox.SelectedValue = Nothing
        .AssetModelIDFilterComboBox.SelectedValue = Nothing
        .LocationIDFilterComboBox.SelectedValue = Nothing
        .HandlingUnitStockLocationNameFilterTextBox.Value = Nothing
        .StockLocationNameFilterTextBox.Value = Nothing
        .SalesOrderID = Nothing
        .DispatchApprovedByUIDFilterComboBox.SelectedValue = Nothing
        .DispatchApprovedDateFilterDatePicker.Value = Nothing
        .ManufacturerIDFilterComboBox.SelectedValue = Nothing
        .CriticalFailureCategoryIDFilterComboBox.SelectedValue = Nothing
        .RepatAssetDecisionIDFilterComboBox.SelectedValue = Nothing
        .AssetSerialNoFilterTextBox.Value = Nothing
        .IsInStorageFilterCheckBox.IsChecked = False
        .IsNotInStorageFilterCheckBox.IsChecked = False
      End If

      'Retrieve the values from the database
      ' From the "ConsignmentClientID" LUP

      FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM = APSV.DataLayer.Client_SimpleList.Get(, , , , , True, , .IsMixedRepatStockCage)

      ' The client lookup takes the screen's IsMixedRepatStockCage value, so RefreshControls must
      ' have loaded it before this call.
      If Not FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM.Success Then
        Throw New ScreenDataException(FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM)
      End If

      'Load the combo with data from the DB and set to existing value (if any)
      .ConsignmentClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM.Data, Client_SimpleList.Fields.CLIENTID, Client_SimpleList.Fields.CLIENTNAME)

      ' A spawn call only preselects the client on the first pass.
      If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then
        .ConsignmentClientIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.ConsignmentClientID
      End If
      ' From the "AssetTypeID" LUP
      FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = APSV.DataLayer.AssetType_SimpleList.Get()
      If Not FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Success = True Then
        Throw New ScreenDataException(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM)
      End If
      .AssetTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Data, AssetType_SimpleList.Fields.AssetTypeID, AssetType_SimpleList.Fields.AssetTypeName)

      ' From the "LocationID" LUP
      FILTER_PANEL_DATA.LocationID_CACHEITEM = APSV.DataLayer.Location.Get()
      If Not FILTER_PANEL_DATA.LocationID_CACHEITEM.Success = True Then
        Throw New ScreenDataException(FILTER_PANEL_DATA.LocationID_CACHEITEM)
      End If
      .LocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.LocationID_CACHEITEM.Data, Location.Fields.LocationID, Location.Fields.LocationName)

      If Not _cfg.IsInitialised Then
        If Not _cfg.SpawnParameters.HasSpawnCallValue Then
          ' When no spawn values were passed, the location remembered by FilterAutoPopulateHelper
          ' is preselected.
          .LocationIDFilterComboBox.SelectedValue = FilterAutoPopulateHelper.LocationID
        End If

        ' Whatever the combo now holds is stored back in FilterAutoPopulateHelper, but only on the
        ' first pass.
        FilterAutoPopulateHelper.LocationID = .LocationIDFilterComboBox.SelectedValue
      End If

      ' From the "DispatchApprovedByUID" LUP
      FILTER_PANEL_DATA.DispatchApprovedByUID_CACHEITEM = APSV.DataLayer.DBUser_SimpleList.Get(True, , True)

      If Not FILTER_PANEL_DATA.DispatchApprovedByUID_CACHEITEM.Success Then
        Throw New ScreenDataException(FILTER_PANEL_DATA.DispatchApprovedByUID_CACHEITEM)
      End If

      'Load the combo with data from the DB and set to existing value (if any)
      .DispatchApprovedByUIDFilterComboBox.Initialize(FILTER_PANEL_DATA.DispatchApprovedByUID_CACHEITEM.Data, DBUser_SimpleList.Fields.DBUserID, DBUser_SimpleList.Fields.UserInitials)

      ' From the "ManufacturerID" LUP
      FILTER_PANEL_DATA.ManufacturerID_CACHEITEM = APSV.DataLayer.Manufacturer.Get()
      If Not FILTER_PANEL_DATA.ManufacturerID_CACHEITEM.Success = True Then
        Throw New ScreenDataException(FILTER_PANEL_DATA.ManufacturerID_CACHEITEM)
      End If
      .ManufacturerIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ManufacturerID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.Manufacturer.Fields.ManufacturerID, GALROREN.Common.DAL.Silos.Manufacturer.Fields.ManufacturerName)

      ' From the "CriticalFailureCategoryID" LUP
      FILTER_PANEL_DATA.CriticalFailureCategoryID_CACHEITEM = APSV.DataLayer.FailureCategory_List.Get()
      If Not FILTER_PANEL_DATA.CriticalFailureCategoryID_CACHEITEM.Success Then
        Throw New ScreenDataException(FILTER_PANEL_DATA.CriticalFailureCategoryID_CACHEITEM)
      End If
      .CriticalFailureCategoryIDFilterComboBox.Initialize(FILTER_PANEL_DATA.CriticalFailureCategoryID_CACHEITEM.Data, FailureCategory_List.Fields.FailureCategoryID, FailureCategory_List.Fields.FailureCategoryName)

      ' From the "RepatAssetDecisionID" LUP
      FILTER_PANEL_DATA.RepatAssetDecisionID_CACHEITEM = APSV.DataLayer.RepatAssetDecision.Get()
      If Not FILTER_PANEL_DATA.RepatAssetDecisionID_CACHEITEM.Success Then
        Throw New ScreenDataException(FILTER_PANEL_DATA.RepatAssetDecisionID_CACHEITEM)
      End If
      .RepatAssetDecisionIDFilterComboBox.Initialize(FILTER_PANEL_DATA.RepatAssetDecisionID_CACHEITEM.Data, RepatAssetDecision.Fields.RepatAssetDecisionID, RepatAssetDecision.Fields.RepatAssetDecisionName)

      '' From the "IsInStorage" Checkbox
      If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then
        .IsInStorageFilterCheckBox.IsChecked = False
      End If

      '' From the "IsNotInStorage" Checkbox
      If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then
        .IsNotInStorageFilterCheckBox.IsChecked = False
      End If

      'Make the parent selections dependent enabled/disabled based on if a parent value is selected
      If .AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
        'Retrieve the values from the database
        ' From the "AssetModelID" LUP
        FILTER_PANEL_DATA.AssetModelID_CACHEITEM = APSV.DataLayer.AssetModel_SimpleList.Get(, .AssetTypeIDFilterComboBox.SelectedValue)
        If Not FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Success = True Then
          Throw New ScreenDataException(FILTER_PANEL_DATA.AssetModelID_CACHEITEM)
        End If
        ' Asset models are loaded only for the chosen asset type, so this combo's list always
        ' depends on the type selection.
        .AssetModelIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Data, AssetModel_SimpleList.Fields.AssetModelID, AssetModel_SimpleList.Fields.AssetModelName)
        .AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
      Else
        ' Without an asset type, any model choice is cleared and the combo becomes view-only, so
        ' no model is left selected without its type.
        .AssetModelIDFilterComboBox.SelectedValue = Nothing
        .AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.View
      End If

      ' Dependent control behaviour (On parent control only)

      If .ConsignmentClientIDFilterComboBox.SelectedValue IsNot Nothing Then
        ' The sales order selector button is shown only when a consignment client is chosen.
        .SalesOrderIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
      Else
        .SalesOrderIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
      End If

      ' Refreshes the sales order display text while events are still suppressed.
      SalesOrderIDFilterSelector_SetDisplayValue()

      ' Events are switched back on before validity is checked. The check may update the
      ' validation label.
      WFSV.IsSuppressEvents = False

      ' The filter button is shown only when Filters_IsValid passes. That call also sets or clears
      ' the validation label as a side effect.
      If _cfg.DataBinder.Filters_IsValid() Then
        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
      Else
        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
      End If

    End With

  End Sub

#End Region

#Region " Filter Validity and Selection "

  ''' <summary>
  ''' Returns False when a date has been entered outside the picker's MinValue and MaxValue range,
  ''' or when no filter is set at all. An empty date skips both range checks.
  ''' </summary>
  Public Function Filters_IsValid() As Boolean

    With _cfg.Fields
      If .DispatchApprovedDateFilterDatePicker.Value IsNot Nothing AndAlso (.DispatchApprovedDateFilterDatePicker.Value < .DispatchApprovedDateFilterDatePicker.MinValue) Then
        Return False
      ElseIf .DispatchApprovedDateFilterDatePicker.Value IsNot Nothing AndAlso (.DispatchApprovedDateFilterDatePicker.Value > .DispatchApprovedDateFilterDatePicker.MaxValue) Then
        Return False
      ElseIf Not Filters_IsSelected() Then
        ' This call also updates the validation label, so the label shows its message only when
        ' the date range checks have passed.
        Return False
      End If

      Return True
    End With

  End Function

  ''' <summary>
  ''' Returns True as soon as any filter has a value; the order of the checks does not change the
  ''' result. The label is cleared first, so a stale message disappears as soon as one filter is
  ''' set.
  ''' </summary>
  Public Function Filters_IsSelected() As Boolean

    With _cfg.Fields

      .Filter_ValidationLabel.Caption = ""

      'Not-dependent filters are only dependent when none of the non-dependent filters are selected
      If .ConsignmentClientIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
      If .AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
      If .AssetModelIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
      If .LocationIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
      If .HandlingUnitStockLocationNameFilterTextBox.Value IsNot Nothing Then Return True
      If .StockLocationNameFilterTextBox.Value IsNot Nothing Then Return True
      If .SalesOrderID IsNot Nothing Then Return True
      If .DispatchApprovedByUIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
      If .DispatchApprovedDateFilterDatePicker.Value IsNot Nothing Then Return True
      If .ManufacturerIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
      If .CriticalFailureCategoryIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
      If .RepatAssetDecisionIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
      If .AssetSerialNoFilterTextBox.Value IsNot Nothing Then Return True
      If .IsInStorageFilterCheckBox.IsChecked = True Then Return True
      If .IsNotInStorageFilterCheckBox.IsChecked = True Then Return True

      ' This message is set only when every filter is empty and both check boxes are unchecked.
      .Filter_ValidationLabel.Caption = "Please select at least one filter"
      Return False
    End With

  End Function

  ''' <summary>
  ''' Shows the full name of the chosen sales order in the selector, taken from the first row of a
  ''' search by SalesOrderID. The selector is cleared when no ID is set or the search finds nothing.
  ''' </summary>
  Public Sub SalesOrderIDFilterSelector_SetDisplayValue()
    With _cfg.Fields
      If .SalesOrderID IsNot Nothing Then
        Dim searchItem As CacheItem = APSV.DataLayer.SalesOrder_Search.Get(Nothing, Nothing, .SalesOrderID)
        If Not searchItem.Success Then Throw New ScreenDataException(searchItem)
        ' An empty search result clears the display instead of reading row 0.
        If Not searchItem.IsEmpty Then
          .SalesOrderIDFilterSelector.Value = searchItem.Data.Rows(0).Field(Of String)(SalesOrder_Search.Fields.SalesOrderFullName)
        Else
          .SalesOrderIDFilterSelector.Value = Nothing
        End If
      Else
        .SalesOrderIDFilterSelector.Value = Nothing
      End If
    End With
  End Sub

#End Region

#Region " Framework Function "

  Public Function GetScreenSubTitle() As String

    With _cfg.Fields
      ' This is the subtitle read by RefreshControls. It is Nothing before the first load or when
      ' there is no dispatch order.
      Return .SubtitleText
    End With

  End Function

#End Region


#Region " Grid Save Button Functions"

  ''' <summary>
  ''' Runs the approve-dispatch procedure once for each changed, non-deleted grid row and counts
  ''' successes and failures. Failed rows are copied into ErrorData so the next grid refresh can
  ''' show them again. Nothing runs when the grid is not dirty.
  ''' </summary>
  Public Function SalesOrderLine_UndoDispatchApprovalGrid_Save() As Boolean

    With _cfg.Fields

      If .SalesOrderLine_UndoDispatchApprovalGrid.IsDirty Then
        .SalesOrderLine_UndoDispatchApprovalGrid.ResetCounts()
        ' A row with a null changed or deleted value is skipped. The defaults set in the grid
        ' refresh keep these columns non-null.
        For Each changedRow As DataRow In (From row In .SalesOrderLine_UndoDispatchApprovalGrid.Data.AsEnumerable() Where row.Field(Of Boolean?)(Fields.SalesOrderLine_UndoDispatchApprovalGrid_Columns.COLUMN_HASCHANGED.ColumnName) AndAlso Not row.Field(Of Boolean?)(Fields.SalesOrderLine_UndoDispatchApprovalGrid_Columns.COLUMN_ISDELETED.ColumnName) Select row)
          ' A null Undo value is sent as False through GetValueOrDefault.
          Dim procResult = APSV.DataLayer.SalesOrderLine_ApproveDispatch.Execute(changedRow.Field(Of Integer?)(SalesOrderLine_UndoDispatchApprovalList.Fields.SalesOrderLineID), changedRow.Field(Of Integer?)(SalesOrderLine_UndoDispatchApprovalList.Fields.DispatchOrderID), changedRow.Field(Of Boolean?)(SalesOrderLine_UndoDispatchApprovalList.Fields.Undo).GetValueOrDefault())

          If Not procResult.Success Then
            ' Only failures that are not validation failures are logged. Every failure still gets
            ' its message and flag on the row.
            If procResult.IsNotValidation Then
              MainForm.LogScreenProcResultError(procResult)
            End If
            changedRow.SetField(Fields.SalesOrderLine_UndoDispatchApprovalGrid_Columns.COLUMN_ERRORTEXT.ColumnName, procResult.UserErrorMessage())
            changedRow.SetField(Fields.SalesOrderLine_UndoDispatchApprovalGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

            ' ErrorData is created on the first failure by cloning the grid's schema, so imported
            ' rows have matching columns.
            If .SalesOrderLine_UndoDispatchApprovalGrid.ErrorData Is Nothing Then
              .SalesOrderLine_UndoDispatchApprovalGrid.ErrorData = .SalesOrderLine_UndoDispatchApprovalGrid.Data.Clone()
            End If
            ' ImportRow copies the row along with the error text and flag just set, which is what
            ' the refresh merge relies on.
            .SalesOrderLine_UndoDispatchApprovalGrid.ErrorData.ImportRow(changedRow)
            .SalesOrderLine_UndoDispatchApprovalGrid.ErrorCount += 1
          Else
            .SalesOrderLine_UndoDispatchApprovalGrid.SuccessCount += 1
          End If
        Next
      End If


      ' The result comes from the grid's IsSuccess after the counts above. When nothing was dirty,
      ' the counts were not reset in this call.
      Return .SalesOrderLine_UndoDispatchApprovalGrid.IsSuccess
    End With

  End Function

#End Region


End Class
End Namespace
