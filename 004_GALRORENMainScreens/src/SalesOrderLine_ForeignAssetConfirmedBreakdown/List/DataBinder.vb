' Loads the filter lists and the grid data for a list screen of sales order lines with foreign
' assets, working through the screen configuration held in _cfg. RefreshMainFilters fills each
' filter combo box from a lookup list, applies defaults on first load, and sets which buttons are
' enabled using Filters_IsValid and SalesOrderIDFilterSelector_SetDisplayValue. Refresh_Grid
' queries the grid data with the current filter values, adds tracking columns, merges in any
' pending error rows from the grid's ErrorData, and rebinds the grid. Both methods write their
' results into the shared Grid_DATA and FILTER_PANEL_DATA holders.
#Region " Imports "

Option Explicit On
Option Strict On

Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Helpers.APSV
Imports GALROREN.Common.Structures
Imports System.Linq

#End Region

Namespace SalesOrderLine_ForeignAssetConfirmedBreakdown.List

  Public Class DataBinder

#Region " Properties "

    ''' <summary>
    ''' Screen configuration from the constructor; every method reaches the screen's controls, spawn
    ''' parameters and abort state through it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Property IsDirty As Boolean = False

#End Region

#Region " Constructors & Common Screen Methods "

    Public Sub New(configuration As Configuration)
      _cfg = configuration
    End Sub

#End Region

#Region " Screen Specific Methods "

    ''' <summary>
    ''' Rebuilds the grid from a new query using the current filter values, so the filters must
    ''' already hold the values to search on. Any failure is caught here and turned into an abort of
    ''' the screen instead of being passed to the caller.
    ''' </summary>
    Public Sub Refresh_Grid()
      With _cfg.Fields
        Try
          '******************************************************
          ' Get a new cache and load it.
          '******************************************************
          Grid_DATA.CacheItem = DataLayer.SalesOrderLine_ForeignAssetConfirmedList.Get(CStr(.AssetSerialNoFilterTextBox.Value), .AssetTypeIDFilterComboBox.SelectedValue, .ConsignmentClientIDFilterComboBox.SelectedValue, .LocationIDFilterComboBox.SelectedValue, .OriginatorClientIDFilterComboBox.SelectedValue, .SalesOrderID, .ForeignAssetStatusIDFilterComboBox.SelectedValue)
          ' A failed load throws ScreenDataException, which the catch below hands to
          ' SetAbortAndClose, so the grid is not rebound with partial data.
          If Not Grid_DATA.CacheItem.Success Then
            Throw New ScreenDataException(Grid_DATA.CacheItem, False, False)
          End If

          '******************************************************
          ' Main loading has been completed without exception. 
          '******************************************************
          .Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.ModifyAndDelete

          '******************************************************
          ' Add extra columns to the grid "un-databound" data to
          ' preserve datatable throughout the process.
          '******************************************************
          Dim workingData = Grid_DATA.CacheItem.Data

          ' These columns are not filled by the query, so the defaults mark every fetched row as
          ' valid, not deleted, unchanged and error free. The error merge below copies whole
          ' ItemArray values by position, so the columns must be added before it runs.
          workingData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
          workingData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          workingData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          workingData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          workingData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

          '******************************************************
          ' Add error row(s) from error grid providing the
          ' parent grid row has not been deleted or updated from
          ' elsewhere.
          '******************************************************
          If Not .Grid.ErrorData Is Nothing Then
            ' Holds a description of each error row whose SalesOrderLineID no longer appears in
            ' the new data, so the user can be told about them in one message.
            Dim rowsNotAdded As New List(Of String)

            For Each rowError As DataRow In .Grid.ErrorData.Rows
              Dim salesOrderLineID = rowError.Field(Of Integer?)(Fields.Grid_Columns.SalesOrderLineID.ColumnName)

              ' An error row with a SalesOrderLineID replaces the matching fetched row. One
              ' without an ID is added as a new row at position 0, the top of the grid, and is
              ' never counted as not added.
              If salesOrderLineID.HasValue Then
                ' Compares nullable IDs with Nullable.Equals. When several rows match, only the
                ' first one is replaced.
                Dim matchingRows = workingData.Rows.Cast(Of Object)().Select(Function(row) CType(row, DataRow)).Where(Function(row) Nullable.Equals(row.Field(Of Integer?)(Fields.Grid_Columns.SalesOrderLineID.ColumnName), salesOrderLineID)).Select(Function(row) row)

                If Not matchingRows.Any() Then
                  Dim errorText = rowError.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)

                  ' Builds one entry per lost row: the column name and ID on one line, then the
                  ' error text starting from its first '*'. For example, ID 42 gives the ID line
                  ' followed by that error detail.
                  rowsNotAdded.Add($"{Fields.Grid_Columns.SalesOrderLineID.ColumnName}: {salesOrderLineID}{vbCrLf}{errorText.Substring(errorText.IndexOf("*"c)) & vbCrLf & ""}")
                Else
                  ' Overwrites the fetched row in place, so the grid shows the values and error
                  ' text from the error row rather than the newly loaded ones.
                  workingData.Rows(workingData.Rows.IndexOf(matchingRows(0))).ItemArray = rowError.ItemArray
                End If
              Else
                Dim dataRow As DataRow = workingData.NewRow

                dataRow.ItemArray = rowError.ItemArray
                workingData.Rows.InsertAt(dataRow, 0)
              End If
            Next

            If rowsNotAdded.Count > 0 Then
              MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, rowsNotAdded.ToArray)}", False)
            End If

            ' The error button is usable only if at least one error row reached the grid. For
            ' example, 3 error rows with 1 not added gives 3 > 1, so Delete is allowed. With 2
            ' error rows and both not added, 2 > 2 is false, so the button is ReadOnly.
            If .Grid.ErrorData.Rows.Count > rowsNotAdded.Count Then
              Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Delete
            Else
              Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
            End If

            ' The grid is marked dirty whenever error data was present, even if none of the error
            ' rows could be placed.
            .Grid.IsDirty = True
          Else
            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
            .Grid.IsDirty = False
          End If

          '******************************************************
          ' Refresh Grid with error rows if any are present.
          '******************************************************
          .Grid.ErrorData = Nothing
          ' ErrorData was cleared just before this, so a later refresh does not merge the same
          ' error rows again.
          .Grid.RefreshGrid(workingData, Nothing)

          .Grid.ControlPermissions.ApplyPermissionType()

        Catch ex As ScreenDataException
          _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
          _cfg.SetAbortAndClose(ex)
        Finally
          ' Both catch blocks set the abort flag through SetAbortAndClose, so this check covers
          ' every failure path. A successful load skips it.
          If _cfg.IsAbortAndClose Then
            '******************************************************
            ' If Screen needs to abort, call Critical Error method
            ' in MainForm.
            '******************************************************
            MainForm.ScreenCriticalError(_cfg)
          End If
        End Try
      End With
    End Sub

    ''' <summary>
    ''' Reloads every filter lookup list and sets the filter defaults. Unlike Refresh_Grid it
    ''' catches nothing, so a failed lookup reaches the caller as ScreenDataException.
    ''' </summary>
    Public Sub RefreshMainFilters()
      With _cfg.Fields
        ' Suppresses WFSV events while the filter controls are cleared, reloaded and given values.
        ' It is switched back on just before the filter button state is worked out.
        WFSV.IsSuppressEvents = True

        ' On first load only, every filter is cleared before the lists are loaded. After that,
        ' existing selections are kept across reloads.
        If Not _cfg.IsInitialised Then
          .OriginatorClientIDFilterComboBox.SelectedValue = Nothing
          .ConsignmentClientIDFilterComboBox.SelectedValue = Nothing
          .ForeignAssetStatusIDFilterComboBox.SelectedValue = Nothing
          .SalesOrderID = Nothing
          .AssetTypeIDFilterComboBox.SelectedValue = Nothing
          .AssetSerialNoFilterTextBox.Value = Nothing
          .LocationIDFilterComboBox.SelectedValue = Nothing
        End If

        '******************************************************
        ' Refresh filters
        '******************************************************
        FILTER_PANEL_DATA.OriginatorClientID_CACHEITEM = DataLayer.Client_SimpleList.Get(Nothing, False, False, False, False, False, False, False, False, Nothing)

        If Not FILTER_PANEL_DATA.OriginatorClientID_CACHEITEM.Success Then
          Throw New ScreenDataException(FILTER_PANEL_DATA.OriginatorClientID_CACHEITEM, False, False)
        End If

        .OriginatorClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.OriginatorClientID_CACHEITEM.Data, Client_SimpleList.Fields.CLIENTID, Client_SimpleList.Fields.CLIENTNAME)

        If Not _cfg.IsInitialised Then
          ' When the screen was opened with spawn values, the originator client is preselected
          ' from them. This happens on first load only.
          If _cfg.SpawnParameters.HasSpawnCallValue Then
            .OriginatorClientIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.OriginatorClientID
          End If
        End If

        ' Uses the same client lookup as the originator list but with the sixth flag set to True,
        ' so the consignment list can differ from the originator list.
        FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM = DataLayer.Client_SimpleList.Get(Nothing, False, False, False, False, True, False, False, False, Nothing)

        If Not FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM.Success Then
          Throw New ScreenDataException(FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM, False, False)
        End If

        .ConsignmentClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM.Data, Client_SimpleList.Fields.CLIENTID, Client_SimpleList.Fields.CLIENTNAME)

        FILTER_PANEL_DATA.ForeignAssetStatusID_CACHEITEM = DataLayer.ForeignAssetStatus.Get(False, True)

        If Not FILTER_PANEL_DATA.ForeignAssetStatusID_CACHEITEM.Success Then
          Throw New ScreenDataException(FILTER_PANEL_DATA.ForeignAssetStatusID_CACHEITEM, False, False)
        End If

        .ForeignAssetStatusIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ForeignAssetStatusID_CACHEITEM.Data, ForeignAssetStatus.Fields.FOREIGNASSETSTATUSID, ForeignAssetStatus.Fields.FOREIGNASSETSTATUSNAME)

        FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = DataLayer.AssetType_SimpleList.Get(Nothing, Nothing)

        If Not FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Success Then
          Throw New ScreenDataException(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM, False, False)
        End If

        .AssetTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Data, AssetType_SimpleList.Fields.ASSETTYPEID, AssetType_SimpleList.Fields.ASSETTYPENAME)

        FILTER_PANEL_DATA.LocationID_CACHEITEM = DataLayer.Location.Get(Nothing)

        If Not FILTER_PANEL_DATA.LocationID_CACHEITEM.Success Then
          Throw New ScreenDataException(FILTER_PANEL_DATA.LocationID_CACHEITEM, False, False)
        End If

        .LocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.LocationID_CACHEITEM.Data, Location.Fields.LOCATIONID, Location.Fields.LOCATIONNAME)

        ' On first load without spawn values, the location defaults to the value stored in
        ' FilterAutoPopulateHelper. In both cases, whatever location is then selected is written
        ' back to that helper.
        If Not _cfg.IsInitialised Then
          If Not _cfg.SpawnParameters.HasSpawnCallValue Then
            .LocationIDFilterComboBox.SelectedValue = FilterAutoPopulateHelper.LocationID
          End If

          FilterAutoPopulateHelper.LocationID = .LocationIDFilterComboBox.SelectedValue
        End If

        ' The sales order selector button is usable only once a consignment client has been
        ' chosen.
        If .ConsignmentClientIDFilterComboBox.SelectedValue.HasValue Then
          .SalesOrderIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.ModifyAndDelete
        Else
          .SalesOrderIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
        End If

        SalesOrderIDFilterSelector_SetDisplayValue()

        WFSV.IsSuppressEvents = False

        ' The filter button is enabled only when Filters_IsValid passes, which depends on the
        ' originator client set above.
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.ModifyAndDelete
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
        End If

      End With
    End Sub

    ''' <summary>
    ''' The only rule checked is that an originator client is selected. Every other filter may be
    ''' left empty.
    ''' </summary>
    Public Function Filters_IsValid() As Boolean
      With _cfg.Fields
        If Not .OriginatorClientIDFilterComboBox.SelectedValue.HasValue Then
          Return False
        End If

        Return True
      End With
    End Function
    ''' <summary>
    ''' Shows the full name of the sales order whose ID is in SalesOrderID. If the ID is unset or
    ''' the search returns no rows, the display value is cleared. A failed search throws
    ''' ScreenDataException to the caller.
    ''' </summary>
    Public Sub SalesOrderIDFilterSelector_SetDisplayValue()
      With _cfg.Fields
        If .SalesOrderID.HasValue Then
          Dim searchResult = DataLayer.SalesOrder_Search.Get(Nothing, Nothing, .SalesOrderID, False, False, False, False)

          If Not searchResult.Success Then
            Throw New ScreenDataException(searchResult, False, False)
          End If

          If Not searchResult.IsEmpty Then
            .SalesOrderIDFilterSelector.Value = searchResult.Data.Rows(0).Field(Of String)(SalesOrder_Search.Fields.SALESORDERFULLNAME)
          Else
            .SalesOrderIDFilterSelector.Value = Nothing
          End If
        Else
          .SalesOrderIDFilterSelector.Value = Nothing
        End If
      End With
    End Sub

#End Region

  End Class

End Namespace
