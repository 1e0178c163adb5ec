Imports System.Data.SqlTypes
Imports GALROREN.Common.Helpers.APSV
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.GridComboColumn
Imports RalnoRo.WinForms.Helpers
Imports System.Data.SqlClient
Imports GALROREN.Common
Imports GALROREN.Common.Cache.DataLayer.GeneratedCache.Data.SPs
Imports GALROREN.Common.DataLayer.SQL

Namespace Client.Details
Partial Public Class DataBinder


#Region " Refresh_ Tab Sub Routines "

    ''' <summary>
    ''' Reloads the client's asset models into the grid, merges back rows from a failed save, and
    ''' applies the grid permissions. Any exception sets the abort flag, and the Finally block then
    ''' closes the screen.
    ''' </summary>
    Public Sub Refresh_ClientAssetModelGrid()

        Dim frm = _cfg.Fields

        ' Both Catch blocks only set the abort flag. The Finally block then closes the screen
        ' whether the failure was a data error or any other exception.
        Try

            ' refresh combo box data sources
            RefreshGridCombos_ClientAssetModelGrid()

            ' Without a client ID nothing is fetched and the grid is hidden. ApplyPermissionType
            ' below still runs so that the hidden state takes effect.
            If frm.ClientID.HasValue Then
                ' refresh combo box data sources
                RefreshGridCombos_ClientAssetModelGrid()

                ' perform database fetch and display results on grid
                ClientAssetModelGrid_DATA.CacheItem = APSV.DataLayer.ClientAssetModel.Get(frm.ClientID)
                ' A failed fetch is raised as ScreenDataException so that the first Catch passes
                ' its parameter text and user message to the abort handler.
                If Not ClientAssetModelGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(ClientAssetModelGrid_DATA.CacheItem)

                ' enable grid control
                frm.ClientAssetModelGrid.ControlPermissions.RuntimePermissionType = PermissionType.Write

                ' create datatable
                Dim data As DataTable = ClientAssetModelGrid_DATA.CacheItem.Data

                ' add control columns
                data.Columns.Add(New DataColumn(Fields.ClientAssetModelGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                ' When a column with a DefaultValue is added to a table that already has rows,
                ' those rows take the default. So every fetched row starts valid, not deleted,
                ' unchanged and without an error.
                data.Columns.Add(New DataColumn(Fields.ClientAssetModelGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                ' HasChanged starts False for fetched rows. Merged error rows bring their own
                ' value.
                data.Columns.Add(New DataColumn(Fields.ClientAssetModelGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                data.Columns.Add(New DataColumn(Fields.ClientAssetModelGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                data.Columns.Add(New DataColumn(Fields.ClientAssetModelGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                ' do we need to add any error rows from an unsuccessful save
                If frm.ClientAssetModelGrid.ErrorData IsNot Nothing Then

                    ' This collects one entry per error row whose ID is no longer in the fetched
                    ' data. These rows cannot be shown and are reported instead.
                    Dim eKeys As New List(Of String)

                    ' add remaining errors
                    For Each row As DataRow In frm.ClientAssetModelGrid.ErrorData.Rows

                        ' A null ID means the row had not been saved when the save failed.
                        Dim clientAssetModelID? = row.Field(Of Integer?)(Fields.ClientAssetModelGrid_Columns.ClientAssetModelID.ColumnName)

                        ' A row with an ID was saved before, so it is matched to a fetched row. A
                        ' row without an ID was never saved and is inserted as new.
                        If clientAssetModelID.HasValue Then

                            ' update grid row with error
                            Dim r = data.Rows.Cast(Of DataRow)().Where(Function(d) Not IsDBNull(d(Fields.ClientAssetModelGrid_Columns.ClientAssetModelID.ColumnName)) AndAlso CStr(d(Fields.ClientAssetModelGrid_Columns.ClientAssetModelID.ColumnName)) = clientAssetModelID).Select(Function(rw) rw)
                            ' Only the first fetched row with a matching ID receives the error
                            ' values.
                            If r.Any() Then

                                ' merge the error data with the data
                                Dim i = data.Rows.IndexOf(r.ElementAtOrDefault(0))
                                ' This overwrites the whole fetched row with the failed-save
                                ' values, control columns included. The error table's column order
                                ' must match this table after the control columns above are added,
                                ' or the values land in the wrong columns. An array longer than
                                ' the column count throws.
                                data.Rows(i).ItemArray = row.ItemArray

                            Else
                                Dim errText = row.Field(Of String)(Fields.ClientAssetModelGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                ' The error text must contain a '*'. Only the part from the first
                                ' '*' onward is listed in the message.
                                eKeys.Add($"{Fields.ClientAssetModelGrid_Columns.ClientAssetModelID.ColumnName}: {clientAssetModelID}{vbCrLf}{errText.Substring(errText.IndexOf("*"c)) & vbCrLf}")
                            End If

                        Else
                            ' insert new row
                            Dim newRow = data.NewRow()
                            ' A new row from the same table is used because a row from the error
                            ' table cannot be added here directly.
                            newRow.ItemArray = row.ItemArray
                            ' Unsaved rows go to the top of the grid so that the user sees them
                            ' first.
                            data.Rows.InsertAt(newRow, 0)
                        End If

                    Next

                    ' display remaining errors
                    If eKeys.Count > 0 Then
                        ' The user only acknowledges this message, and the refresh then carries on
                        ' with the rows that did merge.
                        MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}" +
                                           $"Rows affected:{vbCrLf}{vbCrLf}" +
                                           $"{String.Join(vbCrLf, eKeys.ToArray())}",
                                           False)
                    End If

                    ' check if the column should be hidden because there are no errors associated with it
                    If frm.ClientAssetModelGrid.ErrorData.Rows.Count > eKeys.Count Then
                        ' Read only lets the user open a row's error text but not change it.
                        Fields.ClientAssetModelGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Read
                    Else
                        ' With no error row on the grid, the error button column is hidden.
                        Fields.ClientAssetModelGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.None
                    End If

                    ' disallow all inserts on this chunk
                    frm.ClientAssetModelGrid.IsInsertable = False

                    ' dirty the control
                    frm.ClientAssetModelGrid.IsDirty = True

                Else

                    ' we have no errors so no row error column should be displayed
                    Fields.ClientAssetModelGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.None

                    ' reset the grids insertable status
                    frm.ClientAssetModelGrid.IsInsertable = True

                    ' clean the control
                    frm.ClientAssetModelGrid.IsDirty = False

                End If

                ' clear the error data
                frm.ClientAssetModelGrid.ErrorData = Nothing

                ' bind the data
                frm.ClientAssetModelGrid.RefreshGrid(data)

                ' enable grid control
                frm.ClientAssetModelGrid.ControlPermissions.DesignPermissionType = PermissionType.Write
            Else
                ' clear control
                frm.ClientAssetModelGrid.ControlPermissions.DesignPermissionType = PermissionType.None
            End If

            ' apply security to grid
            frm.ClientAssetModelGrid.ControlPermissions.ApplyPermissionType()

        Catch ex As ScreenDataException

            ' handle database errors and display to user
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception

            ' handle generic errors and display to user
            _cfg.SetAbortAndClose(ex)

        Finally

            ' abort form if a critical error has occured
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

        End Try

    End Sub


    ''' <summary>
    ''' Same flow as Refresh_ClientAssetModelGrid, for the client's badge labels.
    ''' </summary>
    Public Sub Refresh_ClientBadgeLabelGrid()

        Dim frm = _cfg.Fields

        Try

            ' refresh combo box data sources
            RefreshGridCombos_ClientBadgeLabelGrid()

            If frm.ClientID.HasValue Then
                ' refresh combo box data sources
                RefreshGridCombos_ClientBadgeLabelGrid()

                ' perform database fetch and display results on grid
                ClientBadgeLabelGrid_DATA.CacheItem = APSV.DataLayer.ClientBadgeLabel.Get(frm.ClientID)
                ' A failed fetch is raised as ScreenDataException so that it is reported through
                ' the abort handler.
                If Not ClientBadgeLabelGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(ClientBadgeLabelGrid_DATA.CacheItem)

                ' enable grid control
                frm.ClientBadgeLabelGrid.ControlPermissions.RuntimePermissionType = PermissionType.Write

                ' create datatable
                Dim data As DataTable = ClientBadgeLabelGrid_DATA.CacheItem.Data

                ' add control columns
                data.Columns.Add(New DataColumn(Fields.ClientBadgeLabelGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                ' The control columns must exist before the error rows are merged, so that each
                ' ItemArray lines up with the columns.
                data.Columns.Add(New DataColumn(Fields.ClientBadgeLabelGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                ' HasChanged starts False for fetched rows, and merged rows overwrite it.
                data.Columns.Add(New DataColumn(Fields.ClientBadgeLabelGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                data.Columns.Add(New DataColumn(Fields.ClientBadgeLabelGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                data.Columns.Add(New DataColumn(Fields.ClientBadgeLabelGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                ' do we need to add any error rows from an unsuccessful save
                If frm.ClientBadgeLabelGrid.ErrorData IsNot Nothing Then

                    Dim eKeys As New List(Of String)

                    ' add remaining errors
                    For Each row As DataRow In frm.ClientBadgeLabelGrid.ErrorData.Rows

                        ' A null ID marks a row that was never saved, and it is inserted at the
                        ' top instead of matched.
                        Dim clientBadgeLabelID? = row.Field(Of Integer?)(Fields.ClientBadgeLabelGrid_Columns.ClientBadgeLabelID.ColumnName)

                        If clientBadgeLabelID.HasValue Then

                            ' update grid row with error
                            Dim r = data.Rows.Cast(Of DataRow)().Where(Function(d) Not IsDBNull(d(Fields.ClientBadgeLabelGrid_Columns.ClientBadgeLabelID.ColumnName)) AndAlso CStr(d(Fields.ClientBadgeLabelGrid_Columns.ClientBadgeLabelID.ColumnName)) = clientBadgeLabelID).Select(Function(rw) rw)
                            If r.Any() Then

                                ' merge the error data with the data
                                Dim i = data.Rows.IndexOf(r.ElementAtOrDefault(0))
                                ' This overwrites the first fetched row with a matching ID,
                                ' including its control columns.
                                data.Rows(i).ItemArray = row.ItemArray

                            Else
                                Dim errText = row.Field(Of String)(Fields.ClientBadgeLabelGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                ' The error text must contain a '*'. The message shows it from the
                                ' first '*' onward.
                                eKeys.Add($"{Fields.ClientBadgeLabelGrid_Columns.ClientBadgeLabelID.ColumnName}: {clientBadgeLabelID}{vbCrLf}{errText.Substring(errText.IndexOf("*"c)) & vbCrLf}")
                            End If

                        Else
                            ' insert new row
                            Dim newRow = data.NewRow()
                            newRow.ItemArray = row.ItemArray
                            ' Unsaved rows are placed first in the grid.
                            data.Rows.InsertAt(newRow, 0)
                        End If

                    Next

                    ' display remaining errors
                    If eKeys.Count > 0 Then
                        MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}" +
                                           $"Rows affected:{vbCrLf}{vbCrLf}" +
                                           $"{String.Join(vbCrLf, eKeys.ToArray())}",
                                           False)
                    End If

                    ' check if the column should be hidden because there are no errors associated with it
                    If frm.ClientBadgeLabelGrid.ErrorData.Rows.Count > eKeys.Count Then
                        ' Read only shows the error button without making it editable.
                        Fields.ClientBadgeLabelGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Read
                    Else
                        ' The error button column is hidden when no error row is on the grid.
                        Fields.ClientBadgeLabelGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.None
                    End If

                    ' disallow all inserts on this chunk
                    frm.ClientBadgeLabelGrid.IsInsertable = False

                    ' dirty the control
                    frm.ClientBadgeLabelGrid.IsDirty = True

                Else

                    ' we have no errors so no row error column should be displayed
                    Fields.ClientBadgeLabelGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.None

                    ' reset the grids insertable status
                    frm.ClientBadgeLabelGrid.IsInsertable = True

                    ' clean the control
                    frm.ClientBadgeLabelGrid.IsDirty = False

                End If

                ' clear the error data
                frm.ClientBadgeLabelGrid.ErrorData = Nothing

                ' bind the data
                frm.ClientBadgeLabelGrid.RefreshGrid(data)

                ' enable grid control
                frm.ClientBadgeLabelGrid.ControlPermissions.DesignPermissionType = PermissionType.Write
            Else
                ' clear control
                frm.ClientBadgeLabelGrid.ControlPermissions.DesignPermissionType = PermissionType.None
            End If

            ' apply security to grid
            frm.ClientBadgeLabelGrid.ControlPermissions.ApplyPermissionType()

        Catch ex As ScreenDataException

            ' handle database errors and display to user
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception

            ' handle generic errors and display to user
            _cfg.SetAbortAndClose(ex)

        Finally

            ' abort form if a critical error has occured
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

        End Try

    End Sub


    ''' <summary>
    ''' Same flow as the other refresh routines, for the client's asset types. This routine does not
    ''' refresh combo sources and never changes IsInsertable.
    ''' </summary>
    Public Sub Refresh_ClientAssetTypeGrid()

        Dim frm = _cfg.Fields

        Try

            ' perform database fetch and store in dataset for screen and controls to access - do this first so
            ' that new formsetdata can be surmised and used for flagging temp rows etc in the subsequent refresh_ routines
            If frm.ClientID.HasValue Then

                ' perform database fetch and display results on grid
                ClientAssetTypeGrid_DATA.CacheItem = APSV.DataLayer.ClientAssetType_List.Get(frm.ClientID)
                ' A failed fetch is raised as ScreenDataException so that the abort handler
                ' receives its details.
                If Not ClientAssetTypeGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(ClientAssetTypeGrid_DATA.CacheItem)

                ' enable grid control
                frm.ClientAssetTypeGrid.ControlPermissions.RuntimePermissionType = PermissionType.Write

                ' create datatable
                Dim data As DataTable = ClientAssetTypeGrid_DATA.CacheItem.Data

                ' add control columns
                data.Columns.Add(New DataColumn(Fields.ClientAssetTypeGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                ' The columns are added before the merge below, because each merge copies a full
                ' ItemArray.
                data.Columns.Add(New DataColumn(Fields.ClientAssetTypeGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                ' HasChanged starts False for fetched rows, and merged rows overwrite it.
                data.Columns.Add(New DataColumn(Fields.ClientAssetTypeGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                data.Columns.Add(New DataColumn(Fields.ClientAssetTypeGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                data.Columns.Add(New DataColumn(Fields.ClientAssetTypeGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                ' do we need to add any error rows from an unsuccessful save
                If frm.ClientAssetTypeGrid.ErrorData IsNot Nothing Then

                    Dim eKeys As New List(Of String)

                    ' add remaining errors
                    For Each row As DataRow In frm.ClientAssetTypeGrid.ErrorData.Rows

                        ' A null ID marks a never-saved row, and it is inserted at the top.
                        Dim clientAssetTypeID? = row.Field(Of Integer?)(Fields.ClientAssetTypeGrid_Columns.ClientAssetTypeID.ColumnName)

                        If clientAssetTypeID.HasValue Then

                            ' update grid row with error
                            Dim r = data.Rows.Cast(Of DataRow)().Where(Function(d) Not IsDBNull(d(Fields.ClientAssetTypeGrid_Columns.ClientAssetTypeID.ColumnName)) AndAlso CStr(d(Fields.ClientAssetTypeGrid_Columns.ClientAssetTypeID.ColumnName)) = clientAssetTypeID).Select(Function(rw) rw)
                            If r.Any() Then

                                ' merge the error data with the data
                                Dim i = data.Rows.IndexOf(r.ElementAtOrDefault(0))
                                ' This copies all values from the error row onto the first fetched
                                ' row with a matching ID.
                                data.Rows(i).ItemArray = row.ItemArray

                            Else
                                Dim errText = row.Field(Of String)(Fields.ClientAssetTypeGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                ' The error text must contain a '*'. Only the part from the first
                                ' '*' is listed.
                                eKeys.Add($"{Fields.ClientAssetTypeGrid_Columns.ClientAssetTypeID.ColumnName}: {clientAssetTypeID}{vbCrLf}{errText.Substring(errText.IndexOf("*"c)) & vbCrLf}")
                            End If

                        Else
                            ' insert new row
                            Dim newRow = data.NewRow()
                            newRow.ItemArray = row.ItemArray
                            data.Rows.InsertAt(newRow, 0)
                        End If

                    Next

                    ' display remaining errors
                    If eKeys.Count > 0 Then
                        MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}" +
                                           $"Rows affected:{vbCrLf}{vbCrLf}" +
                                           $"{String.Join(vbCrLf, eKeys.ToArray())}",
                                           False)
                    End If

                    ' check if the column should be hidden because there are no errors associated with it
                    If frm.ClientAssetTypeGrid.ErrorData.Rows.Count > eKeys.Count Then
                        ' The error button column is shown read only.
                        Fields.ClientAssetTypeGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Read
                    Else
                        ' The error button column is hidden.
                        Fields.ClientAssetTypeGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.None
                    End If

                    ' dirty the control
                    frm.ClientAssetTypeGrid.IsDirty = True

                Else

                    ' we have no errors so no row error column should be displayed
                    Fields.ClientAssetTypeGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.None

                    ' clean the control
                    frm.ClientAssetTypeGrid.IsDirty = False

                End If

                ' clear the error data
                frm.ClientAssetTypeGrid.ErrorData = Nothing

                ' bind the data
                frm.ClientAssetTypeGrid.RefreshGrid(data)

                ' enable grid control
                frm.ClientAssetTypeGrid.ControlPermissions.DesignPermissionType = PermissionType.Write
            Else
                ' clear control
                frm.ClientAssetTypeGrid.ControlPermissions.DesignPermissionType = PermissionType.None
            End If

            ' apply security to grid
            frm.ClientAssetTypeGrid.ControlPermissions.ApplyPermissionType()

        Catch ex As ScreenDataException

            ' handle database errors and display to user
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception

            ' handle generic errors and display to user
            _cfg.SetAbortAndClose(ex)

        Finally

            ' abort form if a critical error has occured
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

        End Try

    End Sub


#End Region

End Class
End Namespace
