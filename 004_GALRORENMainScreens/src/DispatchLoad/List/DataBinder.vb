' Loads the dispatch-load list grid and its filter panel for one screen, reading every control
' through the shared Configuration. RefreshMainFilters clears the filters on first use, fills the
' status, load-type and haulier combos from the data layer, and sets the filter button from
' Filters_IsValid. Refresh_Grid queries rows with the current filter values, adds control columns,
' merges any pending error rows held on the grid back in, and rebinds. Query results are kept in
' GRID_DATA and FILTER_PANEL_DATA cache items, and grid failures become an abort-and-close on the
' configuration that is handed to MainForm.
Namespace DispatchLoad.List
Public Class DataBinder

  ''' <summary>
  ''' Supplies the Fields, abort state, initialisation flag, spawn parameters and DataBinder used by
  ''' every method here.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

  Public Property IsDirty() As Boolean = False

  Public Sub New(ByVal configuration As Configuration)

    _cfg = configuration

  End Sub

  Public Sub Refresh_Grid()

    Dim fields As Fields = _cfg.Fields

    Try

      ' The seven filter values are passed positionally in this order, so the data layer call and
      ' this list must change together.
      GRID_DATA.CacheItem = Helpers.APSV.DataLayer.DispatchLoad_List.Get(fields.HaulierIDFilterComboBox.SelectedValue,
                                                                         fields.LoadTypeIDFilterComboBox.SelectedValue,
                                                                         fields.DateFromFilterDatePicker.Value,
                                                                         fields.DateToFilterDatePicker.Value,
                                                                         fields.FilterDispatchLoadStatusIDFilterComboBox.SelectedValue,
                                                                         fields.DispatchLoadNoFilterTextBox.Value,
                                                                         fields.IsChargeableFilterCheckBox.IsChecked.Value)

      ' Failure is raised as a ScreenDataException so the catch below can pass its parameter and
      ' user message to SetAbortAndClose.
      If Not GRID_DATA.CacheItem.Success Then
        Throw New Structures.ScreenDataException(GRID_DATA.CacheItem)
      End If

      ' The grid's runtime permission is set to Disabled before rebinding and only applied after
      ' RefreshGrid at the end.
      fields.Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled

      Dim theTable As DataTable = GRID_DATA.CacheItem.Data

      'add the control columns...
      theTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
      ' These defaults make freshly fetched rows start valid, not deleted, unchanged and
      ' error-free; error state only arrives through the ErrorData rows copied in below, whose
      ' ItemArray must match this column layout.
      theTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
      theTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
      theTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
      theTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

      'now deal with updating (or not) the error data
      If fields.Grid.ErrorData IsNot Nothing Then

        ' Collects one message per error row whose DispatchLoadID no longer appears in the
        ' reloaded table.
        Dim rowsNotUpdated As New List(Of String)()

        'row(s) may have been deleted, the error still has to be handled in these cases.
        For Each row As DataRow In fields.Grid.ErrorData.Rows
          ' A row without a DispatchLoadID is treated as a new unsaved row and goes to the insert
          ' branch.
          Dim rowCacheID As Integer? = row.Field(Of Integer?)(Fields.Grid_Columns.DispatchLoadID.ColumnName)

          If rowCacheID.HasValue Then

            Dim updateRows = From row2 As DataRow
                               In theTable.Rows
                                               Where row2.Field(Of Integer?)(Fields.Grid_Columns.DispatchLoadID.ColumnName) = rowCacheID

            ' When a match exists, the first matching row's whole ItemArray, control columns
            ' included, is overwritten by the error row so its edits and error flags reappear.
            If Not updateRows.Any Then
              'row has been deleted!
              Dim s As String = row.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
              ' For ID 42 and error text "x *Missing haulier" this adds the DispatchLoadID column
              ' name, ": 42", a line break, then "*Missing haulier" and another line break.
              rowsNotUpdated.Add(String.Format("{0}: {1}{2}{3}",
                                               Fields.Grid_Columns.DispatchLoadID.ColumnName,
                                               rowCacheID,
                                               vbCrLf,
                                               String.Concat(s.Substring(s.IndexOf("*"c)), vbCrLf)))
            Else
              'update the row and it's error details...
              theTable.Rows(theTable.Rows.IndexOf(updateRows(0))).ItemArray = row.ItemArray
            End If

          Else

            ' Rows with no ID are inserted at index 0, so later ones end up above earlier ones at
            ' the top of the grid.
            Dim newRow As DataRow = theTable.NewRow()
            newRow.ItemArray = row.ItemArray
            theTable.Rows.InsertAt(newRow, 0)

          End If

        Next

        ' All unmatched rows are reported together in a single box rather than one box per row.
        If rowsNotUpdated.Count > 0 Then
          Dim message As String =
            String.Format(
              "Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}" &
              "Rows affected:{1}{2}", vbCrLf & vbCrLf, vbCrLf & vbCrLf, String.Join(vbCrLf, rowsNotUpdated.ToArray()))

          RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(message)
        End If

        ' The error button is enabled when at least one error row landed in the table, matched or
        ' inserted; for example 3 error rows with 1 unmatched gives 3 > 1 and Enabled, while 2
        ' rows both unmatched gives Disabled.
        If fields.Grid.ErrorData.Rows.Count > rowsNotUpdated.Count Then
          Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
        Else
          Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
        End If

        ' The merged error rows hold unsaved edits, so the grid stays dirty even after the reload.
        fields.Grid.IsDirty = True

      Else

        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled

        'mark the grid as "clean" as the data has been refreshed.
        fields.Grid.IsDirty = False

      End If

      ' Clearing ErrorData stops the next refresh from merging the same error rows again.
      fields.Grid.ErrorData = Nothing


      fields.Grid.RefreshGrid(theTable, Nothing)
      fields.Grid.ControlPermissions.ApplyPermissionType()

    Catch ex As Structures.ScreenDataException

      ' Both catches only record the abort on the configuration; the Finally block acts on it.
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally

      ' Checked in Finally so an abort set by either catch, or already set on the configuration,
      ' reaches MainForm.
      If _cfg.IsAbortAndClose Then
        'an abort and close occurring in the datasource datatable will bubble through to the Actives form
        MainForm.ScreenCriticalError(_cfg)
      End If

    End Try

  End Sub

  Public Sub RefreshMainFilters()

    Dim fields As Fields = _cfg.Fields

    ' Suppresses event handlers while filter values and combo sources are changed
    ' programmatically; it is switched back on before the button state is worked out.
    Settings.WFSV.IsSuppressEvents = True

    ' Filters are cleared only on the first load, so later calls keep whatever the user has
    ' chosen.
    If Not _cfg.IsInitialised Then
      fields.DispatchLoadNoFilterTextBox.Value = Nothing

      'set up the main filters
      'set up the drop down filters...
      fields.FilterDispatchLoadStatusIDFilterComboBox.SelectedValue = Nothing
      fields.LoadTypeIDFilterComboBox.SelectedValue = Nothing
      fields.HaulierIDFilterComboBox.SelectedValue = Nothing
      fields.DateFromFilterDatePicker.Value = Nothing
      fields.DateToFilterDatePicker.Value = Nothing
      fields.IsChargeableFilterCheckBox.IsChecked = False

    End If

    FILTER_PANEL_DATA.FilterDispatchLoadStatusID_CACHEITEM = Helpers.APSV.DataLayer.DispatchLoadStatus.Get()
    If Not FILTER_PANEL_DATA.FilterDispatchLoadStatusID_CACHEITEM.Success Then
      Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.FilterDispatchLoadStatusID_CACHEITEM)
    End If
    fields.FilterDispatchLoadStatusIDFilterComboBox.Initialize(FILTER_PANEL_DATA.FilterDispatchLoadStatusID_CACHEITEM.Data, Common.DAL.Silos.DispatchLoadStatus.Fields.DISPATCHLOADSTATUSID, Common.DAL.Silos.DispatchLoadStatus.Fields.DISPATCHLOADSTATUSNAME)

    ' The -1 status default applies only on first load and only when the screen was not opened
    ' through a spawn call.
    If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then
      'set the default value, but only on initialisation
      fields.FilterDispatchLoadStatusIDFilterComboBox.SelectedValue = -1
    End If

    FILTER_PANEL_DATA.LoadTypeID_CACHEITEM = Helpers.APSV.DataLayer.LoadType.Get()
    If Not FILTER_PANEL_DATA.LoadTypeID_CACHEITEM.Success Then
      Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.LoadTypeID_CACHEITEM)
    End If
    fields.LoadTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.LoadTypeID_CACHEITEM.Data, Common.DAL.Silos.LoadType.Fields.LOADTYPEID, Common.DAL.Silos.LoadType.Fields.LOADTYPENAME)

    ' Each combo is refilled from a fresh data layer query, and a failed query raises a
    ' ScreenDataException.
    FILTER_PANEL_DATA.HaulierID_CACHEITEM = Helpers.APSV.DataLayer.Haulier.Get(Nothing)
    If Not FILTER_PANEL_DATA.HaulierID_CACHEITEM.Success Then
      Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.HaulierID_CACHEITEM)
    End If
    fields.HaulierIDFilterComboBox.Initialize(FILTER_PANEL_DATA.HaulierID_CACHEITEM.Data, Common.DAL.Silos.Haulier.Fields.HAULIERID, Common.DAL.Silos.Haulier.Fields.HAULIERNAME)

    If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then
      fields.IsChargeableFilterCheckBox.IsChecked = False
    End If

    Settings.WFSV.IsSuppressEvents = False

    'set the filter button state based on the status of the filters
    If _cfg.DataBinder.Filters_IsValid() Then
      fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
    Else
      fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
    End If

  End Sub

  Public Function Filters_IsValid() As Boolean

    Dim fields As Fields = _cfg.Fields

    'this function will be called return the current state of the filters

    If fields.DispatchLoadNoFilterTextBox.Value IsNot Nothing AndAlso fields.DispatchLoadNoFilterTextBox.Value < fields.DispatchLoadNoFilterTextBox.MinValue Then
      Return False
    ElseIf fields.DispatchLoadNoFilterTextBox.Value IsNot Nothing AndAlso fields.DispatchLoadNoFilterTextBox.Value > fields.DispatchLoadNoFilterTextBox.MaxValue Then
      Return False
    ElseIf fields.DateFromFilterDatePicker.Value.HasValue AndAlso fields.DateFromFilterDatePicker.Value < fields.DateFromFilterDatePicker.MinValue Then
      Return False
    ElseIf fields.DateFromFilterDatePicker.Value.HasValue AndAlso fields.DateFromFilterDatePicker.Value > fields.DateFromFilterDatePicker.MaxValue Then
      Return False
    ElseIf fields.DateToFilterDatePicker.Value.HasValue AndAlso fields.DateToFilterDatePicker.Value < fields.DateToFilterDatePicker.MinValue Then
      Return False
    ElseIf fields.DateToFilterDatePicker.Value.HasValue AndAlso fields.DateToFilterDatePicker.Value > fields.DateToFilterDatePicker.MaxValue Then
      Return False
    End If


    Return True

  End Function

End Class
End Namespace
