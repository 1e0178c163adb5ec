Imports System.Windows.Forms
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Helpers
Imports RalnoRo.Reporting

Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Base
Imports GALROREN.Common.DAL.Silos.ClientPrice
Imports GALROREN.Common.DAL.Silos.ClientPriceItem
Imports GALROREN.Common.DAL.Silos.Client_OwnerList

Namespace ClientPrice.Details
''' <summary>
''' Loads and saves data for the client price details screen. Every method works on the fields held
''' by the screen configuration.
''' </summary>
Public Class DataBinder
    Private ReadOnly _cfg As Configuration
    Public Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)
        _cfg = configuration ' Set configuration object for the screen
        IsDirty = False
    End Sub

#Region "Read Data"

#End Region

#Region "Screen Data"
    Private Sub LoadScreenData()
        With _cfg.Fields
            If .ClientPriceID IsNot Nothing Then
                ' Both a failed call and a result that is not exactly one row abort the screen.
                ' The second ScreenDataException flag marks the row-count case.
                Dim screenItem As GALROREN.Common.DAL.Framework.CacheItem = APSV.DataLayer.ClientPrice.Get(.ClientPriceID)
                If Not screenItem.Success Then Throw New ScreenDataException(screenItem, False, False)
                If Not screenItem.IsSingleRow Then Throw New ScreenDataException(screenItem, True, False)
                SCREENDATA.CacheItem = screenItem
            Else
                SCREENDATA.CacheItem = Nothing
            End If
        End With
    End Sub
#End Region

#Region "Refresh Controls"
    Public Sub RefreshControls()
        With _cfg.Fields
            ' Setting the fields below raises change events, which must not run against half-set
            ' values. Every exit path has to turn suppression off again.
            WFSV.IsSuppressEvents = True ' Suppress events until all values are set
            Try

            ' Set initial form values from fields
            If Not _cfg.IsInitialised Then
                ' On first load the fields are cleared and then the key is taken from the spawn
                ' parameters. Later refreshes keep the current key.
                .ClientPriceID = Nothing
                .ClientPriceRef = Nothing
                .IsCostPlus = False
                .IsNotCostPlus = False
                .ClientPriceID = _cfg.SpawnParameters.ClientPriceID ' Get the key from the parent
            End If

            LoadScreenData() ' Load screen specific data

            ' Events are re-enabled before leaving early so the aborting form is not left with
            ' events suppressed.
            If _cfg.IsAbortAndClose Then WFSV.IsSuppressEvents = False : Exit Sub

            ' Set form values from screen specific data

            If .ClientPriceID IsNot Nothing Then .ClientPriceRef = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.ClientPrice.Fields.CLIENTPRICEREF)
            If .ClientPriceID IsNot Nothing Then .IsCostPlus = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.ClientPrice.Fields.ISCOSTPLUS)
            If .ClientPriceID IsNot Nothing Then .IsNotCostPlus = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.ClientPrice.Fields.ISNOTCOSTPLUS)

            Finally
                WFSV.IsSuppressEvents = False
            End Try
            ' The values above were set by code, not by the user, so the screen starts clean.
            IsDirty = False
        End With
    End Sub

    Public Sub SetControlInitialValues()
    End Sub

#End Region

#Region "Refresh Grid"
    ''' <summary>
    ''' Reloads the grid for the current ClientPriceID and the asset model, hazard group and
    ''' smart-meter group filters. Rows that failed the last save are merged back in. With no key
    ''' the grid is hidden.
    ''' </summary>
    Public Sub Refresh_Grid()
        With _cfg.Fields
            Try
                If .ClientPriceID IsNot Nothing Then

                    ' Get grid screen data
                    Grid_DATA.CacheItem = APSV.DataLayer.ClientPriceItem.Get(.ClientPriceID, Nothing, .AssetModelIDFilterComboBox.SelectedValue, .HazardGroupIDFilterComboBox.SelectedValue, .SmartMeterGroupIDFilterComboBox.SelectedValue)
                    ' A failed fetch is raised as ScreenDataException. It is caught below and ends
                    ' with the screen being closed.
                    If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem, False, False)

                    ' Set runtime permissions type to view only
                    .Grid.ControlPermissions.RuntimePermissionType = PermissionType.View_Only

                    ' Get the table
                    Dim table As DataTable = Grid_DATA.CacheItem.Data

                    ' Refresh Grid with the data
                    ' Be sure to leave the flags and error columns added to the data - don't clone the table before updating or importing the grid
                    ' Add UI flags to the table
                    table.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                    ' When a column is added with a DefaultValue, every row already in the table
                    ' takes that default. Loaded rows therefore start as valid, not deleted,
                    ' unchanged, with no error flag and empty error text.
                    table.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    table.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    table.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    table.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                    ' Import any error rows
                    If .Grid.ErrorData IsNot Nothing Then

                        ' Any error items not shown
                        Dim ErrorItems As New List(Of String)

                        ' Import error items from the updated data
                        For Each row As DataRow In .Grid.ErrorData.Rows

                            ' Get the key field of the row
                            Dim gridrowpk = row.Field(Of Integer?)(Fields.Grid_Columns.ClientPriceItemID.ColumnName)

                            ' If editing an existing row, find the data row to replace with the error row
                            If gridrowpk IsNot Nothing Then
                                ' This compares nullable keys, so data rows with a null
                                ' ClientPriceItemID never match. If a key matches more than one
                                ' row, only the first match is overwritten.
                                Dim datarows = From datarow As DataRow In table.Rows Where datarow.Field(Of Integer?)(Fields.Grid_Columns.ClientPriceItemID.ColumnName) = gridrowpk Select datarow
                                ' Make sure found (shouldn't be unless just deleted)
                                If Not datarows.Any Then
                                    Dim errormsg = row.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                    ' The error text must contain '*', because only the part from
                                    ' the first '*' onward is listed. If there is no '*', IndexOf
                                    ' returns -1, Substring throws, and the general handler aborts
                                    ' the screen.
                                    ErrorItems.Add($"{Fields.Grid_Columns.ClientPriceItemID.ColumnName}: {gridrowpk}{vbNewLine}{errormsg.Substring(errormsg.IndexOf(ChrW(42)))}{vbNewLine}" + "")
                                Else
                                    ' If found, overwrite with the error row
                                    table.Rows(table.Rows.IndexOf(datarows(0))).ItemArray = row.ItemArray
                                End If
                            Else
                                ' If inserting a new row, add the error row to the output table
                                Dim tablerow As DataRow = table.NewRow
                                tablerow.ItemArray = row.ItemArray
                                ' Unsaved new rows have no key to match on, so they are added as
                                ' new rows at the top where the user sees them first.
                                table.Rows.InsertAt(tablerow, 0) ' Insert the error row at the beginning of the table
                            End If
                        Next
                        ' Show any error items not shown on the grid
                        If ErrorItems.Count > 0 Then
                            MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine}{vbNewLine}Rows affected:{vbNewLine}{vbNewLine}{String.Join(vbNewLine, ErrorItems.ToArray)}", False)
                        End If
                        ' The error button is shown only if at least one error row landed on the
                        ' grid. For example, 3 error rows with 1 unmatched gives 3 > 1, so it is
                        ' editable. 2 error rows with both unmatched gives 2 > 2, which is false,
                        ' so it is hidden.
                        If .Grid.ErrorData.Rows.Count > ErrorItems.Count Then
                            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Editable
                        Else
                            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                        End If

                        ' Failed rows keep their HASCHANGED and ISDELETED flags from the import.
                        ' Marking the grid dirty makes the next Grid_Save retry them. Inserts are
                        ' blocked while those rows are pending.
                        .Grid.IsInsertable = False
                        .Grid.IsDirty = True
                    Else
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                        .Grid.IsInsertable = True
                        .Grid.IsDirty = False
                    End If

                    ' ErrorData is cleared once imported, so the next refresh does not apply the
                    ' same errors again.
                    .Grid.ErrorData = Nothing

                    ' Refresh Grid
                    ' Be sure to leave the flags and error columns added to the data - don't clone the table before updating or importing the grid
                    .Grid.RefreshGrid(table)

                    ' Set design permissions type to editable as the data is now loaded
                    .Grid.ControlPermissions.DesignPermissionType = PermissionType.Editable

                Else
                    .Grid.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                End If
                ' Check grid permissions in case the grid, gridview, columns or rows contain permission types
                .Grid.ControlPermissions.ApplyPermissionType()

            Catch ex As ScreenDataException
                ' Any failure in this method sets abort-and-close. The Finally block then reports
                ' it as a critical screen error.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)

            Finally
                ' Close or abort form if error occurs at any point above
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End With
    End Sub


#End Region

#Region "Main Filters Panel"

    ''' <summary>
    ''' Loads every filter dropdown, applies spawn values on first load only, and enables the asset
    ''' model filter only when an asset type is chosen.
    ''' </summary>
    Public Sub RefreshMainFilters()
        With _cfg.Fields

            WFSV.IsSuppressEvents = True ' Suppress events until all values are set
            Try

            ' Set initial form values from fields
            If Not _cfg.IsInitialised Then
                .ClientIDFilterComboBox.SelectedValue = Nothing
                .InvoiceLineTypeIDFilterComboBox.SelectedValue = Nothing
                .AssetTypeIDFilterComboBox.SelectedValue = Nothing
                .SmartMeterGroupIDFilterComboBox.SelectedValue = Nothing
                .HazardGroupIDFilterComboBox.SelectedValue = Nothing
                .AssetModelIDFilterComboBox.SelectedValue = Nothing
            End If

            ' Load filter dropdown data
            ' Cascaded Dataset created by finding the main dataset where first three parameters are false, 4th is optional Parent field Id type
            ' The remaining Nothing values are optional ids used to get children of specific parents in both datasets
            ' The fields names and values map the display and hidden fields in the dropdown and in the cascaded dataset
            FILTER_PANEL_DATA.ClientID_CACHEITEM = APSV.DataLayer.Client_OwnerList.Get(False, True, Nothing, Nothing)
            If Not FILTER_PANEL_DATA.ClientID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ClientID_CACHEITEM, False, False)
            ' Initialise the dropdown and child controls using the dropdown dataset and map fields
            .ClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ClientID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.Client_OwnerList.Fields.CLIENTID, GALROREN.Common.DAL.Silos.Client_OwnerList.Fields.CLIENTNAME)
            ' Set the control value(s) from spawn parameters and other values if required
            If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then
                ' Spawn values are applied only before initialisation, so later refreshes keep the
                ' user's choices.
                .ClientIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.ClientID
            End If
            ' Cascade data to child controls
            'Nop field cascade
            ' See above...

            ' Load filter dropdown data
            ' Cascaded Dataset created by finding the main dataset where first three parameters are false, 4th is optional Parent field Id type
            ' The remaining Nothing values are optional ids used to get children of specific parents in both datasets
            ' The fields names and values map the display and hidden fields in the dropdown and in the cascaded dataset
            FILTER_PANEL_DATA.InvoiceLineTypeID_CACHEITEM = APSV.DataLayer.InvoiceLineType_SimpleList.Get()
            If Not FILTER_PANEL_DATA.InvoiceLineTypeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.InvoiceLineTypeID_CACHEITEM, False, False)
            ' Initialise the dropdown and child controls using the dropdown dataset and map fields
            .InvoiceLineTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.InvoiceLineTypeID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.InvoiceLineType_SimpleList.Fields.INVOICELINETYPEID, GALROREN.Common.DAL.Silos.InvoiceLineType_SimpleList.Fields.INVOICELINETYPENAME)
            ' Set the control value(s) from spawn parameters and other values if required
            If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then
                .InvoiceLineTypeIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.InvoiceLineTypeID
            End If
            ' Cascade data to child controls
            'Nop field cascade
            ' See above...

            ' Load filter dropdown data
            ' Cascaded Dataset created by finding the main dataset where first three parameters are false, 4th is optional Parent field Id type
            ' The remaining Nothing values are optional ids used to get children of specific parents in both datasets
            ' The fields names and values map the display and hidden fields in the dropdown and in the cascaded dataset
            FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = APSV.DataLayer.AssetType_SimpleList.Get(Nothing, Nothing)
            If Not FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM, False, False)
            ' Initialise the dropdown and child controls using the dropdown dataset and map fields
            .AssetTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.AssetType_SimpleList.Fields.ASSETTYPEID, GALROREN.Common.DAL.Silos.AssetType_SimpleList.Fields.ASSETTYPENAME)
            ' Set the control value(s) from spawn parameters and other values if required
            If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then
                .AssetTypeIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.AssetTypeID
            End If
            ' Cascade data to child controls
            'Field cascade
            ' See above...

            ' Load filter dropdown data
            ' Cascaded Dataset created by finding the main dataset where first three parameters are false, 4th is optional Parent field Id type
            ' The remaining Nothing values are optional ids used to get children of specific parents in both datasets
            ' The fields names and values map the display and hidden fields in the dropdown and in the cascaded dataset
            FILTER_PANEL_DATA.SmartMeterGroupID_CACHEITEM = APSV.DataLayer.SmartMeterGroup.Get()
            If Not FILTER_PANEL_DATA.SmartMeterGroupID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.SmartMeterGroupID_CACHEITEM, False, False)
            ' Initialise the dropdown and child controls using the dropdown dataset and map fields
            .SmartMeterGroupIDFilterComboBox.Initialize(FILTER_PANEL_DATA.SmartMeterGroupID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.SmartMeterGroup.Fields.SMARTMETERGROUPID, GALROREN.Common.DAL.Silos.SmartMeterGroup.Fields.SMARTMETERGROUPNAME)
            ' Set the control value(s) from spawn parameters and other values if required
            If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then
                .SmartMeterGroupIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.SmartMeterGroupID
            End If

            ' Load filter dropdown data
            ' Cascaded Dataset created by finding the main dataset where first three parameters are false, 4th is optional Parent field Id type
            ' The remaining Nothing values are optional ids used to get children of specific parents in both datasets
            ' The fields names and values map the display and hidden fields in the dropdown and in the cascaded dataset
            FILTER_PANEL_DATA.HazardGroupID_CACHEITEM = APSV.DataLayer.HazardGroup.Get()
            If Not FILTER_PANEL_DATA.HazardGroupID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.HazardGroupID_CACHEITEM, False, False)
            ' Initialise the dropdown and child controls using the dropdown dataset and map fields
            .HazardGroupIDFilterComboBox.Initialize(FILTER_PANEL_DATA.HazardGroupID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.HazardGroup.Fields.HAZARDGROUPID, GALROREN.Common.DAL.Silos.HazardGroup.Fields.HAZARDGROUPNAME)
            ' Set the control value(s) from spawn parameters and other values if required
            If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then
                .HazardGroupIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.HazardGroupID
            End If

            ' Load filter dropdown data
            ' Cascaded Dataset created by finding the main dataset where first three parameters are false, 4th is optional Parent field Id type
            ' The remaining Nothing values are optional ids used to get children of specific parents in both datasets
            ' The fields names and values map the display and hidden fields in the dropdown and in the cascaded dataset
            If .AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
                ' The asset model list depends on the selected asset type. The asset type combo
                ' must therefore be initialised and given its spawn value before this point.
                FILTER_PANEL_DATA.AssetModelID_CACHEITEM = APSV.DataLayer.AssetModel_SimpleList.Get(Nothing, .AssetTypeIDFilterComboBox.SelectedValue, False)
                If Not FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.AssetModelID_CACHEITEM, False, False)
                ' Initialise the dropdown and child controls using the dropdown dataset and map fields
                .AssetModelIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.AssetModel_SimpleList.Fields.ASSETMODELID, GALROREN.Common.DAL.Silos.AssetModel_SimpleList.Fields.ASSETMODELNAME)
                ' Set the control value(s) from spawn parameters and other values if required
                If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then
                    .AssetModelIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.AssetModelID
                End If
                ' Cascade data to child controls
                'Field cascade
                ' See above...
                ' Add Enabled Dependency on AssetTypeIDFilterComboBox
                .AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Editable
            Else
                ' With no asset type there is no model list, so the model filter is cleared.
                ' Refresh_Grid then passes Nothing for the asset model.
                .AssetModelIDFilterComboBox.SelectedValue = Nothing
                ' Add Enabled Dependency on AssetTypeIDFilterComboBox
                .AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.View_Only
            End If

            Finally
            ' Events are re-enabled before the filter button state is set.
            WFSV.IsSuppressEvents = False ' Re-enable events
            End Try

            ' Mark the filter button if valid filters are present
            ' Set the Modal Permission Type for the FilterPanelFilterButton control
            If _cfg.DataBinder.Filters_IsValid() Then
                ' Filters_IsValid returns True, so the filter button is always set to Editable.
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
            Else
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
            End If
        End With
    End Sub
    ' @[MappedQueryFields]
    Public Function Filters_IsValid() As Boolean
        With _cfg.Fields

            ' Return the validity of the form
            Return True

        End With
    End Function


#End Region

#Region "Session Title"
    ''' <summary>
    ''' Returns Nothing when no price list is loaded, because ClientPriceRef is then left as
    ''' Nothing.
    ''' </summary>
    Public Function GetScreenSubTitle() As String

        ' Screen Instance Title
        Return _cfg.Fields.ClientPriceRef

    End Function
#End Region

#Region "Save Grid"
    ''' <summary>
    ''' Deletes are sent before updates, one call per row. A failure on one row does not stop the
    ''' rest. Each failed row is flagged and collected for display.
    ''' </summary>
    Public Function Grid_Save() As Boolean
        With _cfg.Fields
            ' Save grid
            If .Grid.IsDirty Then

                ' Reset grid counts
                .Grid.ResetCounts()

                ' Delete rows
                For Each deleted In From deletedRow In .Grid.Data.AsEnumerable Where deletedRow.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName) Select deletedRow
                    Dim deleteres = APSV.DataLayer.ClientPriceItem.Delete(deleted.Field(Of Integer?)(GALROREN.Common.DAL.Silos.ClientPriceItem.Fields.CLIENTPRICEITEMID), Nothing)
                    If Not deleteres.Success Then
                        ' Only non-validation failures are logged. Validation messages reach the
                        ' user through the row's error text alone.
                        If deleteres.IsNotValidation Then MainForm.LogScreenProcResultError(deleteres)
                        deleted.SetField(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, deleteres.UserErrorMessage())
                        deleted.SetField(Of Boolean)(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

                        ' Get error rows
                        If .Grid.ErrorData Is Nothing Then
                            ' ErrorData is created only on the first failure and is a schema-only
                            ' copy. It stays Nothing when every row succeeds, and Refresh_Grid
                            ' uses that to reset the grid to clean and insertable.
                            .Grid.ErrorData = .Grid.Data.Clone
                        End If
                        ' ImportRow copies the row together with its error text, error flag and
                        ' change flags, so Refresh_Grid can put it back on the grid as the user
                        ' left it.
                        .Grid.ErrorData.ImportRow(deleted)
                        .Grid.ErrorCount += 1
                    Else
                        .Grid.SuccessCount += 1
                    End If
                Next

                ' Update rows that have been added or changed
                For Each changed In From changedRow In .Grid.Data.AsEnumerable Where changedRow.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName) = True AndAlso changedRow.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName) = False Select changedRow
                    Dim saveres = APSV.DataLayer.ClientPriceItem.Save(changed.Field(Of Decimal?)(GALROREN.Common.DAL.Silos.ClientPriceItem.Fields.CLIENTPRICE), changed.Field(Of Integer?)(GALROREN.Common.DAL.Silos.ClientPriceItem.Fields.CLIENTPRICEID), changed.Field(Of Integer?)(GALROREN.Common.DAL.Silos.ClientPriceItem.Fields.CLIENTPRICEITEMID), changed.Field(Of Date?)(GALROREN.Common.DAL.Silos.ClientPriceItem.Fields.FROMDATE), changed.Field(Of Decimal?)(GALROREN.Common.DAL.Silos.ClientPriceItem.Fields.MARKUPPERCENT), changed.Field(Of Integer?)(GALROREN.Common.DAL.Silos.ClientPriceItem.Fields.CLIENTID), changed.Field(Of Integer?)(GALROREN.Common.DAL.Silos.ClientPriceItem.Fields.INVOICELINETYPEID), changed.Field(Of Integer?)(GALROREN.Common.DAL.Silos.ClientPriceItem.Fields.ASSETTYPEID))
                    If Not saveres.Success Then
                        If saveres.IsNotValidation Then MainForm.LogScreenProcResultError(saveres)
                        changed.SetField(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, saveres.UserErrorMessage())
                        changed.SetField(Of Boolean)(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

                        ' Get error rows
                        If .Grid.ErrorData Is Nothing Then
                            .Grid.ErrorData = .Grid.Data.Clone
                        End If
                        .Grid.ErrorData.ImportRow(changed)
                        .Grid.ErrorCount += 1
                    Else
                        .Grid.SuccessCount += 1
                    End If
                Next

            End If
            Return .Grid.IsSuccess
        End With
    End Function

#End Region

End Class
End Namespace
