' Loads the rows for this list screen and its owner-client filter through data-layer calls, and
' keeps the control permissions in step with what was loaded. Refresh_Grid reads the filter
' combo's selected value, which RefreshMainFilters fills and presets. It adds bookkeeping columns,
' merges any pending error rows back in, then passes the table to the grid. Results are cached in
' the shared Grid_DATA and FILTER_PANEL_DATA holders. Failures in Refresh_Grid go through the
' configuration's abort-and-close path.
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings

Namespace SalesOrderLine_RepatAssetDispatchDestruction.List
Public Class DataBinder
    ''' <summary>
    ''' Shared screen configuration that supplies the field controls, spawn parameters,
    ''' initialisation state and abort flag.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    Public Property IsDirty As Boolean = False

#Region "Constructor"

    Public Sub New(configuration As Configuration)
        _cfg = configuration
    End Sub

#End Region

#Region "Get Data"

    Public Sub Refresh_Grid()
        Dim fld = _cfg.Fields
        Try
            Grid_DATA.CacheItem = Common.Helpers.APSV.DataLayer.SalesOrderLine_RepatAssetDispatchDestructionList.Get(fld.CompositeOwnerClientIDFilterComboBox.SelectedValue)
            ' A failed result becomes a ScreenDataException so the matching catch below can pass
            ' its parameter and user message to the abort.
            If Not Grid_DATA.CacheItem.Success Then Throw New Common.Structures.ScreenDataException(Grid_DATA.CacheItem)
            fld.Grid.ControlPermissions.RuntimePermissionType = PermissionType.EnabledVisibility

            Dim dt = Grid_DATA.CacheItem.Data
            ' Defaults mark loaded rows as valid, not deleted, unchanged and error-free. Error
            ' rows later copied in by ItemArray overwrite these values, so the error data must
            ' have the same column order as this table after these additions.
            dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
            dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

            If fld.Grid.ErrorData IsNot Nothing Then
                Dim lUnmatchedParentKeys = New List(Of String)
                For Each errRow As DataRow In fld.Grid.ErrorData.Rows
                    'Try first match using Key values
                    Dim ParentCompositeOwnerClientID As Integer? = errRow.Field(Of Integer?)(Fields.Grid_Columns.CompositeOwnerClientID.ColumnName)
                    ' An error row with no CompositeOwnerClientID is treated as a new row that
                    ' failed to save, and is not matched against existing rows.
                    If ParentCompositeOwnerClientID IsNot Nothing Then
                        'Find grid data row using matching keys from error data row
                        Dim CacheFilteredRows = From row As DataRow In dt.Rows.Cast(Of Object)() Where row.Field(Of Integer?)(Fields.Grid_Columns.CompositeOwnerClientID.ColumnName) = ParentCompositeOwnerClientID Select row
                        If Not CacheFilteredRows.Any Then
                            'No matching grid data, so create a list of all unmatched error rows
                            Dim errText As String = errRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                            ' The message keeps the error text from its first asterisk onwards,
                            ' under the key it belonged to.
                            lUnmatchedParentKeys.Add($"{Fields.Grid_Columns.CompositeOwnerClientID.ColumnName}: {ParentCompositeOwnerClientID}{vbCrLf}{errText.Substring(errText.IndexOf("*"c))}{vbCrLf}")
                        Else
                            'Found matching grid data, copy across error information
                            dt.Rows(dt.Rows.IndexOf(CacheFilteredRows(0))).ItemArray = errRow.ItemArray
                        End If
                    Else
                        'No key values, so this error row is a new row that errored when trying to save to DB
                        Dim new_errRow = dt.NewRow
                        new_errRow.ItemArray = errRow.ItemArray
                        ' Inserting at index 0 puts failed new rows at the top of the grid.
                        dt.Rows.InsertAt(new_errRow, 0)
                    End If
                Next
                If lUnmatchedParentKeys.Count > 0 Then
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}Rows affected:{vbCrLf}{vbCrLf}{String.Join(vbCrLf, lUnmatchedParentKeys.ToArray)}")
                End If
                ' For example, 3 error rows with 1 unmatched gives 3 > 1, so the error button
                ' column is shown read-only. If all 3 are unmatched, nothing on the grid carries
                ' an error and the column is hidden.
                If fld.Grid.ErrorData.Rows.Count > lUnmatchedParentKeys.Count Then
                    'Display Error column if there are any matching parent CustomerID values in error data new row list
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ReadOnlyVisibility
                Else
                    'No matching parent CustomerID values in error data new row list
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                End If
                ' The merged error rows still hold unsaved changes, so the grid is marked dirty.
                fld.Grid.IsDirty = True
            Else
                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                fld.Grid.IsDirty = False
            End If
            ' Clearing the error data stops the next refresh from merging the same errors again.
            fld.Grid.ErrorData = Nothing 'This may throw a program exception if the Grid data has been updated during this maint, for example, update of a detail screen

            fld.Grid.RefreshGrid(dt, Nothing)
            fld.Grid.ControlPermissions.ApplyPermissionType()

        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            ' Runs after either catch, so the critical error screen appears only when an abort was
            ' actually set.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    Public Sub RefreshMainFilters()
        Dim fld = _cfg.Fields
        ' Setting the combo's data and value here should not run handlers that check this flag.
        WFSV.IsSuppressEvents = True
        Try

        ' On first load the selection is cleared. On later refreshes the previous selection is
        ' kept while the list is reloaded.
        If Not _cfg.IsInitialised Then
            fld.CompositeOwnerClientIDFilterComboBox.SelectedValue = Nothing
        End If

        FILTER_PANEL_DATA.CompositeOwnerClientID_CACHEITEM = Common.Helpers.APSV.DataLayer.Client_OwnerInclIndustryList.Get
        If Not FILTER_PANEL_DATA.CompositeOwnerClientID_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.CompositeOwnerClientID_CACHEITEM)
        fld.CompositeOwnerClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.CompositeOwnerClientID_CACHEITEM.Data, Common.DAL.Silos.Client_OwnerInclIndustryList.Fields.CLIENTID, Common.DAL.Silos.Client_OwnerInclIndustryList.Fields.CLIENTNAME)

        ' Spawn parameters preset the filter only on first load, so a user's later choice is not
        ' overridden.
        If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then fld.CompositeOwnerClientIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.CompositeOwnerClientID
        Finally
            ' The flag is reset even if loading throws. There is no catch here, so the exception
            ' propagates to the caller.
            WFSV.IsSuppressEvents = False
        End Try

        If _cfg.DataBinder.Filters_IsValid Then
            'Enabled Green Filter Search Button
            fld.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.EnabledVisibility
        Else
            'Hide Green Filter Search Button
            fld.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
        End If

        fld = Nothing
    End Sub

    ''' <summary>
    ''' Returns True whatever the field values are, so RefreshMainFilters always enables the filter
    ''' button.
    ''' </summary>
    Public Function Filters_IsValid() As Boolean
        Dim fld = _cfg.Fields
        Return True

    End Function

#End Region

End Class
End Namespace
