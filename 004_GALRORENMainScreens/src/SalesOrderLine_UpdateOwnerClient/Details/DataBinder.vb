Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Namespace SalesOrderLine_UpdateOwnerClient.Details

  ''' <summary>
  ''' Loads the filter lists, the new-owner list and the grid, and saves changed grid rows one at a
  ''' time. Failed rows and their errors are kept across a reload.
  ''' </summary>
  Public Class DataBinder

    'constants
    Private ReadOnly _cfg As Configuration

    'variables
    Public Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)
      _Cfg = configuration
    End Sub


#Region "Screen-Specific"

    Public Sub RefreshControls()
      With _Cfg.Fields

        ' Events are suppressed so that setting values and reinitialising the combo do not trigger
        ' change handlers.
        WFSV.IsSuppressEvents = True
        If Not _Cfg.IsInitialised Then
          ' Only the first load clears the choice. Later refreshes keep the user's selection.
          .NewOwnerClientIDComboBox.SelectedValue = Nothing
        End If

        NewOwnerClientIDComboBox_CACHEITEM = APSV.DataLayer.Client_OwnerList.Get(IsActive:=False, IsNotUnknown:=True)
        If Not NewOwnerClientIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(NewOwnerClientIDComboBox_CACHEITEM)
        .NewOwnerClientIDComboBox.Initialize(NewOwnerClientIDComboBox_CACHEITEM.Data,
                                             DAL.Silos.Client_OwnerList.Fields.CLIENTID,
                                             DAL.Silos.Client_OwnerList.Fields.CLIENTNAME)

        WFSV.IsSuppressEvents = False
        IsDirty = False
      End With
    End Sub

    Public Sub SetControlInitialValues()
    End Sub
#End Region

#Region "Grid"

    ''' <summary>
    ''' Reloads the grid with the current filters and re-attaches errors from the last save. Any
    ''' failure sets abort-and-close.
    ''' </summary>
    Public Sub Refresh_Grid()

      With _Cfg.Fields
        Try

          Dim gridTable As DataTable
          ' Unselected filters are passed as Nothing.
          Grid_DATA.CacheItem = APSV.DataLayer.SalesOrderLine_RepatAssetDecisionInProgressList.Get(AssetModelID:=.AssetModelIDFilterComboBox.SelectedValue,
                                                                          AssetTypeID:=.AssetTypeIDFilterComboBox.SelectedValue,
                                                                          OwnerClientID:=.OwnerClientIDFilterComboBox.SelectedValue,
                                                                          RepatAssetActionTextID:=.RepatAssetActionTextIDFilterComboBox.SelectedValue,
                                                                          SalesOrderID:=Nothing)
          If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem)

          .Grid.ControlPermissions.RuntimePermissionType = PermissionType.Editable

          ' The extra columns added below must keep this order and these types, because error rows
          ' kept from an earlier Grid.Data clone are copied back by ItemArray position.
          gridTable = Grid_DATA.CacheItem.Data

          'SCREEN-SPECIFIC - 'add/ensure extra columns (if any) are added (cloned tables, mapping, etc)

          gridTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
          gridTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          gridTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          gridTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          gridTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

          'refresh grid, but make sure we & the GRID keep our ProcResult error(s) (ERRORDATA) as well
          'anything left should be just unserved save errors (invalid save)
          If .Grid.ErrorData IsNot Nothing Then

            Dim ErrorKeys As New List(Of String)

            'grid keys get messed up and has to be changed if PK is changed in edit mode
            'error keys get messed up if the related grid row doesn't exist
            For Each ErrorRow As DataRow In .Grid.ErrorData.Rows
              ' A null key marks a row that was never saved, so nothing in the reloaded data can
              ' match it.
              Dim PKValue As Integer? = ErrorRow.Field(Of Integer?)(Fields.Grid_Columns.SalesOrderLineID.ColumnName)
              If PKValue.HasValue Then
                ' Despite the name, this holds the reloaded rows whose SalesOrderLineID equals the
                ' error row's key. A null grid key never compares equal, so rows with no key never
                ' match here.
                Dim errorsNotMatched = From row As DataRow In gridTable.Rows Let Match_CurrentKey = row.Field(Of Integer?)(Fields.Grid_Columns.SalesOrderLineID.ColumnName)
                                       Where Match_CurrentKey = PKValue
                                       Select row
                ' With no match, the row has left the reloaded data and its error can only be
                ' reported. With a match, the whole error row, including its HASCHANGED flag and
                ' error text, replaces the reloaded row.
                If Not errorsNotMatched.Any Then
                  'use old key to re-add the error to a "hidden" dictionary kept in the Errors box
                  Dim ErrorText As String = ErrorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                  ' The error text must contain a "*": everything before the first "*" is dropped,
                  ' and with none IndexOf gives -1, which Substring will not take as a start
                  ' index.
                  ErrorKeys.Add($"{Fields.Grid_Columns.SalesOrderLineID.ColumnName}: {PKValue}{vbCrLf}{ErrorText.Substring(ErrorText.IndexOf("*"c))}{vbCrLf}" & "")
                  'note that copying all row data in wrong because no related parent display row to copy to..
                Else
                  'update the related error from the temp error table.
                  'handle key change...
                  'copy the existing error row data over to the (original) saving/changed row (with wrong key)
                  gridTable.Rows(gridTable.Rows.IndexOf(errorsNotMatched(0))).ItemArray = ErrorRow.ItemArray
                End If
              Else
                'new row - catch here when row is represented by a null key
                Dim R As DataRow = gridTable.NewRow
                'copy the existing error row data over to the (original) saving/changed row (with wrong key)
                R.ItemArray = ErrorRow.ItemArray
                ' Unsaved rows that failed are put back at the top of the grid.
                gridTable.Rows.InsertAt(R, 0)
              End If
            Next

            If ErrorKeys.Count > 0 Then RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(messagePrompt:=$"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}Rows affected:{vbCrLf}{vbCrLf}{String.Join(vbCrLf, ErrorKeys.ToArray)}", showExclamation:=False)

            'SWITCH ON ERROR BUTTON COLUMN
            If .Grid.ErrorData.Rows.Count > ErrorKeys.Count Then
              ' The error button column is shown only if at least one error row got back onto the
              ' grid. For example, 3 error rows with 1 unmatched key gives 3 > 1.
              Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ViewOnly
            Else
              Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Invisible
            End If

            ' The grid stays dirty so rows restored with HASCHANGED set are saved again on the
            ' next Grid_Save.
            .Grid.IsDirty = True
          Else
            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Invisible
            .Grid.IsDirty = False
          End If
          ' Errors are merged only once. The next failing save builds a new table.
          .Grid.ErrorData = Nothing

          .Grid.RefreshGrid(gridTable, Nothing)
          .Grid.ControlPermissions.ApplyPermissionType()

        Catch ex As ScreenDataException
          _Cfg.SetAbortAndClose(ex, message:=ex.Message, ParameterText:=ex.ParameterText, UserErrorMessage:=ex.UserErrorMessage, NAME_OF_METHOD:="Refresh_Grid")
        Catch ex As Exception
          _Cfg.SetAbortAndClose(ex, NAME_OF_METHOD:="Refresh_Grid")
        Finally
          ' This runs on every exit. The critical-error path is taken only when the abort flag was
          ' set.
          If _Cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_Cfg)
        End Try

      End With

    End Sub

#End Region

#Region "Filtering"

    ''' <summary>
    ''' Refreshes the filter combos in dependency order: owner, then asset type, then model, then
    ''' action.
    ''' </summary>
    Public Sub RefreshMainFilters()

      With _Cfg.Fields

        WFSV.IsSuppressEvents = True
        If Not _Cfg.IsInitialised Then
          .OwnerClientIDFilterComboBox.SelectedValue = Nothing
          .AssetTypeIDFilterComboBox.SelectedValue = Nothing
          .AssetModelIDFilterComboBox.SelectedValue = Nothing
          .RepatAssetActionTextIDFilterComboBox.SelectedValue = Nothing
        End If

        OwnerClientID_CACHEITEM = APSV.DataLayer.Client_OwnerList.Get(IsActive:=False, IsNotUnknown:=True)
        If Not OwnerClientID_CACHEITEM.Success Then Throw New ScreenDataException(OwnerClientID_CACHEITEM)
        .OwnerClientIDFilterComboBox.Initialize(OwnerClientID_CACHEITEM.Data,
                                                        DAL.Silos.Client_OwnerList.Fields.CLIENTID,
                                                        DAL.Silos.Client_OwnerList.Fields.CLIENTNAME)

        ' The spawn owner is applied only on first load, and after Initialize so the value exists
        ' in the list.
        If Not _Cfg.IsInitialised Then
          If _Cfg.SpawnParameters.HasSpawnCallValue Then
            .OwnerClientIDFilterComboBox.SelectedValue = _Cfg.SpawnParameters.OwnerClientID
          End If
        End If

        'Dependencies
        If .OwnerClientIDFilterComboBox.SelectedValue IsNot Nothing Then
          AssetTypeID_CACHEITEM = APSV.DataLayer.AssetType_RepatAssetDecisionInProgress.Get(ClientID:=.OwnerClientIDFilterComboBox.SelectedValue)
          If Not AssetTypeID_CACHEITEM.Success Then Throw New ScreenDataException(AssetTypeID_CACHEITEM)
          .AssetTypeIDFilterComboBox.Initialize(AssetTypeID_CACHEITEM.Data,
                                                        DAL.Silos.AssetType_RepatAssetDecisionInProgress.Fields.ASSETTYPEID,
                                                        DAL.Silos.AssetType_RepatAssetDecisionInProgress.Fields.ASSETTYPEFULLNAME)
          .AssetTypeIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Editable
        Else
          ' The asset type is cleared before the model check below, so an empty owner also clears
          ' and locks the model.
          .AssetTypeIDFilterComboBox.SelectedValue = Nothing
          .AssetTypeIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ViewOnly
        End If

        'Dependencies
        If .AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing And .OwnerClientIDFilterComboBox.SelectedValue IsNot Nothing Then
          AssetModelID_CACHEITEM = APSV.DataLayer.AssetModel_RepatAssetDecisionInProgress.Get(AssetTypeID:=.AssetTypeIDFilterComboBox.SelectedValue, ClientID:=.OwnerClientIDFilterComboBox.SelectedValue)
          If Not AssetModelID_CACHEITEM.Success Then Throw New ScreenDataException(AssetModelID_CACHEITEM)
          .AssetModelIDFilterComboBox.Initialize(AssetModelID_CACHEITEM.Data,
                                                        DAL.Silos.AssetModel_RepatAssetDecisionInProgress.Fields.ASSETMODELID,
                                                        DAL.Silos.AssetModel_RepatAssetDecisionInProgress.Fields.ASSETMODELFULLNAME)
          .AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Editable
        Else
          .AssetModelIDFilterComboBox.SelectedValue = Nothing
          .AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ViewOnly
        End If

        'Dependencies
        If .OwnerClientIDFilterComboBox.SelectedValue IsNot Nothing Then
          ' The owner is required. Type and model narrow the list only when they are selected, and
          ' may be Nothing.
          RepatAssetActionTextID_CACHEITEM = APSV.DataLayer.SalesOrderLine_RepatAssetActionText.Get(ClientID:=.OwnerClientIDFilterComboBox.SelectedValue, FilterAssetModelID:=.AssetModelIDFilterComboBox.SelectedValue, FilterAssetTypeID:=.AssetTypeIDFilterComboBox.SelectedValue)
          If Not RepatAssetActionTextID_CACHEITEM.Success Then Throw New ScreenDataException(RepatAssetActionTextID_CACHEITEM)
          .RepatAssetActionTextIDFilterComboBox.Initialize(RepatAssetActionTextID_CACHEITEM.Data,
                                                        DAL.Silos.SalesOrderLine_RepatAssetActionText.Fields.REPATASSETACTIONTEXTID,
                                                        DAL.Silos.SalesOrderLine_RepatAssetActionText.Fields.REPATASSETACTIONFULLTEXT)
          .RepatAssetActionTextIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Editable
        Else
          .RepatAssetActionTextIDFilterComboBox.SelectedValue = Nothing
          .RepatAssetActionTextIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ViewOnly
        End If

        WFSV.IsSuppressEvents = False

        ' The filter button is hidden until an owner is chosen.
        If _Cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Invisible
        End If

      End With

    End Sub

    ''' <summary>
    ''' Only the owner filter is required. All other filters are optional.
    ''' </summary>
    Public Function Filters_IsValid() As Boolean

      Filters_IsValid = True

      If _Cfg.Fields.OwnerClientIDFilterComboBox.SelectedValue Is Nothing Then
        Return False
      End If

      Return Filters_IsValid

    End Function

#End Region

#Region "Data-Saving"

    ''' <summary>
    ''' Returns the grid's success state after trying every changed, non-deleted row.
    ''' </summary>
    Public Function Grid_Save() As Boolean
      With _Cfg.Fields

        'SCREEN HAS CHANGED ROWS
        If .Grid.IsDirty Then

          ' Counts restart for each save run. When the grid is not dirty, no rows are saved and
          ' the counts are not reset.
          .Grid.ResetCounts()

          'go thru each changed row and save it
          For Each changedRow As DataRow In .Grid.Data.AsEnumerable.Where(Function(row)
                                                                            ' A row is saved only when HASCHANGED is True and
                                                                            ' ISDELETED is False. A null in either makes the
                                                                            ' result Nothing, which GetValueOrDefault turns into
                                                                            ' False, so the row is skipped.
                                                                            Dim IsUpdated As Boolean? = row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName)
                                                                            Dim IsNotDeleted As Boolean? = Not row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName)
                                                                            Return (IsUpdated AndAlso IsNotDeleted).GetValueOrDefault
                                                                          End Function)
            ' Each row is saved on its own. A failure does not stop the loop, so later rows are
            ' still tried.
            Dim gridSaveResult As GALROREN.Common.DAL.Framework.ProcResult = _Cfg.CustomMethods.Grid_GridSave(changedRow)

            'error handling
            If Not gridSaveResult.Success Then

              'log the error if it wasn't a validation error
              If gridSaveResult.IsNotValidation Then MainForm.LogScreenProcResultError(gridSaveResult)

              'SAVE ERROR MESSAGE TEXT TO ERROR-COLUMN (CACHED) IN DATATBALE, CACHE IT AS ERROR, KEEP IT ON THE GRID, DON'T CLEAR CHANGED/EDITED FLAG.
              changedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, gridSaveResult.UserErrorMessage)
              ' HASCHANGED is left as it is, so a failed row stays selected for the next save.
              changedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

              'update the cached (error) table in the grid if already initialized, otherwise initialize it..
              'obviously data was sent back to grid, but error data was then also appended to the original data loaded at first...
              If .Grid.ErrorData Is Nothing Then .Grid.ErrorData = .Grid.Data.Clone
              ' Clone copies only the schema. ImportRow adds this row's values, and Refresh_Grid
              ' later merges them back.
              .Grid.ErrorData.ImportRow(changedRow)

              'add to error count
              .Grid.ErrorCount += 1

            Else

              'if successful, CLEAR ANY PREVIOUS ERRORS, IsDirty flag and edited properties of changed row, go to next one (single batch save)
              .Grid.SuccessCount += 1

            End If

          Next

        End If

        'SEND BACK OVER TO THE GRID, DATA TABLE, CACHED AND MARKED CHANGED AS ERROR, AND NOT CHANGED AS SUCCESSFUL.
        'GRID NEEDS TO UPDATE THE CACHED DATA TABLE FOR THE ROWS THAT ERRORED IN ITS DATA TABLE
        'GRID NEED TO KNOW ABOUT THE DATA IN REGARDS TO ERROR CELLS AND UPDATE THE CACHED DATA TABLE FOR ANY CHANGED ROWS THAT WERE VALID IN ITS DATA TABLE.
        'GRID CAN ONLY REMOVE THE ERROR FLAG ON ROWS ON THE SAVE GREEN-TICK/CHECKBOX-SELECTION EVENT BY SCREEN.

        Return .Grid.IsSuccess

      End With
    End Function

#End Region

  End Class

End Namespace
