' Loads the repat asset decision review list screen and keeps its filter panel in step with the
' grid. RefreshMainFilters fills each filter lookup and, on the first load, sets spawn parameters
' or remembered values. Refresh_Grid then queries the list with the current filter values, adds
' client-side status columns, merges back rows held in the grid's ErrorData and rebinds the grid.
' Filters_IsValid and Filters_IsSelected decide whether the filter button is shown, by checking
' the date bounds and that at least one filter is set. All state is reached through the shared
' Configuration, and a data failure in Refresh_Grid aborts and closes the screen.
Option Explicit On
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports Telerik.WinControls.UI

Namespace SalesOrderLine_RepatAssetDecisionReview.List

''' <summary>
''' Binds filter lookups and list data to the controls held in the screen's Configuration.
''' </summary>
Public Class DataBinder
#Region " CONSTRUCTOR "

  Public Sub New(ByVal configuration As Configuration)
    _cfg = configuration
  End Sub

#End Region ' CONSTRUCTOR

#Region " MEMBER VARIABLES "

  ''' <summary>
  ''' Every method goes through this to reach the controls, spawn parameters, the initialised flag
  ''' and the abort state.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

#End Region ' MEMBER VARIABLES

#Region " PROPERTIES "

  Public Property IsDirty() As Boolean = False

#End Region ' PROPERTIES 

#Region " METHODS "

#Region " Refresh_Grid "

  ''' <summary>
  ''' Rebuilds the grid from the data layer using the current filter values, then overlays any rows
  ''' the grid kept as errors. Any exception is turned into an abort-and-close, and the Finally
  ''' block raises the critical-error path whenever that flag is set.
  ''' </summary>
  Public Sub Refresh_Grid()

    Dim has_row_error_mismatch As Boolean

    With _cfg.Fields
      Try

        '1. GRID FILL
        '============
        Grid_DATA.CacheItem = APSV.DataLayer.SalesOrderLine_RepatAssetDecisionReviewList.Get(.AssetModelIDFilterComboBox.SelectedValue,
                                                                      CStr(.AssetSerialNoFilterTextBox.Value),
                                                                      .AssetStatusIDFilterComboBox.SelectedValue,
                                                                      .AssetTypeIDFilterComboBox.SelectedValue,
                                                                      .CompositeRepatAssetDecisionByUIDFilterComboBox.SelectedValue,
                                                                      .CompositeRepatAssetDecisionDateFilterDatePicker.Value,
                                                                      .CompositeRepatAssetDecisionIDFilterComboBox.SelectedValue,
                                                                      .IsCompositeLastRepatAssetDecisionFilterCheckBox.IsChecked,
                                                                      .LocationIDFilterComboBox.SelectedValue,
                                                                      .OwnerClientIDFilterComboBox.SelectedValue
                                                                      )

        ' A failed cache item is thrown as a ScreenDataException so that the catch below can pass
        ' on its message, parameter text and user message.
        If Not (Grid_DATA.CacheItem.Success) Then
          Throw New ScreenDataException(Grid_DATA.CacheItem, False, False)
        End If

        .Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly

        ' add all needed extra "MANUAL" columns
        Dim data = Grid_DATA.CacheItem.Data
        With data

          ' The restore step copies whole ItemArrays from error rows, so these five columns must
          ' exist before it runs or the values would not fit the table's columns.
          .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
          .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = String.Empty})

        End With

        '2. RESTORE ROW ERROR DATA
        '=========================
        If Not .Grid.ErrorData Is Nothing Then

          Dim row_errors_to_remove = New List(Of String)

          ' Each error row either replaces its fresh counterpart, is reported as lost, or is added
          ' as a new row, depending on its SalesOrderLineID.
          For Each error_row As DataRow In .Grid.ErrorData.Rows

            ' A null ID marks a row that has no stored record yet, so there is nothing to match it
            ' against.
            Dim row_error_id = error_row.Field(Of Integer?)(Fields.Grid_Columns.SalesOrderLineID.ColumnName)

            If (row_error_id IsNot Nothing) Then

              ' Finds the freshly loaded row with the same SalesOrderLineID. An empty result means
              ' the row was changed or removed since the error was recorded.
              Dim grid_rows = (From row As DataRow In data.Rows Select row).Where(Function(row) row.Field(Of Integer?)(Fields.Grid_Columns.SalesOrderLineID.ColumnName) = row_error_id).Select(Function(row) row)

              If (Not grid_rows.Any) Then

                Dim error_text = error_row.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                ' Builds the report entry from the ID plus the error text, starting at its first
                ' occurrence of character code 42.
                row_errors_to_remove.Add(
                  $"{Fields.Grid_Columns.SalesOrderLineID.ColumnName}: {row_error_id}{vbNewLine}{error_text.Substring(error_text.IndexOf(Chr(42))) & vbNewLine}")

              Else

                ' Overwrites the reloaded row with the error row's values, so the user sees their
                ' unsaved edits and error flags instead of the stored values.
                data.Rows(data.Rows.IndexOf(grid_rows(0))).ItemArray = error_row.ItemArray

              End If

            Else

              ' Unsaved new rows are put at the top so they appear first in the grid.
              Dim new_grid_row As DataRow = data.NewRow
              new_grid_row.ItemArray = error_row.ItemArray
              data.Rows.InsertAt(new_grid_row, 0)

            End If


          Next

          ' A single message lists every error row that could not be placed, separated by new
          ' lines.
          If row_errors_to_remove.Count > 0 Then
            MessageBoxHelper.ShowOK(
              $"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}" &
              $"Rows affected:{vbNewLine & vbNewLine}" &
              $"{String.Join(vbNewLine, row_errors_to_remove.ToArray)}",
              False
            )
          End If

          ' Is true when at least one error row was placed. For example, 3 error rows with 1
          ' unmatched gives 3 > 1, so the error button is Disabled. If all 3 are unmatched, 3 > 3
          ' is false and the button stays Invisible.
          has_row_error_mismatch = (.Grid.ErrorData.Rows.Count > row_errors_to_remove.Count)
          Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = If(has_row_error_mismatch, RalnoRo.WinForms.Security.PermissionType.Disabled, RalnoRo.WinForms.Security.PermissionType.Invisible)

          ' The grid is marked dirty because restored error rows still hold unsaved changes.
          .Grid.IsDirty = True

        Else

          ' With no error data there are no restored edits, so the error button is hidden and the
          ' grid is clean.
          Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
          .Grid.IsDirty = False

        End If

        ' Clearing ErrorData before rebinding stops the same error rows from being merged again on
        ' the next refresh.
        .Grid.ErrorData = Nothing
        .Grid.RefreshGrid(data, Nothing)

        .Grid.ControlPermissions.ApplyPermissionType()

      Catch ex As ScreenDataException

        ' Passes the data-layer details from the exception through to the abort handling.
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

      Catch ex As Exception

        ' Any other failure is recorded with only the exception itself.
        _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

      Finally

        ' Runs after either catch, and also after a successful pass if the flag was already set.
        If (_cfg.IsAbortAndClose) Then
          MainForm.ScreenCriticalError(_cfg)
        End If

      End Try
    End With

  End Sub

#End Region ' Refresh_Grid

#Region " Filter "

  ''' <summary>
  ''' Loads every filter lookup and binds it to its control. Before the screen is initialised, it
  ''' also resets the filters and applies spawn parameters or remembered values. Lookup failures
  ''' throw a ScreenDataException, which is not caught here.
  ''' </summary>
  Public Sub RefreshMainFilters()

    With _cfg.Fields

      ' Control events are suppressed while values are set, so the filter changes made here do not
      ' trigger handlers. Events are turned back on near the end of the method.
      WFSV.IsSuppressEvents = True

      ' On the first load every filter starts empty, and only the spawn or remembered values below
      ' fill them again.
      If Not (_cfg.IsInitialised) Then

        .OwnerClientIDFilterComboBox.SelectedValue = Nothing
        .AssetTypeIDFilterComboBox.SelectedValue = Nothing
        .CompositeRepatAssetDecisionIDFilterComboBox.SelectedValue = Nothing
        .CompositeRepatAssetDecisionByUIDFilterComboBox.SelectedValue = Nothing
        .CompositeRepatAssetDecisionDateFilterDatePicker.Value = Nothing
        .IsCompositeLastRepatAssetDecisionFilterCheckBox.IsChecked = False
        .AssetModelIDFilterComboBox.SelectedValue = Nothing
        .LocationIDFilterComboBox.SelectedValue = Nothing
        .AssetStatusIDFilterComboBox.SelectedValue = Nothing
        .AssetSerialNoFilterTextBox.Value = Nothing

      End If

      ' Each lookup follows the same order: fetch the list, throw if it failed, bind it with its
      ' ID and name fields, then on first load apply the matching spawn value.
      FILTER_PANEL_DATA.OwnerClientID_CACHEITEM = APSV.DataLayer.Client_OwnerList.Get(
        False,
        True,
        Nothing,
        Nothing
      )

      If Not (FILTER_PANEL_DATA.OwnerClientID_CACHEITEM.Success) Then
        Throw New ScreenDataException(FILTER_PANEL_DATA.OwnerClientID_CACHEITEM, False, False)
      End If

      .OwnerClientIDFilterComboBox.Initialize(
            FILTER_PANEL_DATA.OwnerClientID_CACHEITEM.Data,
            DAL.Silos.Client_OwnerList.Fields.CLIENTID,
            DAL.Silos.Client_OwnerList.Fields.CLIENTNAME)

      ' A spawn value is only applied before initialisation, so a later refresh keeps whatever the
      ' user has selected.
      If Not (_cfg.IsInitialised) AndAlso (_cfg.SpawnParameters.HasSpawnCallValue) Then
        .OwnerClientIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.OwnerClientID
      End If

      FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = APSV.DataLayer.AssetType_SimpleList.Get(
        Nothing,
        Nothing
      )

      If Not (FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Success) Then
        Throw New ScreenDataException(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM, False, False)
      End If

      .AssetTypeIDFilterComboBox.Initialize(
            FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Data,
            DAL.Silos.AssetType_SimpleList.Fields.ASSETTYPEID,
            DAL.Silos.AssetType_SimpleList.Fields.ASSETTYPENAME)

      If Not (_cfg.IsInitialised) AndAlso (_cfg.SpawnParameters.HasSpawnCallValue) Then
        .AssetTypeIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.AssetTypeID
      End If

      FILTER_PANEL_DATA.CompositeRepatAssetDecisionID_CACHEITEM = APSV.DataLayer.RepatAssetDecision.Get(Nothing)

      If Not (FILTER_PANEL_DATA.CompositeRepatAssetDecisionID_CACHEITEM.Success) Then
        Throw New ScreenDataException(FILTER_PANEL_DATA.CompositeRepatAssetDecisionID_CACHEITEM, False, False)
      End If

      .CompositeRepatAssetDecisionIDFilterComboBox.Initialize(
            FILTER_PANEL_DATA.CompositeRepatAssetDecisionID_CACHEITEM.Data,
            DAL.Silos.RepatAssetDecision.Fields.REPATASSETDECISIONID,
            DAL.Silos.RepatAssetDecision.Fields.REPATASSETDECISIONNAME)

      If Not (_cfg.IsInitialised) AndAlso (_cfg.SpawnParameters.HasSpawnCallValue) Then
        .CompositeRepatAssetDecisionIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.CompositeRepatAssetDecisionID
      End If

      FILTER_PANEL_DATA.CompositeRepatAssetDecisionByUID_CACHEITEM = APSV.DataLayer.DBUser_SimpleList.Get(
          True,
          Nothing,
          True,
          False
      )

      If Not (FILTER_PANEL_DATA.CompositeRepatAssetDecisionByUID_CACHEITEM.Success) Then
        Throw New ScreenDataException(FILTER_PANEL_DATA.CompositeRepatAssetDecisionByUID_CACHEITEM, False, False)
      End If

      .CompositeRepatAssetDecisionByUIDFilterComboBox.Initialize(
            FILTER_PANEL_DATA.CompositeRepatAssetDecisionByUID_CACHEITEM.Data,
            DAL.Silos.DBUser_SimpleList.Fields.DBUSERID,
            DAL.Silos.DBUser_SimpleList.Fields.USERINITIALS)

      If Not (_cfg.IsInitialised) AndAlso (_cfg.SpawnParameters.HasSpawnCallValue) Then
        .CompositeRepatAssetDecisionByUIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.CompositeRepatAssetDecisionByUID
      End If

      If Not (_cfg.IsInitialised) AndAlso (_cfg.SpawnParameters.HasSpawnCallValue) Then
        .CompositeRepatAssetDecisionDateFilterDatePicker.Value = _cfg.SpawnParameters.CompositeRepatAssetDecisionDate
      End If

      ' On first load the checkbox is either cleared or copied from the spawn parameters, and
      ' these two branches are exclusive.
      If Not (_cfg.IsInitialised) Then
        If Not _cfg.SpawnParameters.HasSpawnCallValue Then
          .IsCompositeLastRepatAssetDecisionFilterCheckBox.IsChecked = False
        End If
        If (_cfg.SpawnParameters.HasSpawnCallValue) Then
          .IsCompositeLastRepatAssetDecisionFilterCheckBox.IsChecked = _cfg.SpawnParameters.IsCompositeLastRepatAssetDecision
        End If
      End If

      FILTER_PANEL_DATA.LocationID_CACHEITEM = APSV.DataLayer.Location.Get(Nothing)

      If Not (FILTER_PANEL_DATA.LocationID_CACHEITEM.Success) Then
        Throw New ScreenDataException(FILTER_PANEL_DATA.LocationID_CACHEITEM, False, False)
      End If

      .LocationIDFilterComboBox.Initialize(
            FILTER_PANEL_DATA.LocationID_CACHEITEM.Data,
            DAL.Silos.Location.Fields.LOCATIONID,
            DAL.Silos.Location.Fields.LOCATIONNAME)

      ' Without spawn values, the location is taken from the shared auto-populate helper. The
      ' current selection is then written back to the helper. With spawn values the location was
      ' cleared above, so the helper is set to Nothing.
      If Not (_cfg.IsInitialised) Then

        If Not (_cfg.SpawnParameters.HasSpawnCallValue) Then
          .LocationIDFilterComboBox.SelectedValue = Helpers.FilterAutoPopulateHelper.LocationID
        End If

        Helpers.FilterAutoPopulateHelper.LocationID = .LocationIDFilterComboBox.SelectedValue

      End If

      FILTER_PANEL_DATA.AssetStatusID_CACHEITEM = APSV.DataLayer.AssetStatus.Get(
        Nothing,
        False,
        False,
        False,
        True,
        False,
        False,
        False
      )

      If Not (FILTER_PANEL_DATA.AssetStatusID_CACHEITEM.Success) Then
        Throw New ScreenDataException(FILTER_PANEL_DATA.AssetStatusID_CACHEITEM, False, False)
      End If

      .AssetStatusIDFilterComboBox.Initialize(
            FILTER_PANEL_DATA.AssetStatusID_CACHEITEM.Data,
            DAL.Silos.AssetStatus.Fields.ASSETSTATUSID,
            DAL.Silos.AssetStatus.Fields.ASSETSTATUSNAME)

      ' The asset model list is filtered by asset type, which is why asset type is bound earlier.
      ' With no type selected, the model is cleared and disabled.
      If (.AssetTypeIDFilterComboBox.SelectedValue).HasValue Then

        FILTER_PANEL_DATA.AssetModelID_CACHEITEM = APSV.DataLayer.AssetModel_SimpleList.Get(
          Nothing,
          .AssetTypeIDFilterComboBox.SelectedValue,
          False
        )

        If Not (FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Success) Then
          Throw New ScreenDataException(FILTER_PANEL_DATA.AssetModelID_CACHEITEM, False, False)
        End If

        .AssetModelIDFilterComboBox.Initialize(
          FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Data,
          DAL.Silos.AssetModel_SimpleList.Fields.ASSETMODELID,
          DAL.Silos.AssetModel_SimpleList.Fields.ASSETMODELNAME)

        If Not (_cfg.IsInitialised) AndAlso (_cfg.SpawnParameters.HasSpawnCallValue) Then
          .AssetModelIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.AssetModelID
        End If

        ' The dependency permission is set in both branches, so the model combo's state always
        ' follows the type selection.
        .AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly

      Else

        .AssetModelIDFilterComboBox.SelectedValue = Nothing
        .AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled

      End If

      ' Validation runs after events are turned back on, and it decides whether the filter button
      ' is ReadOnly or hidden.
      WFSV.IsSuppressEvents = False

      If _cfg.DataBinder.Filters_IsValid Then
        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
      Else
        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
      End If

    End With

  End Sub

#End Region 'Filter

  ''' <summary>
  ''' Is false when the decision date lies outside the picker's MinValue to MaxValue range, or when
  ''' no filter is set. A date outside the range returns before Filters_IsSelected runs, so the
  ''' validation label is left unchanged.
  ''' </summary>
  Public Function Filters_IsValid() As Boolean

    With _cfg.Fields

      If (.CompositeRepatAssetDecisionDateFilterDatePicker.Value) IsNot Nothing AndAlso (.CompositeRepatAssetDecisionDateFilterDatePicker.Value) < .CompositeRepatAssetDecisionDateFilterDatePicker.MinValue Then
        Return False
      Else

        If (.CompositeRepatAssetDecisionDateFilterDatePicker.Value) IsNot Nothing AndAlso (.CompositeRepatAssetDecisionDateFilterDatePicker.Value) > .CompositeRepatAssetDecisionDateFilterDatePicker.MaxValue Then
          Return False
        End If

      End If

      ' This call also updates the validation label as a side effect.
      If Not (Filters_IsSelected) Then
        Return False
      End If

      Return True

    End With

  End Function

  ''' <summary>
  ''' Returns true as soon as any one filter has a value, checking them in a fixed order. The
  ''' validation message is set only when every filter is empty.
  ''' </summary>
  Public Function Filters_IsSelected() As Boolean

    With _cfg.Fields

      ' The label is cleared first so that an earlier warning disappears once any filter is set.
      .Filter_ValidationLabel.Caption = ""

      If (.OwnerClientIDFilterComboBox.SelectedValue).HasValue Then
        Return True
      ElseIf (.AssetTypeIDFilterComboBox.SelectedValue).HasValue Then
        Return True
      ElseIf (.CompositeRepatAssetDecisionIDFilterComboBox.SelectedValue).HasValue Then
        Return True
      ElseIf (.CompositeRepatAssetDecisionByUIDFilterComboBox.SelectedValue).HasValue Then
        Return True
      ElseIf (.CompositeRepatAssetDecisionDateFilterDatePicker.Value).HasValue Then
        Return True
      ElseIf (.IsCompositeLastRepatAssetDecisionFilterCheckBox.IsChecked).GetValueOrDefault() Then
        Return True
      ElseIf (.AssetModelIDFilterComboBox.SelectedValue).HasValue Then
        Return True
      ElseIf (.LocationIDFilterComboBox.SelectedValue).HasValue Then
        Return True
      ElseIf (.AssetStatusIDFilterComboBox.SelectedValue).HasValue Then
        Return True
      ElseIf .AssetSerialNoFilterTextBox.Value IsNot Nothing Then
        Return True
      Else
        ' Reached only when none of the ten filters has a value.
        .Filter_ValidationLabel.Caption = "Please select at least one filter"
        Return False
      End If

    End With

  End Function

#End Region ' METHODS


End Class

End Namespace
