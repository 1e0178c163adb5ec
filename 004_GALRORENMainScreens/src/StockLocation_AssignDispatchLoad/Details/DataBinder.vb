' Loads the data for a dispatch-load details screen and binds it to the fields held by the
' configuration. It fills the header text from the dispatch load row, fills the filter combo box
' lists, and loads a grid of dispatch pallet stock locations. RefreshMainFilters fills the filter
' lists and sets their values, and Refresh_Grid then queries grid rows from those values.
' Grid_Save runs the custom save on each changed row and copies failed rows into Grid.ErrorData.
' The next Refresh_Grid merges those rows back into the fresh grid table and then clears
' ErrorData.
Imports System.Collections.Generic
Imports RalnoRo.WinForms.Extensions
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers
Imports Security = RalnoRo.WinForms.Security
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports GALROREN.Common.DAL.Silos

Namespace StockLocation_AssignDispatchLoad.Details

  Public Class DataBinder

    ''' <summary>
    ''' A failed fetch, or a result that is not a single row, throws ScreenDataException and leaves
    ''' the cached item as it was. With no ID the cache is set to Nothing, so later reads cannot use
    ''' an older load's row.
    ''' </summary>
    Private Sub LoadScreenData()
      With _cfg.Fields

        If .DispatchLoadID.HasValue Then
          Dim cacheItem = APSV.DataLayer.DispatchLoad.Get(.DispatchLoadID)
          If Not cacheItem.Success Then Throw New ScreenDataException(cacheItem)
          If Not cacheItem.IsSingleRow Then Throw New ScreenDataException(cacheItem, True)
          SCREENDATA.CacheItem = cacheItem
        Else
          SCREENDATA.CacheItem = Nothing
        End If

      End With
    End Sub

    Private ReadOnly _cfg As Configuration
    Public Sub New(ByVal configuration As Configuration)
      IsDirty = False
      ' Every method reaches the screen fields, spawn parameters, custom methods and abort state
      ' through this configuration.
      _cfg = configuration
      IsDirty = False
    End Sub

    ''' <summary>
    ''' Control events are suppressed while field values are assigned, so these writes do not
    ''' trigger change handlers. The first run clears the ID and text before taking the ID from the
    ''' spawn parameters.
    ''' </summary>
    Public Sub RefreshControls()
      With _cfg.Fields

        WFSV.IsSuppressEvents = True

        If Not _cfg.IsInitialised Then
          .DispatchLoadID = Nothing
          .DispatchLoadNoText = Nothing
          .DispatchLoadID = _cfg.SpawnParameters.DispatchLoadID
        End If
        LoadScreenData()

        ' Suppression is turned off again before the early exit, or events would stay suppressed
        ' after an abort.
        If _cfg.IsAbortAndClose Then
          WFSV.IsSuppressEvents = False
          Exit Sub
        End If

        If .DispatchLoadID.HasValue Then
          ' This reads the one row that LoadScreenData cached for this ID.
          .DispatchLoadNoText = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.DispatchLoad.Fields.DISPATCHLOADNOTEXT, True)
        End If

        WFSV.IsSuppressEvents = False

        ' The values just loaded become the clean baseline.
        IsDirty = False

      End With
    End Sub

    Public Sub SetControlInitialValues()
    End Sub

    ''' <summary>
    ''' The grid is queried only when a dispatch load ID is set. The query arguments come from the
    ''' four filter controls that RefreshMainFilters prepared.
    ''' </summary>
    Public Sub Refresh_Grid()
      With _cfg.Fields

        Try

          If .DispatchLoadID.HasValue Then
            Grid_DATA.CacheItem = APSV.DataLayer.StockLocation_DispatchPalletIsCompleteOrClosedList.Get(.DispatchOrderIDFilterComboBox.SelectedValue, .DispatchPalletStockLocationNameFilterTextBox.Value, .LocationIDFilterComboBox.SelectedValue, .StockLocationStockLocationIDFilterComboBox.SelectedValue)
            If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem)
            .Grid.ControlPermissions.RuntimePermissionType = Security.PermissionType.Enabled

            Dim gridDataTable As DataTable = Grid_DATA.CacheItem.Data

            ' Adds bookkeeping columns to each fetched row: valid, not deleted, unchanged, no
            ' error flag and empty error text. Grid_Save reads the changed, deleted, error text
            ' and error flag columns, and ErrorData is cloned from this layout, so ItemArray
            ' copies between the tables line up.
            gridDataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
            gridDataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridDataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridDataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            gridDataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})


            ' ErrorData holds the rows whose save failed in Grid_Save. Each is matched to a fresh
            ' row by DispatchPalletStockLocationID.
            If .Grid.ErrorData IsNot Nothing Then

              Dim unmatchedErrorRowList As New List(Of String)()

              For Each errorData As DataRow In .Grid.ErrorData.Rows
                'get matching row at grid if it exists
                Dim savedGridRow = errorData.Field(Of Integer?)(Fields.Grid_Columns.DispatchPalletStockLocationID.ColumnName)

                ' A row with an ID either replaces its fresh match or, if the row is gone, is
                ' reported to the user. A row without an ID was never stored, so it is inserted as
                ' new.
                If savedGridRow.HasValue Then

                  Dim gridRowsMatchingErrorData = gridDataTable.
                                  Rows.
                                  [Cast](Of DataRow)().
                                  Where(Function(row) row.Field(Of Integer?)(Fields.Grid_Columns.DispatchPalletStockLocationID.ColumnName) = savedGridRow).
                                  Select(Function(row) row)

                  If Not gridRowsMatchingErrorData.Any Then
                    Dim converted As String = errorData.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                    ' The message shows the ID and the error text from the first '*' onward. If
                    ' the text has no '*', IndexOf gives -1 and Substring throws, which the
                    ' general Catch turns into an abort.
                    unmatchedErrorRowList.Add($"{Fields.Grid_Columns.DispatchPalletStockLocationID.ColumnName}: {savedGridRow}{vbNewLine}{converted.Substring(converted.IndexOf("*"c)) & vbNewLine}")
                  Else
                    'replace row
                    gridDataTable.Rows(gridDataTable.Rows.IndexOf(gridRowsMatchingErrorData(0))).ItemArray = errorData.ItemArray
                  End If

                Else
                  'insert row
                  Dim newRow As DataRow = gridDataTable.NewRow()
                  newRow.ItemArray = errorData.ItemArray
                  ' Inserting at position 0 puts unsaved new rows at the top of the grid.
                  gridDataTable.Rows.InsertAt(newRow, 0)
                End If
              Next

              If unmatchedErrorRowList.Count > 0 Then MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine}{vbNewLine}Rows affected:{vbNewLine}{vbNewLine}{String.Join(vbNewLine, unmatchedErrorRowList.ToArray())}")

              ' Example: with 3 error rows and 1 unmatched, 3 > 1, so the error button column is
              ' read-only and visible. With 2 error rows and both unmatched, 2 > 2 is false, so it
              ' is hidden.
              If .Grid.ErrorData.Rows.Count > unmatchedErrorRowList.Count Then
                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.ReadOnly
              Else
                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
              End If

              ' Marking the grid dirty lets the restored failed rows be saved again.
              .Grid.IsDirty = True

            Else
              'clear existing error columns
              Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
              .Grid.IsDirty = False
            End If

            ' Clearing ErrorData means each set of errors is merged only once.
            .Grid.ErrorData = Nothing

            'refresh
            .Grid.RefreshGrid(gridDataTable)
            .Grid.ControlPermissions.DesignPermissionType = Security.PermissionType.Enabled
          Else
            .Grid.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
          End If
          ' Applies whichever design and runtime permissions were set above.
          .Grid.ControlPermissions.ApplyPermissionType()

        Catch ex As ScreenDataException
          ' Exceptions become an abort. The Finally block reports a critical error whenever the
          ' abort flag is set, even if it was set before this call.
          _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
          _cfg.SetAbortAndClose(ex)
        Finally
          If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try

      End With
    End Sub

    ''' <summary>
    ''' The first run clears every filter. Failed list loads throw ScreenDataException, which this
    ''' method does not catch.
    ''' </summary>
    Public Sub RefreshMainFilters()
      With _cfg.Fields

        WFSV.IsSuppressEvents = True

        If Not _cfg.IsInitialised Then
          .DispatchOrderIDFilterComboBox.SelectedValue = Nothing
          .LocationIDFilterComboBox.SelectedValue = Nothing
          .StockLocationStockLocationIDFilterComboBox.SelectedValue = Nothing
          .DispatchPalletStockLocationNameFilterTextBox.Value = Nothing
        End If

        FILTER_PANEL_DATA.DispatchOrderID_CACHEITEM = APSV.DataLayer.DispatchOrder_SimpleList.Get(Nothing, True, Nothing)
        If Not FILTER_PANEL_DATA.DispatchOrderID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.DispatchOrderID_CACHEITEM)
        .DispatchOrderIDFilterComboBox.Initialize(FILTER_PANEL_DATA.DispatchOrderID_CACHEITEM.Data, DispatchOrder_SimpleList.Fields.DISPATCHORDERID, DispatchOrder_SimpleList.Fields.DISPATCHORDERFULLNAME)

        FILTER_PANEL_DATA.LocationID_CACHEITEM = APSV.DataLayer.Location.Get(Nothing)
        If Not FILTER_PANEL_DATA.LocationID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.LocationID_CACHEITEM)
        .LocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.LocationID_CACHEITEM.Data, Location.Fields.LOCATIONID, Location.Fields.LOCATIONNAME)

        ' On the first run, without spawn call values, the location is taken from
        ' FilterAutoPopulateHelper. The chosen location is then written back to the helper either
        ' way.
        If Not _cfg.IsInitialised Then
          If Not _cfg.SpawnParameters.HasSpawnCallValue Then
            .LocationIDFilterComboBox.SelectedValue = FilterAutoPopulateHelper.LocationID
          End If
          FilterAutoPopulateHelper.LocationID = .LocationIDFilterComboBox.SelectedValue
        End If

        ' The stock location list depends on the chosen location. With no location it is cleared
        ' and made read-only.
        If .LocationIDFilterComboBox.SelectedValue.HasValue Then
          FILTER_PANEL_DATA.StockLocationStockLocationID_CACHEITEM = APSV.DataLayer.StockLocation_StockLocationList.Get(False, .LocationIDFilterComboBox.SelectedValue, Nothing, False, Nothing, Nothing)
          If Not FILTER_PANEL_DATA.StockLocationStockLocationID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.StockLocationStockLocationID_CACHEITEM)
          .StockLocationStockLocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.StockLocationStockLocationID_CACHEITEM.Data, StockLocation_StockLocationList.Fields.STOCKLOCATIONID, StockLocation_StockLocationList.Fields.STOCKLOCATIONNAME)
          .StockLocationStockLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled
        Else
          .StockLocationStockLocationIDFilterComboBox.SelectedValue = Nothing
          .StockLocationStockLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.ReadOnly
        End If

        WFSV.IsSuppressEvents = False

        ' Filters_IsValid returns True, so the filter button ends up Enabled.
        If _cfg.DataBinder.Filters_IsValid() Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Hidden
        End If

      End With
    End Sub

    Public Function Filters_IsValid() As Boolean
      With _cfg.Fields
        Return True
      End With
    End Function

    Public Function GetScreenSubTitle() As String
      ' This is the load number text set by RefreshControls, or Nothing when no dispatch load is
      ' set.
      Return _cfg.Fields.DispatchLoadNoText
    End Function

    ''' <summary>
    ''' Saves only when the grid is dirty. It picks rows flagged as changed and not deleted; a null
    ''' flag counts as not changed.
    ''' </summary>
    Public Function Grid_Save() As Boolean
      With _cfg.Fields
        If .Grid.IsDirty Then

          .Grid.ResetCounts()

          For Each changedRow In
                    (From candidateRow In .Grid.Data
                     Where (candidateRow.Field(Of Boolean?)(FIELDS.Grid_Columns.COLUMN_HASCHANGED.ColumnName) AndAlso
                            Not candidateRow.Field(Of Boolean?)(FIELDS.Grid_Columns.COLUMN_ISDELETED.ColumnName))
                     Select candidateRow)

            Select Case True
            Case Else
              ' Runs the custom save for each picked row in turn.
              Dim gridSaveProcResult = _cfg.CustomMethods.Grid_GridSave(changedRow)
              If Not gridSaveProcResult.Success Then
                ' Validation failures are not logged. Any other failure is logged, and either kind
                ' writes its message and flag onto the row.
                If gridSaveProcResult.IsNotValidation Then MainForm.LogScreenProcResultError(gridSaveProcResult)
                changedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, gridSaveProcResult.UserErrorMessage)
                changedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                If .Grid.ErrorData Is Nothing Then
                  ' Clone copies only the table structure, so ErrorData starts empty with the
                  ' grid's columns, and ImportRow then copies the failed row with its values.
                  .Grid.ErrorData = .Grid.Data.Clone
                End If
                .Grid.ErrorData.ImportRow(changedRow)
                .Grid.ErrorCount += 1
              Else
                .Grid.SuccessCount += 1
              End If
            End Select
          Next
        End If
        ' The result comes from the grid's IsSuccess, read after the success and error counts are
        ' updated.
        Return .Grid.IsSuccess
      End With
    End Function
    ''' <summary>
    ''' Set to False on construction and after RefreshControls loads values.
    ''' </summary>
    Public Property IsDirty As Boolean
  End Class

End Namespace
