' Loads and saves the service contract assignment screen: cascading filter combo boxes drive a
' grid query, and grid rows flagged as deleted are removed through the data layer. Every method
' reads the screen's controls through the Fields object of the configuration given to the
' constructor. RefreshMainFilters fills the filters and enables the filter button only when
' Filters_IsValid holds. Refresh_Grid queries with the six filter values. Grid_Save collects rows
' whose delete failed into the grid's ErrorData, and the next Refresh_Grid merges those rows back
' into the fresh data and then clears ErrorData.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings

Namespace ServiceContractAssignment.Details

''' ----------------------------------------------------------------------------
''' <summary>
''' Screen Data Binder Class
''' </summary>
''' ----------------------------------------------------------------------------
Public Class DataBinder
#Region "Initialisation"

    '------------------------------------------------------------------------------
    '   Declarations
    '------------------------------------------------------------------------------
    Private ReadOnly _cfg As Configuration

    '------------------------------------------------------------------------------
    '   Constructor
    '------------------------------------------------------------------------------
    Public Sub New(ByVal configuration As Configuration)

        ' Default the Load and Save logic state
        IsDirty = False

        ' Save the Screen Configuration
        _cfg = configuration

    End Sub

#End Region

#Region "Properties"

    '------------------------------------------------------------------------------
    '   Declarations
    '------------------------------------------------------------------------------
    Public Property IsDirty As Boolean

#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Reloads the grid from the current filters and re-applies any error rows left by the last
    ''' Grid_Save. Any failure is routed to SetAbortAndClose, and the Finally block then raises the
    ''' screen's critical error.
    ''' </summary>
    Public Sub Refresh_Grid()

        Dim cnt As Fields = _cfg.Fields
        Dim table As DataTable
        Dim savedErrorRows As List(Of String)
        Try
            ' Get the grid data
            Grid_DATA.CacheItem = APSV.DataLayer.ServiceContractAssignment_List.Get(cnt.ServiceContractIDFilterComboBox.SelectedValue, cnt.AssetTypeIDFilterComboBox.SelectedValue, cnt.ClientIDFilterComboBox.SelectedValue, cnt.ManufacturerIDFilterComboBox.SelectedValue, cnt.ModelGroupIDFilterComboBox.SelectedValue, cnt.AssetModelIDFilterComboBox.SelectedValue)

            ' Did we successfully retrieve the data?
            If Not Grid_DATA.CacheItem.Success Then
                ' Caught below and passed on with its message, parameter text and user message, so
                ' the screen aborts instead of showing stale data.
                Throw New ScreenDataException(Grid_DATA.CacheItem, False, False)
            End If

            ' Refresh the grid
            cnt.Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
            table = Grid_DATA.CacheItem.Data
            ' These five bookkeeping columns are added after the data layer's columns, with
            ' defaults so each fetched row starts valid, not deleted, unchanged and error-free.
            ' The ItemArray copies below are positional. ErrorData rows, which Grid_Save clones
            ' from the grid's data, line up only while this column set and order stay the same.
            table.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
            table.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            table.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            table.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            table.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
            If Not cnt.Grid.ErrorData Is Nothing Then
                savedErrorRows = New List(Of String)
                For Each row As DataRow In cnt.Grid.ErrorData.Rows
                    ' A null key marks a row that was never saved; the Else branch handles it
                    ' instead of matching by key.
                    Dim screenRowPK = row.Field(Of Integer?)(Fields.Grid_Columns.ServiceContractAssignmentID.ColumnName)
                    If screenRowPK IsNot Nothing Then
                        Dim newerRows = From r As DataRow In table.Rows Where r.Field(Of Integer?)(Fields.Grid_Columns.ServiceContractAssignmentID.ColumnName) = screenRowPK Select r
                        ' The errored row no longer exists in the fresh result, so its error can
                        ' only be reported in the message box. For example, key 42 with error text
                        ' "failed *in use" produces "ServiceContractAssignmentID: 42", a newline,
                        ' "*in use" and a newline. Text without an asterisk adds only the first
                        ' line.
                        If Not newerRows.Any() Then
                            Dim errStr As String = row.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                            savedErrorRows.Add(String.Format("{0}: {1}{2}{3}", Fields.Grid_Columns.ServiceContractAssignmentID.ColumnName, screenRowPK, vbCrLf, If(errStr IsNot Nothing AndAlso errStr.IndexOf("*"c) >= 0, errStr.Substring(errStr.IndexOf("*"c)) & vbCrLf, "")))
                            Continue For
                        End If
                        Dim newerRow = newerRows.First()
                        Dim screenRowIndex = table.Rows.IndexOf(newerRow)
                        ' Overwrites the fresh row with the errored row's values, including its
                        ' error flag and text, so the user sees the row as it stood when the save
                        ' failed.
                        table.Rows(screenRowIndex).ItemArray = row.ItemArray
                    Else
                        Dim newRow As DataRow = table.NewRow()
                        newRow.ItemArray = row.ItemArray
                        ' Unsaved rows have no counterpart in the query result, so a copy is
                        ' inserted at the top of the grid.
                        table.Rows.InsertAt(newRow, 0)
                    End If
                Next
                If savedErrorRows.Count > 0 Then
                    MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbCrLf & vbCrLf, vbCrLf & vbCrLf, String.Join(vbCrLf, savedErrorRows.ToArray())), False)
                End If
                ' Unmatched rows are the only ones counted in savedErrorRows, so the error button
                ' stays usable when at least one error row, matched or keyless, reached the grid.
                ' For example, 3 error rows with 1 unmatched gives 3 > 1, so ReadOnly; 2 error
                ' rows with both unmatched gives 2 > 2, false, so Disabled.
                If cnt.Grid.ErrorData.Rows.Count() > savedErrorRows.Count Then
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
                Else
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                End If
                ' Merged rows still carry their pending state, such as the deleted flag, so the
                ' grid is marked dirty and the next Grid_Save will try them again.
                cnt.Grid.IsDirty = True
            Else
                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                cnt.Grid.IsDirty = False
            End If

            ' Cleared so the errors are merged only once. Grid_Save rebuilds it on its next
            ' failure.
            cnt.Grid.ErrorData = Nothing
            cnt.Grid.RefreshGrid(table, Nothing)
            cnt.Grid.ControlPermissions.ApplyPermissionType()

        Catch ex As ScreenDataException
            ' Manage Screen Data Exceptions
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

        Catch ex As Exception
            ' Manage generic Exceptions
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

        Finally
            ' Check for Abort and Close
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

        End Try

    End Sub

    ''' <summary>
    ''' Repopulates the filter combo boxes in dependency order: client, asset type and manufacturer
    ''' first, then service contract, then asset model and model group. Dependent filters are
    ''' cleared and made read-only when their parent has no selection.
    ''' </summary>
    Public Sub RefreshMainFilters()

        Dim cnt As Fields = _cfg.Fields
        ' Stops the combo boxes' change handlers from firing while values are set mid-refresh. The
        ' Finally block restores events even when a ScreenDataException thrown below leaves this
        ' method uncaught.
        WFSV.IsSuppressEvents = True
        Try

        ' Before the screen is initialised, every filter is cleared so that only spawn parameters
        ' decide the starting selections.
        If Not _cfg.IsInitialised Then
            cnt.ClientIDFilterComboBox.SelectedValue = Nothing
            cnt.AssetTypeIDFilterComboBox.SelectedValue = Nothing
            cnt.ServiceContractIDFilterComboBox.SelectedValue = Nothing
            cnt.AssetModelIDFilterComboBox.SelectedValue = Nothing
            cnt.ModelGroupIDFilterComboBox.SelectedValue = Nothing
            cnt.ManufacturerIDFilterComboBox.SelectedValue = Nothing
        End If

        FILTER_PANEL_DATA.ClientID_CACHEITEM = APSV.DataLayer.Client_SimpleList.Get(Nothing, False, False, False, True, False, False, False, False, Nothing)
        If Not FILTER_PANEL_DATA.ClientID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ClientID_CACHEITEM, False, False)
        cnt.ClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ClientID_CACHEITEM.Data, Client_SimpleList.Fields.CLIENTID, Client_SimpleList.Fields.CLIENTNAME)
        ' Spawn values are applied only before initialisation, so later refreshes keep the user's
        ' own choices. The manufacturer, asset model and model group filters take no spawn value.
        If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then cnt.ClientIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.ClientID

        FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = APSV.DataLayer.AssetType_SimpleList.Get(Nothing, Nothing)
        If Not FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM, False, False)
        cnt.AssetTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Data, AssetType_SimpleList.Fields.ASSETTYPEID, AssetType_SimpleList.Fields.ASSETTYPENAME)
        If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then cnt.AssetTypeIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.AssetTypeID

        FILTER_PANEL_DATA.ManufacturerID_CACHEITEM = APSV.DataLayer.Manufacturer_InclUnknown.Get()
        If Not FILTER_PANEL_DATA.ManufacturerID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ManufacturerID_CACHEITEM, False, False)
        cnt.ManufacturerIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ManufacturerID_CACHEITEM.Data, Manufacturer_InclUnknown.Fields.MANUFACTURERID, Manufacturer_InclUnknown.Fields.MANUFACTURERNAME)

        ' Service contracts are listed per client and asset type, so both must be chosen before
        ' this list can load.
        If cnt.AssetTypeIDFilterComboBox.SelectedValue.HasValue And cnt.ClientIDFilterComboBox.SelectedValue.HasValue Then
            FILTER_PANEL_DATA.ServiceContractID_CACHEITEM = APSV.DataLayer.ServiceContract_SimpleList.Get( _
                cnt.ClientIDFilterComboBox.SelectedValue, cnt.AssetTypeIDFilterComboBox.SelectedValue, Nothing,
                Nothing, True, False, False, False)

            If Not FILTER_PANEL_DATA.ServiceContractID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ServiceContractID_CACHEITEM, False, False)
            cnt.ServiceContractIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ServiceContractID_CACHEITEM.Data, ServiceContract_SimpleList.Fields.SERVICECONTRACTID, ServiceContract_SimpleList.Fields.SERVICECONTRACTNAMEWITHDEFAULT)
            If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then cnt.ServiceContractIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.ServiceContractID
            cnt.ServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
        Else
            ' Clearing the service contract here also sends both checks below to their Else
            ' branches, so asset model and model group are cleared too.
            cnt.ServiceContractIDFilterComboBox.SelectedValue = Nothing
            cnt.ServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
        End If

        ' Asset model and model group both depend on the service contract. They read its value
        ' only after the block above has set or cleared it.
        If cnt.ServiceContractIDFilterComboBox.SelectedValue.HasValue Then
            FILTER_PANEL_DATA.AssetModelID_CACHEITEM = APSV.DataLayer.AssetModel_ByServiceContract.Get(cnt.ServiceContractIDFilterComboBox.SelectedValue)
            If Not FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.AssetModelID_CACHEITEM, False, False)
            cnt.AssetModelIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Data, AssetModel_ByServiceContract.Fields.ASSETMODELID, AssetModel_ByServiceContract.Fields.ASSETMODELNAME)
            cnt.AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
        Else
            cnt.AssetModelIDFilterComboBox.SelectedValue = Nothing
            cnt.AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
        End If

        If cnt.ServiceContractIDFilterComboBox.SelectedValue.HasValue Then
            FILTER_PANEL_DATA.ModelGroupID_CACHEITEM = APSV.DataLayer.ModelGroup.Get(Nothing, cnt.ServiceContractIDFilterComboBox.SelectedValue, Nothing, Nothing, False, True, False, False)
            If Not FILTER_PANEL_DATA.ModelGroupID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ModelGroupID_CACHEITEM, False, False)
            cnt.ModelGroupIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ModelGroupID_CACHEITEM.Data, ModelGroup.Fields.MODELGROUPID, ModelGroup.Fields.MODELGROUPNAME)
            cnt.ModelGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
        Else
            cnt.ModelGroupIDFilterComboBox.SelectedValue = Nothing
            cnt.ModelGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
        End If

        Finally
        WFSV.IsSuppressEvents = False
        End Try

        ' Runs after events are restored. The filter button is enabled only when Filters_IsValid
        ' holds.
        If _cfg.DataBinder.Filters_IsValid Then
            cnt.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
        Else
            cnt.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
        End If

        cnt = Nothing

    End Sub

    ''' <summary>
    ''' Client and asset type are the only required filters; service contract, manufacturer, model
    ''' group and asset model may stay empty.
    ''' </summary>
    Public Function Filters_IsValid() As Boolean
        Dim cnt As Fields = _cfg.Fields

        If Not cnt.ClientIDFilterComboBox.SelectedValue.HasValue Then
            Return False
        ElseIf Not cnt.AssetTypeIDFilterComboBox.SelectedValue.HasValue Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Deletes each grid row flagged as deleted, but only when the grid is dirty; otherwise the
    ''' counters are not reset. Each failed row gets its user error text and error flag, and is
    ''' copied into ErrorData for Refresh_Grid to merge back.
    ''' </summary>
    Public Function Grid_Save() As Boolean

        Dim cnt As Fields = _cfg.Fields
        Dim result As ProcResult
        If cnt.Grid.IsDirty Then
            ' Reset the Grid Counters
            cnt.Grid.ResetCounts()
            ' Check for Row Deletions
            For Each deletedRow As DataRow In From r In cnt.Grid.Data Where (r.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName)) Select r
                ' Save data row
                result = APSV.DataLayer.ServiceContractAssignment.Delete(deletedRow.Field(Of Integer?)(ServiceContractAssignment_List.Fields.SERVICECONTRACTASSIGNMENTID), Nothing)
                ' Check for save error
                If Not result.Success Then
                    ' Is this a Validation or Unexpected error?
                    If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                    ' Assign the Pop-up User Error Text to the Screen Grid Control Error Text
                    deletedRow.SetField(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage(Nothing, Nothing))
                    ' Flag the Screen Grid Control Error Flag
                    deletedRow.SetField(Of Boolean)(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                    ' Add the Error Row to the Grid (Passes PK, COLUMN_ERRORTEXT and COLUMN_ERRORFLAG values to the result)
                    If cnt.Grid.ErrorData Is Nothing Then cnt.Grid.ErrorData = cnt.Grid.Data.Clone()
                    ' ErrorData is created lazily as an empty clone of the grid data's schema, so
                    ' the imported row keeps its key plus the error text and flag just set.
                    cnt.Grid.ErrorData.ImportRow(deletedRow)
                    ' Increment the error count
                    cnt.Grid.ErrorCount += 1

                Else
                    ' Return that we have saved the row successfully
                    cnt.Grid.SuccessCount += 1

                End If

            Next
        End If

        ' The result comes from the grid's counters, which are reset and then incremented per row
        ' by the loop above.
        Return cnt.Grid.IsSuccess

    End Function

#End Region

End Class
End Namespace
