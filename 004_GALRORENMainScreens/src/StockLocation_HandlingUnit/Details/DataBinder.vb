' Loads a stock location handling unit record and three related lists onto a detail screen, and
' saves the record's active flag. RefreshControls clears every hidden value and control on the
' first pass and takes the key from the spawn parameters. LoadScreenData then caches the record in
' SCREENDATA, and each control is filled from that row when a key exists. Each grid refresh
' fetches a list by the same key, appends bookkeeping columns, merges rows left on the grid's
' ErrorData and hands the table to the grid. The methods share _cfg, whose Fields hold the key and
' controls; grid and filter failures mark it to abort and close.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Extensions
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common
Imports GALROREN.Common.Extensions
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Enums
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports Telerik.WinControls.UI

Namespace StockLocation_HandlingUnit.Details
''' <summary>
''' Keeps no screen data itself beyond _cfg and IsDirty. Fetched results are written to SCREENDATA
''' and to the grid and filter cache holders, and controls are reached through _cfg.Fields.
''' </summary>
Public Class DataBinder
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Cleared by the constructor, at the end of RefreshControls and after a successful save. No
    ''' method here sets it to True, and the grids keep their own IsDirty flags.
    ''' </summary>
    Public Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)
        _cfg = configuration
        IsDirty = False
    End Sub


    ''' <summary>
    ''' Fetches the record for the current key and throws ScreenDataException in three cases: the
    ''' call failed, it did not return exactly one row, or the row's handling unit stock location ID
    ''' is NULL. There is no Try here, so these exceptions leave through RefreshControls to its
    ''' caller.
    ''' </summary>
    Private Sub LoadScreenData()
        With _cfg.Fields

            If .StockLocationID.HasValue Then
                Dim cacheItem As CacheItem = APSV.DataLayer.StockLocation_HandlingUnit.[Get](.StockLocationID)
                If Not cacheItem.Success Then
                    Throw New ScreenDataException(cacheItem)
                End If
                ' A successful call with zero or several rows is rejected here because
                ' RefreshControls later reads every field with GetSingleValue.
                If Not cacheItem.IsSingleRow Then
                    Throw New ScreenDataException(cacheItem, True)
                End If
                ' The handling unit stock location ID must be present because RefreshControls
                ' copies it into HandlingUnitStockLocationID, which
                ' RefreshTabFilters_StockLocationMovement_HandlingUnitStockCageTab uses as its
                ' lookup key.
                If Not cacheItem.Data.Rows(0).Field(Of Integer?)( _
                    Silos.StockLocation_HandlingUnit.Fields.HANDLINGUNITSTOCKLOCATIONID).HasValue Then
                    Throw New ScreenDataException( _
                        String.Format("{0} filtering results for 'StockLocationMovement_HandlingUnitStockCage_ItemStockLocationIDFilterComboBox': 'HandlingUnitStockLocationID' is NULL", _
                            "An error occurred while"), False, True,, cacheItem.ParameterText)
                End If
                SCREENDATA.CacheItem = cacheItem
            Else
                ' With no key the cached record is cleared, which is why every read in
                ' RefreshControls is guarded by a StockLocationID check.
                SCREENDATA.CacheItem = Nothing
            End If

        End With
    End Sub
     

    ''' <summary>
    ''' Fills the screen from the stored record. The reset block runs only while _cfg is not
    ''' initialised, so later calls keep the current key and reload its record instead of going back
    ''' to the spawn parameters.
    ''' </summary>
    Public Sub RefreshControls()

        With _cfg.Fields

            ' Events are suppressed for the whole update and turned back on at both exits, the
            ' abort return and the normal end.
            WFSV.IsSuppressEvents = True

            If Not _cfg.IsInitialised Then

                'Initialise Hidden values
                .HandlingUnitStockLocationID = Nothing
                ' PrevIsActive holds the active flag as loaded, kept apart from the check box the
                ' user can change.
                .PrevIsActive = False

                'Initialise Key
                .StockLocationID = Nothing

                'Initialise DataLinks
                .AssetCountTextBox.Value = Nothing
                .ConsignmentClientNameTextBox.Value = Nothing
                .IsActiveCheckBox.IsChecked = False
                .IsInternalCheckBox.IsChecked = False
                .LocationNameTextBox.Value = Nothing
                .ParentStockLocationNameTextBox.Value = Nothing
                .StockCageCountTextBox.Value = Nothing
                .StockLocationNameTextBox.Value = Nothing


                'Initialise Key From Spawn Parameters
                .StockLocationID = _cfg.SpawnParameters.StockLocationID


            End If

            ' LoadScreenData runs on every call, after the key is settled, and every read below
            ' depends on the SCREENDATA.CacheItem it sets.
            LoadScreenData()


            ' When _cfg is already marked to abort, no control is filled from the cache; events
            ' are turned back on first so they are not left suppressed.
            If _cfg.IsAbortAndClose Then
                WFSV.IsSuppressEvents = False
                Exit Sub
            End If


            'Hidden values from Screendata 
            If .StockLocationID IsNot Nothing Then
                ' Every read below is guarded by the key because SCREENDATA.CacheItem is Nothing
                ' when there is no key.
                .HandlingUnitStockLocationID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)( _
                    Silos.StockLocation_HandlingUnit.Fields.HANDLINGUNITSTOCKLOCATIONID)
            End If
            
            If .StockLocationID IsNot Nothing Then
                ' PrevIsActive and IsActiveCheckBox read the same ISACTIVE column, so they start
                ' equal after each refresh.
                .PrevIsActive = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.StockLocation_HandlingUnit.Fields.ISACTIVE)
            End If
            
            'DataLinks from Screendata
            If .StockLocationID IsNot Nothing Then
                .AssetCountTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)( _
                    Silos.StockLocation_HandlingUnit.Fields.ASSETCOUNT)
            End If
            
            If .StockLocationID IsNot Nothing Then
                .ConsignmentClientNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)( _
                    Silos.StockLocation_HandlingUnit.Fields.CONSIGNMENTCLIENTNAME)
            End If
            
            If .StockLocationID IsNot Nothing Then
                .IsActiveCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.StockLocation_HandlingUnit.Fields.ISACTIVE)
            End If
            
            If .StockLocationID IsNot Nothing Then
                .IsInternalCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)( _
                    Silos.StockLocation_HandlingUnit.Fields.ISINTERNAL)
            End If

            If .StockLocationID Is Nothing AndAlso Not _cfg.IsInitialised Then
                .IsInternalCheckBox.IsChecked = False
            End If

            If .StockLocationID IsNot Nothing Then
                .LocationNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)( _
                    Silos.StockLocation_HandlingUnit.Fields.LOCATIONNAME)
            End If
            
            If .StockLocationID IsNot Nothing Then
                .ParentStockLocationNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)( _
                    Silos.StockLocation_HandlingUnit.Fields.PARENTSTOCKLOCATIONNAME)
            End If
            
            If .StockLocationID IsNot Nothing Then
                .StockCageCountTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)( _
                    Silos.StockLocation_HandlingUnit.Fields.STOCKCAGECOUNT)
            End If
            
            If .StockLocationID IsNot Nothing Then
                .StockLocationNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)( _
                    Silos.StockLocation_HandlingUnit.Fields.STOCKLOCATIONNAME)
            End If
            

            ' IsDirty is cleared after the writes so that filling the controls does not count as
            ' an edit.
            WFSV.IsSuppressEvents = False
            IsDirty = False

        End With

    End Sub


    Public Sub SetControlInitialValues()

    End Sub


    ''' <summary>
    ''' Reloads the stock cage grid for the current key. The fetched table gets five bookkeeping
    ''' columns, then any rows left on the grid's ErrorData are merged by StockLocationID before the
    ''' table is handed to RefreshGrid. Failures mark _cfg to abort and close. The Finally reports
    ''' any abort through MainForm.ScreenCriticalError, including one set before this call.
    ''' </summary>
    Public Sub Refresh_StockLocation_StockCageByHandlingUnitGrid()

        With _cfg.Fields

            Try

                If .StockLocationID IsNot Nothing Then
                    StockLocation_StockCageByHandlingUnitGrid_DATA.CacheItem = APSV.DataLayer.StockLocation_StockCageByHandlingUnitList.[Get](.StockLocationID)
                    If Not StockLocation_StockCageByHandlingUnitGrid_DATA.CacheItem.Success Then
                        Throw New ScreenDataException(StockLocation_StockCageByHandlingUnitGrid_DATA.CacheItem)
                    End If

                    ' Runtime permission is set to read-write before the data is shown. The design
                    ' permission is set on each branch below, and both take effect through
                    ' ApplyPermissionType at the end.
                    .StockLocation_StockCageByHandlingUnitGrid.ControlPermissions.RuntimePermissionType = PermissionType.RW

                    Dim dt As DataTable = StockLocation_StockCageByHandlingUnitGrid_DATA.CacheItem.Data
                    ' DataColumn.DefaultValue also fills the new column in rows already fetched,
                    ' so every fetched row starts valid, not deleted, unchanged and error-free,
                    ' with empty error text.
                    dt.Columns.Add(New DataColumn(Fields.StockLocation_StockCageByHandlingUnitGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                    dt.Columns.Add(New DataColumn(Fields.StockLocation_StockCageByHandlingUnitGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    dt.Columns.Add(New DataColumn(Fields.StockLocation_StockCageByHandlingUnitGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    dt.Columns.Add(New DataColumn(Fields.StockLocation_StockCageByHandlingUnitGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    dt.Columns.Add(New DataColumn(Fields.StockLocation_StockCageByHandlingUnitGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                    ' Rows on ErrorData are merged by ID. A row whose ID is still in dt replaces
                    ' that row's values, a row whose ID is gone is reported in a message, and a
                    ' row with no ID is inserted at the top.
                    If .StockLocation_StockCageByHandlingUnitGrid.ErrorData IsNot Nothing Then
                        Dim errorMessages As New List(Of String)

                        For Each row As DataRow In .StockLocation_StockCageByHandlingUnitGrid.ErrorData.Rows
                            Dim rowIDValue = row.Field(Of Integer?)(Fields.StockLocation_StockCageByHandlingUnitGrid_Columns.StockLocationID.ColumnName)

                            If rowIDValue IsNot Nothing Then
                                ' The query is deferred, so Any and GridRow(0) each scan dt; if
                                ' several rows share the ID, only the first is overwritten.
                                Dim GridRow = From row1 In dt Where row1.Field(Of Integer?)(Fields.StockLocation_StockCageByHandlingUnitGrid_Columns.StockLocationID.ColumnName) = rowIDValue

                                If Not GridRow.Any Then
                                    Dim errorText As String = row.Field(Of String)(Fields.StockLocation_StockCageByHandlingUnitGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                    ' Only the part of the error text from the first '*' onward is
                                    ' kept. For ID 42 and the text "Save failed *Name required",
                                    ' the entry is the ID column's name, ": 42", a line break,
                                    ' "*Name required" and another line break. A text without '*'
                                    ' makes IndexOf return -1 and Substring throw, which the
                                    ' general Catch turns into an abort.
                                    errorMessages.Add(String.Format("{0}: {1}{2}{3}", _
                                        Fields.StockLocation_StockCageByHandlingUnitGrid_Columns.StockLocationID.ColumnName, _
                                        rowIDValue, vbCrLf, _
                                        errorText.Substring(errorText.IndexOf("*"c)) & vbCrLf))
                                Else
                                    ' ItemArray copies values by position, so each error value
                                    ' lands in the column at the same position in dt, including
                                    ' the five added columns.
                                    dt.Rows(dt.Rows.IndexOf(GridRow(0))).ItemArray = row.ItemArray
                                End If

                            Else

                                Dim newRow As DataRow = dt.NewRow()
                                newRow.ItemArray = row.ItemArray
                                ' InsertAt with index 0 puts each ID-less row at the top, so
                                ' several of them end up in reverse of their ErrorData order.
                                dt.Rows.InsertAt(newRow, 0)

                            End If

                        Next row

                        If errorMessages.Count > 0 Then
                            MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", _
                                vbCrLf & vbCrLf, vbCrLf & vbCrLf, String.Join(vbCrLf, errorMessages.ToArray())), False)
                        End If

                        ' The error button gets R when at least one error row reached the grid.
                        ' With three error rows of which one was unmatched, 3 > 1 gives R; with
                        ' two rows both unmatched, 2 > 2 is false and the button gets N. ID-less
                        ' rows count as reached.
                        If .StockLocation_StockCageByHandlingUnitGrid.ErrorData.Rows.Count > errorMessages.Count Then
                            Fields.StockLocation_StockCageByHandlingUnitGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.R
                        Else
                            Fields.StockLocation_StockCageByHandlingUnitGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.N
                        End If

                        .StockLocation_StockCageByHandlingUnitGrid.IsDirty = True

                    Else
                        Fields.StockLocation_StockCageByHandlingUnitGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.N
                        .StockLocation_StockCageByHandlingUnitGrid.IsDirty = False
                    End If

                    ' ErrorData is cleared after the merge so the next refresh does not merge the
                    ' same rows again.
                    .StockLocation_StockCageByHandlingUnitGrid.ErrorData = Nothing

                    .StockLocation_StockCageByHandlingUnitGrid.RefreshGrid(dt, Nothing)
                    .StockLocation_StockCageByHandlingUnitGrid.ControlPermissions.DesignPermissionType = PermissionType.RW
                Else
                    ' With no key nothing is fetched and the grid gets design permission N;
                    ' RefreshGrid is not called, so the grid's data is left as it was.
                    .StockLocation_StockCageByHandlingUnitGrid.ControlPermissions.DesignPermissionType = PermissionType.N
                End If
                .StockLocation_StockCageByHandlingUnitGrid.ControlPermissions.ApplyPermissionType()
            Catch ex As ScreenDataException
                ' A ScreenDataException passes its own message, parameter text and user message on
                ' to the abort; any other exception passes only itself.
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


    ''' <summary>
    ''' Follows the same flow as the stock cage grid, but the list is filtered by the
    ''' ItemStockLocationID filter combo box and rows are matched on MovementID.
    ''' </summary>
    Public Sub Refresh_StockLocationMovement_HandlingUnitStockCageGrid()

        With _cfg.Fields

            Try

                If .StockLocationID IsNot Nothing Then
                    ' The combo box's SelectedValue is read at this moment, so the result depends
                    ' on the list loaded by
                    ' RefreshTabFilters_StockLocationMovement_HandlingUnitStockCageTab and on the
                    ' user's choice.
                    StockLocationMovement_HandlingUnitStockCageGrid_DATA.CacheItem = APSV.DataLayer.StockLocationMovement_HandlingUnitStockCageList.[Get](.StockLocationID, .StockLocationMovement_HandlingUnitStockCage_ItemStockLocationIDFilterComboBox.SelectedValue)
                    If Not StockLocationMovement_HandlingUnitStockCageGrid_DATA.CacheItem.Success Then
                        Throw New ScreenDataException(StockLocationMovement_HandlingUnitStockCageGrid_DATA.CacheItem)
                    End If

                    .StockLocationMovement_HandlingUnitStockCageGrid.ControlPermissions.RuntimePermissionType = PermissionType.RW

                    Dim dt As DataTable = StockLocationMovement_HandlingUnitStockCageGrid_DATA.CacheItem.Data
                    dt.Columns.Add(New DataColumn(Fields.StockLocationMovement_HandlingUnitStockCageGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                    dt.Columns.Add(New DataColumn(Fields.StockLocationMovement_HandlingUnitStockCageGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    dt.Columns.Add(New DataColumn(Fields.StockLocationMovement_HandlingUnitStockCageGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    dt.Columns.Add(New DataColumn(Fields.StockLocationMovement_HandlingUnitStockCageGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    dt.Columns.Add(New DataColumn(Fields.StockLocationMovement_HandlingUnitStockCageGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                    If .StockLocationMovement_HandlingUnitStockCageGrid.ErrorData IsNot Nothing Then
                        Dim errorMessages As New List(Of String)

                        For Each row As DataRow In .StockLocationMovement_HandlingUnitStockCageGrid.ErrorData.Rows
                            ' Error rows are matched on MovementID here; a NULL MovementID means
                            ' the row is inserted at the top of dt.
                            Dim rowIDValue = row.Field(Of Integer?)(Fields.StockLocationMovement_HandlingUnitStockCageGrid_Columns.MovementID.ColumnName)

                            If rowIDValue IsNot Nothing Then
                                Dim GridRow = From row1 In dt Where row1.Field(Of Integer?)(Fields.StockLocationMovement_HandlingUnitStockCageGrid_Columns.MovementID.ColumnName) = rowIDValue

                                If Not GridRow.Any Then
                                    Dim errorText As String = row.Field(Of String)(Fields.StockLocationMovement_HandlingUnitStockCageGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                    errorMessages.Add(String.Format("{0}: {1}{2}{3}", _
                                        Fields.StockLocationMovement_HandlingUnitStockCageGrid_Columns.MovementID.ColumnName, _
                                        rowIDValue, vbCrLf, _
                                        errorText.Substring(errorText.IndexOf("*"c)) & vbCrLf))
                                Else
                                    dt.Rows(dt.Rows.IndexOf(GridRow(0))).ItemArray = row.ItemArray
                                End If

                            Else

                                Dim newRow As DataRow = dt.NewRow()
                                newRow.ItemArray = row.ItemArray
                                dt.Rows.InsertAt(newRow, 0)

                            End If

                        Next row

                        If errorMessages.Count > 0 Then
                            MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", _
                                vbCrLf & vbCrLf, vbCrLf & vbCrLf, String.Join(vbCrLf, errorMessages.ToArray())), False)
                        End If

                        ' Uses the same rule as the other grids: the button gets R when more error
                        ' rows exist than were reported as unmatched.
                        If .StockLocationMovement_HandlingUnitStockCageGrid.ErrorData.Rows.Count > errorMessages.Count Then
                            Fields.StockLocationMovement_HandlingUnitStockCageGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.R
                        Else
                            Fields.StockLocationMovement_HandlingUnitStockCageGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.N
                        End If

                        .StockLocationMovement_HandlingUnitStockCageGrid.IsDirty = True

                    Else
                        Fields.StockLocationMovement_HandlingUnitStockCageGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.N
                        .StockLocationMovement_HandlingUnitStockCageGrid.IsDirty = False
                    End If

                    .StockLocationMovement_HandlingUnitStockCageGrid.ErrorData = Nothing

                    .StockLocationMovement_HandlingUnitStockCageGrid.RefreshGrid(dt, Nothing)
                    .StockLocationMovement_HandlingUnitStockCageGrid.ControlPermissions.DesignPermissionType = PermissionType.RW
                Else
                    .StockLocationMovement_HandlingUnitStockCageGrid.ControlPermissions.DesignPermissionType = PermissionType.N
                End If
                ' ApplyPermissionType runs on both branches, so the no-key permission also takes
                ' effect.
                .StockLocationMovement_HandlingUnitStockCageGrid.ControlPermissions.ApplyPermissionType()
            Catch ex As ScreenDataException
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


    ''' <summary>
    ''' Reloads the movement grid for the current key with no filter. The error merge, permissions
    ''' and abort handling follow the other two grid methods, with rows matched on MovementID.
    ''' </summary>
    Public Sub Refresh_StockLocationMovementGrid()

        With _cfg.Fields

            Try

                If .StockLocationID IsNot Nothing Then
                    ' Only the key is sent here, unlike the handling unit stock cage grid, which
                    ' also passes the filter selection.
                    StockLocationMovementGrid_DATA.CacheItem = APSV.DataLayer.StockLocationMovement_ItemStockLocationList.[Get](.StockLocationID)
                    If Not StockLocationMovementGrid_DATA.CacheItem.Success Then
                        Throw New ScreenDataException(StockLocationMovementGrid_DATA.CacheItem)
                    End If

                    .StockLocationMovementGrid.ControlPermissions.RuntimePermissionType = PermissionType.RW

                    Dim dt As DataTable = StockLocationMovementGrid_DATA.CacheItem.Data
                    dt.Columns.Add(New DataColumn(Fields.StockLocationMovementGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                    dt.Columns.Add(New DataColumn(Fields.StockLocationMovementGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    dt.Columns.Add(New DataColumn(Fields.StockLocationMovementGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    dt.Columns.Add(New DataColumn(Fields.StockLocationMovementGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    dt.Columns.Add(New DataColumn(Fields.StockLocationMovementGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                    If .StockLocationMovementGrid.ErrorData IsNot Nothing Then
                        Dim errorMessages As New List(Of String)

                        For Each row As DataRow In .StockLocationMovementGrid.ErrorData.Rows
                            Dim rowIDValue = row.Field(Of Integer?)(Fields.StockLocationMovementGrid_Columns.MovementID.ColumnName)

                            If rowIDValue IsNot Nothing Then
                                Dim GridRow = From row1 In dt Where row1.Field(Of Integer?)(Fields.StockLocationMovementGrid_Columns.MovementID.ColumnName) = rowIDValue

                                If Not GridRow.Any Then
                                    Dim errorText As String = row.Field(Of String)(Fields.StockLocationMovementGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                    errorMessages.Add(String.Format("{0}: {1}{2}{3}", _
                                        Fields.StockLocationMovementGrid_Columns.MovementID.ColumnName, _
                                        rowIDValue, vbCrLf, _
                                        errorText.Substring(errorText.IndexOf("*"c)) & vbCrLf))
                                Else
                                    ' An error row whose MovementID still exists overwrites the
                                    ' current row, so the grid shows the values from ErrorData
                                    ' rather than those just fetched.
                                    dt.Rows(dt.Rows.IndexOf(GridRow(0))).ItemArray = row.ItemArray
                                End If

                            Else

                                Dim newRow As DataRow = dt.NewRow()
                                newRow.ItemArray = row.ItemArray
                                dt.Rows.InsertAt(newRow, 0)

                            End If

                        Next row

                        If errorMessages.Count > 0 Then
                            MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", _
                                vbCrLf & vbCrLf, vbCrLf & vbCrLf, String.Join(vbCrLf, errorMessages.ToArray())), False)
                        End If

                        If .StockLocationMovementGrid.ErrorData.Rows.Count > errorMessages.Count Then
                            Fields.StockLocationMovementGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.R
                        Else
                            Fields.StockLocationMovementGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.N
                        End If

                        .StockLocationMovementGrid.IsDirty = True

                    Else
                        Fields.StockLocationMovementGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.N
                        .StockLocationMovementGrid.IsDirty = False
                    End If

                    .StockLocationMovementGrid.ErrorData = Nothing

                    .StockLocationMovementGrid.RefreshGrid(dt, Nothing)
                    .StockLocationMovementGrid.ControlPermissions.DesignPermissionType = PermissionType.RW
                Else
                    .StockLocationMovementGrid.ControlPermissions.DesignPermissionType = PermissionType.N
                End If
                .StockLocationMovementGrid.ControlPermissions.ApplyPermissionType()
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' The Finally runs after either Catch and after a normal exit, so an abort already
                ' set on _cfg also reaches ScreenCriticalError.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End With

    End Sub


    ''' <summary>
    ''' Fills the ItemStockLocationID filter combo box from the stock cage list of the
    ''' HandlingUnitStockLocationID that RefreshControls set. Failures use the same abort-and-close
    ''' handling as the grid methods.
    ''' </summary>
    Public Sub RefreshTabFilters_StockLocationMovement_HandlingUnitStockCageTab()

        Try

            With _cfg.Fields
                TAB_STOCKLOCATIONMOVEMENT_HANDLINGUNITSTOCKCAGE_FILTER_DATA.ItemStockLocationID_CACHEITEM = APSV.DataLayer.StockLocation_StockCageSimpleList.Get(.HandlingUnitStockLocationID)
                If Not TAB_STOCKLOCATIONMOVEMENT_HANDLINGUNITSTOCKCAGE_FILTER_DATA.ItemStockLocationID_CACHEITEM.Success Then
                    Throw New ScreenDataException(TAB_STOCKLOCATIONMOVEMENT_HANDLINGUNITSTOCKCAGE_FILTER_DATA.ItemStockLocationID_CACHEITEM)
                End If

                WFSV.IsSuppressEvents = True
                ' Events are suppressed while the list is loaded; the combo box is bound using the
                ' STOCKLOCATIONID and STOCKLOCATIONNAME columns of the fetched list.
                .StockLocationMovement_HandlingUnitStockCage_ItemStockLocationIDFilterComboBox.Initialize(TAB_STOCKLOCATIONMOVEMENT_HANDLINGUNITSTOCKCAGE_FILTER_DATA.ItemStockLocationID_CACHEITEM.Data, Silos.StockLocation_StockCageSimpleList.Fields.STOCKLOCATIONID, Silos.StockLocation_StockCageSimpleList.Fields.STOCKLOCATIONNAME)
                WFSV.IsSuppressEvents = False

            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub


    Public Function StockLocationMovement_HandlingUnitStockCageTabFilters_IsValid() As Boolean

        With _cfg.Fields

        End With

        Return True

    End Function


    ''' <summary>
    ''' Returns the stock location name text box value, which RefreshControls fills from the record
    ''' and clears on the first pass.
    ''' </summary>
    Public Function GetScreenSubTitle() As String
        Return _cfg.Fields.StockLocationNameTextBox.Value
    End Function


    Public Function Main_PreSave() As Boolean

        With _cfg.Fields

            Dim ErrorMessages As New List(Of String)

            If ErrorMessages.Count > 0 Then
                MessageBoxHelper.ShowOK(String.Join(vbCrLf, ErrorMessages), False)
            End If

            Return ErrorMessages.Count = 0

        End With

    End Function


    ''' <summary>
    ''' Saves only the active flag for the current key; no other control's value is sent. On success
    ''' the returned value becomes the key and IsDirty is cleared; on failure the user sees the
    ''' error message.
    ''' </summary>
    Public Function Main_Save() As Boolean

        With _cfg.Fields

            Dim ProcResult = APSV.DataLayer.StockLocation_HandlingUnit.[Save](.IsActiveCheckBox.IsChecked.Value, .StockLocationID)
            If ProcResult.Success Then
                'New Key
                .StockLocationID = ProcResult.ReturnValue
                IsDirty = False
            Else
                ' Only failures that are not validation failures are logged, while every failure
                ' shows its user message.
                If ProcResult.IsNotValidation Then
                    MainForm.LogScreenProcResultError(ProcResult)
                End If
                MessageBoxHelper.ShowOK(ProcResult.UserErrorMessage, False)
            End If

            ' The row version flag is copied from the result whether or not the save succeeded.
            _cfg.HasRowVersionValidation = ProcResult.HasRowVersionValidation

            Return ProcResult.Success

        End With

    End Function

End Class
End Namespace
