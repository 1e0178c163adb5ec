' Loads a list screen's filter panel and grid from the data layer, using the controls held in the
' configuration's Fields. RefreshMainFilters fills the location, dispatch-order-priority and
' stock-location combo boxes. The stock-location list depends on the selected location. It then
' uses Filters_IsValid to decide whether the filter button is shown. Refresh_Grid reads the
' current filter values, fetches a parent table and a child table, adds grid-control columns,
' merges any pending error rows back into the parent table and hands both tables to the grid.
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports GALROREN.Common.DAL.Silos

Namespace DispatchOrderStockLocation_StockCageFull.List
Public Class DataBinder

#Region "Properties"

   ''' <summary>
   ''' Supplies the screen's Fields (filter controls, grid, filter button) and the abort-and-close
   ''' state; set once in the constructor.
   ''' </summary>
   Private ReadOnly _cfg As Configuration

   Public Property IsDirty As Boolean = False


#End Region

#Region "Constructors"

    Public Sub New(configuration As Configuration)
        _cfg = configuration
        Return
    End Sub

#End Region

#Region "Methods"

   ''' <summary>
   ''' Rebuilds the grid from the current filter values. Any exception is routed into the
   ''' configuration's abort-and-close state, which the Finally block then reports to the main form.
   ''' </summary>
   Public Sub Refresh_Grid()

      Try
         With _cfg.Fields

            'Get the primary data
            GRID_DATA.CacheItem = Helpers.APSV.DataLayer.DispatchOrderStockLocation_StockCageFullList.Get(.HandlingUnitStockLocationNameFilterTextBox.Value, .LocationIDFilterComboBox.SelectedValue, .StockCageStockLocationNameFilterTextBox.Value, .DispatchOrderPriorityIDFilterComboBox.SelectedValue, .StockLocationStockLocationIDFilterComboBox.SelectedValue)
            ' A failed fetch throws, and the ScreenDataException catch below handles it.
            If Not GRID_DATA.CacheItem.Success Then
               Throw New ScreenDataException(CacheItem:=GRID_DATA.CacheItem)
            End If

            ' The grid is made Modifiable here, but the permission only takes effect when
            ' ApplyPermissionType runs after the data is bound.
            .Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Modifiable
            Dim dt As DataTable = GRID_DATA.CacheItem.Data

            'Get the child data
            GRID_DATA.ChildCacheItem = Helpers.APSV.DataLayer.DispatchOrderStockLocation_List.Get(.DispatchOrderPriorityIDFilterComboBox.SelectedValue, .LocationIDFilterComboBox.SelectedValue, .StockCageStockLocationNameFilterTextBox.Value, .HandlingUnitStockLocationNameFilterTextBox.Value, .StockLocationStockLocationIDFilterComboBox.SelectedValue)
            ' The child query takes the same five filter values as the parent query, but in a
            ' different parameter order.
            If Not GRID_DATA.ChildCacheItem.Success Then
               Throw New ScreenDataException(CacheItem:=GRID_DATA.ChildCacheItem)
            End If

            Dim dtChilds As DataTable = GRID_DATA.ChildCacheItem.Data

            'Add additional columns to the datatable to control the grid data
            dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True}) 'Must ALWAYS be first
            ' The defaults make every fetched row start out valid, not deleted, unchanged and
            ' error-free.
            dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

            'If we have incoming error data, we need to return its row(s)
            If .Grid.ErrorData IsNot Nothing Then

               ' Collects a description of each error row whose target row is absent from the
               ' freshly fetched data.
               Dim errorsNotDisplayed As New List(Of String)

               'We must manually update the source data table with that error data in order to populate the grid with the error data
               For Each errorRow As DataRow In .Grid.ErrorData.Rows

                  ' A null ID marks an error row that was a new, never-saved row.
                  Dim ID = errorRow.Field(Of Integer?)(Fields.Grid_Columns.StockCageStockLocationID.ColumnName)

                  'If the ID column has a value, we need to cycle through the data source and update the related Grid.dt row with the error data
                  If ID.HasValue Then

                     ' Rows whose ID is null never match, because comparing against a null
                     ' Integer? yields Nothing, which Where treats as false.
                     Dim targetErrorRowSet = From row As DataRow In dt.Rows Where row.Field(Of Integer?)(Fields.Grid_Columns.StockCageStockLocationID.ColumnName) = ID Select row

                     If Not targetErrorRowSet.Any Then
                        Dim warning As String = errorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                        ' Worked example: ID 42 with error text "Save failed * Duplicate name"
                        ' gives "StockCageStockLocationID: 42", a line break, then "* Duplicate
                        ' name" and a line break. Text with no asterisk adds only the ID line.
                        errorsNotDisplayed.Add(String.Format("{0}: {1}{2}{3}", Fields.Grid_Columns.StockCageStockLocationID.ColumnName, ID, vbCrLf, If(warning.IndexOf("*"c) >= 0, String.Concat(warning.Substring(warning.IndexOf("*"c)), vbCrLf), "")))
                     Else
                        ' Only the first match is overwritten. Copying the whole ItemArray
                        ' replaces the fetched values with the error row's values, so ErrorData
                        ' must share dt's column order, including the five added columns.
                        Dim targetErrorRow As DataRow = targetErrorRowSet.ElementAtOrDefault(0)
                        dt.Rows(dt.Rows.IndexOf(targetErrorRow)).ItemArray = errorRow.ItemArray
                     End If

                  Else

                     'New row
                     Dim targetRow As DataRow = dt.NewRow()
                     targetRow.ItemArray = errorRow.ItemArray
                     ' Each new row goes to position 0, so new rows appear at the top in reverse
                     ' order: error rows A then B end up as B, A.
                     dt.Rows.InsertAt(targetRow, 0)

                  End If

               Next

               ' A single message lists every error that could not be placed, instead of one
               ' message per row.
               If errorsNotDisplayed.Count > 0 Then
                  MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbCrLf & vbCrLf, vbCrLf & vbCrLf, String.Join(vbCrLf, errorsNotDisplayed.ToArray)), False)
               End If

               ' New rows always count as displayed. Example: with 3 error rows and 1 unmatched, 3
               ' > 1, so the error-button column is shown read-only; if all 3 are unmatched, it is
               ' hidden.
               If .Grid.ErrorData.Rows.Count > errorsNotDisplayed.Count Then
                  Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.[ReadOnly]
               Else
                  Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
               End If

               ' The merged error rows carry edits that were never saved, so the grid is marked
               ' dirty.
               .Grid.IsDirty = True

            Else
               ' With no error data, the error-button column stays hidden and the fresh data
               ' counts as clean.
               Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
               .Grid.IsDirty = False
            End If

            'Finally, update the data source with any error data, set the permissions on the grid and add the data to the grid
            .Grid.ErrorData = Nothing
            ' ErrorData is cleared first, so a later refresh does not merge the same errors again.
            .Grid.RefreshGrid(dt, dtChilds)
            .Grid.ControlPermissions.ApplyPermissionType()

         End With

      Catch exData As ScreenDataException
         ' A ScreenDataException passes on its message, parameter text and user message; the
         ' generic catch below passes only the exception.
         _cfg.SetAbortAndClose(exData, exData.Message, exData.ParameterText, exData.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\DispatchOrderStockLocation_StockCageFull\DispatchOrderStockLocation_StockCageFull.List\DataBinder.vb", "Refresh_Grid")

      Catch ex As Exception
         _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\DispatchOrderStockLocation_StockCageFull\DispatchOrderStockLocation_StockCageFull.List\DataBinder.vb", "Refresh_Grid")

      Finally
         ' Runs on success as well as on failure; the main form is told only when an abort was
         ' flagged.
         If _cfg.IsAbortAndClose Then
            MainForm.ScreenCriticalError(_cfg)
         End If

      End Try

   End Sub
   ''' <summary>
   ''' Repopulates the filter combo boxes while event suppression is on and then sets the filter
   ''' button's visibility. Exceptions from the data layer are not caught here and propagate to the
   ''' caller.
   ''' </summary>
   Public Sub RefreshMainFilters()

        With _cfg.Fields

            'Suppress the SelectedValueChanged events (to e.g. prevent SelectionChange events triggering)
            WFSV.IsSuppressEvents = True
            ' The Finally block resets the suppression flag even when a fetch throws.
            Try

            ' Before initialisation, all five filters are cleared so nothing stale survives into
            ' the first population.
            If Not _cfg.IsInitialised Then
                .LocationIDFilterComboBox.SelectedValue = Nothing
                .DispatchOrderPriorityIDFilterComboBox.SelectedValue = Nothing
                .StockLocationStockLocationIDFilterComboBox.SelectedValue = Nothing
                .HandlingUnitStockLocationNameFilterTextBox.Value = Nothing
                .StockCageStockLocationNameFilterTextBox.Value = Nothing
            End If


            'Refresh LocationID Filters

            'Get the data and check success
            FILTER_PANEL_DATA.LocationID_CACHEITEM = Helpers.APSV.DataLayer.Location.Get(Nothing)
            If Not FILTER_PANEL_DATA.LocationID_CACHEITEM.Success Then
                Throw New ScreenDataException(CacheItem:=FILTER_PANEL_DATA.LocationID_CACHEITEM)
            End If

            'Populate the filter controls
            .LocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.LocationID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.Location.Fields.LOCATIONID, GALROREN.Common.DAL.Silos.Location.Fields.LOCATIONNAME)
            If Not _cfg.IsInitialised Then
                ' Without a spawn call value, the remembered location is preselected. With one,
                ' the spawn-provided selection is left as it is.
                If Not _cfg.SpawnParameters.HasSpawnCallValue Then
                    .LocationIDFilterComboBox.SelectedValue = FilterAutoPopulateHelper.LocationID
                End If
                ' Whichever location ended up selected is written back to
                ' FilterAutoPopulateHelper.
                FilterAutoPopulateHelper.LocationID = .LocationIDFilterComboBox.SelectedValue
            End If


            'Refresh DispatchOrderPriorityID Filters

            'Get the data and check success
            FILTER_PANEL_DATA.DispatchOrderPriorityID_CACHEITEM = Helpers.APSV.DataLayer.DispatchOrderPriority.Get()
            If Not FILTER_PANEL_DATA.DispatchOrderPriorityID_CACHEITEM.Success Then
                Throw New ScreenDataException(CacheItem:=FILTER_PANEL_DATA.DispatchOrderPriorityID_CACHEITEM)
            End If

            'Populate the filter controls
            .DispatchOrderPriorityIDFilterComboBox.Initialize(FILTER_PANEL_DATA.DispatchOrderPriorityID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.DispatchOrderPriority.Fields.DISPATCHORDERPRIORITYID, GALROREN.Common.DAL.Silos.DispatchOrderPriority.Fields.PRIORITYNAME)


            'Refresh StockLocationStockLocationID filter selections

            'Clear if we have a null LocationID
            If .LocationIDFilterComboBox.SelectedValue Is Nothing Then

                ' The stock-location filter depends on the location. With no location it is
                ' cleared and made read-only, and no stock-location fetch happens.
                .StockLocationStockLocationIDFilterComboBox.SelectedValue = Nothing
                .StockLocationStockLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.[ReadOnly]

            Else

                'Get the data and check success
                FILTER_PANEL_DATA.StockLocationStockLocationID_CACHEITEM = Helpers.APSV.DataLayer.StockLocation_StockLocationList.Get(False, .LocationIDFilterComboBox.SelectedValue, Nothing, False, Nothing, Nothing)
                If Not FILTER_PANEL_DATA.StockLocationStockLocationID_CACHEITEM.Success Then
                    Throw New ScreenDataException(CacheItem:=FILTER_PANEL_DATA.StockLocationStockLocationID_CACHEITEM)
                End If

                'Populate the filter controls
                .StockLocationStockLocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.StockLocationStockLocationID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.StockLocation_StockLocationList.Fields.STOCKLOCATIONID, GALROREN.Common.DAL.Silos.StockLocation_StockLocationList.Fields.STOCKLOCATIONNAME)
                ' Once it is filled for the chosen location, the stock-location filter becomes
                ' editable again.
                .StockLocationStockLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Modifiable

            End If

            Finally
            'Reset (restore) the SelectedValueChanged event suppression flag 
            WFSV.IsSuppressEvents = False
            End Try

            'Set the Filters button enabled status
            If Not _cfg.DataBinder.Filters_IsValid() Then
               ' This check runs outside the Try, so it is skipped when a fetch throws. It calls
               ' through _cfg.DataBinder rather than Me.
               .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
            Else
               .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Modifiable
            End If

        End With
      
      Return
   End Sub
    ''' <summary>
    ''' Only a selected location is required; every other filter may be left empty.
    ''' </summary>
    Public Function Filters_IsValid() As Boolean
      If _cfg.Fields.LocationIDFilterComboBox.SelectedValue Is Nothing Then
         Return False
      End If
      
      Return True
   End Function

#End Region

End Class
End Namespace
