' Loads one RepatAssetAction record and its four related grids into the screen fields held by the
' shared configuration. It also writes the record, file deletions and new file uploads back
' through the data layer. RefreshControls fetches the record into SCREENDATA and copies its values
' into the fields, so it must run before GetScreenSubTitle or SaveFile rely on those fields. Each
' Refresh_ grid method fetches its rows, adds bookkeeping columns and merges back any error rows
' left by an earlier save, such as the failed deletions recorded by RepatAssetActionFileGrid_Save.
' Main_Save stores the key returned on success, which the grid refreshes and SaveFile then use as
' their key.
Imports RalnoRo.WinForms.JobBase
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures


Namespace RepatAssetAction.Details


''' <summary>
''' Holds no record data of its own: every value it reads or writes lives in the configuration's
''' Fields or in the cache items, so several instances built on one configuration would see the same
''' state.
''' </summary>
Public Class DataBinder

  ''' <summary>
  ''' Supplies the screen fields, the spawn parameters, the initialised flag and the abort-and-close
  ''' state that every method here reads or changes.
  ''' </summary>
  Private ReadOnly _cfg As Configuration
  ''' <summary>
  ''' Cleared on construction, at the end of a full RefreshControls and after a successful
  ''' Main_Save, so it is false right after any load or save that completes.
  ''' </summary>
  Public Property IsDirty As Boolean = False

  Sub New(ByVal configuration As Configuration)
    _cfg = configuration
    IsDirty = False
  End Sub

  ''' <summary>
  ''' Fills SCREENDATA.CacheItem with the single record for the current key, or clears it when there
  ''' is no key, so the GetSingleValue calls in RefreshControls always read the row for the current
  ''' key.
  ''' </summary>
  Private Sub LoadScreenData()

    With _cfg.Fields

      If .RepatAssetActionID IsNot Nothing Then
        Dim result = APSV.DataLayer.RepatAssetAction.Get(.RepatAssetActionID)
        ' A failed fetch and a fetch that did not return exactly one row raise the same exception
        ' type but with different flags, so callers can tell the two cases apart.
        If Not result.Success Then Throw New ScreenDataException(result, False, False)
        If Not result.IsSingleRow Then Throw New ScreenDataException(result, True, False)
        SCREENDATA.CacheItem = result
      Else
        ' Clearing the cache for a new record means no values from a record shown earlier can
        ' survive; RefreshControls only reads the cache when a key is present.
        SCREENDATA.CacheItem = Nothing
      End If

    End With

  End Sub

  ''' <summary>
  ''' Resets the fields on the first load, fetches the record, then copies each stored value into
  ''' its field; a field is only overwritten from the cache when a key exists, so a new record keeps
  ''' the reset values.
  ''' </summary>
  Public Sub RefreshControls()

    With _cfg.Fields

      ' The suppression flag stays raised while the fields are assigned below; it is lowered again
      ' both on the early abort exit and at the normal end.
      WFSV.IsSuppressEvents = True

      ' Only on the first load are the fields blanked and the key taken from the spawn parameters;
      ' later refreshes keep the current key, including one stored by Main_Save.
      If Not _cfg.IsInitialised Then
        .ClaimOwnershipYNAnswer_IsNo = False
        .ClaimOwnershipYNAnswer_IsYes = False
        .ClaimOwnershipYNAnswerID = Nothing
        .FileSubTypeID = Nothing
        .ActionTextTextBox.Value = Nothing
        .ClaimOwnershipYNAnswerNameTextBox.Value = Nothing
        .CommitedTextTextBox.Value = Nothing
        .OwnerClientNameTextBox.Value = Nothing
        .HasRepatAssetActionImport_InvalidImport = False
        .HasRepatAssetActionImport_ValidImport = False
        .OwnerClientID = Nothing
        .RepatAssetActionID = Nothing
        .RepatAssetActionID = _cfg.SpawnParameters.RepatAssetActionID
      End If

      ' Fetching must follow the key assignment above, because LoadScreenData chooses between
      ' loading and clearing the cache by whether that key is set.
      LoadScreenData()
      ' Stops before any cached value is read when the configuration has already been flagged to
      ' abort.
      If _cfg.IsAbortAndClose Then
        WFSV.IsSuppressEvents = False
        Exit Sub
      End If

      If .RepatAssetActionID IsNot Nothing Then .ClaimOwnershipYNAnswer_IsNo = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.RepatAssetAction.Fields.CLAIMOWNERSHIPYNANSWER_ISNO, True)
      ' For a new record on first load the flag defaults to False; on later refreshes with no key
      ' it keeps whatever the user set.
      If .RepatAssetActionID Is Nothing AndAlso Not _cfg.IsInitialised Then .ClaimOwnershipYNAnswer_IsNo = False
      If .RepatAssetActionID IsNot Nothing Then .ClaimOwnershipYNAnswer_IsYes = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.RepatAssetAction.Fields.CLAIMOWNERSHIPYNANSWER_ISYES, True)
      ' If(x, False) treats a missing value as False, so the asterisk is added to the caption only
      ' when the answer is explicitly Yes.
      If If(.ClaimOwnershipYNAnswer_IsYes, False) Then
        .ActionTextTextBox_Label.Caption = "Action Text: *"
      Else
        .ActionTextTextBox_Label.Caption = "Action Text: "
      End If
      If .RepatAssetActionID IsNot Nothing Then .ClaimOwnershipYNAnswerID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.RepatAssetAction.Fields.CLAIMOWNERSHIPYNANSWERID, True)
      ' Taken together with the next line, the file subtype is set on every first load whether or
      ' not a key exists, and left alone on later refreshes; SaveFile reads it with .Value, so it
      ' must be set before files are uploaded.
      If .RepatAssetActionID IsNot Nothing AndAlso Not _cfg.IsInitialised Then .FileSubTypeID = CInt(Common.DAL.Constants.Enums.FileSubType.RepatAssetAction)
      If .RepatAssetActionID Is Nothing AndAlso Not _cfg.IsInitialised Then .FileSubTypeID = CInt(Common.DAL.Constants.Enums.FileSubType.RepatAssetAction)
      If .RepatAssetActionID IsNot Nothing Then .ActionTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.RepatAssetAction.Fields.ACTIONTEXT, True)
      If .RepatAssetActionID IsNot Nothing Then .ClaimOwnershipYNAnswerNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.RepatAssetAction.Fields.CLAIMOWNERSHIPYNANSWERNAME, True)
      If .RepatAssetActionID IsNot Nothing Then .CommitedTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.RepatAssetAction.Fields.COMMITEDTEXT, True)
      If .RepatAssetActionID IsNot Nothing Then .OwnerClientNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.RepatAssetAction.Fields.OWNERCLIENTNAME, True)
      If .RepatAssetActionID IsNot Nothing Then .HasRepatAssetActionImport_InvalidImport = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.RepatAssetAction.Fields.HASREPATASSETACTIONIMPORT_INVALIDIMPORT, True)
      If .RepatAssetActionID IsNot Nothing Then .HasRepatAssetActionImport_ValidImport = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.RepatAssetAction.Fields.HASREPATASSETACTIONIMPORT_VALIDIMPORT, True)
      If .RepatAssetActionID IsNot Nothing Then .OwnerClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.RepatAssetAction.Fields.OWNERCLIENTID, True)

      WFSV.IsSuppressEvents = False
      ' Assigning the fields above counts as loading, not editing, so the dirty flag is cleared
      ' only after all of them are filled.
      IsDirty = False

    End With

  End Sub

  Public Sub SetControlInitialValues()

    With _cfg.Fields

    End With

  End Sub

  ''' <summary>
  ''' Reloads the file grid for the current key. Error rows kept from the last save are laid over
  ''' the fresh rows, so a user sees which deletions failed. Any exception marks the configuration
  ''' to abort, and the screen is then reported as a critical error.
  ''' </summary>
  Public Sub Refresh_RepatAssetActionFileGrid()
  
    Try
      With _cfg.Fields
  
        If .RepatAssetActionID IsNot Nothing Then
          ' The whole grid is fetched again on each refresh, so edits not yet saved are replaced,
          ' apart from rows carried back in ErrorData.
          RepatAssetActionFileGrid_DATA.CacheItem = APSV.DataLayer.RepatAssetActionFile.Get(.RepatAssetActionID)
          If Not RepatAssetActionFileGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(RepatAssetActionFileGrid_DATA.CacheItem)
  
          .RepatAssetActionFileGrid.ControlPermissions.RuntimePermissionType = PermissionType.Edit
          Dim gridData As DataTable = RepatAssetActionFileGrid_DATA.CacheItem.Data
          ' Each fetched row gets these five columns with defaults: valid, not deleted, unchanged,
          ' no error flag and empty error text. ErrorData is cloned from the grid's data and so
          ' has the same columns, which keeps ItemArray copies below lined up column by column.
          gridData.Columns.Add(New DataColumn(Fields.RepatAssetActionFileGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
          gridData.Columns.Add(New DataColumn(Fields.RepatAssetActionFileGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          gridData.Columns.Add(New DataColumn(Fields.RepatAssetActionFileGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          gridData.Columns.Add(New DataColumn(Fields.RepatAssetActionFileGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          gridData.Columns.Add(New DataColumn(Fields.RepatAssetActionFileGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
          If .RepatAssetActionFileGrid.ErrorData IsNot Nothing Then
            Dim rowMissingErrors As New List(Of String)
            For Each errorRow As DataRow In .RepatAssetActionFileGrid.ErrorData.Rows
              ' The row key decides the merge: a keyed error row replaces the fresh row with the
              ' same key, and a row with no key is added as a new row.
              Dim KeyValue = errorRow.Field(Of Integer?)(Fields.RepatAssetActionFileGrid_Columns.RepatAssetActionFileID.ColumnName)
              If KeyValue IsNot Nothing Then
                Dim filteredRows = gridData.Rows.Cast(Of DataRow)().Where(Function(row) row.Field(Of Integer?)(Fields.RepatAssetActionFileGrid_Columns.RepatAssetActionFileID.ColumnName) = KeyValue).Select(Function(row) row)
                ' A keyed error row whose record is no longer returned cannot be shown; its key
                ' and error text are gathered for a single message after the loop.
                If Not filteredRows.Any Then
                  Dim errorText As String = errorRow.Field(Of String)(Fields.RepatAssetActionFileGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                  ' Only the error text from the first asterisk onward is listed, and a missing
                  ' text gives an empty line. For example, key 42 with text "x *Row in use" adds
                  ' "RepatAssetActionFileID: 42" followed by "*Row in use".
                  rowMissingErrors.Add($"{Fields.RepatAssetActionFileGrid_Columns.RepatAssetActionFileID.ColumnName}: {KeyValue}{vbNewLine}{If(errorText?.Substring(errorText.IndexOf("*"c))?.ToString(), "") & vbNewLine}")
                  Continue For
                End If
                ' Copying the whole ItemArray brings back the error flag, error text and any
                ' edited values saved in the error row, replacing what was just fetched.
                gridData.Rows(gridData.Rows.IndexOf(filteredRows(0))).ItemArray = errorRow.ItemArray
              Else
                Dim errorRowNew = gridData.NewRow()
                errorRowNew.ItemArray = errorRow.ItemArray
                ' Rows without a key are placed at the top, so unsaved rows that failed appear
                ' first; each insert goes to index 0, so the last one processed ends up first.
                gridData.Rows.InsertAt(errorRowNew, 0)
              End If
            Next
            If rowMissingErrors.Count > 0 Then
              MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbNewLine, rowMissingErrors.ToArray)}")
            End If
            ' The error button is shown when at least one error row reached the grid. For example,
            ' 3 error rows with 1 missing gives 3 > 1, so it is shown; 2 rows that are both
            ' missing gives 2 > 2, false, so it is hidden.
            If .RepatAssetActionFileGrid.ErrorData.Rows.Count > rowMissingErrors.Count Then
              Fields.RepatAssetActionFileGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Show
            Else
              Fields.RepatAssetActionFileGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hide
            End If
            ' A grid holding restored error rows is marked dirty, so the next save pass retries
            ' them; without errors the grid starts clean.
            .RepatAssetActionFileGrid.IsDirty = True
          Else
            Fields.RepatAssetActionFileGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hide
            .RepatAssetActionFileGrid.IsDirty = False
          End If
          .RepatAssetActionFileGrid.ErrorData = Nothing  'nb: we reset .RepatAssetActionFileGrid.ErrorData so that (1) it is ready for use again (2) so it won't be kept between repeated refreshes. 
          .RepatAssetActionFileGrid.RefreshGrid(gridData)
          .RepatAssetActionFileGrid.ControlPermissions.DesignPermissionType = PermissionType.Edit
        
        Else
          ' Without a key there is nothing to list, so the grid is hidden; permissions are applied
          ' on both paths just below.
          .RepatAssetActionFileGrid.ControlPermissions.DesignPermissionType = PermissionType.Hide
        End If
        .RepatAssetActionFileGrid.ControlPermissions.ApplyPermissionType()
      End With

    Catch ex As ScreenDataException

      ' Passes the exception's message, parameter text and user message so the abort can report
      ' the failed fetch in detail; any other exception is recorded as it stands.
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

    Catch ex As Exception

      _cfg.SetAbortAndClose(ex)

    Finally

      ' Runs whether or not this call failed, so an abort flag already set before the refresh also
      ' leads to the critical error report.
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

    End Try

  End Sub

  ''' <summary>
  ''' Follows the same fetch, column, error-merge and permission steps as the file grid, keyed on
  ''' SalesOrderLineID and loaded from the sales order line list for the current record.
  ''' </summary>
  Public Sub Refresh_SalesOrderLineGrid()
  
    Try
      With _cfg.Fields
  
        If .RepatAssetActionID IsNot Nothing Then
          SalesOrderLineGrid_DATA.CacheItem = APSV.DataLayer.SalesOrderLine_RepatAssetActionList.Get(.RepatAssetActionID)
          If Not SalesOrderLineGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(SalesOrderLineGrid_DATA.CacheItem)
  
          .SalesOrderLineGrid.ControlPermissions.RuntimePermissionType = PermissionType.Edit
          Dim gridData As DataTable = SalesOrderLineGrid_DATA.CacheItem.Data
          gridData.Columns.Add(New DataColumn(Fields.SalesOrderLineGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
          gridData.Columns.Add(New DataColumn(Fields.SalesOrderLineGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          gridData.Columns.Add(New DataColumn(Fields.SalesOrderLineGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          gridData.Columns.Add(New DataColumn(Fields.SalesOrderLineGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          gridData.Columns.Add(New DataColumn(Fields.SalesOrderLineGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
          If .SalesOrderLineGrid.ErrorData IsNot Nothing Then
            Dim rowMissingErrors As New List(Of String)
            For Each errorRow As DataRow In .SalesOrderLineGrid.ErrorData.Rows
              Dim KeyValue = errorRow.Field(Of Integer?)(Fields.SalesOrderLineGrid_Columns.SalesOrderLineID.ColumnName)
              If KeyValue IsNot Nothing Then
                ' Matches error rows to fresh rows by SalesOrderLineID; an error row whose line is
                ' gone is reported instead of shown.
                Dim filteredRows = gridData.Rows.Cast(Of DataRow)().Where(Function(row) row.Field(Of Integer?)(Fields.SalesOrderLineGrid_Columns.SalesOrderLineID.ColumnName) = KeyValue).Select(Function(row) row)
                If Not filteredRows.Any Then
                  Dim errorText As String = errorRow.Field(Of String)(Fields.SalesOrderLineGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                  rowMissingErrors.Add($"{Fields.SalesOrderLineGrid_Columns.SalesOrderLineID.ColumnName}: {KeyValue}{vbNewLine}{If(errorText?.Substring(errorText.IndexOf("*"c))?.ToString(), "") & vbNewLine}")
                  Continue For
                End If
                gridData.Rows(gridData.Rows.IndexOf(filteredRows(0))).ItemArray = errorRow.ItemArray
              Else
                Dim errorRowNew = gridData.NewRow()
                errorRowNew.ItemArray = errorRow.ItemArray
                gridData.Rows.InsertAt(errorRowNew, 0)
              End If
            Next
            If rowMissingErrors.Count > 0 Then
              MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbNewLine, rowMissingErrors.ToArray)}")
            End If
            If .SalesOrderLineGrid.ErrorData.Rows.Count > rowMissingErrors.Count Then
              Fields.SalesOrderLineGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Show
            Else
              Fields.SalesOrderLineGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hide
            End If
            .SalesOrderLineGrid.IsDirty = True
          Else
            Fields.SalesOrderLineGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hide
            .SalesOrderLineGrid.IsDirty = False
          End If
          .SalesOrderLineGrid.ErrorData = Nothing  'nb: we reset .SalesOrderLineGrid.ErrorData so that (1) it is ready for use again (2) so it won't be kept between repeated refreshes. 
          .SalesOrderLineGrid.RefreshGrid(gridData)
          .SalesOrderLineGrid.ControlPermissions.DesignPermissionType = PermissionType.Edit
        
        Else
          .SalesOrderLineGrid.ControlPermissions.DesignPermissionType = PermissionType.Hide
        End If
        .SalesOrderLineGrid.ControlPermissions.ApplyPermissionType()
      End With

    Catch ex As ScreenDataException

      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

    Catch ex As Exception

      _cfg.SetAbortAndClose(ex)

    Finally

      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

    End Try

  End Sub

  ''' <summary>
  ''' Same refresh steps for the valid import rows of the current record, matching error rows by
  ''' RepatAssetActionImportID.
  ''' </summary>
  Public Sub Refresh_RepatAssetAction_ValidImportGrid()
  
    Try
      With _cfg.Fields
  
        If .RepatAssetActionID IsNot Nothing Then
          RepatAssetAction_ValidImportGrid_DATA.CacheItem = APSV.DataLayer.RepatAssetAction_ValidImport.Get(.RepatAssetActionID)
          If Not RepatAssetAction_ValidImportGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(RepatAssetAction_ValidImportGrid_DATA.CacheItem)
  
          .RepatAssetAction_ValidImportGrid.ControlPermissions.RuntimePermissionType = PermissionType.Edit
          Dim gridData As DataTable = RepatAssetAction_ValidImportGrid_DATA.CacheItem.Data
          gridData.Columns.Add(New DataColumn(Fields.RepatAssetAction_ValidImportGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
          gridData.Columns.Add(New DataColumn(Fields.RepatAssetAction_ValidImportGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          gridData.Columns.Add(New DataColumn(Fields.RepatAssetAction_ValidImportGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          gridData.Columns.Add(New DataColumn(Fields.RepatAssetAction_ValidImportGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          gridData.Columns.Add(New DataColumn(Fields.RepatAssetAction_ValidImportGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
          If .RepatAssetAction_ValidImportGrid.ErrorData IsNot Nothing Then
            Dim rowMissingErrors As New List(Of String)
            For Each errorRow As DataRow In .RepatAssetAction_ValidImportGrid.ErrorData.Rows
              Dim KeyValue = errorRow.Field(Of Integer?)(Fields.RepatAssetAction_ValidImportGrid_Columns.RepatAssetActionImportID.ColumnName)
              If KeyValue IsNot Nothing Then
                Dim filteredRows = gridData.Rows.Cast(Of DataRow)().Where(Function(row) row.Field(Of Integer?)(Fields.RepatAssetAction_ValidImportGrid_Columns.RepatAssetActionImportID.ColumnName) = KeyValue).Select(Function(row) row)
                If Not filteredRows.Any Then
                  Dim errorText As String = errorRow.Field(Of String)(Fields.RepatAssetAction_ValidImportGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                  rowMissingErrors.Add($"{Fields.RepatAssetAction_ValidImportGrid_Columns.RepatAssetActionImportID.ColumnName}: {KeyValue}{vbNewLine}{If(errorText?.Substring(errorText.IndexOf("*"c))?.ToString(), "") & vbNewLine}")
                  Continue For
                End If
                gridData.Rows(gridData.Rows.IndexOf(filteredRows(0))).ItemArray = errorRow.ItemArray
              Else
                Dim errorRowNew = gridData.NewRow()
                errorRowNew.ItemArray = errorRow.ItemArray
                gridData.Rows.InsertAt(errorRowNew, 0)
              End If
            Next
            If rowMissingErrors.Count > 0 Then
              MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbNewLine, rowMissingErrors.ToArray)}")
            End If
            If .RepatAssetAction_ValidImportGrid.ErrorData.Rows.Count > rowMissingErrors.Count Then
              Fields.RepatAssetAction_ValidImportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Show
            Else
              Fields.RepatAssetAction_ValidImportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hide
            End If
            .RepatAssetAction_ValidImportGrid.IsDirty = True
          Else
            Fields.RepatAssetAction_ValidImportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hide
            .RepatAssetAction_ValidImportGrid.IsDirty = False
          End If
          .RepatAssetAction_ValidImportGrid.ErrorData = Nothing  'nb: we reset .RepatAssetAction_ValidImportGrid.ErrorData so that (1) it is ready for use again (2) so it won't be kept between repeated refreshes. 
          .RepatAssetAction_ValidImportGrid.RefreshGrid(gridData)
          .RepatAssetAction_ValidImportGrid.ControlPermissions.DesignPermissionType = PermissionType.Edit
        
        Else
          .RepatAssetAction_ValidImportGrid.ControlPermissions.DesignPermissionType = PermissionType.Hide
        End If
        .RepatAssetAction_ValidImportGrid.ControlPermissions.ApplyPermissionType()
      End With

    Catch ex As ScreenDataException

      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

    Catch ex As Exception

      _cfg.SetAbortAndClose(ex)

    Finally

      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

    End Try

  End Sub

  ''' <summary>
  ''' Same refresh steps for the invalid import rows of the current record, also matching error rows
  ''' by RepatAssetActionImportID.
  ''' </summary>
  Public Sub Refresh_RepatAssetAction_InvalidImportGrid()
  
    Try
      With _cfg.Fields
  
        If .RepatAssetActionID IsNot Nothing Then
          RepatAssetAction_InvalidImportGrid_DATA.CacheItem = APSV.DataLayer.RepatAssetAction_InvalidImport.Get(.RepatAssetActionID)
          If Not RepatAssetAction_InvalidImportGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(RepatAssetAction_InvalidImportGrid_DATA.CacheItem)
  
          .RepatAssetAction_InvalidImportGrid.ControlPermissions.RuntimePermissionType = PermissionType.Edit
          Dim gridData As DataTable = RepatAssetAction_InvalidImportGrid_DATA.CacheItem.Data
          gridData.Columns.Add(New DataColumn(Fields.RepatAssetAction_InvalidImportGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
          gridData.Columns.Add(New DataColumn(Fields.RepatAssetAction_InvalidImportGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          gridData.Columns.Add(New DataColumn(Fields.RepatAssetAction_InvalidImportGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          gridData.Columns.Add(New DataColumn(Fields.RepatAssetAction_InvalidImportGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          gridData.Columns.Add(New DataColumn(Fields.RepatAssetAction_InvalidImportGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
          If .RepatAssetAction_InvalidImportGrid.ErrorData IsNot Nothing Then
            Dim rowMissingErrors As New List(Of String)
            For Each errorRow As DataRow In .RepatAssetAction_InvalidImportGrid.ErrorData.Rows
              Dim KeyValue = errorRow.Field(Of Integer?)(Fields.RepatAssetAction_InvalidImportGrid_Columns.RepatAssetActionImportID.ColumnName)
              If KeyValue IsNot Nothing Then
                ' Matches on RepatAssetActionImportID; a keyed error row whose import row is no
                ' longer returned ends up in the message list.
                Dim filteredRows = gridData.Rows.Cast(Of DataRow)().Where(Function(row) row.Field(Of Integer?)(Fields.RepatAssetAction_InvalidImportGrid_Columns.RepatAssetActionImportID.ColumnName) = KeyValue).Select(Function(row) row)
                If Not filteredRows.Any Then
                  Dim errorText As String = errorRow.Field(Of String)(Fields.RepatAssetAction_InvalidImportGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                  rowMissingErrors.Add($"{Fields.RepatAssetAction_InvalidImportGrid_Columns.RepatAssetActionImportID.ColumnName}: {KeyValue}{vbNewLine}{If(errorText?.Substring(errorText.IndexOf("*"c))?.ToString(), "") & vbNewLine}")
                  Continue For
                End If
                gridData.Rows(gridData.Rows.IndexOf(filteredRows(0))).ItemArray = errorRow.ItemArray
              Else
                Dim errorRowNew = gridData.NewRow()
                errorRowNew.ItemArray = errorRow.ItemArray
                gridData.Rows.InsertAt(errorRowNew, 0)
              End If
            Next
            If rowMissingErrors.Count > 0 Then
              MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbNewLine, rowMissingErrors.ToArray)}")
            End If
            If .RepatAssetAction_InvalidImportGrid.ErrorData.Rows.Count > rowMissingErrors.Count Then
              Fields.RepatAssetAction_InvalidImportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Show
            Else
              Fields.RepatAssetAction_InvalidImportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hide
            End If
            .RepatAssetAction_InvalidImportGrid.IsDirty = True
          Else
            Fields.RepatAssetAction_InvalidImportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hide
            .RepatAssetAction_InvalidImportGrid.IsDirty = False
          End If
          .RepatAssetAction_InvalidImportGrid.ErrorData = Nothing  'nb: we reset .RepatAssetAction_InvalidImportGrid.ErrorData so that (1) it is ready for use again (2) so it won't be kept between repeated refreshes. 
          .RepatAssetAction_InvalidImportGrid.RefreshGrid(gridData)
          .RepatAssetAction_InvalidImportGrid.ControlPermissions.DesignPermissionType = PermissionType.Edit
        
        Else
          .RepatAssetAction_InvalidImportGrid.ControlPermissions.DesignPermissionType = PermissionType.Hide
        End If
        .RepatAssetAction_InvalidImportGrid.ControlPermissions.ApplyPermissionType()
      End With

    Catch ex As ScreenDataException

      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

    Catch ex As Exception

      _cfg.SetAbortAndClose(ex)

    Finally

      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

    End Try

  End Sub

  ''' <summary>
  ''' Reads the owner client name from its text box, so the subtitle is empty until RefreshControls
  ''' has filled it for a saved record.
  ''' </summary>
  Public Function GetScreenSubTitle() As String

    GetScreenSubTitle = _cfg.Fields.OwnerClientNameTextBox.Value
  End Function

  ''' <summary>
  ''' Collects validation messages, shows them all in one box and returns True only when the list is
  ''' empty, letting the caller stop before Main_Save.
  ''' </summary>
  Public Function Main_PreSave() As Boolean
    Dim errMessages As New List(Of String)

    With _cfg.Fields

    End With
    If errMessages.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbNewLine, errMessages), False)
    Return (errMessages.Count = 0)
  End Function

  ''' <summary>
  ''' Saves the action text, owner, key and answer in one call. A key of Nothing is sent for a
  ''' record not yet saved, and the returned key is stored so later grid refreshes and SaveFile use
  ''' it.
  ''' </summary>
  Public Function Main_Save() As Boolean

    With _cfg.Fields

      Dim result = APSV.DataLayer.RepatAssetAction.Save(
         CStr(.ActionTextTextBox.Value),
         .OwnerClientID,
         .RepatAssetActionID,
         .ClaimOwnershipYNAnswerID)
      If result.Success Then
        ' Storing the returned key is what turns a new record into a saved one for the rest of the
        ' screen; IsDirty is cleared only on this path.
        .RepatAssetActionID = result.ReturnValue
        IsDirty = False
      Else
        ' Only non-validation failures are logged; validation failures are only shown to the user
        ' in the message box.
        If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
        MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
      End If
      ' Copied on success and on failure, so the configuration reflects the outcome of the latest
      ' save only.
      _cfg.HasRowVersionValidation = result.HasRowVersionValidation
      Return result.Success
    End With
  End Function

  ''' <summary>
  ''' Handles only rows marked deleted: each one is deleted on its own, and failures go into
  ''' ErrorData so the next Refresh_RepatAssetActionFileGrid puts them back on the grid with their
  ''' error text.
  ''' </summary>
  Public Function RepatAssetActionFileGrid_Save() As Boolean
    With _cfg.Fields
      ' A grid that is not dirty is skipped, but the result still comes from IsSuccess as it
      ' stands.
      If .RepatAssetActionFileGrid.IsDirty Then

        ' Counts are cleared first so SuccessCount and ErrorCount describe only this save pass.
        .RepatAssetActionFileGrid.ResetCounts()

        ' A missing deleted flag is read as False through GetValueOrDefault, so only rows
        ' explicitly marked deleted are sent.
        For Each deletedRow In .RepatAssetActionFileGrid.Data.AsEnumerable.Where(Function(r) r.Field(Of Boolean?)(Fields.RepatAssetActionFileGrid_Columns.COLUMN_ISDELETED.ColumnName).GetValueOrDefault()).Select(Function(r) r)
          Dim result = APSV.DataLayer.RepatAssetActionFile.Delete(deletedRow.Field(Of Integer?)(Silos.RepatAssetActionFile.Fields.REPATASSETACTIONFILEID))
          If result.Success Then
            .RepatAssetActionFileGrid.SuccessCount += 1
          Else
            If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
            ' The error text and flag are set on the grid row before it is copied, so the copy in
            ' ErrorData carries both.
            deletedRow.SetField(Fields.RepatAssetActionFileGrid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage(Nothing, Nothing))
            deletedRow.SetField(Fields.RepatAssetActionFileGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
            ' ErrorData is created on the first failure as an empty clone of the grid data with
            ' the same columns; later failures add rows to that same table.
            If .RepatAssetActionFileGrid.ErrorData Is Nothing Then .RepatAssetActionFileGrid.ErrorData = .RepatAssetActionFileGrid.Data.Clone()
            .RepatAssetActionFileGrid.ErrorData.ImportRow(deletedRow)
            .RepatAssetActionFileGrid.ErrorCount += 1
          End If
        Next

      End If
      Return .RepatAssetActionFileGrid.IsSuccess
    End With
  End Function

  ''' <summary>
  ''' Runs only when the caller passes success. Each listed file is uploaded, then linked to the
  ''' current record. A failure at either step is added to the error list and the loop moves on, so
  ''' one bad file does not stop the others.
  ''' </summary>
  Friend Sub SaveFile(success As Boolean)

    With _cfg.Fields

      If success Then
        For Each FileItem In .FileListBox.Items.ToList
          ' Left as Nothing so each save creates a new file link rather than updating an existing
          ' one.
          Dim RepatAssetActionFileID As Integer? = Nothing
          Dim FileName = FileItem.Item2
          ' FileSubTypeID.Value requires the subtype to be set; RefreshControls sets it on the
          ' first load.
          Dim result = FileUploadHelper.UploadFile(FileName, .FileSubTypeID.Value, Nothing, Nothing, Nothing, False, Nothing)
          If result.IsCriticalError Then
            .UpdateErrorList.Add(result.CriticalErrorMessage)
            ' A critical upload error skips the save for that file, since there is no file
            ' reference to link.
            Continue For
          End If
          ' Uses the record key as it stands at this point, so Main_Save must have stored the key
          ' of a new record before files are linked.
          Dim saveResult = APSV.DataLayer.RepatAssetActionFile.Save(result.FileRefID, RepatAssetActionFileID, .RepatAssetActionID)
          If Not saveResult.Success Then
            If saveResult.IsNotValidation Then MainForm.LogScreenProcResultError(saveResult)
            .UpdateErrorList.Add($"{"An error occurred while"} saving '{System.IO.Path.GetFileName(FileItem.Item2)}':{vbNewLine}{saveResult.ErrorMessage}")
          End If
        Next
        ' Every collected message is shown in one box, separated by blank lines; the list is not
        ' cleared here.
        If .UpdateErrorList.Count > 0 Then MessageBoxHelper.ShowOK($"Error(s) occurred while uploading the file(s):{vbNewLine & vbNewLine}{String.Join(vbNewLine & vbNewLine, .UpdateErrorList.ToArray)}", False)
      End If

    End With

  End Sub

End Class

End Namespace
