' Loads one stocktake's details and its asset audit import rows into the fields held by a
' Configuration, and refreshes the screen's two import grids and an Excel report from them.
' RefreshControls is the entry point: on first entry it resets the fields and takes StocktakeID
' from the spawn parameters, calls LoadScreenData to put the single stocktake row into
' SCREENDATA.CacheItem, and then copies three import flags and the reference from that row. Each
' grid refresh fetches rows for the same StocktakeID, adds status and error columns, and merges
' any ErrorData the grid still holds before it rebinds. Data failures in the grid and report
' methods are handled in place, and the grid methods route them to SetAbortAndClose and
' MainForm.ScreenCriticalError.
Namespace StocktakeAssetAudit.Details
    Public Class DataBinder

        ''' <summary>
        ''' Screen configuration that every method here reads or writes: its Fields, spawn
        ''' parameters, initialisation flag and abort-and-close state.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Cleared by the constructor and again at the end of a full RefreshControls pass; nothing
        ''' in this class sets it to True.
        ''' </summary>
        Public Property IsDirty As Boolean = False

#Region "Construction and Destruction"

        Public Sub New(configuration As Configuration)
            _cfg = configuration
            IsDirty = False
        End Sub

#End Region 'Construction and Destruction

#Region "Screen Specific Behaviour"

        ''' <summary>
        ''' Fetches the stocktake by ID and insists on a successful result with exactly one row,
        ''' because RefreshControls reads single values from it. A failed fetch and a non-single-row
        ''' result both throw ScreenDataException, with different second arguments. With no
        ''' StocktakeID the shared cache item is set to Nothing.
        ''' </summary>
        Private Sub LoadScreenData()
            With _cfg.Fields
                If .StocktakeID.HasValue Then
                    Dim cacheItem As GALROREN.Common.DAL.Framework.CacheItem = GALROREN.Common.Helpers.APSV.DataLayer.StockTake.Get(.StocktakeID)
                    If Not cacheItem.Success Then
                        Throw New GALROREN.Common.Structures.ScreenDataException(cacheItem, False, False)
                    End If
                    If Not cacheItem.IsSingleRow Then
                        Throw New GALROREN.Common.Structures.ScreenDataException(cacheItem, True, False)
                    End If
                    ' SCREENDATA.CacheItem is shared state; RefreshControls reads the flags and
                    ' the reference from it straight after this call.
                    SCREENDATA.CacheItem = cacheItem
                Else
                    SCREENDATA.CacheItem = Nothing
                End If
            End With
        End Sub

#End Region 'Screen Specific Behaviour

#Region "Control Binding and Save Operations"

        ''' <summary>
        ''' Populates the screen fields from spawn parameters and the loaded stocktake while events
        ''' are suppressed. On the normal path, on the abort path and when LoadScreenData throws,
        ''' suppression is switched off again before the method leaves.
        ''' </summary>
        Public Sub RefreshControls()
            With _cfg.Fields
                WFSV.IsSuppressEvents = True

                ' No need to refresh where we are re-entering the screen
                If Not _cfg.IsInitialised Then
                    '*** Set all field values to their pre-population defaults
                    .HasNoStocktakeAssetAuditImport = New Boolean?(False)
                    .HasStocktakeAssetAuditImport_InvalidImport = New Boolean?(False)
                    .HasStocktakeAssetAuditImport_ValidImport = New Boolean?(False)
                    ' The ID is cleared first so that a missing spawn value leaves the screen with
                    ' no stocktake, instead of keeping an older ID.
                    .StocktakeID = Nothing
                    .StocktakeRef = Nothing

                    '*** Pre-population - First attempt will always be to use the spawn parameters (if any)
                    .StocktakeID = _cfg.SpawnParameters.StocktakeID

                End If

                ' Load screen data (Cache Items etc)...
                Try
                    ' If loading fails, suppression is turned off before the exception is rethrown
                    ' to the caller; otherwise the screen would stay with events suppressed.
                    LoadScreenData()
                Catch
                    WFSV.IsSuppressEvents = False
                    Throw
                End Try
                ' The configuration may already be flagged to abort; in that case the fields are
                ' left as they are and only event suppression is undone.
                If _cfg.IsAbortAndClose Then
                    WFSV.IsSuppressEvents = False
                    Return
                End If

                '*** Now update specific fields as required
                If .StocktakeID.HasValue Then .HasNoStocktakeAssetAuditImport = New Boolean?(SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.StockTake.Fields.HASNOSTOCKTAKEASSETAUDITIMPORT, True))
                If .StocktakeID.HasValue Then .HasStocktakeAssetAuditImport_InvalidImport = New Boolean?(SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.StockTake.Fields.HASSTOCKTAKEASSETAUDITIMPORT_INVALIDIMPORT, True))
                If .StocktakeID.HasValue Then .HasStocktakeAssetAuditImport_ValidImport = New Boolean?(SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Common.DAL.Silos.StockTake.Fields.HASSTOCKTAKEASSETAUDITIMPORT_VALIDIMPORT, True))

                ' StocktakeRef is the value that GetScreenSubTitle returns later.
                If .StocktakeID.HasValue Then .StocktakeRef = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.StockTake.Fields.STOCKTAKEREF, True)

                WFSV.IsSuppressEvents = False
                ' The screen has just been loaded from stored data, so it starts with no unsaved
                ' change.
                Me.IsDirty = False
            End With
        End Sub

        ''' <summary>
        ''' Empty; there are no initial control values to set for this screen.
        ''' </summary>
        Public Sub SetControlInitialValues()
        End Sub

#End Region 'Control Binding and Save Operations

#Region "Grid Presentation"

        ''' <summary>
        ''' Rebuilds the valid-import grid for the current stocktake. It fetches the rows, adds five
        ''' working columns, merges the rows in the grid's ErrorData, shows any rows it could not
        ''' place, sets error-button and grid permissions, and then applies them. Any exception sets
        ''' abort-and-close, and the Finally block raises the screen's critical error whenever abort
        ''' is flagged, including a flag that was set before this call.
        ''' </summary>
        Public Sub Refresh_StocktakeAssetAudit_ValidImportGrid()
            With _cfg.Fields
                Try
                    If .StocktakeID.HasValue Then
                        ' Unlike LoadScreenData, only success is checked here; any number of rows,
                        ' including none, is acceptable for a grid.
                        StocktakeAssetAudit_ValidImportGrid_DATA.CacheItem = GALROREN.Common.Helpers.APSV.DataLayer.StocktakeAssetAudit_ValidImport.Get(.StocktakeID)
                        If Not StocktakeAssetAudit_ValidImportGrid_DATA.CacheItem.Success Then Throw New GALROREN.Common.Structures.ScreenDataException(StocktakeAssetAudit_ValidImportGrid_DATA.CacheItem, False, False)

                        'Grid Presentation
                        .StocktakeAssetAudit_ValidImportGrid.ControlPermissions.RuntimePermissionType = Security.PermissionType.AccessAllowed

                        Dim dt = StocktakeAssetAudit_ValidImportGrid_DATA.CacheItem.Data

                        ' Adding a column with a DefaultValue fills the rows already in the table,
                        ' so every fetched row starts valid, not deleted, unchanged, with no error
                        ' and empty error text.
                        dt.Columns.Add(New DataColumn(Fields.StocktakeAssetAudit_ValidImportGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                        dt.Columns.Add(New DataColumn(Fields.StocktakeAssetAudit_ValidImportGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        dt.Columns.Add(New DataColumn(Fields.StocktakeAssetAudit_ValidImportGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})

                        dt.Columns.Add(New DataColumn(Fields.StocktakeAssetAudit_ValidImportGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        dt.Columns.Add(New DataColumn(Fields.StocktakeAssetAudit_ValidImportGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                        ' Check for Error Data coming off the grid and add it to the Data Table
                        If .StocktakeAssetAudit_ValidImportGrid.ErrorData IsNot Nothing Then
                            Dim unmatchedRows As New List(Of String)

                            ' Each error row either replaces the stored row with the same import
                            ' ID, or, when it has no ID, is added as a new row. The ItemArray
                            ' copies assume the error rows have the same column layout as this
                            ' table, including the five columns just added.
                            For Each row As DataRow In .StocktakeAssetAudit_ValidImportGrid.ErrorData.Rows

                                Dim idMatch = row.Field(Of Integer?)(Fields.StocktakeAssetAudit_ValidImportGrid_Columns.StocktakeAssetAuditImportID.ColumnName)
                                If idMatch.HasValue Then
                                    'Find and Update Existing Row in Grid
                                    Dim list As IEnumerable(Of DataRow) = From row1 As DataRow In dt.Rows
                                                                          Where row1.Field(Of Integer?)(Fields.StocktakeAssetAudit_ValidImportGrid_Columns.StocktakeAssetAuditImportID.ColumnName) = idMatch
                                                                          Select row1

                                    'Items not discarded properly
                                    If Not list.Any() Then
                                        Dim errorText = row.Field(Of String)(Fields.StocktakeAssetAudit_ValidImportGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                        ' Text from the first "*" onward is kept. For example, ID
                                        ' 42 with error text "Row 3 * Tag not found" is listed as
                                        ' the ID column name, ": 42", a line break, then "* Tag
                                        ' not found".
                                        unmatchedRows.Add($"{Fields.StocktakeAssetAudit_ValidImportGrid_Columns.StocktakeAssetAuditImportID.ColumnName}: {idMatch}{vbNewLine}{errorText.Substring(errorText.IndexOf("*"c)) & vbNewLine}")
                                        Continue For
                                    End If

                                    ' Only the first row with a matching ID is overwritten, and
                                    ' its position in the table is unchanged.
                                    dt.Rows(dt.Rows.IndexOf(list(0))).ItemArray = row.ItemArray

                                Else
                                    ' Add New Row to Grid
                                    Dim newRow = dt.NewRow()
                                    newRow.ItemArray = row.ItemArray
                                    ' New rows go in at index 0, so they appear at the top of the
                                    ' grid. Two ID-less error rows A then B end up with B above A.
                                    dt.Rows.InsertAt(newRow, 0)
                                End If

                            Next row

                            ' Display a Message Box
                            If unmatchedRows.Count > 0 Then
                                ' One message lists every unplaced row, separated by blank lines,
                                ' after the whole loop has run.
                                MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine}{vbNewLine}Rows affected:{vbNewLine}{vbNewLine}{String.Join(vbNewLine, unmatchedRows.ToArray)}", False)
                            End If


                            ' Update Error Column and Button Visibility
                            If .StocktakeAssetAudit_ValidImportGrid.ErrorData.Rows.Count > unmatchedRows.Count Then
                                ' The button column is shown read-only when at least one error row
                                ' reached the grid. For example, 3 error rows with 1 unmatched
                                ' gives 3 > 1, so ReadOnly; 2 rows that are both unmatched give
                                ' NotApplicable. Rows without an ID always count as placed.
                                Fields.StocktakeAssetAudit_ValidImportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.ReadOnly
                            Else
                                Fields.StocktakeAssetAudit_ValidImportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.NotApplicable
                            End If

                            ' The grid is marked dirty whenever error data was merged, even if
                            ' every row went unmatched.
                            .StocktakeAssetAudit_ValidImportGrid.IsDirty = True

                        Else
                            ' No Error Data so Hide Error Column and Button
                            Fields.StocktakeAssetAudit_ValidImportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.NotApplicable
                            ' With no error data, the grid reflects stored data only.
                            .StocktakeAssetAudit_ValidImportGrid.IsDirty = False

                        End If

                        ' Clear Error Data after the refresh
                        .StocktakeAssetAudit_ValidImportGrid.ErrorData = Nothing

                        ' ErrorData was cleared just before this, so a later refresh will not
                        ' merge the same error rows again.
                        .StocktakeAssetAudit_ValidImportGrid.RefreshGrid(dt, Nothing)
                        ' Design permission is set to AccessAllowed only after data is bound; with
                        ' no stocktake it becomes NotApplicable instead.
                        .StocktakeAssetAudit_ValidImportGrid.ControlPermissions.DesignPermissionType = Security.PermissionType.AccessAllowed

                    Else
                        'No data in the grid
                        .StocktakeAssetAudit_ValidImportGrid.ControlPermissions.DesignPermissionType = Security.PermissionType.NotApplicable
                    End If

                    ' Both branches set a design permission, and it takes effect here. In the data
                    ' branch, the runtime permission has also been set to AccessAllowed.
                    .StocktakeAssetAudit_ValidImportGrid.ControlPermissions.ApplyPermissionType()

                Catch ex As GALROREN.Common.Structures.ScreenDataException
                    ' A ScreenDataException passes its message, parameter text and user message on
                    ' to the abort.
                    _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
                Catch ex As Exception
                    ' Any other exception is recorded with no extra text.
                    _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
                Finally
                    If _cfg.IsAbortAndClose Then
                        MainForm.ScreenCriticalError(_cfg)
                    End If
                End Try
            End With

        End Sub

        ''' <summary>
        ''' Same steps and rules as the valid-import grid, using the invalid-import data layer and
        ''' that grid's columns, error data and permissions.
        ''' </summary>
        Public Sub Refresh_StocktakeAssetAudit_InvalidImportGrid()
            With _cfg.Fields
                Try
                    If .StocktakeID.HasValue Then
                        ' Only success is checked; an empty result still binds an empty grid.
                        StocktakeAssetAudit_InvalidImportGrid_DATA.CacheItem = GALROREN.Common.Helpers.APSV.DataLayer.StocktakeAssetAudit_InvalidImport.Get(.StocktakeID)
                        If Not StocktakeAssetAudit_InvalidImportGrid_DATA.CacheItem.Success Then Throw New GALROREN.Common.Structures.ScreenDataException(StocktakeAssetAudit_InvalidImportGrid_DATA.CacheItem, False, False)

                        'Grid Presentation
                        .StocktakeAssetAudit_InvalidImportGrid.ControlPermissions.RuntimePermissionType = Security.PermissionType.AccessAllowed

                        Dim dt = StocktakeAssetAudit_InvalidImportGrid_DATA.CacheItem.Data

                        dt.Columns.Add(New DataColumn(Fields.StocktakeAssetAudit_InvalidImportGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                        dt.Columns.Add(New DataColumn(Fields.StocktakeAssetAudit_InvalidImportGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        dt.Columns.Add(New DataColumn(Fields.StocktakeAssetAudit_InvalidImportGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        dt.Columns.Add(New DataColumn(Fields.StocktakeAssetAudit_InvalidImportGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        dt.Columns.Add(New DataColumn(Fields.StocktakeAssetAudit_InvalidImportGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                        ' Check for Error Data coming off the grid and add it to the Data Table
                        If .StocktakeAssetAudit_InvalidImportGrid.ErrorData IsNot Nothing Then
                            Dim unmatchedRows As New List(Of String)

                            For Each row As DataRow In .StocktakeAssetAudit_InvalidImportGrid.ErrorData.Rows

                                Dim idMatch = row.Field(Of Integer?)(Fields.StocktakeAssetAudit_InvalidImportGrid_Columns.StocktakeAssetAuditImportID.ColumnName)
                                If idMatch.HasValue Then
                                    'Find and Update Existing Row in Grid
                                    Dim list As IEnumerable(Of DataRow) = From row1 As DataRow In dt.Rows
                                                                          Where row1.Field(Of Integer?)(Fields.StocktakeAssetAudit_InvalidImportGrid_Columns.StocktakeAssetAuditImportID.ColumnName) = idMatch
                                                                          Select row1

                                    'Items not discarded properly
                                    If Not list.Any() Then
                                        Dim errorText = row.Field(Of String)(Fields.StocktakeAssetAudit_InvalidImportGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                        unmatchedRows.Add($"{Fields.StocktakeAssetAudit_InvalidImportGrid_Columns.StocktakeAssetAuditImportID.ColumnName}: {idMatch}{vbNewLine}{errorText.Substring(errorText.IndexOf("*"c)) & vbNewLine}")
                                        Continue For
                                    End If

                                    ' The matched row is overwritten in place, the same as for the
                                    ' valid-import grid.
                                    dt.Rows(dt.Rows.IndexOf(list(0))).ItemArray = row.ItemArray

                                Else
                                    ' Add New Row to Grid
                                    Dim newRow = dt.NewRow()
                                    newRow.ItemArray = row.ItemArray
                                    ' Rows without an import ID go in at the top, so several such
                                    ' rows appear in reverse order.
                                    dt.Rows.InsertAt(newRow, 0)
                                End If

                            Next row

                            ' Display a Message Box
                            If unmatchedRows.Count > 0 Then
                                MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine}{vbNewLine}Rows affected:{vbNewLine}{vbNewLine}{String.Join(vbNewLine, unmatchedRows.ToArray)}", False)
                            End If


                            ' Update Error Column and Button Visibility
                            If .StocktakeAssetAudit_InvalidImportGrid.ErrorData.Rows.Count > unmatchedRows.Count Then
                                ' The same count comparison as the valid grid decides whether the
                                ' error button column is shown read-only.
                                Fields.StocktakeAssetAudit_InvalidImportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.ReadOnly
                            Else
                                Fields.StocktakeAssetAudit_InvalidImportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.NotApplicable
                            End If

                            ' The grid is marked dirty because merged error rows are now part of
                            ' its data.
                            .StocktakeAssetAudit_InvalidImportGrid.IsDirty = True

                        Else
                            ' No Error Data so Hide Error Column and Button
                            Fields.StocktakeAssetAudit_InvalidImportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.NotApplicable
                            .StocktakeAssetAudit_InvalidImportGrid.IsDirty = False

                        End If

                        ' Clear Error Data after the refresh
                        .StocktakeAssetAudit_InvalidImportGrid.ErrorData = Nothing

                        .StocktakeAssetAudit_InvalidImportGrid.RefreshGrid(dt, Nothing)
                        .StocktakeAssetAudit_InvalidImportGrid.ControlPermissions.DesignPermissionType = Security.PermissionType.AccessAllowed

                    Else
                        'No data in the grid
                        .StocktakeAssetAudit_InvalidImportGrid.ControlPermissions.DesignPermissionType = Security.PermissionType.NotApplicable
                    End If

                    .StocktakeAssetAudit_InvalidImportGrid.ControlPermissions.ApplyPermissionType()

                Catch ex As GALROREN.Common.Structures.ScreenDataException
                    ' The screen data details become the abort messages; the Finally block then
                    ' raises the critical error.
                    _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
                Catch ex As Exception
                    _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
                Finally
                    If _cfg.IsAbortAndClose Then
                        MainForm.ScreenCriticalError(_cfg)
                    End If
                End Try
            End With

        End Sub

#End Region 'Grid Presentation

#Region "Screen Confirmation"

        ''' <summary>
        ''' Returns the reference loaded by RefreshControls. It is Nothing if no stocktake was
        ''' loaded.
        ''' </summary>
        Public Function GetScreenSubTitle() As String
            Return _cfg.Fields.StocktakeRef
        End Function

#End Region

#Region "Report Presentation"

        ''' <summary>
        ''' Builds the invalid-import Excel report for the current StocktakeID, even when that ID is
        ''' empty. A CacheItemException clears the report and shows the user message; any other
        ''' exception propagates to the caller.
        ''' </summary>
        Public Sub StocktakeAssetAudit_InvalidImportReportTab_BindReport()
            With _cfg.Fields
                Try
                    .StocktakeAssetAudit_InvalidImportReport_TabReport = New GALROREN.Common.Reports.StocktakeAssetAudit_InvalidImport.Excel.Report(.StocktakeID)
                Catch cex As GALROREN.Common.Structures.CacheItemException
                    .StocktakeAssetAudit_InvalidImportReport_TabReport = Nothing
                    ' The second argument to ShowOK is False here, as in the grid message boxes.
                    MessageBoxHelper.ShowOK(cex.UserErrorMessage, False)
                End Try
            End With
        End Sub

#End Region 'Report Presentation

    End Class

End Namespace
