' Loads one stocktake record and copies its values into the screen's fields, fills the stocktake
' asset grid with filtered rows and merges pending row errors into it, and sets up the filter
' controls and the filter button's permission. All methods work through the single Configuration
' given to the constructor, whose Fields, SpawnParameters and IsInitialised flag steer them.
' RefreshControls calls LoadScreenData, which stores the record in ScreenData.CacheItem before any
' field is read from it. The grid refresh reads the filter controls that RefreshMainFilters sets.
' Fields are written while WFSV.IsSuppressEvents is True, and data failures are raised as
' ScreenDataException.
Imports System.Diagnostics.CodeAnalysis
Imports System.Windows.Forms
Imports GALROREN.Common.Core
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Helpers
Imports GALROREN.Common.Helpers

Namespace StocktakeAsset.Details

    Public Class DataBinder
        ''' <summary>
        ''' The only state the binder holds; every read and write goes through its Fields, so the
        ''' binder and the screen share one set of values.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' The constructor resets this to False, and so does a RefreshControls run that completes;
        ''' the early exit on abort leaves it as it was.
        ''' </summary>
        Property IsDirty As Boolean = False

        Public Sub New(configuration As Configuration)
            IsDirty = False
            _cfg = configuration

            IsDirty = False
        End Sub

#Region "Data Loading Methods"

        ''' <summary>
        ''' With a StocktakeID, fetches the stocktake record and throws ScreenDataException if the
        ''' call failed, or with the extra True argument if the result is not a single row. Without
        ''' an ID the cache item is set to Nothing, so no stale record from an earlier load stays
        ''' behind.
        ''' </summary>
        Private Sub LoadScreenData()
            With _cfg.Fields
                If .StocktakeID IsNot Nothing Then
                    'Load the data for the singular record if applicable
                    Dim cacheItem = DataLayer.StockTake.Get(.StocktakeID)
                    If Not cacheItem.Success Then
                        Throw New ScreenDataException(cacheItem)
                    End If
                    ' The GetSingleValue reads in RefreshControls take their values from this one
                    ' cached record.
                    If Not cacheItem.IsSingleRow Then
                        Throw New ScreenDataException(cacheItem, True)
                    End If
                    ScreenData.CacheItem = cacheItem
                Else
                    'No Single row data
                    ScreenData.CacheItem = Nothing
                End If
            End With
        End Sub

#End Region

        ''' <summary>
        ''' On the first run (not yet initialised) every field is reset and StocktakeID is taken
        ''' from the spawn parameters. Every run then reloads the record and copies its flags and
        ''' name into the fields. Events are suppressed for the whole time fields are written and
        ''' switched back on at both exits.
        ''' </summary>
        Public Sub RefreshControls()
            With _cfg.Fields
                WFSV.IsSuppressEvents = True

                If Not _cfg.IsInitialised Then

                    '========================
                    '== Single Value Fields ==
                    '========================

                    .IsCancelled = False
                    .IsComplete = False
                    .IsDispatchPalletAssetWithReSort = False
                    .IsStockCageAssetWithoutReSort = False
                    .StocktakeFullName = Nothing
                    .StocktakeID = Nothing

                    '========================
                    '== Multiple Value Fields ==
                    '========================

                    .StocktakeStockLocationID = Nothing
                    ' StocktakeStockLocationID is cleared here and is set nowhere else in this
                    ' class, so on the first run the location lookup further down is skipped.
                    .StocktakeStockLocationID_IsComplete = False

                    '==============================================================================================================================
                    'Set the screen's control values from the passed in spawn parameters
                    .StocktakeID = _cfg.SpawnParameters.StocktakeID

                End If

                '========================================================================================================================
                'Load the screen data if required via the standard Cache retrieval methods using DAL calls to execute SPROCs and so forth
                LoadScreenData()

                '========================================================================================================================
                'If LoadScreenData sets IsAbortAndClose then exit as there is no point continuing with RefreshControls if the screen is closing
                If (_cfg.IsAbortAndClose) Then
                    ' Events are re-enabled before the early return so the closing screen does not
                    ' stay suppressed; IsDirty is not reset on this path.
                    WFSV.IsSuppressEvents = False
                    Exit Sub
                End If

                '========================
                '== Single Value Fields ==
                '========================

                If .StocktakeID IsNot Nothing Then
                    ' Each read is guarded by StocktakeID because LoadScreenData leaves CacheItem
                    ' as Nothing when there is no ID. With an ID, the item has already passed the
                    ' success and single-row checks.
                    .IsCancelled = ScreenData.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.StockTake.Fields.ISCANCELLED)
                End If

                If .StocktakeID IsNot Nothing Then
                    .IsComplete = ScreenData.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.StockTake.Fields.ISCOMPLETE)
                End If

                If .StocktakeID IsNot Nothing Then
                    .IsDispatchPalletAssetWithReSort = ScreenData.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.StockTake.Fields.ISDISPATCHPALLETASSETWITHRESORT)
                End If

                If .StocktakeID IsNot Nothing Then
                    .IsStockCageAssetWithoutReSort = ScreenData.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.StockTake.Fields.ISSTOCKCAGEASSETWITHOUTRESORT)
                End If

                If .StocktakeID IsNot Nothing Then
                    .StocktakeFullName = ScreenData.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.StockTake.Fields.STOCKTAKEFULLNAME)
                End If

                '========================
                '== List & Multi Values Fields ==
                '========================

                If (.StocktakeID IsNot Nothing) AndAlso (.StocktakeStockLocationID IsNot Nothing) Then
                    ' The completion flag comes from a separate list call keyed by the location's
                    ' own ID, not from the stocktake record, and it runs only when both IDs are
                    ' set.
                    .StocktakeStockLocationID_IsComplete = DataLayer.StocktakeStockLocation_SimpleList.Get(StocktakeStockLocationID:=.StocktakeStockLocationID) _
                                                         .GetSingleValue(Of Boolean)(StocktakeStockLocation_SimpleList.Fields.ISCOMPLETE)
                End If

                WFSV.IsSuppressEvents = False
                ' Cleared because the fields now hold the values just loaded.
                IsDirty = False
            End With
        End Sub

        ''' <summary>
        ''' Has no statements, so calling it changes nothing.
        ''' </summary>
        Public Sub SetControlInitialValues()


        End Sub

        ''' <summary>
        ''' Fetches asset rows filtered by StocktakeID and the three filter controls, adds five
        ''' tracking columns, merges any pending grid ErrorData, then hands the table to the grid.
        ''' The location ID is passed as Nothing, so the location filter works by name only. Without
        ''' a StocktakeID the grid is restricted and not loaded. Any exception sets abort-and-close,
        ''' and the Finally block reports it.
        ''' </summary>
        Public Sub Refresh_StocktakeAssetGrid()
            With _cfg.Fields
                Try
                    If .StocktakeID IsNot Nothing Then
                        StocktakeAssetGrid_DATA.CacheItem = DataLayer.StocktakeAsset_FullList.Get(IsCurrentUser:=.IsCurrentUserFilterCheckBox.IsChecked, IsRecent:=.IsRecentFilterCheckBox.IsChecked, StocktakeID:=.StocktakeID, StocktakeStockLocationID:=Nothing, StocktakeStockLocationName:=.StocktakeStockLocationNameFilterTextBox.Value)
                        If Not StocktakeAssetGrid_DATA.CacheItem.Success Then
                            Throw New ScreenDataException(StocktakeAssetGrid_DATA.CacheItem)
                        End If
                        ' Runtime access is raised only on this branch; the design permission is
                        ' set separately after the grid is refreshed.
                        .StocktakeAssetGrid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess

                        Dim gridDataTable As DataTable = StocktakeAssetGrid_DATA.CacheItem.Data

                        ' These columns get defaults, so every fetched row starts valid, not
                        ' deleted, unchanged, unflagged and with empty error text. Error rows
                        ' copied in below bring their own values through ItemArray, which copies
                        ' by position and so relies on the error rows having this same column
                        ' layout.
                        gridDataTable.Columns.Add(New DataColumn(Fields.StocktakeAssetGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                        gridDataTable.Columns.Add(New DataColumn(Fields.StocktakeAssetGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        gridDataTable.Columns.Add(New DataColumn(Fields.StocktakeAssetGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        gridDataTable.Columns.Add(New DataColumn(Fields.StocktakeAssetGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        gridDataTable.Columns.Add(New DataColumn(Fields.StocktakeAssetGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                        ' ErrorData is only non-Nothing when a set of rows with errors is waiting
                        ' to be shown on the grid.
                        If .StocktakeAssetGrid.ErrorData IsNot Nothing Then
                            Dim errorDataMissingRows As List(Of String) = New List(Of String)

                            For Each errorRow As DataRow In .StocktakeAssetGrid.ErrorData.Rows
                                ' An error row with an ID replaces the grid row that has the same
                                ' StocktakeAssetID. If no grid row matches, it is listed for the
                                ' message instead.
                                Dim StocktakeAssetID As Integer? = errorRow.Field(Of Integer?)(Fields.StocktakeAssetGrid_Columns.StocktakeAssetID.ColumnName)
                                If (StocktakeAssetID IsNot Nothing) Then
                                    'Update the data table with the error message
                                    'Select the grid row based on the pk of the error row
                                    Dim datatableRowList As IEnumerable(Of DataRow) = gridDataTable.Rows _
                                                    .Cast(Of Object) _
                                                    .Select(Function(ByVal row As Object) CType(row, DataRow)) _
                                                    .Where(Function(ByVal row As DataRow) row.Field(Of Integer?)(Fields.StocktakeAssetGrid_Columns.StocktakeAssetID.ColumnName) = StocktakeAssetID) _
                                                    .Select(Function(ByVal row As DataRow) row)

                                    'If NO rows are selected then the grid row could not be found, so the error is listed for the message instead
                                    If datatableRowList.Any() = False Then
                                        ' Keeps the text from the first "*" onward; for example,
                                        ' "Save failed *Name required" becomes "*Name required".
                                        Dim errorText As String = errorRow.Field(Of String)(Fields.StocktakeAssetGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                        'Record could not be found so just return the original error text
                                        errorDataMissingRows.Add($"{Fields.StocktakeAssetGrid_Columns.StocktakeAssetID.ColumnName}: {StocktakeAssetID}{vbCrLf}{errorText.Substring(errorText.IndexOf("*"c))}{vbCrLf}" & "")
                                    Else
                                        'A grid row could be found so update thew grid rpw with the error text
                                        gridDataTable.Rows(gridDataTable.Rows.IndexOf(datatableRowList(0))).ItemArray = errorRow.ItemArray
                                    End If
                                Else
                                    ' An error row without an ID has no grid row to match, so it
                                    ' is added as a new row.
                                    Dim newRow As DataRow = gridDataTable.NewRow
                                    newRow.ItemArray = errorRow.ItemArray
                                    ' Inserted at index 0 so these rows appear at the top of the
                                    ' grid.
                                    gridDataTable.Rows.InsertAt(newRow, 0)
                                End If
                            Next
                            ' Each missing row appears in the message as its ID line followed by
                            ' its trimmed error text.
                            If errorDataMissingRows.Count > 0 Then
                                MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}Rows affected:{vbCrLf}{vbCrLf}{String.Join(vbCrLf, errorDataMissingRows.ToArray)}", False)
                            End If

                            ' The error button column gets limited access when at least one error
                            ' row reached the grid. For example, 3 error rows with 1 missing gives
                            ' 3 > 1, so limited access; 2 rows that are both missing gives
                            ' restricted access. Rows without an ID count as placed, since they
                            ' are always inserted.
                            If .StocktakeAssetGrid.ErrorData.Rows.Count > errorDataMissingRows.Count Then
                                Fields.StocktakeAssetGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.LimitedAccess
                            Else
                                Fields.StocktakeAssetGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.RestrictedAccess
                            End If
                            ' The grid is marked dirty whenever error data was merged in, and
                            ' clean when there was none.
                            .StocktakeAssetGrid.IsDirty = True
                        Else
                            Fields.StocktakeAssetGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.RestrictedAccess
                            .StocktakeAssetGrid.IsDirty = False
                        End If

                        ' Cleared after merging so that a later refresh does not apply the same
                        ' errors again.
                        .StocktakeAssetGrid.ErrorData = Nothing

                        .StocktakeAssetGrid.RefreshGrid(gridDataTable, Nothing)
                        .StocktakeAssetGrid.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess
                    Else
                        .StocktakeAssetGrid.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.RestrictedAccess
                    End If
                    ' Runs on both branches so that the design permission just chosen takes
                    ' effect.
                    .StocktakeAssetGrid.ControlPermissions.ApplyPermissionType()
                Catch ex As ScreenDataException
                    _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
                Catch ex As Exception
                    _cfg.SetAbortAndClose(ex)
                Finally
                    ' Either Catch sets IsAbortAndClose, so the critical-error handler runs once
                    ' here. It also runs if the flag was already set before this call.
                    If _cfg.IsAbortAndClose Then
                        MainForm.ScreenCriticalError(_cfg)
                    End If
                End Try
            End With
        End Sub

        ''' <summary>
        ''' On the first run, clears the three filters and then, if the spawn call carries values,
        ''' takes the location name, recent flag and current-user flag from the spawn parameters.
        ''' After initialisation the filters keep whatever the user set. Finally, the filter
        ''' button's permission is set from Filters_IsValid.
        ''' </summary>
        Public Sub RefreshMainFilters()
            With _cfg.Fields
                WFSV.IsSuppressEvents = True

                If Not _cfg.IsInitialised Then
                    .StocktakeStockLocationNameFilterTextBox.Value = Nothing
                    .IsRecentFilterCheckBox.IsChecked = False
                    .IsCurrentUserFilterCheckBox.IsChecked = False
                End If

                '==============================================================================================================================
                'Default the filter control on a spawn call only so that LoadInitialFilters() can do its normal processing
                If Not _cfg.IsInitialised Then
                    ' The name filter is only overwritten when the spawn call has values;
                    ' otherwise the Nothing set just above stays.
                    If (_cfg.SpawnParameters.HasSpawnCallValue) Then
                        .StocktakeStockLocationNameFilterTextBox.Value = _cfg.SpawnParameters.StocktakeStockLocationName
                    End If
                End If
                '=============================================================================================================================

                '==============================================================================================================================
                'Load the Filter Value into the Filter Control IsRecentFilterCheckBox
                If Not _cfg.IsInitialised Then
                    ' The check box is set in both branches on the first run, so it never keeps a
                    ' value left over from before initialisation.
                    If Not _cfg.SpawnParameters.HasSpawnCallValue Then
                        .IsRecentFilterCheckBox.IsChecked = False
                    End If
                    If _cfg.SpawnParameters.HasSpawnCallValue Then
                        .IsRecentFilterCheckBox.IsChecked = _cfg.SpawnParameters.IsRecent
                    End If
                End If
                '==============================================================================================================================

                '==============================================================================================================================
                'Load the Filter Value into the Filter Control IsCurrentUserFilterCheckBox
                If Not _cfg.IsInitialised Then
                    If Not _cfg.SpawnParameters.HasSpawnCallValue Then
                        .IsCurrentUserFilterCheckBox.IsChecked = False
                    End If
                    If _cfg.SpawnParameters.HasSpawnCallValue Then
                        .IsCurrentUserFilterCheckBox.IsChecked = _cfg.SpawnParameters.IsCurrentUser
                    End If
                End If
                '==============================================================================================================================

                WFSV.IsSuppressEvents = False

                ' Checked after events are re-enabled; the button gets full access only when a
                ' location name filter is present.
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.FullAccess
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.RestrictedAccess
                End If
            End With
        End Sub

        ''' <summary>
        ''' Used for setting the filter button's permission state
        ''' </summary>
        Public Function Filters_IsValid() As Boolean
            ' Only the location name text box decides validity; the two check boxes do not count.
            Return _cfg.Fields.StocktakeStockLocationNameFilterTextBox.Value IsNot Nothing
        End Function


        Public Function GetScreenSubTitle() As String
            ' Returns the name set by RefreshControls, which is Nothing before a stocktake is
            ' loaded or when there is no StocktakeID.
            Return _cfg.Fields.StocktakeFullName
        End Function
    End Class
End Namespace
