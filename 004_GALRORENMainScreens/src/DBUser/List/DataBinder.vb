Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Namespace DBUser.List
''' <summary>
''' Loads the users grid and the filter panel (written after ErrorLog.List's binder).
''' </summary>
Public Class DataBinder

  Private ReadOnly _cfg As Configuration

  Sub New(ByVal configuration As Configuration)
    _cfg = configuration
  End Sub

  Public Property IsDirty As Boolean = False


  Public Sub Refresh_Grid()
    With _cfg.Fields
      Try
        ' Filter values are passed by position, so their order must match the parameters of Get.
        Grid_DATA.CacheItem = DataLayer.DBUser_List.Get(
          CStr(.DBSearchTextFilterTextBox.Value),
          .IsNotSystemFilter,
          .UserRoleIDFilterComboBox.SelectedValue,
          .IsCompositeActiveFilterCheckBox.IsChecked.GetValueOrDefault,
          .IsUseCase4AuthorisedFilterCheckBox.IsChecked.GetValueOrDefault)

        If Grid_DATA.CacheItem.Success = False Then Throw New ScreenDataException(Grid_DATA.CacheItem, False, False)

        .Grid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled

        Dim dttm = Grid_DATA.CacheItem.Data

        ' Columns added to a table that already holds rows take their DefaultValue, so every
        ' loaded row starts valid, not deleted, unchanged and without error. They must exist
        ' before the error merge below, or the copied item arrays would not fit.
        dttm.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {
          .DefaultValue = True})
        dttm.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {
          .DefaultValue = False})
        dttm.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {
            .DefaultValue = False})

        dttm.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {
          .DefaultValue = False})
        dttm.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {
          .DefaultValue = ""})

        'Inject error row records into data
        If Not .Grid.ErrorData Is Nothing Then

          Dim RowsRejected = New List(Of String)

          For Each row As DataRow In .Grid.ErrorData.Rows
            ' Lookup row on UI...
            Dim AuditID As Integer? = row.Field(Of Integer?)(Fields.Grid_Columns.DBUserID.ColumnName)
            If AuditID.HasValue Then

              ' check UI grid to see if it is still there
              Dim UIRows = (From uirow As DataRow In dttm.Rows Where uirow.Field(Of Integer?)(Fields.Grid_Columns.DBUserID.ColumnName) = AuditID).Select(Function(uirow) uirow)

              ' is it still in the grid? (could have been changed/deleted by another user)
              If Not UIRows.Any Then
                Dim errorText As String = row.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                ' The rejected entry keeps only the error text from its first "*" onward.
                RowsRejected.Add($"{Fields.Grid_Columns.DBUserID.ColumnName}: {AuditID}{vbCrLf}{If(errorText.Substring(errorText.IndexOf("*"c)) & vbCrLf, "")}")
              Else
                ' The error row's values are copied by position, so its columns must line up one
                ' for one with this table, including the five status columns added above.
                dttm.Rows(dttm.Rows.IndexOf(UIRows.ElementAtOrDefault(0))).ItemArray = row.ItemArray ' hmmm.... This is interesting. The Public Row definition messes with the column order if you attempt to replace row.. just change the values...
              End If
            Else
              ' insert a new row in
              Dim newRow As DataRow = dttm.NewRow
              newRow.ItemArray = row.ItemArray
              ' Error rows without an ID were never saved, so they are always put back, at the top
              ' of the grid.
              dttm.Rows.InsertAt(newRow, 0)
            End If
          Next

          ' Notify user any rows may not be visible on the merged Grid
          If RowsRejected.Count > 0 Then
            MessageBoxHelper.ShowOK(
              $"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, RowsRejected.ToArray)}",
              False)
          End If

          ' At least one error row reached the grid, so the error button column is shown, though
          ' disabled. When every error row was rejected it stays hidden.
          If .Grid.ErrorData.Rows.Count > RowsRejected.Count Then
            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
          Else
            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
          End If
          ' Merged error rows are unsaved edits back on the grid, so the grid counts as dirty.
          .Grid.IsDirty = True
        Else
          Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
          .Grid.IsDirty = False
        End If

        ' Cleared so a later refresh does not merge the same errors again.
        .Grid.ErrorData = Nothing ' reset error structure
        .Grid.RefreshGrid(dttm, Nothing)

        .Grid.ControlPermissions.ApplyPermissionType()

      Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        ' Runs after either catch, so any failure while loading ends in the critical error
        ' handling.
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End With
  End Sub

  Public Sub RefreshMainFilters()
    With _cfg.Fields

      ' set defaults on FIRST LOAD initialisation 
      WFSV.IsSuppressEvents = True

      ' On first load every filter is cleared before defaults apply.
      ' On first entry the list shows the active users of every role but the system ones.
      If Not _cfg.IsInitialised Then
        .UserRoleIDFilterComboBox.SelectedValue = Nothing
        .DBSearchTextFilterTextBox.Value = Nothing
        .IsCompositeActiveFilterCheckBox.IsChecked = True
        .IsUseCase4AuthorisedFilterCheckBox.IsChecked = False
        .IsNotSystemFilter = True
      End If

      FILTER_PANEL_DATA.UserRoleID_CACHEITEM = DataLayer.DBUserRole.Get()
      If FILTER_PANEL_DATA.UserRoleID_CACHEITEM.Success = False Then Throw New ScreenDataException(FILTER_PANEL_DATA.UserRoleID_CACHEITEM, False, False)
      .UserRoleIDFilterComboBox.Initialize(
        FILTER_PANEL_DATA.UserRoleID_CACHEITEM.Data,
        DAL.Silos.DBUserRole.Fields.USERROLEID,
        DAL.Silos.DBUserRole.Fields.USERROLENAME)
      ' Opened from User Roles' "Users >>", the list shows that role's users.
      If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then .UserRoleIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.UserRoleID

      WFSV.IsSuppressEvents = False

      ' set filter button (if filters are valid)
      If _cfg.DataBinder.Filters_IsValid Then
        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
      Else
        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
      End If

    End With
  End Sub

  Public Function Filters_IsValid() As Boolean
    ' Every filter may be left empty.
    Return True
  End Function

End Class
End Namespace
