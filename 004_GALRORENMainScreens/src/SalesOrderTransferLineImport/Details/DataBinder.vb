' Loads one sales order and its valid and invalid transfer-line imports into a screen's fields and
' two grids. RefreshControls clears the fields on first use, calls LoadScreenData to put the
' sales-order row into the shared SCREENDATA cache, and copies four values from that row into the
' fields. Each grid refresh method uses the same SalesOrderID to fetch its own rows into its own
' cache. It then adds five tracking columns, merges back any pending error rows and hands the
' table to the grid. RefreshControls must set SalesOrderID before either grid refresh can load
' anything, because with no ID both grids are hidden.
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports GALROREN.Common.DAL.Silos
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Helpers

Namespace SalesOrderTransferLineImport.Details

	Public Class DataBinder

#Region "Properties"

        ''' <summary>
        ''' Configuration shared with the screen. Its Fields object supplies the SalesOrderID used
        ''' as the key for every fetch and receives the loaded values. Its abort state decides
        ''' whether the screen is closed after a failure.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Set to False by the constructor and again at the end of each RefreshControls that gets
        ''' past the abort check.
        ''' </summary>
        Private _IsDirty As Boolean = False
        Public Property IsDirty() As Boolean
            Get
                Return _IsDirty
            End Get
            Set(ByVal value As Boolean)
                _IsDirty = value
            End Set
        End Property

#End Region

#Region "Constructor"

        Public Sub New(configuration As Configuration)

            IsDirty = False

            _cfg = configuration
            IsDirty = False
        End Sub

#End Region

#Region "Methods (Support)"

        ''' <summary>
        ''' Fetches the sales order for the current SalesOrderID into SCREENDATA.CacheItem, or sets
        ''' the cache to Nothing when there is no ID. A failed call and a result that is not exactly
        ''' one row each throw ScreenDataException, with flag arguments False, False and True, False
        ''' respectively. Nothing here catches it, so it reaches the caller of RefreshControls.
        ''' </summary>
        Private Sub LoadScreenData()

            With _cfg.Fields
                If .SalesOrderID IsNot Nothing Then

                    Dim salesOrderItem = APSV.DataLayer.SalesOrder.Get(.SalesOrderID, Nothing)

                    If salesOrderItem.Success = False Then
                        Throw New ScreenDataException(salesOrderItem, False, False)
                    End If

                    If salesOrderItem.IsSingleRow = False Then
                        Throw New ScreenDataException(salesOrderItem, True, False)
                    End If

                    ' Only a successful single-row result is cached, which the single-value reads
                    ' in RefreshControls depend on.
                    SCREENDATA.CacheItem = salesOrderItem

                Else
                    SCREENDATA.CacheItem = Nothing
                End If
            End With
        End Sub


#End Region

#Region "Methods (Controls)"

        ''' <summary>
        ''' Loads the sales order and fills the header fields from it, with field events switched
        ''' off while the values are written.
        ''' </summary>
        Public Sub RefreshControls()

            With _cfg.Fields
                ' Suppressed so that writing loaded values into the fields does not raise field
                ' events; both normal exits below switch suppression off again.
                WFSV.IsSuppressEvents = True

                ' On the first refresh every field is cleared and SalesOrderID comes from the
                ' spawn parameters. Later refreshes keep whatever ID the fields hold and reload
                ' it.
                If _cfg.IsInitialised = False Then
                    .HasInvalidTransferImport = False
                    .HasNoSalesOrderTransferLineImport = False
                    .HasValidTransferImport = False
                    .SalesOrderFullName = Nothing
                    .SalesOrderID = Nothing
                    .SalesOrderID = _cfg.SpawnParameters.SalesOrderID
                End If

                LoadScreenData()

                ' The abort flag lives on the configuration and may already be set. In that case
                ' the method leaves without reading the cache or clearing IsDirty.
                If _cfg.IsAbortAndClose = True Then
                    WFSV.IsSuppressEvents = False
                    Exit Sub
                End If

                ' Each read is guarded by the ID because SCREENDATA.CacheItem is Nothing when
                ' there is no ID. Without an ID the four fields keep their earlier values, which
                ' on the first refresh are the cleared ones.
                If .SalesOrderID IsNot Nothing Then .HasInvalidTransferImport = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.SalesOrder.Fields.HasInvalidTransferImport, True)
                If .SalesOrderID IsNot Nothing Then .HasNoSalesOrderTransferLineImport = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.SalesOrder.Fields.HasNoSalesOrderTransferLineImport, True)
                If .SalesOrderID IsNot Nothing Then .HasValidTransferImport = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.SalesOrder.Fields.HasValidTransferImport, True)
                If .SalesOrderID IsNot Nothing Then .SalesOrderFullName = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.SalesOrder.Fields.SalesOrderFullName, True)
                WFSV.IsSuppressEvents = False

                ' The fields now match the stored sales order, so nothing counts as changed yet.
                IsDirty = False
            End With

        End Sub

        Public Sub SetControlInitialValues()

        End Sub

        ''' <summary>
        ''' Rebuilds the valid-import grid from the data layer, keeping any error rows the grid held
        ''' from an earlier failed operation. With no SalesOrderID the grid is only hidden. Any
        ''' exception is turned into the configuration's abort state rather than rethrown.
        ''' </summary>
        Public Sub Refresh_SalesOrderTransferLine_ValidImportGrid()

            With _cfg.Fields
                Try
                    If .SalesOrderID IsNot Nothing Then

                        ' Stored in the grid's own cache, separate from SCREENDATA, so the two
                        ' grids and the header keep independent results.
                        SalesOrderTransferLine_ValidImportGrid_DATA.CacheItem = APSV.DataLayer.SalesOrderTransferLine_ValidImport.Get(.SalesOrderID)

                        If SalesOrderTransferLine_ValidImportGrid_DATA.CacheItem.Success = False Then
                            Throw New ScreenDataException(SalesOrderTransferLine_ValidImportGrid_DATA.CacheItem, False, False)
                        End If

                        .SalesOrderTransferLine_ValidImportGrid.ControlPermissions.RuntimePermissionType = PermissionType.Edit
                        Dim dt = SalesOrderTransferLine_ValidImportGrid_DATA.CacheItem.Data

                        ' These five columns are added to the fetched table so its trailing
                        ' columns line up with the error rows, whose ItemArray is copied across by
                        ' position below. Rows that were just fetched get the column defaults:
                        ' valid, not deleted, unchanged, no error flag and empty error text.
                        dt.Columns.Add(New DataColumn(Fields.SalesOrderTransferLine_ValidImportGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                        dt.Columns.Add(New DataColumn(Fields.SalesOrderTransferLine_ValidImportGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        dt.Columns.Add(New DataColumn(Fields.SalesOrderTransferLine_ValidImportGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        dt.Columns.Add(New DataColumn(Fields.SalesOrderTransferLine_ValidImportGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        dt.Columns.Add(New DataColumn(Fields.SalesOrderTransferLine_ValidImportGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                        ' ErrorData holds rows that the grid returned with errors. Each one is
                        ' matched by ImportTransferOrderLineID against the fresh table, so the
                        ' user sees the error on the current version of the row.
                        If .SalesOrderTransferLine_ValidImportGrid.ErrorData IsNot Nothing Then
                            Dim missingRows = New List(Of String)
                            For Each rowError As DataRow In .SalesOrderTransferLine_ValidImportGrid.ErrorData.Rows
                                ' Read as a nullable integer because rows not yet stored have no
                                ' ID.
                                Dim primaryKey = rowError.Field(Of Int32?)(Fields.SalesOrderTransferLine_ValidImportGrid_Columns.ImportTransferOrderLineID.ColumnName)
                                If primaryKey IsNot Nothing Then
                                    ' Scans every fetched row for the same ID; the query is
                                    ' evaluated once by Any and again by ElementAtOrDefault.
                                    Dim rowExisting = (
                                    From row As DataRow In dt.Rows.Cast(Of Object)
                                    Where row.Field(Of Int32?)(Fields.SalesOrderTransferLine_ValidImportGrid_Columns.ImportTransferOrderLineID.ColumnName) = primaryKey
                                    Select row
                                    )
                                    If rowExisting.Any = False Then
                                        Dim errorDescription = rowError.Field(Of String)(Fields.SalesOrderTransferLine_ValidImportGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                        ' Builds one message entry: the key column name and the
                                        ' key, then on the next line the part of the error text
                                        ' that starts at its first asterisk.
                                        missingRows.Add($"{Fields.SalesOrderTransferLine_ValidImportGrid_Columns.ImportTransferOrderLineID.ColumnName}: {primaryKey}{vbCrLf}{If(String.Concat(errorDescription.Substring(errorDescription.IndexOf("*"c)), vbCrLf), "")}")
                                    Else
                                        ' The first matching row is replaced in place with every
                                        ' value of the error row, including its error flag and
                                        ' text.
                                        Dim positionIndex As Integer = dt.Rows.IndexOf(rowExisting.ElementAtOrDefault(0))
                                        dt.Rows(positionIndex).ItemArray = rowError.ItemArray
                                    End If
                                Else
                                    ' A row without an ID cannot be matched, so it is added as a
                                    ' new row at the top of the grid.
                                    Dim row As DataRow = dt.NewRow()
                                    row.ItemArray = rowError.ItemArray
                                    dt.Rows.InsertAt(row, 0)
                                End If
                            Next

                            ' A single message lists every error row whose grid row was not found,
                            ' instead of one message per row.
                            If missingRows.Count > 0 Then
                                MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, missingRows.ToArray)}", False)

                            End If
                            ' The error button is shown only if at least one error row reached the
                            ' grid. For example, with 3 error rows of which 1 is missing, 3 > 1
                            ' gives View. With 2 error rows that are both missing, 2 > 2 is false,
                            ' giving Hidden.
                            If .SalesOrderTransferLine_ValidImportGrid.ErrorData.Rows.Count > missingRows.Count Then
                                Fields.SalesOrderTransferLine_ValidImportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.View
                            Else
                                Fields.SalesOrderTransferLine_ValidImportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                            End If

                            ' The merged error rows carry unsaved edits, so the grid is marked
                            ' dirty.
                            .SalesOrderTransferLine_ValidImportGrid.IsDirty = True
                        Else
                            ' With no pending errors the table is exactly what the data layer
                            ' returned, so the grid starts clean and without the error button.
                            Fields.SalesOrderTransferLine_ValidImportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                            .SalesOrderTransferLine_ValidImportGrid.IsDirty = False
                        End If
                        ' Cleared after use so the same errors are not merged again on the next
                        ' refresh.
                        .SalesOrderTransferLine_ValidImportGrid.ErrorData = Nothing

                        ' The table is passed with its added columns and merged rows.
                        .SalesOrderTransferLine_ValidImportGrid.RefreshGrid(dt, Nothing)
                        .SalesOrderTransferLine_ValidImportGrid.ControlPermissions.DesignPermissionType = PermissionType.Edit
                    Else
                        ' Without a sales order there is nothing to list.
                        .SalesOrderTransferLine_ValidImportGrid.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                    End If

                    ' Applies the design permission chosen in the branch above together with the
                    ' runtime permission.
                    .SalesOrderTransferLine_ValidImportGrid.ControlPermissions.ApplyPermissionType()

                Catch ex As ScreenDataException
                    ' A ScreenDataException passes its own message, parameter text and user
                    ' message to the abort state.
                    _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, $"C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderTransferLineImport\SalesOrderTransferLineImport.Details\DataBinder.vb", NameOf(Refresh_SalesOrderTransferLine_ValidImportGrid))
                Catch ex As Exception
                    ' Any other exception passes only the exception itself and where it happened.
                    _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, $"C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderTransferLineImport\SalesOrderTransferLineImport.Details\DataBinder.vb", NameOf(Refresh_SalesOrderTransferLine_ValidImportGrid))
                Finally
                    ' Checked whether the flag was set here or earlier, so an earlier abort also
                    ' triggers the critical-error handling after this refresh.
                    If _cfg.IsAbortAndClose = True Then
                        MainForm.ScreenCriticalError(_cfg)
                    End If
                End Try
            End With
        End Sub


        ''' <summary>
        ''' Same steps as the valid-import refresh, applied to the invalid-import grid with its own
        ''' cache, columns, error data and error button. A change to the merge or permission logic
        ''' in one method must be repeated here to keep the grids consistent.
        ''' </summary>
        Public Sub Refresh_SalesOrderTransferLine_InvalidImportGrid()

            With _cfg.Fields
                Try
                    If .SalesOrderID IsNot Nothing Then

                        ' The call is keyed by the same SalesOrderID as the header and the
                        ' valid-import grid.
                        SalesOrderTransferLine_InvalidImportGrid_DATA.CacheItem = APSV.DataLayer.SalesOrderTransferLine_InvalidImport.Get(.SalesOrderID)

                        If SalesOrderTransferLine_InvalidImportGrid_DATA.CacheItem.Success = False Then
                            Throw New ScreenDataException(SalesOrderTransferLine_InvalidImportGrid_DATA.CacheItem, False, False)
                        End If

                        .SalesOrderTransferLine_InvalidImportGrid.ControlPermissions.RuntimePermissionType = PermissionType.Edit
                        Dim dt = SalesOrderTransferLine_InvalidImportGrid_DATA.CacheItem.Data

                        ' As for the valid grid, these columns must line up by position with the
                        ' error rows whose ItemArray is copied in.
                        dt.Columns.Add(New DataColumn(Fields.SalesOrderTransferLine_InvalidImportGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                        dt.Columns.Add(New DataColumn(Fields.SalesOrderTransferLine_InvalidImportGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        dt.Columns.Add(New DataColumn(Fields.SalesOrderTransferLine_InvalidImportGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        dt.Columns.Add(New DataColumn(Fields.SalesOrderTransferLine_InvalidImportGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        dt.Columns.Add(New DataColumn(Fields.SalesOrderTransferLine_InvalidImportGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                        If .SalesOrderTransferLine_InvalidImportGrid.ErrorData IsNot Nothing Then
                            Dim missingRows = New List(Of String)
                            For Each rowError As DataRow In .SalesOrderTransferLine_InvalidImportGrid.ErrorData.Rows
                                Dim primaryKey = rowError.Field(Of Int32?)(Fields.SalesOrderTransferLine_InvalidImportGrid_Columns.ImportTransferOrderLineID.ColumnName)
                                If primaryKey IsNot Nothing Then
                                    Dim rowExisting = (
                                    From row As DataRow In dt.Rows.Cast(Of Object)
                                    Where row.Field(Of Int32?)(Fields.SalesOrderTransferLine_InvalidImportGrid_Columns.ImportTransferOrderLineID.ColumnName) = primaryKey
                                    Select row
                                    )
                                    If rowExisting.Any = False Then
                                        Dim errorDescription = rowError.Field(Of String)(Fields.SalesOrderTransferLine_InvalidImportGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                        ' Message entry for an error row whose ID is no longer in
                                        ' the fetched data.
                                        missingRows.Add($"{Fields.SalesOrderTransferLine_InvalidImportGrid_Columns.ImportTransferOrderLineID.ColumnName}: {primaryKey}{vbCrLf}{If(String.Concat(errorDescription.Substring(errorDescription.IndexOf("*"c)), vbCrLf), "")}")
                                    Else
                                        Dim positionIndex As Integer = dt.Rows.IndexOf(rowExisting.ElementAtOrDefault(0))
                                        dt.Rows(positionIndex).ItemArray = rowError.ItemArray
                                    End If
                                Else
                                    Dim row As DataRow = dt.NewRow()
                                    row.ItemArray = rowError.ItemArray
                                    ' Rows without an ID are placed at the top, as in the valid
                                    ' grid.
                                    dt.Rows.InsertAt(row, 0)
                                End If
                            Next

                            If missingRows.Count > 0 Then
                                MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, missingRows.ToArray)}", False)

                            End If
                            ' View when at least one error row was placed on the grid, otherwise
                            ' Hidden.
                            If .SalesOrderTransferLine_InvalidImportGrid.ErrorData.Rows.Count > missingRows.Count Then
                                Fields.SalesOrderTransferLine_InvalidImportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.View
                            Else
                                Fields.SalesOrderTransferLine_InvalidImportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                            End If

                            .SalesOrderTransferLine_InvalidImportGrid.IsDirty = True
                        Else
                            Fields.SalesOrderTransferLine_InvalidImportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                            .SalesOrderTransferLine_InvalidImportGrid.IsDirty = False
                        End If
                        ' Consumed here so the same errors are not merged again on the next
                        ' refresh.
                        .SalesOrderTransferLine_InvalidImportGrid.ErrorData = Nothing

                        .SalesOrderTransferLine_InvalidImportGrid.RefreshGrid(dt, Nothing)
                        .SalesOrderTransferLine_InvalidImportGrid.ControlPermissions.DesignPermissionType = PermissionType.Edit
                    Else
                        .SalesOrderTransferLine_InvalidImportGrid.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                    End If

                    .SalesOrderTransferLine_InvalidImportGrid.ControlPermissions.ApplyPermissionType()

                Catch ex As ScreenDataException
                    _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, $"C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderTransferLineImport\SalesOrderTransferLineImport.Details\DataBinder.vb", NameOf(Refresh_SalesOrderTransferLine_InvalidImportGrid))
                Catch ex As Exception
                    _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, $"C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderTransferLineImport\SalesOrderTransferLineImport.Details\DataBinder.vb", NameOf(Refresh_SalesOrderTransferLine_InvalidImportGrid))
                Finally
                    If _cfg.IsAbortAndClose = True Then
                        MainForm.ScreenCriticalError(_cfg)
                    End If
                End Try
            End With
        End Sub


#End Region

#Region "Methods (Sub-Screens)"

        ''' <summary>
        ''' Returns the full name loaded by RefreshControls. It is Nothing before the first refresh
        ''' and when the screen has no sales order.
        ''' </summary>
        Public Function GetScreenSubTitle() As String

            Return _cfg.Fields.SalesOrderFullName


        End Function


#End Region

#Region "Methods (Export)"


#End Region

    End Class
End Namespace
