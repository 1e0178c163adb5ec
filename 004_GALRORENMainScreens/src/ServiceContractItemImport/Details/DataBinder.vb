' Binds one service contract's details and its two import-item grids into the screen fields held
' by the shared configuration. RefreshControls calls LoadScreenData to cache the contract row in
' SCREENDATA and then copies its columns into the fields, with events suppressed while it does so.
' Each grid refresh loads its items for the current ServiceContractID and adds working columns. It
' merges any ErrorData left by a failed update and then redraws and sets permissions.
' ServiceContractID must already be set, so RefreshControls runs before the grid refreshes and
' before GetScreenSubTitle.
Imports SilosData = GALROREN.Common.DAL.Silos
Imports GALROREN.Common
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings

Namespace ServiceContractItemImport.Details
Public Class DataBinder
#Region "Declarations"
  ''' <summary>
  ''' The screen configuration shared with other screen code; it supplies Fields, SpawnParameters
  ''' and the abort-and-close state that every method here reads or sets.
  ''' </summary>
  Private ReadOnly _cfg As Configuration
#End Region

#Region "Properties"

  ''' <summary>
  ''' Cleared in the constructor and at the end of RefreshControls; nothing in this class sets it to
  ''' True.
  ''' </summary>
  Public Property IsDirty As Boolean = False

#End Region

#Region "Constructor"
  Public Sub New(ByVal configuration As Configuration)
    _cfg = configuration
    Me.IsDirty = False
  End Sub
#End Region

#Region "Methods"
  ''' <summary>
  ''' Loads the contract into SCREENDATA.CacheItem, or sets the cache to Nothing when no ID is set,
  ''' so later reads can tell which case applies. It has no Try block, so a ScreenDataException goes
  ''' straight to the caller.
  ''' </summary>
  Private Sub LoadScreenData()
    With _cfg.Fields
      If .ServiceContractID.HasValue Then
        Dim cacheItem = Helpers.APSV.DataLayer.ServiceContract.Get(.ServiceContractID)
        If Not cacheItem.Success Then
          Throw New Structures.ScreenDataException(cacheItem)
        ElseIf Not cacheItem.IsSingleRow Then
          Throw New Structures.ScreenDataException(cacheItem, True)
        End If
        SCREENDATA.CacheItem = cacheItem
      Else
        SCREENDATA.CacheItem = Nothing
      End If
    End With
  End Sub
  Public Sub RefreshControls()
    With _cfg.Fields
      ' Event suppression stops the field assignments below from firing change handlers while
      ' values are half-loaded; it is switched back off on both exit paths.
      WFSV.IsSuppressEvents = True

      If Not _cfg.IsInitialised Then 'Coming from a grid and already initialised
        .ClientID = Nothing
        .HasInvalidImport = False
        .HasNoServiceContractItemImport = False
        .HasServiceContractItemImport_Remove = False
        .HasValidImport = False
        .ServiceContractFullName = Nothing
        .ServiceContractID = Nothing
        ' The ID is cleared and then taken from the spawn parameters, so a Nothing spawn ID leaves
        ' the screen with no contract and the grids hidden.
        .ServiceContractID = _cfg.SpawnParameters.ServiceContractID
      End If

      LoadScreenData()

      ' If the abort flag was set elsewhere, field population is skipped, but events are still
      ' restored before leaving.
      If _cfg.IsAbortAndClose Then
        WFSV.IsSuppressEvents = False
        Exit Sub
      End If

      ' Each read is guarded by the ID because CacheItem is Nothing when there is no contract;
      ' without a contract the fields keep their earlier values.
      If .ServiceContractID.HasValue _
        Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(SilosData.ServiceContract.Fields.CLIENTID)
      If .ServiceContractID.HasValue _
        Then .HasInvalidImport = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(SilosData.ServiceContract.Fields.HASINVALIDIMPORT)
      If .ServiceContractID.HasValue _
        Then .HasNoServiceContractItemImport = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(SilosData.ServiceContract.Fields.HASNOSERVICECONTRACTITEMIMPORT)
      If .ServiceContractID.HasValue _
        Then .HasServiceContractItemImport_Remove = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(SilosData.ServiceContract.Fields.HASSERVICECONTRACTITEMIMPORT_REMOVE)
      If .ServiceContractID.HasValue _
        Then .HasValidImport = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(SilosData.ServiceContract.Fields.HASVALIDIMPORT)
      If .ServiceContractID.HasValue _
        Then .ServiceContractFullName = SCREENDATA.CacheItem.GetSingleValue(Of String)(SilosData.ServiceContract.Fields.SERVICECONTRACTFULLNAME)

      WFSV.IsSuppressEvents = False
      ' The fields now match stored data, so the screen starts clean.
      Me.IsDirty = False
    End With
  End Sub
  Public Sub SetControlInitialValues()
  End Sub
  Public Sub Refresh_ServiceContractItem_ValidImportGrid()

    With _cfg.Fields
      Try
        'Load ServiceContractItem_ValidImport grid
        If .ServiceContractID.HasValue Then

          ' The returned DataTable becomes both the cache and the grid source, so the columns
          ' added below also live in the cached table.
          ServiceContractItem_ValidImportGrid_DATA.CacheItem = Helpers.APSV.DataLayer.ServiceContractItem_ValidImport.Get(.ServiceContractID)
          If Not ServiceContractItem_ValidImportGrid_DATA.CacheItem.Success Then
            Throw New Structures.ScreenDataException(ServiceContractItem_ValidImportGrid_DATA.CacheItem)
          End If
          .ServiceContractItem_ValidImportGrid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.FULL_ACCESS

          Dim grid = ServiceContractItem_ValidImportGrid_DATA.CacheItem.Data
          ' These working columns are added after loading, and adding a column with a DefaultValue
          ' fills existing rows with it. Every loaded row therefore starts valid, not deleted,
          ' unchanged and error-free, with empty error text.
          grid.Columns.Add(New DataColumn(Fields.ServiceContractItem_ValidImportGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
          grid.Columns.Add(New DataColumn(Fields.ServiceContractItem_ValidImportGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          grid.Columns.Add(New DataColumn(Fields.ServiceContractItem_ValidImportGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          grid.Columns.Add(New DataColumn(Fields.ServiceContractItem_ValidImportGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          grid.Columns.Add(New DataColumn(Fields.ServiceContractItem_ValidImportGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

          ' ErrorData is only non-Nothing after a save returned errors; its rows are merged back
          ' so the user sees the edits and messages.
          If .ServiceContractItem_ValidImportGrid.ErrorData IsNot Nothing Then

            'If this is an update then show any returned errors on the grid
            Dim rowErrors As New List(Of String)

            For Each item As DataRow In .ServiceContractItem_ValidImportGrid.ErrorData.Rows

              ' Field(Of Integer?) gives Nothing for DBNull, which separates rows never saved (no
              ' key) from rows that already exist.
              Dim gridKeyItemID = item.Field(Of Integer?)(Fields.ServiceContractItem_ValidImportGrid_Columns.ImportItemID.ColumnName)

              If gridKeyItemID IsNot Nothing Then
                '*** The following function is semantically the same as .GetScreenGridRow but needed for Linq
                Dim gridRow = (From row As DataRow In grid.Rows Where row.Field(Of Integer?)(Fields.ServiceContractItem_ValidImportGrid_Columns.ImportItemID.ColumnName) = gridKeyItemID Select row)
                ' No loaded row has this key, so the error cannot be placed on the grid and is
                ' collected for the message instead.
                If Not gridRow.Any Then
                  Dim errorText = item.Field(Of String)(Fields.ServiceContractItem_ValidImportGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                  rowErrors.Add($"{Fields.ServiceContractItem_ValidImportGrid_Columns.ImportItemID.ColumnName}: {gridKeyItemID}{vbCrLf}{errorText.Substring(errorText.IndexOf("*"c)) & vbCrLf}")
                Else
                  ' Overwrites the first matching row wholesale; this depends on ErrorData having
                  ' the same column order as grid, including the five added columns.
                  grid.Rows(grid.Rows.IndexOf(gridRow(0))).ItemArray = item.ItemArray
                End If
              Else
                Dim addRow = grid.NewRow()
                addRow.ItemArray = item.ItemArray
                ' Unkeyed rows are put back at the top, so they still count as shown errors.
                grid.Rows.InsertAt(addRow, 0)
              End If

            Next
            If rowErrors.Count > 0 Then
              MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, rowErrors.ToArray)}", False)
            End If

            ' The error button shows only if at least one error row landed on the grid. For
            ' example, with 3 error rows and 1 unmatched, 3 > 1 gives DEFAULT; with 2 rows and
            ' both unmatched, 2 > 2 fails and gives HIDE.
            If .ServiceContractItem_ValidImportGrid.ErrorData.Rows.Count > rowErrors.Count Then
              Fields.ServiceContractItem_ValidImportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.DEFAULT
            Else
              Fields.ServiceContractItem_ValidImportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.HIDE
            End If
            ' The grid now holds unsaved edits from the failed update, so it is marked dirty; with
            ' no errors it is clean.
            .ServiceContractItem_ValidImportGrid.IsDirty = True
          Else
            Fields.ServiceContractItem_ValidImportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.HIDE
            .ServiceContractItem_ValidImportGrid.IsDirty = False
          End If

          ' Clearing ErrorData stops the same errors from being merged again on the next refresh.
          .ServiceContractItem_ValidImportGrid.ErrorData = Nothing
          .ServiceContractItem_ValidImportGrid.RefreshGrid(grid)
          .ServiceContractItem_ValidImportGrid.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.FULL_ACCESS

        Else
          ' With no contract the grid is hidden rather than loaded; ApplyPermissionType below runs
          ' in both branches so the chosen state takes effect.
          .ServiceContractItem_ValidImportGrid.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.HIDE
        End If
        .ServiceContractItem_ValidImportGrid.ControlPermissions.ApplyPermissionType()

      Catch EX As Structures.ScreenDataException
        ' Data failures carry extra parameter and user-message text into the abort state; any
        ' other exception is recorded as it is.
        _cfg.SetAbortAndClose(EX, EX.Message, EX.ParameterText, EX.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        ' The check runs in Finally, so it also fires when the abort flag was already set before
        ' this method ran, not only after a caught exception.
        If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
      End Try

    End With
  End Sub
  ''' <summary>
  ''' Mirrors Refresh_ServiceContractItem_ValidImportGrid step for step, using the invalid-import
  ''' data layer, cache and column definitions; a change to the merge or permission logic in one
  ''' usually needs the same change here.
  ''' </summary>
  Public Sub Refresh_ServiceContractItem_InvalidImportGrid()

    With _cfg.Fields
      Try
        'Load ServiceContractItem_InvalidImport grid
        If .ServiceContractID.HasValue Then

          ServiceContractItem_InvalidImportGrid_DATA.CacheItem = Helpers.APSV.DataLayer.ServiceContractItem_InvalidImport.Get(.ServiceContractID)
          If Not ServiceContractItem_InvalidImportGrid_DATA.CacheItem.Success Then
            Throw New Structures.ScreenDataException(ServiceContractItem_InvalidImportGrid_DATA.CacheItem)
          End If
          .ServiceContractItem_InvalidImportGrid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.FULL_ACCESS

          Dim grid = ServiceContractItem_InvalidImportGrid_DATA.CacheItem.Data
          grid.Columns.Add(New DataColumn(Fields.ServiceContractItem_InvalidImportGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
          grid.Columns.Add(New DataColumn(Fields.ServiceContractItem_InvalidImportGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          grid.Columns.Add(New DataColumn(Fields.ServiceContractItem_InvalidImportGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          grid.Columns.Add(New DataColumn(Fields.ServiceContractItem_InvalidImportGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          ' As in the valid grid, existing rows take these defaults when each column is added.
          grid.Columns.Add(New DataColumn(Fields.ServiceContractItem_InvalidImportGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

          If .ServiceContractItem_InvalidImportGrid.ErrorData IsNot Nothing Then

            'If this is an update then show any returned errors on the grid
            Dim rowErrors As New List(Of String)

            For Each item As DataRow In .ServiceContractItem_InvalidImportGrid.ErrorData.Rows

              Dim gridKeyItemID = item.Field(Of Integer?)(Fields.ServiceContractItem_InvalidImportGrid_Columns.ImportItemID.ColumnName)

              If gridKeyItemID IsNot Nothing Then
                '*** The following function is semantically the same as .GetScreenGridRow but needed for Linq
                Dim gridRow = (From row As DataRow In grid.Rows Where row.Field(Of Integer?)(Fields.ServiceContractItem_InvalidImportGrid_Columns.ImportItemID.ColumnName) = gridKeyItemID Select row)
                If Not gridRow.Any Then
                  Dim errorText = item.Field(Of String)(Fields.ServiceContractItem_InvalidImportGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                  rowErrors.Add($"{Fields.ServiceContractItem_InvalidImportGrid_Columns.ImportItemID.ColumnName}: {gridKeyItemID}{vbCrLf}{errorText.Substring(errorText.IndexOf("*"c)) & vbCrLf}")
                Else
                  grid.Rows(grid.Rows.IndexOf(gridRow(0))).ItemArray = item.ItemArray
                End If
              Else
                Dim addRow = grid.NewRow()
                addRow.ItemArray = item.ItemArray
                grid.Rows.InsertAt(addRow, 0)
              End If

            Next
            If rowErrors.Count > 0 Then
              MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, rowErrors.ToArray)}", False)
            End If

            ' Same rule as the valid grid: the error button shows only when more error rows exist
            ' than could not be placed.
            If .ServiceContractItem_InvalidImportGrid.ErrorData.Rows.Count > rowErrors.Count Then
              Fields.ServiceContractItem_InvalidImportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.DEFAULT
            Else
              Fields.ServiceContractItem_InvalidImportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.HIDE
            End If
            .ServiceContractItem_InvalidImportGrid.IsDirty = True
          Else
            Fields.ServiceContractItem_InvalidImportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.HIDE
            .ServiceContractItem_InvalidImportGrid.IsDirty = False
          End If

          .ServiceContractItem_InvalidImportGrid.ErrorData = Nothing
          .ServiceContractItem_InvalidImportGrid.RefreshGrid(grid)
          .ServiceContractItem_InvalidImportGrid.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.FULL_ACCESS

        Else
          .ServiceContractItem_InvalidImportGrid.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.HIDE
        End If
        .ServiceContractItem_InvalidImportGrid.ControlPermissions.ApplyPermissionType()

      Catch EX As Structures.ScreenDataException
        _cfg.SetAbortAndClose(EX, EX.Message, EX.ParameterText, EX.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
      End Try

    End With
  End Sub
  ''' <summary>
  ''' Returns Nothing until RefreshControls has loaded a contract, and whenever no ServiceContractID
  ''' is set.
  ''' </summary>
  Public Function GetScreenSubTitle() As String
    Return (_cfg.Fields.ServiceContractFullName)
  End Function
#End Region

End Class
End Namespace
