' Loads data for the failure-category list screen. Refresh_Grid fetches categories using the
' current filter values, adds five state columns, merges any error rows left on the grid by an
' earlier action, then hands the table to the grid. RefreshMainFilters fills the service item type
' combo box. Both methods write the shared Grid_DATA and FILTER_PANEL_DATA caches and the
' configuration's Fields. A failed fetch becomes a ScreenDataException. Refresh_Grid handles that
' exception itself and aborts the screen, while RefreshMainFilters lets it reach its caller.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Interfaces.Views

Namespace FailureCategory.List
    Public Class DataBinder

#Region "Cross Class Declarations"

        Private ReadOnly _cfg As Configuration

#End Region

#Region "Properties"

        ''' <summary>
        ''' Configuration.Refresh reads this flag to force a filter reload. Nothing in this class
        ''' sets it.
        ''' </summary>
        Public Property IsDirty As Boolean = False

#End Region

        Public Sub New(ByVal configuration As Configuration)
            _cfg = configuration
        End Sub

        Public Sub Refresh_Grid()
            With _cfg.Fields
                Try
                    Grid_DATA.CacheItem = Common.Helpers.APSV.DataLayer.FailureCategory_List.Get(ServiceItemTypeID:=.ServiceItemTypeIDFilterComboBox.SelectedValue,
                                                                                                     DBSearchText:=CStr(.DBSearchTextFilterTextBox.Value))

                    ' An unsuccessful result is thrown and caught below, which sets the abort
                    ' state on the configuration.
                    If Not Grid_DATA.CacheItem.Success Then Throw New Common.Structures.ScreenDataException(Grid_DATA.CacheItem, isSingleRowDataError:=False, isEmptyDataError:=False)

                    .Grid.ControlPermissions.RuntimePermissionType = Security.PermissionType.ReadOnly

                    Dim gridData As DataTable = Grid_DATA.CacheItem.Data

                    ' Each fetched row starts as valid, not deleted, unchanged, with no error flag
                    ' and empty error text.
                    gridData.Columns.Add(New DataColumn(Screens.FailureCategory.List.Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                    gridData.Columns.Add(New DataColumn(Screens.FailureCategory.List.Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    gridData.Columns.Add(New DataColumn(Screens.FailureCategory.List.Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    gridData.Columns.Add(New DataColumn(Screens.FailureCategory.List.Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    gridData.Columns.Add(New DataColumn(Screens.FailureCategory.List.Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                    ' Error rows are copied by column position through ItemArray, so ErrorData
                    ' must have the same column order as gridData, including the five added
                    ' columns.
                    If _cfg.Fields.Grid.ErrorData IsNot Nothing Then
                        Dim rowsNotFound As New List(Of String)()
                        For Each errorRow As DataRow In _cfg.Fields.Grid.ErrorData.Rows
                            Dim recordId? As Integer = errorRow.Field(Of Integer?)(Screens.FailureCategory.List.Fields.Grid_Columns.FailureCategoryID.ColumnName)
                            If recordId.HasValue Then
                                ' The comparison is between nullable integers: a grid row whose ID
                                ' is null gives Nothing, which the Where filter treats as no
                                ' match.
                                Dim matchingRows = gridData.Rows.Cast(Of Object).Select(Function(row) DirectCast(row, DataRow)).Where(Function(row) row.Field(Of Integer?)(Screens.FailureCategory.List.Fields.Grid_Columns.FailureCategoryID.ColumnName) = recordId).Select(Function(row) row)
                                If Not matchingRows.Any() Then
                                    Dim errorText As String = errorRow.Field(Of String)(Screens.FailureCategory.List.Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)

                                    ' The report shows only the error text from the first "*"
                                    ' onward.
                                    rowsNotFound.Add($"{Screens.FailureCategory.List.Fields.Grid_Columns.FailureCategoryID.ColumnName}: {recordId}{vbCrLf}{errorText.Substring(errorText.IndexOf("*"c))}{vbCrLf}" & "")
                                Else
                                    ' update the existing row data from the grid error data 
                                    gridData.Rows(gridData.Rows.IndexOf(matchingRows(0))).ItemArray = errorRow.ItemArray
                                End If
                            Else
                                ' An error row without an ID has no grid row to match, so it is
                                ' treated as new and inserted at the top.
                                Dim newRowData As DataRow = gridData.NewRow()
                                newRowData.ItemArray = errorRow.ItemArray
                                ' add the existing row data from the grid error data
                                gridData.Rows.InsertAt(newRowData, 0)
                            End If
                        Next
                        If rowsNotFound.Count > 0 Then
                            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}" & $"Rows affected:{vbCrLf}{vbCrLf}{String.Join(vbCrLf, rowsNotFound.ToArray())}")
                        End If

                        ' The error button becomes Modal when at least one error row reached the
                        ' grid. For example, 3 error rows with 1 not found gives 3 > 1, so Modal.
                        ' 2 error rows with both not found gives AccessDenied.
                        If _cfg.Fields.Grid.ErrorData.Rows.Count > rowsNotFound.Count Then
                            Screens.FailureCategory.List.Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Modal
                        Else
                            Screens.FailureCategory.List.Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.AccessDenied
                        End If

                        ' The grid stays flagged dirty while it carries merged error rows.
                        _cfg.Fields.Grid.IsDirty = True
                    Else
                        Screens.FailureCategory.List.Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.AccessDenied
                        _cfg.Fields.Grid.IsDirty = False
                    End If

                    ' Error data is consumed once, so the next refresh shows plain fetched data
                    ' unless new errors are stored.
                    _cfg.Fields.Grid.ErrorData = Nothing

                    _cfg.Fields.Grid.RefreshGrid(gridData)

                    .Grid.ControlPermissions.ApplyPermissionType()
                Catch ex As Common.Structures.ScreenDataException
                    _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
                Catch ex As Exception
                    _cfg.SetAbortAndClose(ex)
                Finally
                    If _cfg.IsAbortAndClose Then
                        MainForm.ScreenCriticalError(_cfg)
                    End If
                End Try
            End With
        End Sub

        Public Sub RefreshMainFilters()
            ' the filters may have already been initialised...
            ' we only want to wipe out the selected values if we are re-initialising the screen...
            With _cfg.Fields
                ' IsSuppressEvents is cleared in Finally even when the fetch throws. The exception
                ' then reaches the caller, Configuration.Refresh, which handles it.
                Settings.WFSV.IsSuppressEvents = True
                Try
                If Not _cfg.IsInitialised Then
                    .ServiceItemTypeIDFilterComboBox.SelectedValue = Nothing
                    .DBSearchTextFilterTextBox.Value = Nothing
                End If

                FILTER_PANEL_DATA.ServiceItemTypeID_CACHEITEM = Common.Helpers.APSV.DataLayer.ServiceItemType.Get()

                ' A failed service item type fetch is raised as a screen data exception.
                If Not FILTER_PANEL_DATA.ServiceItemTypeID_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ServiceItemTypeID_CACHEITEM, isSingleRowDataError:=False, isEmptyDataError:=False)
                .ServiceItemTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ServiceItemTypeID_CACHEITEM.Data,
                                            Silos.ServiceItemType.Fields.SERVICEITEMTYPEID,
                                            Silos.ServiceItemType.Fields.SERVICEITEMTYPENAME)

                Finally
                    Settings.WFSV.IsSuppressEvents = False
                End Try

                ' Filters_IsValid is always True, so the Filter button always gets ReadOnly here.
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.ReadOnly
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.AccessDenied
                End If
            End With
        End Sub

        ''' <summary>
        ''' Returns True for any filter state. The With block reads no field.
        ''' </summary>
        Public Function Filters_IsValid() As Boolean
            With _cfg.Fields
                Return True
            End With
        End Function

    End Class

End Namespace
