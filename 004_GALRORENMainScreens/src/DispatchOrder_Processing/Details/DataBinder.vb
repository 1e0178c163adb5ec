' Binds a dispatch order details screen to its data, writing everything into the shared
' _cfg.Fields. RefreshControls seeds the dispatch order ID from the spawn parameters, then
' LoadScreenData fetches the order's single header row into SCREENDATA, from which the subtitle
' and total asset count are read. Refresh_Grid and Refresh_Movement_DispatchOrderProcessedGrid
' fill two grids from data layer lists keyed on that ID and the name filter, and merge back any
' rows held in each grid's ErrorData. RefreshMainFilters and the tab filter method set filter
' defaults on first initialisation. The grid methods turn failures into an abort-and-close on _cfg
' and report it through MainForm.ScreenCriticalError.
Imports GALROREN.Common.Constants
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers.DesktopAlertHelper
Imports GALROREN.Common.Structures
Imports System.Collections.Generic
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework
Imports System.Linq
Imports System.Data
Imports System.Data.SqlClient
Imports GALROREN.Common.Enums
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.GALRORENBase
Imports RalnoRo.WinForms.Extensions
Imports GALROREN.Common.Interfaces
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Webservices.APSV
Imports Security = RalnoRo.WinForms.Security

Namespace DispatchOrder_Processing.Details
    ''' <summary>
    ''' Works on a single Configuration and tracks a screen-level dirty flag, which is cleared at
    ''' construction and again after each RefreshControls.
    ''' </summary>
    Public Class DataBinder
        ''' <summary>
        ''' Its Fields hold the screen's values and controls; it also carries the initialisation and
        ''' abort flags that steer every method here.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Sub New(configuration As Configuration)
            _cfg = configuration
            IsDirty = False
        End Sub

        ''' <summary>
        ''' With an ID, the fetched row must both succeed and be exactly one row, or a
        ''' ScreenDataException is thrown (the True flag marks the wrong-row-count case). Without an
        ''' ID the cache is set to Nothing, so callers must not read values from it.
        ''' </summary>
        Private Sub LoadScreenData()
            With _cfg.Fields
                If .DispatchOrderID.HasValue Then
                    Dim ci1 As CacheItem = GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder.Get(.DispatchOrderID)
                    If Not ci1.Success Then Throw New ScreenDataException(ci1)
                    If Not ci1.IsSingleRow Then Throw New ScreenDataException(ci1, True)
                    SCREENDATA.CacheItem = ci1
                Else
                    SCREENDATA.CacheItem = Nothing
                End If
            End With
        End Sub

        ''' <summary>
        ''' Events are suppressed while fields are written so that change handlers do not fire on
        ''' values that come from storage rather than from the user.
        ''' </summary>
        Public Sub RefreshControls()
            With _cfg.Fields
                WFSV.IsSuppressEvents = True

                ' On the first run every field is cleared and the ID is taken from the spawn
                ' parameters; on later runs the current ID is kept, so a refresh reloads the same
                ' order.
                If Not _cfg.IsInitialised Then
                    .DispatchOrderID = Nothing
                    .SubtitleText = Nothing
                    .TotalAssetCount = Nothing
                    .IsActive = False
                    .IsEmpty = False
                    .IsValid = False
                    .IsWholeStockCage = False
                    .LocationID = Nothing
                    .LocationName = Nothing
                    .PickedMovementCount = Nothing
                    .StockCageStockLocationID = Nothing

                    .DispatchOrderID = _cfg.SpawnParameters.DispatchOrderID
                End If

                LoadScreenData()
                ' Events are switched back on before the early exit so the screen is not left with
                ' handlers silenced.
                If _cfg.IsAbortAndClose Then
                    WFSV.IsSuppressEvents = False
                    Exit Sub
                End If

                ' Guarded by the ID check because the cache is Nothing when there is no order;
                ' both values come from the one header row that LoadScreenData required.
                If .DispatchOrderID IsNot Nothing Then
                    .SubtitleText = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.DispatchOrder.Fields.SUBTITLETEXT)
                End If
                If .DispatchOrderID IsNot Nothing Then
                    .TotalAssetCount = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.DispatchOrder.Fields.TOTALASSETCOUNT)
                End If

                ' This line and the next set IsActive to True on the first run whether or not
                ' there is an ID; on later runs IsActive is left unchanged.
                If .DispatchOrderID IsNot Nothing AndAlso Not _cfg.IsInitialised Then .IsActive = True

                If .DispatchOrderID Is Nothing AndAlso Not _cfg.IsInitialised Then
                    .IsActive = True
                End If

                ' After this the fields match the stored data, so the screen is not dirty.
                WFSV.IsSuppressEvents = False
                IsDirty = False
            End With
        End Sub

        Public Sub SetControlInitialValues()

        End Sub

        ''' <summary>
        ''' Loads the stock location layers for the current order, filtered by the name filter text,
        ''' and merges any pending error rows before showing them.
        ''' </summary>
        Public Sub Refresh_Grid()
            With _cfg.Fields
                Try
                    If .DispatchOrderID IsNot Nothing Then
                        Grid_DATA.CacheItem = APSV.DataLayer.DispatchOrderStockLocation_LayerList.Get(.DispatchOrderID, .StockCageStockLocationNameFilterTextBox.Value)
                        If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem)
                        .Grid.ControlPermissions.RuntimePermissionType = Security.PermissionType.ViewOnly

                        Dim oDT As DataTable = Grid_DATA.CacheItem.Data
                        ' These five bookkeeping columns are added to the fetched table itself,
                        ' and their defaults make every loaded row start as valid, not deleted,
                        ' unchanged and without error.
                        oDT.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                        oDT.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        oDT.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        oDT.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        oDT.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                        ' Error rows with an ID replace the matching fresh row; those whose ID is
                        ' gone are collected for a message; those with no ID are inserted at the
                        ' top as new rows. Example: ErrorData IDs 5, 9 and one null and fresh IDs
                        ' 5 and 7 give row 5 overwritten, 9 reported, and the null row placed at
                        ' index 0.
                        If .Grid.ErrorData IsNot Nothing Then
                            Dim lstRowsWithErrorsNotShownNorFixed As New List(Of String)
                            For Each errRow As DataRow In .Grid.ErrorData.Rows
                                Dim id As Integer? = errRow.Field(Of Integer?)(Fields.Grid_Columns.StockLayerStockLocationID.ColumnName)
                                If id IsNot Nothing Then
                                    Dim foundRows = From row As DataRow In oDT.Rows Where row.Field(Of Integer?)(Fields.Grid_Columns.StockLayerStockLocationID.ColumnName) = id Select row
                                    If Not foundRows.Any() Then
                                        ' Only the part of the error text from its first '*'
                                        ' onward goes into the report, after the ID column name
                                        ' and value.
                                        Dim s As String = errRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                        lstRowsWithErrorsNotShownNorFixed.Add(String.Format("{0}: {1}{2}{3}",
                                            Fields.Grid_Columns.StockLayerStockLocationID.ColumnName,
                                                id,
                                                vbCrLf,
                                                s.Substring(s.IndexOf("*"c)) & vbCrLf))
                                        Continue For
                                    Else
                                        ' ItemArray is copied by position, so this relies on
                                        ' ErrorData rows having the same column order as the
                                        ' fetched table with its five added columns.
                                        oDT.Rows(oDT.Rows.IndexOf(foundRows(0))).ItemArray = errRow.ItemArray
                                    End If
                                Else
                                    Dim newRow As DataRow = oDT.NewRow
                                    newRow.ItemArray = errRow.ItemArray
                                    oDT.Rows.InsertAt(newRow, 0)
                                End If
                            Next
                            ' A single OK message lists every unmatched row, so the user learns of
                            ' errors that can no longer be shown.
                            If lstRowsWithErrorsNotShownNorFixed.Count > 0 Then
                                MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbCrLf & vbCrLf, vbCrLf & vbCrLf, String.Join(vbCrLf, lstRowsWithErrorsNotShownNorFixed.ToArray)))
                            End If
                            ' The unmatched rows are a subset of ErrorData, so the error button
                            ' gets Modify only if at least one error row made it onto the grid. In
                            ' the example above, 3 error rows against 1 unmatched gives Modify.
                            If .Grid.ErrorData.Rows.Count > lstRowsWithErrorsNotShownNorFixed.Count Then
                                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Modify
                            Else
                                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.NoAccess
                            End If
                            ' Merged error rows carry values that are not stored, so the grid is
                            ' marked dirty; with no error data it is clean.
                            .Grid.IsDirty = True
                        Else
                            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.NoAccess
                            .Grid.IsDirty = False
                        End If

                        ' Cleared after the merge so that the next refresh does not apply the same
                        ' errors again.
                        .Grid.ErrorData = Nothing
                        .Grid.RefreshGrid(oDT)

                        .Grid.ControlPermissions.DesignPermissionType = Security.PermissionType.ViewOnly
                    Else
                        ' Without an order the grid is hidden; ApplyPermissionType below runs on
                        ' both paths so the chosen permission takes effect.
                        .Grid.ControlPermissions.DesignPermissionType = Security.PermissionType.NoAccess
                    End If
                    .Grid.ControlPermissions.ApplyPermissionType()
                Catch s As ScreenDataException
                    _cfg.SetAbortAndClose(s, s.Message, s.ParameterText, s.UserErrorMessage)
                Catch ex As Exception
                    _cfg.SetAbortAndClose(ex)
                Finally
                    If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
                End Try
            End With
        End Sub

        ''' <summary>
        ''' Follows the same pattern as Refresh_Grid, keyed on MovementID. IsChecked.Value needs
        ''' both checkboxes to hold a value, which
        ''' RefreshTabFilters_Movement_DispatchOrderProcessedTab supplies on the tab's first
        ''' initialisation.
        ''' </summary>
        Public Sub Refresh_Movement_DispatchOrderProcessedGrid()
            With _cfg.Fields
                Try
                    If .DispatchOrderID IsNot Nothing Then
                        Movement_DispatchOrderProcessedGrid_DATA.CacheItem = APSV.DataLayer.Movement_DispatchOrderProcessedList.Get(
                            .Movement_DispatchOrderProcessed_IsCurrentUserFilterCheckBox.IsChecked.Value,
                            .Movement_DispatchOrderProcessed_IsRecentFilterCheckBox.IsChecked.Value,
                            .StockCageStockLocationNameFilterTextBox.Value,
                            .DispatchOrderID)
                        If Not Movement_DispatchOrderProcessedGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(Movement_DispatchOrderProcessedGrid_DATA.CacheItem)
                        .Movement_DispatchOrderProcessedGrid.ControlPermissions.RuntimePermissionType = Security.PermissionType.ViewOnly

                        Dim oDT As DataTable = Movement_DispatchOrderProcessedGrid_DATA.CacheItem.Data
                        oDT.Columns.Add(New DataColumn(Fields.Movement_DispatchOrderProcessedGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                        oDT.Columns.Add(New DataColumn(Fields.Movement_DispatchOrderProcessedGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        oDT.Columns.Add(New DataColumn(Fields.Movement_DispatchOrderProcessedGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        oDT.Columns.Add(New DataColumn(Fields.Movement_DispatchOrderProcessedGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                        oDT.Columns.Add(New DataColumn(Fields.Movement_DispatchOrderProcessedGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                        If .Movement_DispatchOrderProcessedGrid.ErrorData IsNot Nothing Then
                            Dim lstRowsWithErrorsNotShownNorFixed As New List(Of String)
                            For Each errRow As DataRow In .Movement_DispatchOrderProcessedGrid.ErrorData.Rows
                                Dim id As Integer? = errRow.Field(Of Integer?)(Fields.Movement_DispatchOrderProcessedGrid_Columns.MovementID.ColumnName)
                                If id IsNot Nothing Then
                                    ' The lookup compares nullable integers, so fresh rows with a
                                    ' null MovementID never match an error row.
                                    Dim foundRows = From row As DataRow In oDT.Rows Where row.Field(Of Integer?)(Fields.Movement_DispatchOrderProcessedGrid_Columns.MovementID.ColumnName) = id Select row
                                    If Not foundRows.Any() Then
                                        Dim s As String = errRow.Field(Of String)(Fields.Movement_DispatchOrderProcessedGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                        lstRowsWithErrorsNotShownNorFixed.Add(String.Format("{0}: {1}{2}{3}",
                                            Fields.Movement_DispatchOrderProcessedGrid_Columns.MovementID.ColumnName,
                                                id,
                                                vbCrLf,
                                                s.Substring(s.IndexOf("*"c)) & vbCrLf))
                                        Continue For
                                    Else
                                        oDT.Rows(oDT.Rows.IndexOf(foundRows(0))).ItemArray = errRow.ItemArray
                                    End If
                                Else
                                    Dim newRow As DataRow = oDT.NewRow
                                    newRow.ItemArray = errRow.ItemArray
                                    oDT.Rows.InsertAt(newRow, 0)
                                End If
                            Next
                            If lstRowsWithErrorsNotShownNorFixed.Count > 0 Then
                                MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbCrLf & vbCrLf, vbCrLf & vbCrLf, String.Join(vbCrLf, lstRowsWithErrorsNotShownNorFixed.ToArray)))
                            End If
                            ' The error button is enabled only if some error row was matched or
                            ' inserted, as in the first grid.
                            If .Movement_DispatchOrderProcessedGrid.ErrorData.Rows.Count > lstRowsWithErrorsNotShownNorFixed.Count Then
                                Fields.Movement_DispatchOrderProcessedGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Modify
                            Else
                                Fields.Movement_DispatchOrderProcessedGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.NoAccess
                            End If
                            .Movement_DispatchOrderProcessedGrid.IsDirty = True
                        Else
                            Fields.Movement_DispatchOrderProcessedGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.NoAccess
                            .Movement_DispatchOrderProcessedGrid.IsDirty = False
                        End If

                        .Movement_DispatchOrderProcessedGrid.ErrorData = Nothing
                        .Movement_DispatchOrderProcessedGrid.RefreshGrid(oDT)

                        .Movement_DispatchOrderProcessedGrid.ControlPermissions.DesignPermissionType = Security.PermissionType.ViewOnly
                    Else
                        .Movement_DispatchOrderProcessedGrid.ControlPermissions.DesignPermissionType = Security.PermissionType.NoAccess
                    End If
                    .Movement_DispatchOrderProcessedGrid.ControlPermissions.ApplyPermissionType()
                Catch s As ScreenDataException
                    _cfg.SetAbortAndClose(s, s.Message, s.ParameterText, s.UserErrorMessage)
                Catch ex As Exception
                    _cfg.SetAbortAndClose(ex)
                Finally
                    If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
                End Try
            End With
        End Sub

        ''' <summary>
        ''' On the first run the name filter is cleared, then filled from the spawn parameters when
        ''' a spawn value was passed; later runs keep what the user typed.
        ''' </summary>
        Public Sub RefreshMainFilters()
            With _cfg.Fields
                WFSV.IsSuppressEvents = True

                If Not _cfg.IsInitialised Then .StockCageStockLocationNameFilterTextBox.Value = Nothing
                If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then
                    .StockCageStockLocationNameFilterTextBox.Value = _cfg.SpawnParameters.StockCageStockLocationName
                End If

                WFSV.IsSuppressEvents = False

                ' The filter button is shown only while Filters_IsValid holds, which is checked
                ' through _cfg.DataBinder after events are restored.
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.ViewOnly
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.NoAccess
                End If
            End With
        End Sub

        ''' <summary>
        ''' Both tab checkboxes default to checked on the tab's first initialisation only; later
        ''' calls keep the user's choice.
        ''' </summary>
        Public Sub RefreshTabFilters_Movement_DispatchOrderProcessedTab()
            Try
                With _cfg.Fields
                    If Not _cfg.Movement_DispatchOrderProcessedTab_IsInitialised Then .Movement_DispatchOrderProcessed_IsCurrentUserFilterCheckBox.IsChecked = True
                    If Not _cfg.Movement_DispatchOrderProcessedTab_IsInitialised Then .Movement_DispatchOrderProcessed_IsRecentFilterCheckBox.IsChecked = True
                End With
            Catch de As ScreenDataException
                _cfg.SetAbortAndClose(de, de.Message, de.ParameterText, de.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Only a Nothing name filter counts as invalid; any set value passes.
        ''' </summary>
        Public Function Filters_IsValid() As Boolean
            With _cfg.Fields
                Return .StockCageStockLocationNameFilterTextBox.Value IsNot Nothing
            End With
        End Function

        ''' <summary>
        ''' The tab has no filter rule, so this returns True in every case.
        ''' </summary>
        Public Function Movement_DispatchOrderProcessedTabFilters_IsValid() As Boolean
            With _cfg.Fields

                Return True
            End With
        End Function

        ''' <summary>
        ''' Returns whatever RefreshControls last stored, which is Nothing before the first load or
        ''' when there is no order.
        ''' </summary>
        Public Function GetScreenSubTitle() As String
            Return _cfg.Fields.SubtitleText
        End Function

        ''' <summary>
        ''' Backing field for IsDirty; the property adds no logic or change notification.
        ''' </summary>
        Private _IsDirty As Boolean = False
        Public Property IsDirty As Boolean
            Get
                Return _IsDirty
            End Get
            Set(value As Boolean)
                _IsDirty = value
            End Set
        End Property
    End Class
End Namespace
