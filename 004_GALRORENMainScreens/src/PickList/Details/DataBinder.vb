' Moves one pick list record and its two child grids between the data layer and the screen
' controls held in the configuration's Fields. RefreshControls loads the record through
' LoadScreenData and then fills the state flags, text boxes and four location combos. On first
' load of a new entity, which has no ID yet, it takes the ID and default locations from the spawn
' parameters instead. The two grid refresh methods fetch child rows, add bookkeeping columns and
' merge back rows kept from a failed save. Main_Save writes the control values back and stores the
' resulting ID, so the next refresh reloads the saved record. Data failures are raised as
' ScreenDataException; the grid and filter methods turn them into the configuration's
' abort-and-close state.
Imports GALROREN.Common
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports Security = RalnoRo.WinForms.Security


Namespace PickList.Details
''' <summary>
''' Holds no screen data of its own: every method reads and writes through the Fields of the
''' configuration passed to the constructor, plus shared cache holders such as SCREENDATA and the
''' grid data holders.
''' </summary>
Public Class DataBinder

#Region " Member Variables "

  ''' <summary>
  ''' Shared configuration that supplies the control fields, the spawn parameters, the IsInitialised
  ''' state and the abort-and-close state used by every method here.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

  ''' <summary>
  ''' This class only ever clears this flag: at construction, at the end of a completed
  ''' RefreshControls, and after a successful Main_Save.
  ''' </summary>
  Public Property IsDirty As Boolean

#End Region  'Member Variables

#Region " Constructors "

  ''' <summary>
  ''' Stores the configuration and starts clean; no data is loaded until RefreshControls runs.
  ''' </summary>
  Public Sub New(ByVal configuration As Configuration)

    IsDirty = False

    _cfg = configuration

    IsDirty = False

  End Sub  'New

#End Region  'Constructors

#Region " Screen Data "

#Region " Load Screen Data "

  ''' <summary>
  ''' Fills SCREENDATA.CacheItem with the single pick list row for the current ID, or clears it for
  ''' a new entity. RefreshControls reads every record value from that cache, and it only does so
  ''' while PickListID is set.
  ''' </summary>
  Private Sub LoadScreenData()

    With _cfg.Fields

      ' This call to LoadScreenData() cannot be made before the PickListID (Identity) has been created for a New Entity.
      If .PickListID IsNot Nothing Then

        Dim cacheItem As CacheItem = APSV.DataLayer.PickList.Get(.PickListID)

        ' A failed fetch and a fetch that did not return exactly one row both throw, told apart by
        ' the second constructor argument: False here, True for the row-count case.
        If Not cacheItem.Success Then Throw New Structures.ScreenDataException(cacheItem, False, False)

        If Not cacheItem.IsSingleRow Then Throw New Structures.ScreenDataException(cacheItem, True, False)

        SCREENDATA.CacheItem = cacheItem

      Else
        ' Clearing the cache means a record loaded earlier cannot feed values into a screen that
        ' now has no ID.
        SCREENDATA.CacheItem = Nothing

      End If

    End With  'Fields

  End Sub  'LoadScreenData

#End Region  'Load Screen Data

#Region " Refresh Screen Controls "

  ''' <summary>
  ''' Rebuilds every header control from the data layer. Order matters: reset and seed the ID on
  ''' first load, load the record, then fill the flags and texts. Each location combo's list is
  ''' initialised before its selection is set, and each stock location combo is filled only after
  ''' its parent location has a value. Exceptions thrown here are not caught in this method.
  ''' </summary>
  Public Sub RefreshControls()

    With _cfg.Fields

      ' The flag stays raised while values are assigned programmatically, and is lowered on both
      ' exits below.
      WFSV.IsSuppressEvents = True


      ' On the first call only, every flag, text and selection is reset. A later refresh of an
      ' unsaved entity therefore keeps what the user has already entered.
      If Not _cfg.IsInitialised Then

        .HasPickListItem = False
        .IsAborted = False
        .IsCancelled = False
        .IsComplete = False
        .IsInbound = False
        .IsLocked = False
        .IsNotAborted = False
        .IsNotCancelled = False
        .IsNotComplete = False
        .IsOpen = False
        .IsOutbound = False

        .PickListID = Nothing
        .SubtitleText = Nothing
        .TrafficLightID = Nothing

        .AbortedTextTextBox.Value = Nothing
        .AddedTextTextBox.Value = Nothing
        .CancelledTextTextBox.Value = Nothing
        .CompletedTextTextBox.Value = Nothing
        .ConfirmedTextTextBox.Value = Nothing
        .FromLocationIDComboBox.SelectedValue = Nothing
        .LastUpdatedTextTextBox.Value = Nothing
        .NotesTextBox.Value = Nothing
        .PickDateTextBox.Value = Nothing
        .PickListRefTextBox.Value = Nothing
        .PickListStatusNameTextBox.Value = Nothing
        .ToLocationIDComboBox.SelectedValue = Nothing
        .VehicleRegTextBox.Value = Nothing
        .FromStockLocationIDComboBox.SelectedValue = Nothing
        .ToStockLocationIDComboBox.SelectedValue = Nothing

        ' A Nothing spawn ID marks a new entity; LoadScreenData then clears the cache and every
        ' record-driven assignment below is skipped.
        .PickListID = _cfg.SpawnParameters.PickListID

      End If  'If Not _cfg.IsInitialised

      ' This must run after the ID is seeded above, otherwise a first load would always see a
      ' Nothing ID and never fetch the record.
      LoadScreenData()

      ' The events flag is lowered before leaving early so an abort cannot leave it raised.
      If _cfg.IsAbortAndClose Then

        WFSV.IsSuppressEvents = False

        Exit Sub

      End If  'If _cfg.IsAbortAndClose


      ' Each record value is guarded by the ID check because the cache is Nothing for a new
      ' entity; the guarded reads keep the values reset above for that case.
      If .PickListID IsNot Nothing Then .HasPickListItem = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.PickList.Fields.HASPICKLISTITEM, True)

      If .PickListID IsNot Nothing Then .IsAborted = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.PickList.Fields.ISABORTED, True)

      If .PickListID IsNot Nothing Then .IsCancelled = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.PickList.Fields.ISCANCELLED, True)

      If .PickListID IsNot Nothing Then .IsComplete = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.PickList.Fields.ISCOMPLETE, True)

      If .PickListID IsNot Nothing Then .IsInbound = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.PickList.Fields.ISINBOUND, True)

      If .PickListID IsNot Nothing Then .IsLocked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.PickList.Fields.ISLOCKED, True)

      If .PickListID IsNot Nothing Then .IsNotAborted = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.PickList.Fields.ISNOTABORTED, True)
      ' For a new entity on first load the negated flags are forced to False, the same value the
      ' reset block gives them.
      If .PickListID Is Nothing AndAlso Not _cfg.IsInitialised Then .IsNotAborted = False

      If .PickListID IsNot Nothing Then .IsNotCancelled = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.PickList.Fields.ISNOTCANCELLED, True)
      If .PickListID Is Nothing AndAlso Not _cfg.IsInitialised Then .IsNotCancelled = False

      If .PickListID IsNot Nothing Then .IsNotComplete = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.PickList.Fields.ISNOTCOMPLETE, True)
      If .PickListID Is Nothing AndAlso Not _cfg.IsInitialised Then .IsNotComplete = False

      If .PickListID IsNot Nothing Then .IsOpen = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.PickList.Fields.ISOPEN, True)

      If .PickListID IsNot Nothing Then .IsOutbound = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.PickList.Fields.ISOUTBOUND, True)

      If .PickListID IsNot Nothing Then .SubtitleText = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.PickList.Fields.SUBTITLETEXT, True)

      If .PickListID IsNot Nothing Then .TrafficLightID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.PickList.Fields.TRAFFICLIGHTID, True)

      If .PickListID IsNot Nothing Then .AbortedTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.PickList.Fields.ABORTEDTEXT, True)

      If .PickListID IsNot Nothing Then .AddedTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.PickList.Fields.ADDEDTEXT, True)

      If .PickListID IsNot Nothing Then .CancelledTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.PickList.Fields.CANCELLEDTEXT, True)

      If .PickListID IsNot Nothing Then .CompletedTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.PickList.Fields.COMPLETEDTEXT, True)

      If .PickListID IsNot Nothing Then .ConfirmedTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.PickList.Fields.CONFIRMEDTEXT, True)

      ' The location list is fetched unfiltered on every refresh, new entity or not, and its
      ' failure throws like the record fetch.
      SCREENDATA.FromLocationIDComboBox_CACHEITEM = APSV.DataLayer.Location.Get(Nothing)
      If Not SCREENDATA.FromLocationIDComboBox_CACHEITEM.Success Then Throw New Structures.ScreenDataException(SCREENDATA.FromLocationIDComboBox_CACHEITEM, False, False)

      ' Location ID is the stored value and location name is the displayed text, so the record's
      ' location ID below selects the matching entry.
      .FromLocationIDComboBox.Initialize(SCREENDATA.FromLocationIDComboBox_CACHEITEM.Data,
                                         Silos.Location.Fields.LOCATIONID,
                                         Silos.Location.Fields.LOCATIONNAME)

      If .PickListID IsNot Nothing Then .FromLocationIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.PickList.Fields.FROMLOCATIONID, True)
      ' Defaults come from the spawn parameters only when the entity is new and this is the first
      ' load. Example: a screen opened for a new pick list with FromLocationID 5 preselects
      ' location 5, and a later refresh keeps whatever the user changed it to.
      If .PickListID Is Nothing AndAlso Not _cfg.IsInitialised Then .FromLocationIDComboBox.SelectedValue = _cfg.SpawnParameters.FromLocationID

      If .PickListID IsNot Nothing Then .LastUpdatedTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.PickList.Fields.LASTUPDATEDTEXT, True)

      If .PickListID IsNot Nothing Then .NotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.PickList.Fields.NOTES, True)

      If .PickListID IsNot Nothing Then .PickDateTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(Silos.PickList.Fields.PICKDATE, True)

      If .PickListID IsNot Nothing Then .PickListRefTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.PickList.Fields.PICKLISTREF, True)

      If .PickListID IsNot Nothing Then .PickListStatusNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.PickList.Fields.PICKLISTSTATUSNAME, True)

      ' Filled the same way as the from-location list, with its own cache slot and its own failure
      ' check.
      SCREENDATA.ToLocationIDComboBox_CACHEITEM = APSV.DataLayer.Location.Get(Nothing)
      If Not SCREENDATA.ToLocationIDComboBox_CACHEITEM.Success Then Throw New Structures.ScreenDataException(SCREENDATA.ToLocationIDComboBox_CACHEITEM, False, False)

      .ToLocationIDComboBox.Initialize(SCREENDATA.ToLocationIDComboBox_CACHEITEM.Data,
                                         Silos.Location.Fields.LOCATIONID,
                                         Silos.Location.Fields.LOCATIONNAME)

      If .PickListID IsNot Nothing Then .ToLocationIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.PickList.Fields.TOLOCATIONID, True)
      If .PickListID Is Nothing AndAlso Not _cfg.IsInitialised Then .ToLocationIDComboBox.SelectedValue = _cfg.SpawnParameters.ToLocationID

      If .PickListID IsNot Nothing Then .VehicleRegTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.PickList.Fields.VEHICLEREG, True)

      ' The from stock location combo depends on the from location: it is enabled and loaded only
      ' when a location is selected. The first argument is True for a new entity and False for an
      ' existing one; the selected location filters the list.
      If .FromLocationIDComboBox.SelectedValue IsNot Nothing Then
        .FromStockLocationIDComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled

        SCREENDATA.FromStockLocationIDComboBox_CACHEITEM = APSV.DataLayer.StockLocation_StockLocationList.Get(
                                                                      .PickListID Is Nothing,
                                                                      .FromLocationIDComboBox.SelectedValue,
                                                                      Nothing,
                                                                      False,
                                                                      Nothing,
                                                                      Nothing)
        If Not SCREENDATA.FromStockLocationIDComboBox_CACHEITEM.Success Then Throw New Structures.ScreenDataException(SCREENDATA.FromStockLocationIDComboBox_CACHEITEM, False, False)

        .FromStockLocationIDComboBox.Initialize(SCREENDATA.FromStockLocationIDComboBox_CACHEITEM.Data,
                                           Silos.StockLocation_StockLocationList.Fields.STOCKLOCATIONID,
                                           Silos.StockLocation_StockLocationList.Fields.STOCKLOCATIONNAME)

      Else
        ' With no location chosen, the dependent combo is only Visible and its list is not
        ' reloaded, so any earlier list stays in place.
        .FromStockLocationIDComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Visible

      End If  'If .FromLocationIDComboBox.SelectedValue IsNot Nothing

      ' The stored or spawned selection is applied even when the combo was not re-initialised
      ' above.
      If .PickListID IsNot Nothing Then .FromStockLocationIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.PickList.Fields.FROMSTOCKLOCATIONID, True)
      If .PickListID Is Nothing AndAlso Not _cfg.IsInitialised Then .FromStockLocationIDComboBox.SelectedValue = _cfg.SpawnParameters.FromStockLocationID

      ' Mirrors the from-side pair: the to stock location list is filtered by the selected to
      ' location and enabled only when one is chosen.
      If .ToLocationIDComboBox.SelectedValue IsNot Nothing Then
        .ToStockLocationIDComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled

        SCREENDATA.ToStockLocationIDComboBox_CACHEITEM = APSV.DataLayer.StockLocation_StockLocationList.Get(
                                                                      .PickListID Is Nothing,
                                                                      .ToLocationIDComboBox.SelectedValue,
                                                                      Nothing,
                                                                      False,
                                                                      Nothing,
                                                                      Nothing)
        If Not SCREENDATA.ToStockLocationIDComboBox_CACHEITEM.Success Then Throw New Structures.ScreenDataException(SCREENDATA.ToStockLocationIDComboBox_CACHEITEM, False, False)

        .ToStockLocationIDComboBox.Initialize(SCREENDATA.ToStockLocationIDComboBox_CACHEITEM.Data,
                                           Silos.StockLocation_StockLocationList.Fields.STOCKLOCATIONID,
                                           Silos.StockLocation_StockLocationList.Fields.STOCKLOCATIONNAME)

      Else
        .ToStockLocationIDComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Visible

      End If  'If .ToLocationIDComboBox.SelectedValue IsNot Nothing

      If .PickListID IsNot Nothing Then .ToStockLocationIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.PickList.Fields.TOSTOCKLOCATIONID, True)
      If .PickListID Is Nothing AndAlso Not _cfg.IsInitialised Then .ToStockLocationIDComboBox.SelectedValue = _cfg.SpawnParameters.ToStockLocationID


      ' Everything set above came from data, not from the user, so the screen is marked clean once
      ' events resume.
      WFSV.IsSuppressEvents = False

      IsDirty = False


    End With  'Fields

  End Sub  'RefreshControls

#End Region  'Refresh Screen Controls

#Region " Set Control Initial Values "

  Public Sub SetControlInitialValues()

    With _cfg.Fields


    End With  'Fields

  End Sub  'SetControlInitialValues

#End Region  'Set Control Initial Values

#Region " Picklistitem "

#Region " Refresh Picklist Item Grid "

  ''' <summary>
  ''' Reloads the pick list item grid for the current ID, filtered by the status filter combo that
  ''' RefreshTabFilters_PickListItemTab fills. Rows kept from a failed save are merged back before
  ''' display. For a new entity the grid is hidden. Any failure is turned into abort-and-close
  ''' instead of propagating.
  ''' </summary>
  Public Sub Refresh_PickListItemGrid()

    With _cfg.Fields

      Try

        If .PickListID IsNot Nothing Then

          ' The filter value is passed as the combo currently holds it; a changed filter therefore
          ' needs this method to run again.
          PickListItemGrid_DATA.CacheItem = APSV.DataLayer.PickListItem_List.Get(
                                                                      .PickListID,
                                                                      .PickListItem_PickListItemStatusIDFilterComboBox.SelectedValue)
          If Not PickListItemGrid_DATA.CacheItem.Success Then Throw New Structures.ScreenDataException(PickListItemGrid_DATA.CacheItem, False, False)

          .PickListItemGrid.ControlPermissions.RuntimePermissionType = Security.PermissionType.Enabled

          ' Concatenate new grid columns.
          Dim dataTable As DataTable = PickListItemGrid_DATA.CacheItem.Data

          ' The five bookkeeping columns are added to the fetched table. Fetched rows start valid,
          ' not deleted, unchanged, without error flag and with empty error text.
          dataTable.Columns.Add(
                New DataColumn(Fields.PickListItemGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True}
          )

          dataTable.Columns.Add(
                New DataColumn(Fields.PickListItemGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False}
          )

          dataTable.Columns.Add(
                New DataColumn(Fields.PickListItemGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False}
          )

          dataTable.Columns.Add(
                New DataColumn(Fields.PickListItemGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False}
          )

          dataTable.Columns.Add(
                New DataColumn(Fields.PickListItemGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""}
          )


          ' Rollback or Restore Grid Data in Error.
          If .PickListItemGrid.ErrorData IsNot Nothing Then

            ' Collects one message for each kept error row whose saved row is no longer in the
            ' fresh data.
            Dim rowsAffected As New List(Of String)

            ' Copy back each changed row from the Grid Error Data Backup Table to the Grid Data Table.
            For Each rowError As DataRow In .PickListItemGrid.ErrorData.Rows

              ' A Nothing ID marks a row that was never saved; it cannot be matched, so it is
              ' inserted instead of updated.
              Dim pickListItemID As Integer? = rowError.Field(Of Integer?)(Fields.PickListItemGrid_Columns.PickListItemID.ColumnName)

              If pickListItemID IsNot Nothing Then
                ' Rows are matched by item ID. The ItemArray copies below need the kept table to
                ' have the same columns in the same order as this table, including the five added
                ' above.
                Dim rowDataFiltered = From row As DataRow In dataTable.Rows
                                      Where row.Field(Of Integer?)(Fields.PickListItemGrid_Columns.PickListItemID.ColumnName) = pickListItemID
                                      Select row

                If Not rowDataFiltered.Any Then
                  ' The message keeps the error text from its first asterisk onward. Example: ID
                  ' 42 with text "Row 3 * Qty too high" yields the ID column name, ": 42", a new
                  ' line, then "* Qty too high".
                  Dim errorText As String = rowError.Field(Of String)(Fields.PickListItemGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                  rowsAffected.Add(String.Format("{0}: {1}{2}{3}", Fields.PickListItemGrid_Columns.PickListItemID.ColumnName, pickListItemID, vbNewLine, errorText.Substring(errorText.IndexOf("*"c)) & vbNewLine))

                  Continue For
                End If

                Dim rowToUpdate As DataRow = dataTable.Rows(dataTable.Rows.IndexOf(rowDataFiltered(0)))
                ' The whole kept row, including its error flag and text, replaces the fresh
                ' values, so the user's unsaved edits and the error markers reappear.
                rowToUpdate.ItemArray = rowError.ItemArray

              Else
                Dim rowToInsert As DataRow = dataTable.NewRow()
                rowToInsert.ItemArray = rowError.ItemArray
                ' Each unsaved row goes to the top. Rows kept as A then B end up with B above A.
                dataTable.Rows.InsertAt(rowToInsert, 0)

              End If  'If pickListItemID IsNot Nothing 

            Next  'rowError 

            ' All unmatched rows are reported in one message box, one entry per row.
            If rowsAffected.Count > 0 Then MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbNewLine & vbNewLine, vbNewLine & vbNewLine, String.Join(vbNewLine, rowsAffected.ToArray())), False)

            ' Adjust the Error Status of Grid if there are any Potential ...
            If .PickListItemGrid.ErrorData.Rows.Count > rowsAffected.Count Then
              ' The error button shows only if at least one kept row was actually placed on the
              ' grid. Example: 3 kept rows with 1 unmatched gives 3 > 1, so Visible; 2 kept rows
              ' with 2 unmatched gives 2 > 2 false, so Hidden.
              Fields.PickListItemGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Visible

            Else
              Fields.PickListItemGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden

            End If  'If .PickListItemGrid.ErrorData.Rows.Count > rowsAffected.Count

            ' Restored rows still hold unsaved changes, so the grid is marked dirty.
            .PickListItemGrid.IsDirty = True

          Else
            Fields.PickListItemGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden

            .PickListItemGrid.IsDirty = False

          End If  'If .PickListItemGrid.ErrorData IsNot Nothing

          ' The kept rows are cleared once merged, so the next refresh shows plain fetched data
          ' unless another save fails.
          .PickListItemGrid.ErrorData = Nothing


          .PickListItemGrid.RefreshGrid(dataTable, Nothing)

          .PickListItemGrid.ControlPermissions.DesignPermissionType = Security.PermissionType.Enabled

        Else
          ' A new entity has no child rows to show.
          .PickListItemGrid.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden

        End If  'If .PickListID IsNot Nothing

        ' Permission changes made above take effect only through this call, on every path.
        .PickListItemGrid.ControlPermissions.ApplyPermissionType()

      Catch ex As Structures.ScreenDataException
        ' The data exception carries its own message, parameter text and user message into the
        ' abort state.
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)

      Finally
        ' This runs on success too, so an abort state set before this method was called also
        ' triggers the critical error here.
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

      End Try  'Catch ex As Structures.ScreenDataException

    End With  'Fields

  End Sub  'Refresh_PickListItemGrid

#End Region  'Refresh Picklist Item Grid 

#End Region  ' Picklistitem

#Region " StockLocationMovement "

#Region " Refresh StockLocationMovement Grid "

  ''' <summary>
  ''' Same load, column, merge and permission sequence as the pick list item grid. Rows are matched
  ''' by movement ID and the fetch is filtered only by the pick list ID, with no tab filter.
  ''' </summary>
  Public Sub Refresh_StockLocationMovementGrid()

    With _cfg.Fields

      Try

        If .PickListID IsNot Nothing Then

          StockLocationMovementGrid_DATA.CacheItem = APSV.DataLayer.StockLocationMovement_PickListList.Get(.PickListID)

          If Not StockLocationMovementGrid_DATA.CacheItem.Success Then Throw New Structures.ScreenDataException(StockLocationMovementGrid_DATA.CacheItem, False, False)

          .StockLocationMovementGrid.ControlPermissions.RuntimePermissionType = Security.PermissionType.Enabled

          ' Concatenate new grid columns.
          Dim dataTable As DataTable = StockLocationMovementGrid_DATA.CacheItem.Data

          dataTable.Columns.Add(
                New DataColumn(Fields.StockLocationMovementGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True}
          )

          dataTable.Columns.Add(
                New DataColumn(Fields.StockLocationMovementGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False}
          )

          dataTable.Columns.Add(
                New DataColumn(Fields.StockLocationMovementGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False}
          )

          dataTable.Columns.Add(
                New DataColumn(Fields.StockLocationMovementGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False}
          )

          dataTable.Columns.Add(
                New DataColumn(Fields.StockLocationMovementGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""}
          )


          ' Rollback or Restore Grid Data in Error.
          If .StockLocationMovementGrid.ErrorData IsNot Nothing Then

            Dim rowsAffected As New List(Of String)

            ' Copy back each changed row from the Grid Error Data Backup Table to the Grid Data Table.
            For Each rowError As DataRow In .StockLocationMovementGrid.ErrorData.Rows

              ' A Nothing movement ID marks an unsaved row, which is inserted at the top instead
              ' of matched.
              Dim movementID As Integer? = rowError.Field(Of Integer?)(Fields.StockLocationMovementGrid_Columns.MovementID.ColumnName)

              If movementID IsNot Nothing Then
                Dim rowDataFiltered = From row As DataRow In dataTable.Rows
                                      Where row.Field(Of Integer?)(Fields.StockLocationMovementGrid_Columns.MovementID.ColumnName) = movementID
                                      Select row

                If Not rowDataFiltered.Any Then
                  Dim errorText As String = rowError.Field(Of String)(Fields.StockLocationMovementGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                  ' Keeps the error text from its first asterisk, formatted as in the pick list
                  ' item grid.
                  rowsAffected.Add(String.Format("{0}: {1}{2}{3}", Fields.StockLocationMovementGrid_Columns.MovementID.ColumnName, movementID, vbNewLine, errorText.Substring(errorText.IndexOf("*"c)) & vbNewLine))

                  Continue For
                End If

                Dim rowToUpdate As DataRow = dataTable.Rows(dataTable.Rows.IndexOf(rowDataFiltered(0)))
                ' Overwrites every column, bookkeeping ones included, with the kept values.
                rowToUpdate.ItemArray = rowError.ItemArray

              Else
                Dim rowToInsert As DataRow = dataTable.NewRow()
                rowToInsert.ItemArray = rowError.ItemArray
                dataTable.Rows.InsertAt(rowToInsert, 0)

              End If  'If movementID IsNot Nothing 

            Next  'rowError 

            If rowsAffected.Count > 0 Then MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbNewLine & vbNewLine, vbNewLine & vbNewLine, String.Join(vbNewLine, rowsAffected.ToArray())), False)

            ' Adjust the Error Status of Grid if there are any Potential ...
            If .StockLocationMovementGrid.ErrorData.Rows.Count > rowsAffected.Count Then
              Fields.StockLocationMovementGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Visible

            Else
              Fields.StockLocationMovementGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden

            End If  'If .StockLocationMovementGrid.ErrorData.Rows.Count > rowsAffected.Count

            .StockLocationMovementGrid.IsDirty = True

          Else
            Fields.StockLocationMovementGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden

            .StockLocationMovementGrid.IsDirty = False

          End If  'If .StockLocationMovementGrid.ErrorData IsNot Nothing

          ' Cleared so the kept rows are merged only once.
          .StockLocationMovementGrid.ErrorData = Nothing


          .StockLocationMovementGrid.RefreshGrid(dataTable, Nothing)

          .StockLocationMovementGrid.ControlPermissions.DesignPermissionType = Security.PermissionType.Enabled

        Else
          .StockLocationMovementGrid.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden

        End If  'If .PickListID IsNot Nothing

        .StockLocationMovementGrid.ControlPermissions.ApplyPermissionType()

      Catch ex As Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)

      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

      End Try  'Catch ex As Structures.ScreenDataException

    End With  'Fields

  End Sub  'Refresh_StockLocationMovementGrid

#End Region  'Refresh StockLocationMovement Grid

#End Region  'StockLocationMovement

#Region " Refresh Tab Filters "

#Region " Picklistitem "
  ''' <summary>
  ''' Loads the pick list item status list into the filter combo that Refresh_PickListItemGrid
  ''' reads. It should run before that grid refresh so the filter has a list to select from.
  ''' </summary>
  Public Sub RefreshTabFilters_PickListItemTab()

    Try

      With _cfg.Fields

        TAB_PICKLISTITEM_FILTER_DATA.PickListItemStatusID_CACHEITEM = APSV.DataLayer.PickListItemStatus.Get()
        ' A failed fetch throws before events are suppressed, so the flag is never raised on that
        ' path.
        If Not TAB_PICKLISTITEM_FILTER_DATA.PickListItemStatusID_CACHEITEM.Success Then Throw New Structures.ScreenDataException(TAB_PICKLISTITEM_FILTER_DATA.PickListItemStatusID_CACHEITEM, False, False)

        WFSV.IsSuppressEvents = True

        ' Status ID is the stored value and status name is the displayed text.
        .PickListItem_PickListItemStatusIDFilterComboBox.Initialize(TAB_PICKLISTITEM_FILTER_DATA.PickListItemStatusID_CACHEITEM.Data,
                                                Silos.PickListItemStatus.Fields.PICKLISTITEMSTATUSID,
                                                Silos.PickListItemStatus.Fields.PICKLISTITEMSTATUSNAME)

        WFSV.IsSuppressEvents = False

      End With  'Fields

    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)

    Finally
      ' As in the grid methods, this runs on every exit and reacts to any abort state, including
      ' one set earlier.
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

    End Try  'Catch ex As Structures.ScreenDataException

  End Sub  'RefreshTabFilters_PickListItemTab
#End Region '     Picklistitem

#Region "    StockLocationMovement"
#End Region 'StockLocationMovement

#End Region ' Refresh Tab Filters


#End Region  'Screen Data

#Region " Screen-Specific Functions "

#Region " PickListItemTabFilters "

  ''' <summary>
  ''' Returns True for any filter state; the With block reads no field.
  ''' </summary>
  Public Function PickListItemTabFilters_IsValid() As Boolean

    With _cfg.Fields

      Return True

    End With  'Fields  

  End Function  'PickListItemTabFilters_IsValid


#End Region  'PickListItemTabFilters

#End Region  'Screen-Specific Functions 

#Region " Misc. Functions "

  ''' <summary>
  ''' Returns the subtitle loaded by RefreshControls. It is Nothing for a new entity, because the
  ''' first load resets it and no record is read.
  ''' </summary>
  Public Function GetScreenSubTitle() As String

    Return _cfg.Fields.SubtitleText

  End Function  'GetScreenSubTitle 

#End Region  'Misc. Functions 

#Region " Create Functions "

  ''' <summary>
  ''' Returns True only when no error message was collected; collected messages are shown together,
  ''' one per line.
  ''' </summary>
  Public Function Main_PreSave() As Boolean

    With _cfg.Fields

      ' Declarations
      Dim errorMessages As New List(Of String)

      ' Error Checking


      ' Display MessageBox Defaults
      If errorMessages.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbNewLine, errorMessages), False)

      Return errorMessages.Count = 0

    End With  'Fields  

  End Function  'Main_PreSave

  ''' <summary>
  ''' Saves the header controls. A Nothing ID is passed for a new entity. Arguments are positional,
  ''' so their order must follow the Save signature, which puts Notes before the to stock location.
  ''' Returns the save's success flag.
  ''' </summary>
  Public Function Main_Save() As Boolean

    With _cfg.Fields

      ' Declarations
      Dim result As ProcResult

      ' Save
      result = APSV.DataLayer.PickList.Save(
                                            .PickListID,
                                            .FromLocationIDComboBox.SelectedValue,
                                            .ToLocationIDComboBox.SelectedValue,
                                            .FromStockLocationIDComboBox.SelectedValue,
                                            .NotesTextBox.Value,
                                            .ToStockLocationIDComboBox.SelectedValue,
                                            .VehicleRegTextBox.Value
      )

      If result.Success Then
        ' The returned value becomes the ID, so the next RefreshControls loads the saved record
        ' instead of clearing the cache.
        .PickListID = result.ReturnValue
        IsDirty = False

      Else
        ' Only errors that are not validation failures are logged; the user sees the error message
        ' in both cases.
        If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
        MessageBoxHelper.ShowOK(result.UserErrorMessage(), False)

      End If  'If result.Success

      ' Concurrency
      _cfg.HasRowVersionValidation = result.HasRowVersionValidation

      ' The row version validation state has been copied into the configuration whether or not the
      ' save succeeded.
      Return result.Success

    End With  'Fields

  End Function  'Main_Save

#End Region  'Create Functions

End Class  'DataBinder
End Namespace
