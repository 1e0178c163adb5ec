' Binds the asset model list screen to the data layer: it loads lookup lists into the filter
' combos and the grid's combo columns, fetches asset models that match the filter controls, and
' writes deleted and changed grid rows back. Its state is held in the Configuration's Fields
' controls and in the Grid_DATA and FILTER_PANEL_DATA caches. Grid_Save copies each row that fails
' into Grid.ErrorData. The next Refresh_Grid merges those rows into the freshly fetched table,
' marks the grid dirty and clears ErrorData. A failed load raises ScreenDataException, and the
' screen is then closed through the configuration.
Imports RalnoRo.WinForms.Settings

Namespace AssetModel.List
Public Class DataBinder
    ''' <summary>
    ''' Screen configuration. Every method reaches the screen controls through its Fields, and fatal
    ''' load errors are reported through its SetAbortAndClose.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    Public Property IsDirty As Boolean = False

    Sub New(ByVal configuration As Configuration)
        _cfg = configuration
    End Sub

    ''' <summary>
    ''' Reloads the combo columns and the grid rows. It then re-applies any rows left in
    ''' Grid.ErrorData by the last Grid_Save, so the user can see and correct the rows that failed.
    ''' </summary>
    Public Sub Refresh_Grid()
        With _cfg.Fields
            Try
                RefreshGridCombos_Grid()

                '****************************************************************************************'
                'UI Helpers: Data-> Call DL. For each grid data item result -> Check Error .'
                '****************************************************************************************'

                '****************************************************************************************'
                'GRID DATA : Fetch'
                '****************************************************************************************'
                RefreshGridCombos_Grid()
                ' Each filter control's current value is passed to the fetch as it stands, so a
                ' combo with no selection passes Nothing for that argument.
                Grid_DATA.CacheItem = GALROREN.Common.Helpers.APSV.DataLayer.AssetModel.Get(AssetTypeID:=.AssetTypeIDFilterComboBox.SelectedValue,
                                                                                       AssetModelName:=.AssetModelNameFilterTextBox.Value,
                                                             IsActive:=.IsActiveFilterCheckBox.IsChecked,
                                                             HazardGroupID:=.HazardGroupIDFilterComboBox.SelectedValue,
                                                             SmartMeterGroupID:=.SmartMeterGroupIDFilterComboBox.SelectedValue
                                                             )
                ' Turning a failed result into ScreenDataException sends control to the first
                ' Catch, which closes the screen with the result's parameter and user messages.
                If Not Grid_DATA.CacheItem.Success Then Throw New Common.Structures.ScreenDataException(Grid_DATA.CacheItem)

                '****************************************************************************************'
                'UI Helpers: Fetch-> Update Grid.'
                '****************************************************************************************'
                .Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Edit

                ' The columns added below hold per-row client flags. Their defaults mean every
                ' fetched row starts valid, not deleted, unchanged and without error text.
                Dim dt = Grid_DATA.CacheItem.Data

                'local user flags columns
                dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(System.Boolean)) With {.DefaultValue = True})
                dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(System.Boolean)) With {.DefaultValue = False})
                dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(System.Boolean)) With {.DefaultValue = False})
                dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(System.Boolean)) With {.DefaultValue = False})
                dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(System.String)) With {.DefaultValue = ""})

                ' ErrorData is set only by Grid_Save when a delete or save fails. It was cloned
                ' from Grid.Data, which already has the flag columns, so its rows line up with dt
                ' by ItemArray.
                If .Grid.ErrorData IsNot Nothing Then
                    'Add rows that errored on the Save back to the Grid
                    Dim rowsNotFoundOnGrid As New List(Of String)

                    For Each row As DataRow In .Grid.ErrorData.Rows
                        Dim matchingDTRows As IEnumerable(Of DataRow)
                        ' The AssetModelID decides whether the failed row is matched against
                        ' fetched rows or treated as an unsaved new row.
                        Dim itemID = row.Field(Of Integer?)(Fields.Grid_Columns.AssetModelID.ColumnName)
                        If itemID Is Nothing Then
                            'The row that errored has no itemID, it's a new one.'
                            Dim newDR = dt.NewRow
                            newDR.ItemArray = row.ItemArray
                            ' Each new row is inserted at index 0, so the last one processed ends
                            ' up first. For example, failed new rows A then B end up as B, A at
                            ' the top of the grid.
                            dt.Rows.InsertAt(newDR, 0)
                        Else
                            ' Looks up the fetched row with the same AssetModelID, so that the
                            ' failed edit overwrites the server's current values in the same grid
                            ' position.
                            matchingDTRows = dt.Rows.Cast(Of Object).Select(Function(row2) CType(row2, DataRow)).
                                                      Where(Function(row3) row3.Field(Of Integer?)(Fields.Grid_Columns.AssetModelID.ColumnName) = itemID).
                                                      Select(Function(row4) row4)

                            If matchingDTRows.Any = False Then
                                Dim colerrtxt As String = row.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                ' Only the part of the error text from the first "*" onward goes
                                ' into the message, prefixed by the ID of the row that no longer
                                ' exists.
                                rowsNotFoundOnGrid.Add($"{Fields.Grid_Columns.AssetModelID.ColumnName}: {itemID}{vbNewLine}{colerrtxt.Substring(colerrtxt.IndexOf("*"c)) & vbNewLine}")
                            Else
                                'The row that failed to save on the grid is inserted back on the grid where it was at.
                                dt.Rows(dt.Rows.IndexOf(matchingDTRows(0))).ItemArray = row.ItemArray
                            End If
                        End If
                    Next

                    'These errors are genuine, they are from the server and not validated client side as the row(s) or column(s) could not be found on the Grid.
                    If rowsNotFoundOnGrid.Count > 0 Then
                        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}Rows affected:{vbNewLine & vbNewLine}{String.Join(vbNewLine, rowsNotFoundOnGrid.ToArray)}")
                    End If

                    'Cannot save errored data if there are errors and no data left on the grid to save still exists. However, removing all ErrorRows from the Grid.ErrorData would prevent user from doing it again, so we set the grids IsDirty to True in this case.
                    If .Grid.ErrorData.Rows.Count > rowsNotFoundOnGrid.Count Then
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
                    Else
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
                    End If
                    ' While failed rows are shown, inserting is blocked. The grid is also marked
                    ' dirty so those rows can be saved again.
                    .Grid.IsInsertable = False
                    .Grid.IsDirty = True
                Else
                    ' With no earlier save errors, the grid starts clean and open to new rows.
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
                    .Grid.IsInsertable = True
                    .Grid.IsDirty = False
                End If

                ' Clearing ErrorData before the rebind means the failed rows are merged only once.
                ' The next refresh shows server data unless another save fails.
                .Grid.ErrorData = Nothing
                .Grid.RefreshGrid(dt)

                .Grid.ControlPermissions.ApplyPermissionType()

            Catch ex As Common.Structures.ScreenDataException
                ' Passes the data-layer details carried by the exception, so the close reports the
                ' failing call's parameters and user message.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As System.Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' This runs on success too, but the screen raises a critical error only when one
                ' of the Catch blocks has set the abort flag.
                If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Loads the three lookup lists for the grid's combo columns into Grid_DATA. It stops at the
    ''' first failed fetch by throwing ScreenDataException, which the caller's Catch handles.
    ''' </summary>
    Private Sub RefreshGridCombos_Grid()
        With _cfg.Fields

            Grid_DATA.AssetTypeID_CACHEITEM = GALROREN.Common.Helpers.APSV.DataLayer.AssetType_SimpleList.Get(Nothing, Nothing)
            If Grid_DATA.AssetTypeID_CACHEITEM.Success = False Then Throw New Common.Structures.ScreenDataException(Grid_DATA.AssetTypeID_CACHEITEM)
            .Grid.SetComboData(Fields.Grid_Columns.AssetTypeID, Grid_DATA.AssetTypeID_CACHEITEM?.Data)

            Grid_DATA.SmartMeterGroupID_CACHEITEM = GALROREN.Common.Helpers.APSV.DataLayer.SmartMeterGroup.Get()
            If Grid_DATA.SmartMeterGroupID_CACHEITEM.Success = False Then Throw New Common.Structures.ScreenDataException(Grid_DATA.SmartMeterGroupID_CACHEITEM)
            .Grid.SetComboData(Fields.Grid_Columns.SmartMeterGroupID, Grid_DATA.SmartMeterGroupID_CACHEITEM?.Data)

            Grid_DATA.HazardGroupID_CACHEITEM = GALROREN.Common.Helpers.APSV.DataLayer.HazardGroup.Get()
            If Grid_DATA.HazardGroupID_CACHEITEM.Success = False Then Throw New Common.Structures.ScreenDataException(Grid_DATA.HazardGroupID_CACHEITEM)
            .Grid.SetComboData(Fields.Grid_Columns.HazardGroupID, Grid_DATA.HazardGroupID_CACHEITEM?.Data)
        End With
    End Sub

    Public Sub RefreshMainFilters()
        With _cfg.Fields

            ' Events stay suppressed while the filter controls are cleared and refilled, so the
            ' value changes made here do not trigger the handlers.
            WFSV.IsSuppressEvents = True

            ' The filter values are cleared only on the first load. On later calls the user's
            ' choices are kept while the combo lists are reloaded.
            If Not _cfg.IsInitialised Then
                .AssetModelNameFilterTextBox.Value = Nothing
                .AssetTypeIDFilterComboBox.SelectedValue = Nothing
                .SmartMeterGroupIDFilterComboBox.SelectedValue = Nothing
                .HazardGroupIDFilterComboBox.SelectedValue = Nothing
                .IsActiveFilterCheckBox.IsChecked = False
            End If

            FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = GALROREN.Common.Helpers.APSV.DataLayer.AssetType_SimpleList.Get(Nothing, Nothing)
            If FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Success = False Then Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM)
            ' Each filter combo is bound to its lookup table using the table's ID field as the
            ' value and its name field as the display text.
            .AssetTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Data, Common.DAL.Silos.AssetType_SimpleList.Fields.ASSETTYPEID, Common.DAL.Silos.AssetType_SimpleList.Fields.ASSETTYPENAME)

            FILTER_PANEL_DATA.SmartMeterGroupID_CACHEITEM = GALROREN.Common.Helpers.APSV.DataLayer.SmartMeterGroup.Get()
            If FILTER_PANEL_DATA.SmartMeterGroupID_CACHEITEM.Success = False Then Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.SmartMeterGroupID_CACHEITEM)
            .SmartMeterGroupIDFilterComboBox.Initialize(FILTER_PANEL_DATA.SmartMeterGroupID_CACHEITEM.Data, Common.DAL.Silos.SmartMeterGroup.Fields.SMARTMETERGROUPID, Common.DAL.Silos.SmartMeterGroup.Fields.SMARTMETERGROUPNAME)

            FILTER_PANEL_DATA.HazardGroupID_CACHEITEM = GALROREN.Common.Helpers.APSV.DataLayer.HazardGroup.Get()
            If FILTER_PANEL_DATA.HazardGroupID_CACHEITEM.Success = False Then Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.HazardGroupID_CACHEITEM)
            .HazardGroupIDFilterComboBox.Initialize(FILTER_PANEL_DATA.HazardGroupID_CACHEITEM.Data, Common.DAL.Silos.HazardGroup.Fields.HAZARDGROUPID, Common.DAL.Silos.HazardGroup.Fields.HAZARDGROUPNAME)

            ' On first load, IsActive defaults to checked unless the screen was opened with spawn
            ' call values; in that case it stays unchecked after the clearing above.
            If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then
                .IsActiveFilterCheckBox.IsChecked = True
            End If

            WFSV.IsSuppressEvents = False

            ' The filter button is shown as editable only when Filters_IsValid passes. Otherwise
            ' it is given the Hidden modal permission.
            If _cfg.DataBinder.Filters_IsValid Then
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit
            Else
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
            End If

        End With
    End Sub

    ''' <summary>
    ''' Currently valid exactly when Filters_IsSelected is true. Further rules would go before the
    ''' final Return.
    ''' </summary>
    Function Filters_IsValid() As Boolean

        With _cfg.Fields

            'Most filters have a validation rule as local mandatory/warning behaviour is initiated by a check on the filters_isvalid
            'Warning: You won't get any local warn for mandatory filter as it will auto revert to the default value, providing the filter_ischanged check. 
            If Not Filters_IsSelected() Then Return False

            Return True

        End With
    End Function

    ''' <summary>
    ''' Returns True as soon as any filter narrows the search. Otherwise it sets the validation
    ''' label and returns False. The label is cleared first so that an earlier message does not stay
    ''' after a valid selection.
    ''' </summary>
    Function Filters_IsSelected() As Boolean
        With _cfg.Fields

            .Filter_ValidationLabel.Caption = ""

            If .AssetModelNameFilterTextBox.Value IsNot Nothing Then Return True

            If .AssetTypeIDFilterComboBox.SelectedValue.HasValue Then Return True

            If .SmartMeterGroupIDFilterComboBox.SelectedValue.HasValue Then Return True

            If .HazardGroupIDFilterComboBox.SelectedValue.HasValue Then Return True

            ' An unchecked IsActive counts as a chosen filter. The default state, with IsActive
            ' checked and everything else empty, therefore fails, as with the first-load defaults
            ' set by RefreshMainFilters.
            If Not .IsActiveFilterCheckBox.IsChecked Then Return True

            .Filter_ValidationLabel.Caption = "Please select at least one filter"
            Return False
        End With
    End Function
    ''' <summary>
    ''' Writes pending grid changes. Deletes run first, then saves. Each failure is recorded on its
    ''' row and copied into Grid.ErrorData for the next Refresh_Grid. The method returns the grid's
    ''' IsSuccess, which is read after the counts have been reset and updated.
    ''' </summary>
    Function Grid_Save() As Boolean
        With _cfg.Fields

            If .Grid.IsDirty Then
                .Grid.ResetCounts()

                'Save Deleted Rows
                For Each deletedRow In .Grid.Data.AsEnumerable.Where(Function(dr) dr.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName) = True).Select(Function(dr) dr)
                    ' Only rows whose ISDELETED flag is True are deleted, one data-layer call per
                    ' row.
                    Dim result = GALROREN.Common.Helpers.APSV.DataLayer.AssetModel.Delete(deletedRow.Field(Of Integer?)(Common.DAL.Silos.AssetModel.Fields.ASSETMODELID))
                    If Not result.Success Then
                        If result.IsNotValidation Then
                            ' Only failures that are not validation failures are logged.
                            ' Validation failures reach the user only through the row's error
                            ' text.
                            MainForm.LogScreenProcResultError(result)
                        End If
                        deletedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage)
                        deletedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                        ' ErrorData is created on the first failure as an empty copy of the grid's
                        ' schema. ImportRow then adds the failed row with its error flag and text.
                        If .Grid.ErrorData Is Nothing Then .Grid.ErrorData = .Grid.Data.Clone
                        .Grid.ErrorData.ImportRow(deletedRow)
                        .Grid.ErrorCount += 1
                    Else
                        .Grid.SuccessCount += 1
                    End If
                Next

                'Save Changed Rows
                For Each changedRow In .Grid.Data.AsEnumerable.Where(Function(cr) cr.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName) = True AndAlso cr.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName) <> True).Select(Function(cr) cr)
                    ' Changed rows also flagged as deleted were handled by the delete loop and are
                    ' skipped here. Null HASMODULESERIALNO and ISACTIVE values are sent as False
                    ' through GetValueOrDefault.
                    Dim result As GALROREN.Common.DAL.Framework.ProcResult = GALROREN.Common.Helpers.APSV.DataLayer.AssetModel.Save(changedRow.Field(Of Integer?)(Common.DAL.Silos.AssetModel.Fields.ASSETMODELID), changedRow.Field(Of String)(Common.DAL.Silos.AssetModel.Fields.ASSETMODELNAME), changedRow.Field(Of Integer?)(Common.DAL.Silos.AssetModel.Fields.ASSETTYPEID), changedRow.Field(Of Boolean?)(Common.DAL.Silos.AssetModel.Fields.HASMODULESERIALNO).GetValueOrDefault, changedRow.Field(Of Boolean?)(Common.DAL.Silos.AssetModel.Fields.ISACTIVE).GetValueOrDefault, changedRow.Field(Of String)(Common.DAL.Silos.AssetModel.Fields.ASSETMODELTEXT), changedRow.Field(Of Integer?)(Common.DAL.Silos.AssetModel.Fields.HAZARDGROUPID), changedRow.Field(Of Integer?)(Common.DAL.Silos.AssetModel.Fields.SMARTMETERGROUPID))
                    If Not result.Success Then
                        If result.IsNotValidation Then
                            MainForm.LogScreenProcResultError(result)
                        End If
                        changedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage)
                        changedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                        If .Grid.ErrorData Is Nothing Then .Grid.ErrorData = .Grid.Data.Clone
                        .Grid.ErrorData.ImportRow(changedRow)
                        .Grid.ErrorCount += 1
                    Else
                        .Grid.SuccessCount += 1
                    End If
                Next
            End If

            ' When the grid is not dirty, nothing is saved and the counts are not reset before
            ' IsSuccess is read.
            Return .Grid.IsSuccess

        End With
    End Function

End Class
End Namespace
