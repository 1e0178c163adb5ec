' Loads one dispatch-pallet stock location record into the screen's fields and controls, fills its
' four grids and the asset tab's layer filter, and validates and saves the editable values. Every
' method works on the shared _cfg.Fields and on cache holders such as SCREENDATA and the per-grid
' _DATA objects. RefreshControls sets StockLocationID and DispatchPalletStockLocationID, which the
' grid loads, the filter load and Main_Save read. Data-layer failures are raised as
' ScreenDataException. The grid and filter refreshes turn them into the configuration's
' abort-and-close state and report it, while RefreshControls lets them propagate to its caller.
Imports GALROREN.Common
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports Security = RalnoRo.WinForms.Security

Namespace StockLocation_DispatchPallet.Details

  ''' <summary>
  ''' Holds no record data of its own beyond IsDirty; every value it reads or writes lives in the
  ''' configuration passed to the constructor or in the shared cache holders.
  ''' </summary>
  Public Class DataBinder

    ''' <summary>
    ''' Screen configuration shared with the caller; supplies Fields, SpawnParameters, the
    ''' initialisation flags and the abort-and-close state that the refresh methods set and test.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Cleared after a full RefreshControls pass and after a successful Main_Save; nothing in this
    ''' class sets it to True.
    ''' </summary>
    Public Property IsDirty As Boolean = False

    ''' <summary>
    ''' Only stores the configuration; no data is loaded until RefreshControls is called.
    ''' </summary>
    Public Sub New(configuration As Configuration)

      _cfg = configuration
      IsDirty = False

    End Sub
    ''' <summary>
    ''' Fetches the single record for StockLocationID into SCREENDATA.CacheItem, or clears the cache
    ''' when there is no ID, which is the new-record case. It rejects a failed call, a result that
    ''' is not exactly one row, and a row whose DispatchPalletStockLocationID is null, each as a
    ''' ScreenDataException that RefreshControls does not catch. The null check matters because
    ''' RefreshTabFilters_AssetTab loads the asset tab's filter list by that ID.
    ''' </summary>
    Private Sub LoadScreenData()

      With _cfg.Fields

        If .StockLocationID IsNot Nothing Then
          Dim screenCacheItem = APSV.DataLayer.StockLocation_DispatchPallet.Get(.StockLocationID)
          With screenCacheItem
            ' The two Boolean flags differ between a failed call (False, False) and a wrong row
            ' count (True, False); in both cases the exception carries the cache item itself.
            If Not .Success Then Throw New Structures.ScreenDataException(screenCacheItem, False, False)
            If Not .IsSingleRow Then Throw New Structures.ScreenDataException(screenCacheItem, True, False)
            ' Reading row 0 is safe here because the single-row check has already passed.
            If .Data.Rows(0).Field(Of Integer?)(Silos.StockLocation_DispatchPallet.Fields.DISPATCHPALLETSTOCKLOCATIONID) Is Nothing Then
              Throw New Structures.ScreenDataException($"{"An error occurred while"} filtering results for 'Asset_DispatchLayerStockLocationIDFilterComboBox': 'DispatchPalletStockLocationID' is NULL", False, True, Nothing, .ParameterText)
            End If
            ' Stored only after all three checks pass, so a rejected result never replaces the
            ' previous cache item.
            SCREENDATA.CacheItem = screenCacheItem
          End With
        Else
          ' With no ID the later field reads are all skipped, because each one is guarded by the
          ' same StockLocationID test.
          SCREENDATA.CacheItem = Nothing
        End If
      End With

    End Sub
    ''' <summary>
    ''' Copies the cached record into hidden values and visible controls. On the first pass
    ''' (IsInitialised False) everything is reset and StockLocationID is seeded from the spawn
    ''' parameters. On later passes the current StockLocationID is kept, so after Main_Save stores a
    ''' returned ID of, say, 42, the next call reloads record 42. With no ID each guarded assignment
    ''' is skipped. That leaves the reset values on the first pass and the previous values on later
    ''' ones.
    ''' </summary>
    Public Sub RefreshControls()

      With _cfg.Fields

        ' Control changes below would otherwise fire the screen's change handlers while only part
        ' of the record is loaded; the Finally block restores events whether the method returns,
        ' exits early or throws.
        WFSV.IsSuppressEvents = True
        Try

        ' The reset clears StockLocationID along with everything else, which is why the spawn
        ' value is assigned only at its end.
        If Not _cfg.IsInitialised Then
          .DispatchPalletStockLocationID = Nothing
          .IsClosed = False
          .IsComplete = False
          .IsEmpty = False
          .IsNotClosed = False
          .IsOnLoad = False
          .PrevIsActive = False
          .StockLocationID = Nothing
          .SubtitleText = Nothing
          .TrafficLightID = Nothing
          .AddedTextTextBox.Value = Nothing
          .ClosedTextTextBox.Value = Nothing
          .CompletedTextTextBox.Value = Nothing
          .DispatchLoadIDComboBox.SelectedValue = Nothing
          .IsActiveCheckBox.IsChecked = False
          .LayerCountTextBox.Value = Nothing
          .LocationNameTextBox.Value = Nothing
          .SalesOrderLine_IsInStockCountTextBox.Value = Nothing
          .StockLocationNameTextBox.Value = Nothing
          .StockLocationStatusNameTextBox.Value = Nothing
          .StockLocationStockLocationNameTextBox.Value = Nothing
          ' Seeded last so the reset above cannot wipe it; a Nothing spawn value leaves the screen
          ' in new-record mode.
          .StockLocationID = _cfg.SpawnParameters.StockLocationID
        End If

        ' Any ScreenDataException from the load leaves this method with events restored and
        ' IsDirty unchanged.
        LoadScreenData()

        ' The Finally block at the end of this method re-enables events on the early exit too.
        If _cfg.IsAbortAndClose Then
          Exit Sub
        End If

        If .StockLocationID IsNot Nothing Then
          ' Kept as a hidden value because Main_Save sends it to the data layer and
          ' RefreshTabFilters_AssetTab uses it to load the layer filter list.
          .DispatchPalletStockLocationID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.StockLocation_DispatchPallet.Fields.DISPATCHPALLETSTOCKLOCATIONID, True)
        End If

        ' IsClosed and IsNotClosed get an explicit False on a first pass with no record; on a
        ' later pass with no record they keep whatever they held before.
        If .StockLocationID IsNot Nothing Then
          .IsClosed = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.StockLocation_DispatchPallet.Fields.ISCLOSED, True)
        ElseIf Not _cfg.IsInitialised Then
          .IsClosed = False
        End If

        If .StockLocationID IsNot Nothing Then
          .IsComplete = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.StockLocation_DispatchPallet.Fields.ISCOMPLETE, True)
        End If

        If .StockLocationID IsNot Nothing Then
          .IsEmpty = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.StockLocation_DispatchPallet.Fields.ISEMPTY, True)
        End If

        If .StockLocationID IsNot Nothing Then
          .IsNotClosed = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.StockLocation_DispatchPallet.Fields.ISNOTCLOSED, True)
        ElseIf Not _cfg.IsInitialised Then
          .IsNotClosed = False
        End If

        If .StockLocationID IsNot Nothing Then
          .IsOnLoad = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.StockLocation_DispatchPallet.Fields.ISONLOAD, True)
        End If

        If .StockLocationID IsNot Nothing Then
          ' PrevIsActive and IsActiveCheckBox both come from the ISACTIVE column, so the loaded
          ' value stays available after the user changes the checkbox.
          .PrevIsActive = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.StockLocation_DispatchPallet.Fields.ISACTIVE, True)
        End If

        If .StockLocationID IsNot Nothing Then
          .SubtitleText = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.StockLocation_DispatchPallet.Fields.SUBTITLETEXT, True)
        End If

        If .StockLocationID IsNot Nothing Then
          .TrafficLightID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.StockLocation_DispatchPallet.Fields.TRAFFICLIGHTID, True)
        End If

        If .StockLocationID IsNot Nothing Then
          .AddedTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.StockLocation_DispatchPallet.Fields.ADDEDTEXT, True)
        End If

        If .StockLocationID IsNot Nothing Then
          .ClosedTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.StockLocation_DispatchPallet.Fields.CLOSEDTEXT, True)
        End If

        If .StockLocationID IsNot Nothing Then
          .CompletedTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.StockLocation_DispatchPallet.Fields.COMPLETEDTEXT, True)
        End If

        ' The dispatch load list is fetched on every pass, with or without a record, so a new
        ' record can still choose a load. It is bound to the combo before SelectedValue is set, so
        ' the saved load ID has a matching item to select.
        SCREENDATA.DispatchLoadIDComboBox_CACHEITEM = APSV.DataLayer.DispatchLoad_SimpleList.Get(True)
        If Not SCREENDATA.DispatchLoadIDComboBox_CACHEITEM.Success Then
          Throw New Structures.ScreenDataException(SCREENDATA.DispatchLoadIDComboBox_CACHEITEM, False, False)
        End If
        ' DISPATCHLOADID becomes the value member and DISPATCHLOADNOTEXT the displayed text.
        .DispatchLoadIDComboBox.Initialize(SCREENDATA.DispatchLoadIDComboBox_CACHEITEM.Data, Silos.DispatchLoad_SimpleList.Fields.DISPATCHLOADID, Silos.DispatchLoad_SimpleList.Fields.DISPATCHLOADNOTEXT)
        If .StockLocationID IsNot Nothing Then
          .DispatchLoadIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.StockLocation_DispatchPallet.Fields.DISPATCHLOADID, True)
        End If

        If .StockLocationID IsNot Nothing Then
          .IsActiveCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.StockLocation_DispatchPallet.Fields.ISACTIVE, True)
        End If

        If .StockLocationID IsNot Nothing Then
          .LayerCountTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.StockLocation_DispatchPallet.Fields.LAYERCOUNT, True)
        End If

        If .StockLocationID IsNot Nothing Then
          .LocationNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.StockLocation_DispatchPallet.Fields.LOCATIONNAME, True)
        End If

        If .StockLocationID IsNot Nothing Then
          .SalesOrderLine_IsInStockCountTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.StockLocation_DispatchPallet.Fields.SALESORDERLINE_ISINSTOCKCOUNT, True)
        End If

        If .StockLocationID IsNot Nothing Then
          .StockLocationNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.StockLocation_DispatchPallet.Fields.STOCKLOCATIONNAME, True)
        End If

        If .StockLocationID IsNot Nothing Then
          .StockLocationStatusNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.StockLocation_DispatchPallet.Fields.STOCKLOCATIONSTATUSNAME, True)
        End If

        If .StockLocationID IsNot Nothing Then
          .StockLocationStockLocationNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.StockLocation_DispatchPallet.Fields.STOCKLOCATIONSTOCKLOCATIONNAME, True)
        End If

        Finally
        WFSV.IsSuppressEvents = False
        End Try

        ' Reached only when the method runs to the end; the early exit and any exception skip it,
        ' so IsDirty keeps its earlier value in those cases.
        IsDirty = False

      End With

    End Sub
    Public Sub SetControlInitialValues()

    End Sub
    ''' <summary>
    ''' Loads the dispatch layer list for StockLocationID, adds the grid's bookkeeping columns,
    ''' merges back any rows held in the grid's ErrorData, and hands the table to the grid. Without
    ''' a StockLocationID the grid is set to NoAccess and no data is fetched. Any exception marks
    ''' the configuration abort-and-close and is reported through MainForm.ScreenCriticalError
    ''' rather than rethrown. The other three grid refresh methods follow the same steps and differ
    ''' only in the list fetched and the key column.
    ''' </summary>
    Public Sub Refresh_StockLocation_DispatchLayerGrid()

      With _cfg.Fields
        Try

          If .StockLocationID IsNot Nothing Then

            StockLocation_DispatchLayerGrid_DATA.CacheItem = APSV.DataLayer.StockLocation_DispatchLayerList.Get(.StockLocationID)
            If Not StockLocation_DispatchLayerGrid_DATA.CacheItem.Success Then Throw New Structures.ScreenDataException(StockLocation_DispatchLayerGrid_DATA.CacheItem, False, False)
            ' RuntimePermissionType is set to Edit before the rows are bound, while
            ' DesignPermissionType is set after RefreshGrid; ApplyPermissionType below applies the
            ' result in both branches.
            CType(.StockLocation_DispatchLayerGrid, BaseControl).ControlPermissions.RuntimePermissionType = Security.PermissionType.Edit

            Dim gridData = StockLocation_DispatchLayerGrid_DATA.CacheItem.Data
            ' The five extra columns are added to the freshly fetched table, and their defaults
            ' mark each loaded row as valid, not deleted, unchanged and error-free. ErrorData rows
            ' are copied in whole by ItemArray, so they must share this exact column layout, added
            ' columns included.
            gridData.Columns.Add(New DataColumn(Fields.StockLocation_DispatchLayerGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
            gridData.Columns.Add(New DataColumn(Fields.StockLocation_DispatchLayerGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridData.Columns.Add(New DataColumn(Fields.StockLocation_DispatchLayerGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridData.Columns.Add(New DataColumn(Fields.StockLocation_DispatchLayerGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridData.Columns.Add(New DataColumn(Fields.StockLocation_DispatchLayerGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

            ' ErrorData is only cleared in this class; when it is Nothing the fetched rows are
            ' shown unchanged and the error button column is set to NoAccess.
            If .StockLocation_DispatchLayerGrid.ErrorData IsNot Nothing Then

              Dim errorRowsNotFoundText As New List(Of String)
              ' Each error row is matched on its StockLocationID. A matching grid row is
              ' overwritten by the error row, a keyed row with no match is reported, and a row
              ' with no key is treated as a new row and inserted at the top of the grid.
              For Each row As DataRow In .StockLocation_DispatchLayerGrid.ErrorData.Rows
                Dim matchIndicator As Integer?
                matchIndicator = row.Field(Of Integer?)(Fields.StockLocation_DispatchLayerGrid_Columns.StockLocationID.ColumnName)
                If matchIndicator IsNot Nothing Then
                  Dim updateRows = From gridRow As DataRow In gridData.Rows
                                   Where gridRow.Field(Of Integer?)(Fields.StockLocation_DispatchLayerGrid_Columns.StockLocationID.ColumnName) = matchIndicator
                                   Select gridRow
                  If updateRows.Any Then
                    ' Only the first match is replaced, and the whole row, including the error
                    ' flag and text, takes the error row's values.
                    gridData.Rows(gridData.Rows.IndexOf(updateRows(0))).ItemArray = row.ItemArray
                  Else
                    Dim rowErrorText = row.Field(Of String)(Fields.StockLocation_DispatchLayerGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                    ' The report keeps the error text from its first asterisk onward, preceded by
                    ' the key column name and its value.
                    errorRowsNotFoundText.Add($"{Fields.StockLocation_DispatchLayerGrid_Columns.StockLocationID.ColumnName}: {matchIndicator}{vbNewLine}{rowErrorText.Substring(rowErrorText.IndexOf("*"c)) & vbNewLine}")
                  End If
                Else
                  Dim newRow = gridData.NewRow()
                  newRow.ItemArray = row.ItemArray
                  gridData.Rows.InsertAt(newRow, 0)
                End If
              Next

              If errorRowsNotFoundText.Count > 0 Then
                MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine + vbNewLine}Rows affected:{vbNewLine + vbNewLine}{String.Join(vbNewLine, errorRowsNotFoundText.ToArray)}", False)
              End If

              ' The error button is shown only when at least one error row landed on the grid.
              ' Example: three error rows, one matched, one unmatched and one keyless, give 3 > 1,
              ' so View; two rows that are both unmatched give 2 > 2, False, so NoAccess.
              If .StockLocation_DispatchLayerGrid.ErrorData.Rows.Count > errorRowsNotFoundText.Count Then
                Fields.StockLocation_DispatchLayerGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.View
              Else
                Fields.StockLocation_DispatchLayerGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.NoAccess
              End If

              ' The restored error rows hold values not yet saved, so the grid is flagged dirty;
              ' with no error rows it is marked clean.
              .StockLocation_DispatchLayerGrid.IsDirty = True
            Else
              Fields.StockLocation_DispatchLayerGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.NoAccess
              .StockLocation_DispatchLayerGrid.IsDirty = False
            End If

            ' Cleared so a later refresh does not merge the same errors again.
            .StockLocation_DispatchLayerGrid.ErrorData = Nothing

            .StockLocation_DispatchLayerGrid.RefreshGrid(gridData, Nothing)
            CType(.StockLocation_DispatchLayerGrid, BaseControl).ControlPermissions.DesignPermissionType = Security.PermissionType.Edit

          Else
            CType(.StockLocation_DispatchLayerGrid, BaseControl).ControlPermissions.DesignPermissionType = Security.PermissionType.NoAccess
          End If

          CType(.StockLocation_DispatchLayerGrid, BaseControl).ControlPermissions.ApplyPermissionType()

        Catch ex As Structures.ScreenDataException
          ' A ScreenDataException passes its own parameter text and user message on; any other
          ' exception is passed on its own.
          _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
          _cfg.SetAbortAndClose(ex)
        Finally
          ' Tests the flag rather than whether this method caught something, so an abort already
          ' set before the call is reported here as well.
          If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try

      End With

    End Sub
    ''' <summary>
    ''' Same steps as Refresh_StockLocation_DispatchLayerGrid, but the list is filtered by the asset
    ''' tab's layer combo as well as StockLocationID, and error rows are matched on AssetID.
    ''' </summary>
    Public Sub Refresh_Asset_DispatchPalletGrid()

      With _cfg.Fields
        Try

          If .StockLocationID IsNot Nothing Then

            ' The layer combo's SelectedValue is read at call time, so the rows follow whatever
            ' value the asset tab's filter holds when this runs.
            Asset_DispatchPalletGrid_DATA.CacheItem = APSV.DataLayer.Asset_DispatchPalletList.Get(.Asset_DispatchLayerStockLocationIDFilterComboBox.SelectedValue, .StockLocationID)
            If Not Asset_DispatchPalletGrid_DATA.CacheItem.Success Then Throw New Structures.ScreenDataException(Asset_DispatchPalletGrid_DATA.CacheItem, False, False)
            CType(.Asset_DispatchPalletGrid, BaseControl).ControlPermissions.RuntimePermissionType = Security.PermissionType.Edit

            Dim gridData = Asset_DispatchPalletGrid_DATA.CacheItem.Data
            gridData.Columns.Add(New DataColumn(Fields.Asset_DispatchPalletGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
            gridData.Columns.Add(New DataColumn(Fields.Asset_DispatchPalletGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridData.Columns.Add(New DataColumn(Fields.Asset_DispatchPalletGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridData.Columns.Add(New DataColumn(Fields.Asset_DispatchPalletGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridData.Columns.Add(New DataColumn(Fields.Asset_DispatchPalletGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

            If .Asset_DispatchPalletGrid.ErrorData IsNot Nothing Then

              Dim errorRowsNotFoundText As New List(Of String)
              For Each row As DataRow In .Asset_DispatchPalletGrid.ErrorData.Rows
                Dim matchIndicator As Integer?
                ' AssetID is the match key here; an error row without one is inserted at the top
                ' as a new row.
                matchIndicator = row.Field(Of Integer?)(Fields.Asset_DispatchPalletGrid_Columns.AssetID.ColumnName)
                If matchIndicator IsNot Nothing Then
                  Dim updateRows = From gridRow As DataRow In gridData.Rows
                                   Where gridRow.Field(Of Integer?)(Fields.Asset_DispatchPalletGrid_Columns.AssetID.ColumnName) = matchIndicator
                                   Select gridRow
                  If updateRows.Any Then
                    gridData.Rows(gridData.Rows.IndexOf(updateRows(0))).ItemArray = row.ItemArray
                  Else
                    Dim rowErrorText = row.Field(Of String)(Fields.Asset_DispatchPalletGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                    errorRowsNotFoundText.Add($"{Fields.Asset_DispatchPalletGrid_Columns.AssetID.ColumnName}: {matchIndicator}{vbNewLine}{rowErrorText.Substring(rowErrorText.IndexOf("*"c)) & vbNewLine}")
                  End If
                Else
                  Dim newRow = gridData.NewRow()
                  newRow.ItemArray = row.ItemArray
                  gridData.Rows.InsertAt(newRow, 0)
                End If
              Next

              If errorRowsNotFoundText.Count > 0 Then
                MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine + vbNewLine}Rows affected:{vbNewLine + vbNewLine}{String.Join(vbNewLine, errorRowsNotFoundText.ToArray)}", False)
              End If

              ' Same threshold as the dispatch layer grid: View only when the error row count
              ' exceeds the count of unmatched rows.
              If .Asset_DispatchPalletGrid.ErrorData.Rows.Count > errorRowsNotFoundText.Count Then
                Fields.Asset_DispatchPalletGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.View
              Else
                Fields.Asset_DispatchPalletGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.NoAccess
              End If

              .Asset_DispatchPalletGrid.IsDirty = True
            Else
              Fields.Asset_DispatchPalletGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.NoAccess
              .Asset_DispatchPalletGrid.IsDirty = False
            End If

            .Asset_DispatchPalletGrid.ErrorData = Nothing

            .Asset_DispatchPalletGrid.RefreshGrid(gridData, Nothing)
            CType(.Asset_DispatchPalletGrid, BaseControl).ControlPermissions.DesignPermissionType = Security.PermissionType.Edit

          Else
            CType(.Asset_DispatchPalletGrid, BaseControl).ControlPermissions.DesignPermissionType = Security.PermissionType.NoAccess
          End If

          CType(.Asset_DispatchPalletGrid, BaseControl).ControlPermissions.ApplyPermissionType()

        Catch ex As Structures.ScreenDataException
          _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
          _cfg.SetAbortAndClose(ex)
        Finally
          If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try

      End With

    End Sub
    ''' <summary>
    ''' Same steps again, for the movement list of StockLocationID, with MovementID as the match
    ''' key.
    ''' </summary>
    Public Sub Refresh_Movement_DispatchPalletGrid()

      With _cfg.Fields
        Try

          If .StockLocationID IsNot Nothing Then

            Movement_DispatchPalletGrid_DATA.CacheItem = APSV.DataLayer.Movement_DispatchPalletList.Get(.StockLocationID)
            If Not Movement_DispatchPalletGrid_DATA.CacheItem.Success Then Throw New Structures.ScreenDataException(Movement_DispatchPalletGrid_DATA.CacheItem, False, False)
            CType(.Movement_DispatchPalletGrid, BaseControl).ControlPermissions.RuntimePermissionType = Security.PermissionType.Edit

            Dim gridData = Movement_DispatchPalletGrid_DATA.CacheItem.Data
            gridData.Columns.Add(New DataColumn(Fields.Movement_DispatchPalletGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
            gridData.Columns.Add(New DataColumn(Fields.Movement_DispatchPalletGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridData.Columns.Add(New DataColumn(Fields.Movement_DispatchPalletGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridData.Columns.Add(New DataColumn(Fields.Movement_DispatchPalletGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridData.Columns.Add(New DataColumn(Fields.Movement_DispatchPalletGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

            If .Movement_DispatchPalletGrid.ErrorData IsNot Nothing Then

              Dim errorRowsNotFoundText As New List(Of String)
              For Each row As DataRow In .Movement_DispatchPalletGrid.ErrorData.Rows
                Dim matchIndicator As Integer?
                matchIndicator = row.Field(Of Integer?)(Fields.Movement_DispatchPalletGrid_Columns.MovementID.ColumnName)
                If matchIndicator IsNot Nothing Then
                  Dim updateRows = From gridRow As DataRow In gridData.Rows
                                   Where gridRow.Field(Of Integer?)(Fields.Movement_DispatchPalletGrid_Columns.MovementID.ColumnName) = matchIndicator
                                   Select gridRow
                  If updateRows.Any Then
                    gridData.Rows(gridData.Rows.IndexOf(updateRows(0))).ItemArray = row.ItemArray
                  Else
                    Dim rowErrorText = row.Field(Of String)(Fields.Movement_DispatchPalletGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                    errorRowsNotFoundText.Add($"{Fields.Movement_DispatchPalletGrid_Columns.MovementID.ColumnName}: {matchIndicator}{vbNewLine}{rowErrorText.Substring(rowErrorText.IndexOf("*"c)) & vbNewLine}")
                  End If
                Else
                  Dim newRow = gridData.NewRow()
                  newRow.ItemArray = row.ItemArray
                  ' Keyless error rows are placed at index 0, so they appear above the reloaded
                  ' rows.
                  gridData.Rows.InsertAt(newRow, 0)
                End If
              Next

              If errorRowsNotFoundText.Count > 0 Then
                MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine + vbNewLine}Rows affected:{vbNewLine + vbNewLine}{String.Join(vbNewLine, errorRowsNotFoundText.ToArray)}", False)
              End If

              If .Movement_DispatchPalletGrid.ErrorData.Rows.Count > errorRowsNotFoundText.Count Then
                Fields.Movement_DispatchPalletGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.View
              Else
                Fields.Movement_DispatchPalletGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.NoAccess
              End If

              .Movement_DispatchPalletGrid.IsDirty = True
            Else
              Fields.Movement_DispatchPalletGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.NoAccess
              .Movement_DispatchPalletGrid.IsDirty = False
            End If

            ' Cleared before RefreshGrid, so the grid is given only the merged table.
            .Movement_DispatchPalletGrid.ErrorData = Nothing

            .Movement_DispatchPalletGrid.RefreshGrid(gridData, Nothing)
            CType(.Movement_DispatchPalletGrid, BaseControl).ControlPermissions.DesignPermissionType = Security.PermissionType.Edit

          Else
            CType(.Movement_DispatchPalletGrid, BaseControl).ControlPermissions.DesignPermissionType = Security.PermissionType.NoAccess
          End If

          CType(.Movement_DispatchPalletGrid, BaseControl).ControlPermissions.ApplyPermissionType()

        Catch ex As Structures.ScreenDataException
          _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
          _cfg.SetAbortAndClose(ex)
        Finally
          If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try

      End With

    End Sub
    ''' <summary>
    ''' Same steps for the stock location movement list, also matched on MovementID but filled from
    ''' a different data-layer list than the movement grid.
    ''' </summary>
    Public Sub Refresh_StockLocationMovementGrid()

      With _cfg.Fields
        Try

          If .StockLocationID IsNot Nothing Then

            StockLocationMovementGrid_DATA.CacheItem = APSV.DataLayer.StockLocationMovement_ItemStockLocationList.Get(.StockLocationID)
            If Not StockLocationMovementGrid_DATA.CacheItem.Success Then Throw New Structures.ScreenDataException(StockLocationMovementGrid_DATA.CacheItem, False, False)
            CType(.StockLocationMovementGrid, BaseControl).ControlPermissions.RuntimePermissionType = Security.PermissionType.Edit

            Dim gridData = StockLocationMovementGrid_DATA.CacheItem.Data
            gridData.Columns.Add(New DataColumn(Fields.StockLocationMovementGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
            gridData.Columns.Add(New DataColumn(Fields.StockLocationMovementGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridData.Columns.Add(New DataColumn(Fields.StockLocationMovementGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridData.Columns.Add(New DataColumn(Fields.StockLocationMovementGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridData.Columns.Add(New DataColumn(Fields.StockLocationMovementGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

            If .StockLocationMovementGrid.ErrorData IsNot Nothing Then

              Dim errorRowsNotFoundText As New List(Of String)
              For Each row As DataRow In .StockLocationMovementGrid.ErrorData.Rows
                Dim matchIndicator As Integer?
                matchIndicator = row.Field(Of Integer?)(Fields.StockLocationMovementGrid_Columns.MovementID.ColumnName)
                If matchIndicator IsNot Nothing Then
                  Dim updateRows = From gridRow As DataRow In gridData.Rows
                                   Where gridRow.Field(Of Integer?)(Fields.StockLocationMovementGrid_Columns.MovementID.ColumnName) = matchIndicator
                                   Select gridRow
                  If updateRows.Any Then
                    gridData.Rows(gridData.Rows.IndexOf(updateRows(0))).ItemArray = row.ItemArray
                  Else
                    Dim rowErrorText = row.Field(Of String)(Fields.StockLocationMovementGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                    errorRowsNotFoundText.Add($"{Fields.StockLocationMovementGrid_Columns.MovementID.ColumnName}: {matchIndicator}{vbNewLine}{rowErrorText.Substring(rowErrorText.IndexOf("*"c)) & vbNewLine}")
                  End If
                Else
                  Dim newRow = gridData.NewRow()
                  newRow.ItemArray = row.ItemArray
                  gridData.Rows.InsertAt(newRow, 0)
                End If
              Next

              If errorRowsNotFoundText.Count > 0 Then
                MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine + vbNewLine}Rows affected:{vbNewLine + vbNewLine}{String.Join(vbNewLine, errorRowsNotFoundText.ToArray)}", False)
              End If

              ' With no error rows left unmatched, for example two error rows both found, 2 > 0
              ' gives View.
              If .StockLocationMovementGrid.ErrorData.Rows.Count > errorRowsNotFoundText.Count Then
                Fields.StockLocationMovementGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.View
              Else
                Fields.StockLocationMovementGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.NoAccess
              End If

              .StockLocationMovementGrid.IsDirty = True
            Else
              Fields.StockLocationMovementGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.NoAccess
              .StockLocationMovementGrid.IsDirty = False
            End If

            .StockLocationMovementGrid.ErrorData = Nothing

            .StockLocationMovementGrid.RefreshGrid(gridData, Nothing)
            CType(.StockLocationMovementGrid, BaseControl).ControlPermissions.DesignPermissionType = Security.PermissionType.Edit

          Else
            CType(.StockLocationMovementGrid, BaseControl).ControlPermissions.DesignPermissionType = Security.PermissionType.NoAccess
          End If

          ' Applied in both branches so the NoAccess set for a screen without a record takes
          ' effect too.
          CType(.StockLocationMovementGrid, BaseControl).ControlPermissions.ApplyPermissionType()

        Catch ex As Structures.ScreenDataException
          _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
          _cfg.SetAbortAndClose(ex)
        Finally
          If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try

      End With

    End Sub
    ''' <summary>
    ''' Loads the dispatch layer choices for the current DispatchPalletStockLocationID into the
    ''' asset tab's filter combo. It then selects the layer passed in the spawn parameters, but only
    ''' until the asset tab is marked initialised, so later refreshes do not reapply the spawn
    ''' value. Failures abort and report the screen in the same way as the grid refreshes.
    ''' </summary>
    Public Sub RefreshTabFilters_AssetTab()

      Try
        With _cfg.Fields

          ' The list is keyed on DispatchPalletStockLocationID, which LoadScreenData guarantees is
          ' not null whenever a record has been loaded.
          TAB_ASSET_FILTER_DATA.DispatchLayerStockLocationID_CACHEITEM = APSV.DataLayer.StockLocation_DispatchLayerSimpleList.Get(.DispatchPalletStockLocationID, False)
          If Not TAB_ASSET_FILTER_DATA.DispatchLayerStockLocationID_CACHEITEM.Success Then
            Throw New Structures.ScreenDataException(TAB_ASSET_FILTER_DATA.DispatchLayerStockLocationID_CACHEITEM, False, False)
          End If
          ' Events are suppressed only while the list is bound; the SelectedValue assignment below
          ' runs with events on, so its change handlers fire.
          WFSV.IsSuppressEvents = True
          .Asset_DispatchLayerStockLocationIDFilterComboBox.Initialize(TAB_ASSET_FILTER_DATA.DispatchLayerStockLocationID_CACHEITEM.Data, Silos.StockLocation_DispatchLayerSimpleList.Fields.STOCKLOCATIONID, Silos.StockLocation_DispatchLayerSimpleList.Fields.STOCKLOCATIONNAME)
          WFSV.IsSuppressEvents = False

          ' Example: a spawn value of 5 on the first visit selects item 5; once
          ' AssetTab_IsInitialised is True the spawn value is ignored.
          If _cfg.SpawnParameters.Asset_DispatchLayerStockLocationID IsNot Nothing AndAlso Not _cfg.AssetTab_IsInitialised Then
            .Asset_DispatchLayerStockLocationIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.Asset_DispatchLayerStockLocationID
          End If

        End With
      Catch ex As Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub
    ''' <summary>
    ''' Has no filter rules to check, so it always returns True.
    ''' </summary>
    Public Function AssetTabFilters_IsValid() As Boolean

      With _cfg.Fields
      End With
      Return True

    End Function
    ''' <summary>
    ''' Returns the SUBTITLETEXT value stored by RefreshControls; it is Nothing on a new record or
    ''' before the first refresh.
    ''' </summary>
    Public Function GetScreenSubTitle() As String

      With _cfg.Fields
        Return .SubtitleText
      End With

    End Function
    ''' <summary>
    ''' Checks the layer count and shows every failure in one message, one per line, returning True
    ''' only when nothing failed. An empty layer count passes, since only a present value is
    ''' compared. Example: MinValue 1 and a value of 0 produce the message ending in (1) and a False
    ''' result.
    ''' </summary>
    Public Function Main_PreSave() As Boolean

      With _cfg.Fields
        Dim partialValidationMessageList As New List(Of String)

        If .LayerCountTextBox.Value IsNot Nothing _
          AndAlso .LayerCountTextBox.Value < .LayerCountTextBox.MinValue Then
          partialValidationMessageList.Add($"* No of Layers is less than the minimum value ({.LayerCountTextBox.MinValue})")
        End If

        ' The message box appears only when something failed, so a valid entry shows nothing.
        If partialValidationMessageList.Count > 0 Then
          MessageBoxHelper.ShowOK(String.Join(vbNewLine, partialValidationMessageList), False)
        End If

        Return partialValidationMessageList.Count = 0

      End With

    End Function
    ''' <summary>
    ''' Writes the active flag, layer count and dispatch load for the record identified by
    ''' DispatchPalletStockLocationID. On success the returned value becomes StockLocationID and
    ''' IsDirty is cleared, so the next RefreshControls reloads the saved record. On failure the
    ''' user sees the result's message and the screen's values stay as they were.
    ''' </summary>
    Public Function Main_Save() As Boolean

      With _cfg.Fields
        Dim r = APSV.DataLayer.StockLocation_DispatchPallet.Save(.IsActiveCheckBox.IsChecked, .LayerCountTextBox.Value, .DispatchPalletStockLocationID, .DispatchLoadIDComboBox.SelectedValue)
        If r.Success Then
          .StockLocationID = r.ReturnValue
          IsDirty = False

        Else
          ' Validation failures are only shown to the user; other failures are also logged through
          ' MainForm before the message.
          If r.IsNotValidation Then MainForm.LogScreenProcResultError(r)
          MessageBoxHelper.ShowOK(r.UserErrorMessage(), False)

        End If
        ' Copied from the result whether or not the save succeeded.
        _cfg.HasRowVersionValidation = r.HasRowVersionValidation
        Return r.Success

      End With

    End Function

  End Class

End Namespace
