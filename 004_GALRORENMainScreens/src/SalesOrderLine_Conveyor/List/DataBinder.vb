' Loads the sales order line conveyor list into the grid using the current filter panel values,
' and fills the asset type, manufacturer and asset model filter lists from the data layer.
' Refresh_Grid reads the four filter controls held by the shared configuration. It stores the
' fetched result in Grid_DATA, then lays any pending grid error rows from an earlier attempt over
' the fresh data. RefreshMainFilters fills FILTER_PANEL_DATA and rebuilds the combo boxes while
' events are suppressed. A failed data fetch in Refresh_Grid aborts and closes the screen.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Namespace SalesOrderLine_Conveyor.List
Public Class DataBinder
    ''' <summary>
    ''' Shared screen configuration that supplies the Fields controls, the abort state and the
    ''' binder used for filter validation.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    Public Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)
        _cfg = configuration
    End Sub

    Public Sub Refresh_Grid()

        Try
            Dim Fld As Fields = _cfg.Fields

            ' The four filter values are passed positionally in the order model, serial number,
            ' type, manufacturer.
            Grid_DATA.CacheItem = APSV.DataLayer.SalesOrderLine_ConveyorList.Get(Fld.AssetModelIDFilterComboBox.SelectedValue, Fld.AssetSerialNoFilterTextBox.Value, Fld.AssetTypeIDFilterComboBox.SelectedValue, Fld.ManufacturerIDFilterComboBox.SelectedValue)

            If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem)

            ' Sets the grid to read-only at runtime. The setting only takes effect when
            ' ApplyPermissionType runs after the grid is refreshed.
            Fld.Grid.ControlPermissions.RuntimePermissionType = PermissionType.ReadOnly

            Dim baseDataTable As DataTable = Grid_DATA.CacheItem.Data

            ' These five bookkeeping columns are appended after the fetched columns. Error rows
            ' copied in by position below rely on sharing this same column order.
            baseDataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
            baseDataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            baseDataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            baseDataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            baseDataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

            If Fld.Grid.ErrorData IsNot Nothing Then

                Dim nonRenderedRows As New List(Of String)
                For Each errorRow As DataRow In Fld.Grid.ErrorData.Rows
                    Dim SalesOrderLineID As Integer? = errorRow.Field(Of Integer?)(Fields.Grid_Columns.SalesOrderLineID.ColumnName)

                    ' An error row without a SalesOrderLineID was never saved. It is inserted at
                    ' the top of the grid instead of replacing an existing row.
                    If SalesOrderLineID Is Nothing Then
                        Dim row As DataRow = baseDataTable.NewRow()
                        row.ItemArray = errorRow.ItemArray
                        baseDataTable.Rows.InsertAt(row, 0)
                    Else
                        Dim query = From row As DataRow In baseDataTable.Rows
                                    Where row.Field(Of Integer?)(Fields.Grid_Columns.SalesOrderLineID.ColumnName) = SalesOrderLineID
                                    Select row

                        ' The line has vanished from the fresh data, so its error is listed for
                        ' the user instead of shown. The message keeps the error text from its
                        ' first "*" onward.
                        If Not query.Any Then
                            Dim errorText As String = errorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                            nonRenderedRows.Add($"{Fields.Grid_Columns.SalesOrderLineID.ColumnName}: {SalesOrderLineID}{vbCrLf}{errorText.Substring(errorText.IndexOf("*"c)) & vbCrLf}")

                        Else
                            ' Overwrites every value of the matching fresh row with the error
                            ' row's values, so the user's unsaved edits and error flags reappear.
                            baseDataTable.Rows.Item(baseDataTable.Rows.IndexOf(query(0))).ItemArray = errorRow.ItemArray
                            Fld.Grid.IsDirty = True
                        End If

                    End If

                Next

                If nonRenderedRows.Count > 0 Then
                    MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, nonRenderedRows.ToArray)}")
                End If

                ' Example: three error rows, of which one has lost its line, leave two renderable
                ' rows. Because 3 > 1, the error button stays visible. It is hidden only when no
                ' error row could be shown.
                If Fld.Grid.ErrorData.Rows.Count > nonRenderedRows.Count Then
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Visible
                Else
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                End If

                Fld.Grid.IsDirty = True

            Else
                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                Fld.Grid.IsDirty = False

            End If

            ' Clears the error rows so they are merged once. A later refresh with no new errors
            ' takes the Else branch and marks the grid clean.
            Fld.Grid.ErrorData = Nothing

            Fld.Grid.RefreshGrid(baseDataTable)
            Fld.Grid.ControlPermissions.ApplyPermissionType()

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)

        Finally
            ' Runs after either catch path, handing the screen to the critical error handler
            ' whenever the abort flag is set.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

        End Try

    End Sub

    Public Sub RefreshMainFilters()

        Dim fld As Fields = _cfg.Fields

        ' Stops events while filter values and lists are changed in code. The Finally block turns
        ' them back on even when a fetch throws. With no Catch, a ScreenDataException from this
        ' method reaches the caller.
        WFSV.IsSuppressEvents = True
        Try

        ' Filters are reset only before the screen is initialised. Later calls keep the user's
        ' selections, so the asset type check below sees the current choice.
        If Not _cfg.IsInitialised Then
            fld.AssetTypeIDFilterComboBox.SelectedValue = Nothing
            fld.AssetModelIDFilterComboBox.SelectedValue = Nothing
            fld.ManufacturerIDFilterComboBox.SelectedValue = Nothing
            fld.AssetSerialNoFilterTextBox.Value = Nothing
        End If

        FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = APSV.DataLayer.AssetType_SimpleList.Get(Nothing, Nothing)

        If Not FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM)
        fld.AssetTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Data, AssetType_SimpleList.Fields.ASSETTYPEID, AssetType_SimpleList.Fields.ASSETTYPENAME)

        FILTER_PANEL_DATA.ManufacturerID_CACHEITEM = APSV.DataLayer.Manufacturer.Get()

        If Not FILTER_PANEL_DATA.ManufacturerID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ManufacturerID_CACHEITEM)
        fld.ManufacturerIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ManufacturerID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.Manufacturer.Fields.MANUFACTURERID, GALROREN.Common.DAL.Silos.Manufacturer.Fields.MANUFACTURERNAME)

        ' The asset model list is fetched for the selected asset type only. With no type selected,
        ' the model filter is cleared and its dependency permission is set to Visible instead of
        ' ReadOnly.
        If fld.AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
            FILTER_PANEL_DATA.AssetModelID_CACHEITEM = APSV.DataLayer.AssetModel_SimpleList.Get(Nothing, fld.AssetTypeIDFilterComboBox.SelectedValue, False)

            If Not FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.AssetModelID_CACHEITEM)
            fld.AssetModelIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Data, AssetModel_SimpleList.Fields.ASSETMODELID, AssetModel_SimpleList.Fields.ASSETMODELNAME)
            fld.AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
        Else
            fld.AssetModelIDFilterComboBox.SelectedValue = Nothing
            fld.AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Visible
        End If

        Finally
        WFSV.IsSuppressEvents = False
        End Try
        ' Sets the filter button's modal permission to ReadOnly when validation passes and to
        ' Hidden otherwise.
        If _cfg.DataBinder.Filters_IsValid() Then
            fld.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
        Else
            fld.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
        End If

        fld = Nothing

    End Sub


    ''' <summary>
    ''' Returns True whatever the filter values are.
    ''' </summary>
    Public Function Filters_IsValid() As Boolean

        Dim Fld As Fields = _cfg.Fields
        Return True

    End Function

End Class
End Namespace
