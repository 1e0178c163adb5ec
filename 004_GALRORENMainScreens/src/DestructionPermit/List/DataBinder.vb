' Loads destruction permit rows into the list grid and merges back the rows the grid holds as
' error data. Refresh_Grid fetches into the shared Grid_DATA cache and throws ScreenDataException
' if the fetch fails. It then adds five status columns and matches each error row to a fetched row
' by DestructionPermitID. Matched rows are replaced, unmatched IDs are collected for a warning,
' and rows without an ID are inserted at the top. Finally it sets the error button's visibility
' and the grid's dirty flag, clears the error data and hands the table to the grid.
Imports RalnoRo.Reporting.Reports
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.Helpers

Namespace DestructionPermit.List
    Public Class DataBinder

#Region "Fields"
        Private ReadOnly _cfg As Configuration

        Public Property IsDirty As Boolean = False

#End Region

#Region "Constructor"
        Public Sub New(configuration As Configuration)
            _cfg = configuration

        End Sub
#End Region

        Public Sub Refresh_Grid()

            Try
                With _cfg.Fields

                    ' The result goes into the shared Grid_DATA cache, which ShowScreen clears and
                    ' RefreshGrids_GridTab checks for validity.
                    Grid_DATA.CacheItem = APSV.DataLayer.DestructionPermit.Get()

                    If Not Grid_DATA.CacheItem.Success Then
                        ' A failed fetch is thrown so the catch below aborts and closes the screen
                        ' with the exception's details.
                        Throw New Common.Structures.ScreenDataException(Grid_DATA.CacheItem, False, False)

                    End If

                    ' *** Apply PermissionType(s) to the grid ***
                    ' -- at this point we have safely retrieved data from the server so we can give editing permissions
                    .Grid.ControlPermissions.RuntimePermissionType = PermissionType.Edit

                    Dim dt As DataTable = Grid_DATA.CacheItem.Data

                    ' The ItemArray copies below assign values by position, so error rows must
                    ' have the same column layout as this table after these five additions.
                    ' Fetched rows start valid, not deleted, unchanged, with no error flag and
                    ' empty error text.
                    dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                    dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})

                    dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                    If .Grid.ErrorData IsNot Nothing Then
                        Dim unmergedErrorIds As New List(Of String)

                        For Each errorRow As DataRow In .Grid.ErrorData.Rows
                            ' Read as nullable, so an error row with a null ID goes to the insert
                            ' branch instead of the lookup.
                            Dim errorRowLinkId As Integer? = errorRow.Field(Of Integer?)(Fields.Grid_Columns.DestructionPermitID.ColumnName)

                            If errorRowLinkId.HasValue Then
                                Dim mappedRow = From row As DataRow In dt.Rows Where row.Field(Of Integer?)(Fields.Grid_Columns.DestructionPermitID.ColumnName) = errorRowLinkId Select row

                                ' The permit no longer exists, so its ID and error text from the
                                ' first "*" onward (or the whole text when it has no "*") are
                                ' collected for the warning instead of being dropped.
                                If Not mappedRow.Any Then
                                    Dim errorMessage As String = If(errorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName), "")
                                    Dim starIndex As Integer = errorMessage.IndexOf("*"c)
                                    ' For example, the text "Save failed *Permit expired" gives
                                    ' "*Permit expired", and text with no "*" is used whole.
                                    unmergedErrorIds.Add($"{Fields.Grid_Columns.DestructionPermitID.ColumnName}: {errorRowLinkId}{vbCrLf}{If(starIndex >= 0, errorMessage.Substring(starIndex), errorMessage) & vbCrLf}")

                                Else
                                    ' Only the first matching row is replaced, and all of its
                                    ' values are overwritten by the error row, including the
                                    ' status and error columns.
                                    Dim mappedRowIndex As Integer = dt.Rows.IndexOf(mappedRow(0))
                                    dt.Rows(mappedRowIndex).ItemArray = errorRow.ItemArray

                                End If

                            Else
                                Dim newRow As DataRow = dt.NewRow()
                                newRow.ItemArray = errorRow.ItemArray
                                ' Each insert goes to position 0, so error rows without IDs end up
                                ' at the top in reverse order: error rows A then B show as B, A.
                                dt.Rows.InsertAt(newRow, 0)

                            End If
                        Next

                        If unmergedErrorIds.Count > 0 Then
                            ' All unmatched rows are reported in one dialog instead of one dialog
                            ' each.
                            MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}Rows affected:{vbCrLf}{vbCrLf}{String.Join(vbCrLf, unmergedErrorIds.ToArray())}", False)
                        End If

                        ' For example, 3 error rows with 1 unmatched gives 3 > 1, so the button is
                        ' ReadOnly. 2 error rows with both unmatched gives 2 > 2 = False, so it is
                        ' Hidden.
                        If .Grid.ErrorData.Rows.Count > unmergedErrorIds.Count Then
                            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
                        Else
                            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                        End If

                        ' Marking the grid dirty makes the next RefreshGrids_GridTab call fetch
                        ' again; that pass finds ErrorData empty and clears the flag.
                        .Grid.IsDirty = True

                    Else
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                        .Grid.IsDirty = False
                    End If

                    ' -- Reset user error data
                    .Grid.ErrorData = Nothing
                    ' Error data was cleared just before this call, so the same errors are merged
                    ' only once.
                    .Grid.RefreshGrid(dt)

                    ' *** Apply PermissionType(s) ***
                    .Grid.ControlPermissions.ApplyPermissionType()

                End With

            Catch sdex As Common.Structures.ScreenDataException
                '' *** NOTIFY USER OF SCREEN DATA ERROR(S) ***
                _cfg.SetAbortAndClose(sdex, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage)

            Catch ex As Exception
                ' *** PROCESSING WILL BE ABORTED - NOTIFY USER OF CRITICAL ERROR ***
                _cfg.SetAbortAndClose(ex)

            Finally
                ' *** CHECK FOR & PROCESS CRITICAL ERRORS (ABORT PROCESSING) ***
                If _cfg.IsAbortAndClose Then
                    ' **** CFG function sets the IsAbortAndClose flag ****
                    MainForm.ScreenCriticalError(_cfg)                  '<-- Finally code block

                End If

            End Try

        End Sub

    End Class
End Namespace
