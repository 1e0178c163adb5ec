Imports GALROREN.Common
Imports GALROREN.Common.Structures
Imports GALROREN.Common.DAL.Framework
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Security
Imports APSV = GALROREN.Common.Helpers.APSV

Namespace Client.Details

    Partial Public Class BusinessLogic


#Region "REFRESH: Collection and dependency Master controls (when their related tab(s) are active)..."

#Region "Repat/Foreign Assets tab..."
        Public Sub RefreshGrids_ModelGroupItem_ForeignAssetTab(sender As Object, e As System.EventArgs)
            ' Does nothing while a screen-wide tab filter refresh is running, so the grid keeps
            ' its current data and permissions until a later call finds the flag clear.
            If _cfg.IsScreenTabFilterRefreshInProgress Then Return
            ' Also returns while tab filter events are still tallied, so a burst of filter changes
            ' does not refresh the grid once per event.
            If _cfg.TabFilterEventTally.HasEvents Then Return
            ' Valid filters mean a parent record is selected on this tab. Otherwise the grid is
            ' emptied and locked in the Else branch.
            If _cfg.DataBinder.ModelGroupItem_ForeignAssetTabFilters_IsValid Then
                'Refresh the related master record control ONLY if it's DATA is invalid, or it is actually dirty (it will self-validate, therefore this logic removes duplicate code)...
                If Not _cfg.Fields.ModelGroupItem_ForeignAssetGrid.IsInitialised Then
                    ' The grid is initialised before the dirty and data checks below so that they
                    ' run against a set-up control.
                    _cfg.Fields.ModelGroupItem_ForeignAssetGrid.Initialise()
                End If
                ' Refreshes only when the screen itself is not yet initialised, the grid has
                ' unsaved edits, or its data fails validation. When none of these hold, the data
                ' and the dependency permission are left exactly as they were.
                If Not _cfg.IsInitialised OrElse _cfg.Fields.ModelGroupItem_ForeignAssetGrid.IsDirty OrElse Not ModelGroupItem_ForeignAssetGrid_DATA.IsValid() Then
                    _cfg.DataBinder.Refresh_ModelGroupItem_ForeignAssetGrid()
                    ' Writeable is set only after a refresh. A grid skipped by the condition above
                    ' keeps whatever dependency permission it already had.
                    _cfg.Fields.ModelGroupItem_ForeignAssetGrid.ControlPermissions.DependencyPermissionType = PermissionType.Writeable
                End If
            Else
                'Clear the grid plus set it to 'Deny' because it had a parent record, but now doesn't (so can't be edited)...
                _cfg.Fields.ModelGroupItem_ForeignAssetGrid.Clear()
                ' Denied is set on every call with invalid filters, including repeat calls, so the
                ' empty grid cannot be edited until a valid parent is selected again.
                _cfg.Fields.ModelGroupItem_ForeignAssetGrid.ControlPermissions.DependencyPermissionType = PermissionType.Denied
            End If
        End Sub

        Public Sub RefreshGrids_ModelGroup_RepatAssetTab(sender As Object, e As System.EventArgs)
            If _cfg.IsScreenTabFilterRefreshInProgress Then Return
            If _cfg.TabFilterEventTally.HasEvents Then Return
            ' Same guard and refresh flow as the foreign asset item grid, keyed to this tab's own
            ' filter and grid.
            If _cfg.DataBinder.ModelGroup_RepatAssetTabFilters_IsValid Then
                'Refresh the related master record control ONLY if it's DATA is invalid, or it is actually dirty (it will self-validate, therefore this logic removes duplicate code)...
                If Not _cfg.Fields.ModelGroup_RepatAssetGrid.IsInitialised Then
                    _cfg.Fields.ModelGroup_RepatAssetGrid.Initialise()
                End If
                If Not _cfg.IsInitialised OrElse _cfg.Fields.ModelGroup_RepatAssetGrid.IsDirty OrElse Not ModelGroup_RepatAssetGrid_DATA.IsValid() Then
                    _cfg.DataBinder.Refresh_ModelGroup_RepatAssetGrid()
                    _cfg.Fields.ModelGroup_RepatAssetGrid.ControlPermissions.DependencyPermissionType = PermissionType.Writeable
                End If
            Else
                'Clear the grid plus set it to 'Deny' because it had a parent record, but now doesn't (so can't be edited)...
                _cfg.Fields.ModelGroup_RepatAssetGrid.Clear()
                _cfg.Fields.ModelGroup_RepatAssetGrid.ControlPermissions.DependencyPermissionType = PermissionType.Denied
            End If
        End Sub

        Public Sub RefreshGrids_ModelGroupItem_RepatAssetTab(sender As Object, e As System.EventArgs)
            If _cfg.IsScreenTabFilterRefreshInProgress Then Return
            If _cfg.TabFilterEventTally.HasEvents Then Return
            ' Same guard and refresh flow as the foreign asset item grid, keyed to this tab's own
            ' filter and grid.
            If _cfg.DataBinder.ModelGroupItem_RepatAssetTabFilters_IsValid Then
                'Refresh the related master record control ONLY if it's DATA is invalid, or it is actually dirty (it will self-validate, therefore this logic removes duplicate code)...
                If Not _cfg.Fields.ModelGroupItem_RepatAssetGrid.IsInitialised Then
                    _cfg.Fields.ModelGroupItem_RepatAssetGrid.Initialise()
                End If
                If Not _cfg.IsInitialised OrElse _cfg.Fields.ModelGroupItem_RepatAssetGrid.IsDirty OrElse Not ModelGroupItem_RepatAssetGrid_DATA.IsValid() Then
                    _cfg.DataBinder.Refresh_ModelGroupItem_RepatAssetGrid()
                    _cfg.Fields.ModelGroupItem_RepatAssetGrid.ControlPermissions.DependencyPermissionType = PermissionType.Writeable
                End If
            Else
                'Clear the grid plus set it to 'Deny' because it had a parent record, but now doesn't (so can't be edited)...
                _cfg.Fields.ModelGroupItem_RepatAssetGrid.Clear()
                _cfg.Fields.ModelGroupItem_RepatAssetGrid.ControlPermissions.DependencyPermissionType = PermissionType.Denied
            End If
        End Sub


#End Region

#End Region

#Region "REFRESH: Calculated Control permissions..."

#Region "Client Type tab..."
        Public Sub RefreshState_ClientTypeItemGrid()
            Try
                With _cfg.Fields
                    Dim State As State = GetState()
                    ' Both permission states are reset first, so a read-only state left by an
                    ' earlier unknown state does not carry over once the state is known.
                    .ClientTypeItemGrid.ControlPermissions.ResetState()
                    Fields.ClientTypeItemGrid_Columns.IsSelected.ControlPermissions.ResetState()
                    If State.IsUnknown Then
                        .ClientTypeItemGrid.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If
                    If State.IsUnknown Then
                        Fields.ClientTypeItemGrid_Columns.IsSelected.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If
                    Fields.ClientTypeItemGrid_Columns.IsSelected.ControlPermissions.ApplyPermissionType()
                End With
            Catch ex As GALROREN.Common.Structures.ScreenDataException
                ' Screen data errors carry their own parameter text and user message into the
                ' abort. Any other exception aborts with the exception alone.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' Finally runs on both paths, so the critical error is raised whenever the abort
                ' flag is set at this point, whether or not this call threw.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub
#End Region

#End Region


#Region "ROW_IS_VALID: (Grid) Row Validity Check functions and 'RowIsInvalid' Grid-Changed event calls..."

#Region "Client Type tab..."
        Public Sub ClientTypeItemGrid_GridChanged(sender As Object, row As Controls.Grids.GridRow)
            If row IsNot Nothing Then
                ' IsValid is written before permissions are refreshed, so the refresh sees the
                ' row's current validity. A null row skips validation but still refreshes
                ' permissions.
                row(Fields.ClientTypeItemGrid_Columns.COLUMN_ISVALID) = ClientTypeItemGrid_RowIsValid(row)
            End If
            Main_RefreshControlPermissions(UserInteractionType.Grid, _cfg.Fields.ClientTypeItemGrid.Name)
        End Sub
#End Region

#Region "Contact tab..."
        Public Sub ContactGrid_GridChanged(sender As Object, row As Controls.Grids.GridRow)
            If row IsNot Nothing Then
                row(Fields.ContactGrid_Columns.COLUMN_ISVALID) = ContactGrid_RowIsValid(row)
            End If
            Contact_RefreshControlPermissions(UserInteractionType.Grid, _cfg.Fields.ContactGrid.Name)
        End Sub
#End Region

#Region "Invoice and Defects tab..."
        Public Sub ClientInvoiceLineTypeGrid_GridChanged(sender As Object, row As Controls.Grids.GridRow)
            If row IsNot Nothing Then
                row(Fields.ClientInvoiceLineTypeGrid_Columns.COLUMN_ISVALID) = ClientInvoiceLineTypeGrid_RowIsValid(row)
            End If
            ClientInvoiceLineType_RefreshControlPermissions(UserInteractionType.Grid, _cfg.Fields.ClientInvoiceLineTypeGrid.Name)
        End Sub

        Public Sub ClientInvoiceGroupGrid_GridChanged(sender As Object, row As Controls.Grids.GridRow)
            If row IsNot Nothing Then
                row(Fields.ClientInvoiceGroupGrid_Columns.COLUMN_ISVALID) = ClientInvoiceGroupGrid_RowIsValid(row)
            End If
            ClientInvoiceGroup_RefreshControlPermissions(UserInteractionType.Grid, _cfg.Fields.ClientInvoiceGroupGrid.Name)
        End Sub
#End Region

#Region "Asset Models and Asset Types tab..."
        Public Sub ClientAssetModelGrid_GridChanged(sender As Object, row As Controls.Grids.GridRow)
            If row IsNot Nothing Then
                row(Fields.ClientAssetModelGrid_Columns.COLUMN_ISVALID) = ClientAssetModelGrid_RowIsValid(row)
            End If
            ClientAssetModel_RefreshControlPermissions(UserInteractionType.Grid, _cfg.Fields.ClientAssetModelGrid.Name)
        End Sub

        Public Sub ClientBadgeLabelGrid_GridChanged(sender As Object, row As Controls.Grids.GridRow)
            If row IsNot Nothing Then
                row(Fields.ClientBadgeLabelGrid_Columns.COLUMN_ISVALID) = ClientBadgeLabelGrid_RowIsValid(row)
            End If
            ClientBadgeLabel_RefreshControlPermissions(UserInteractionType.Grid, _cfg.Fields.ClientBadgeLabelGrid.Name)
        End Sub

        Public Sub ClientAssetTypeGrid_GridChanged(sender As Object, row As Controls.Grids.GridRow)
            If row IsNot Nothing Then
                row(Fields.ClientAssetTypeGrid_Columns.COLUMN_ISVALID) = ClientAssetTypeGrid_RowIsValid(row)
            End If
            ClientAssetType_RefreshControlPermissions(UserInteractionType.Grid, _cfg.Fields.ClientAssetTypeGrid.Name)
        End Sub
#End Region

#Region "ReplenishmentAssets tab..."
        Public Sub ModelGroup_ForeignAssetGrid_GridChanged(sender As Object, row As Controls.Grids.GridRow)
            If row IsNot Nothing Then
                row(Fields.ModelGroup_ForeignAssetGrid_Columns.COLUMN_ISVALID) = ModelGroup_ForeignAssetGrid_RowIsValid(row)
            End If
            ModelGroup_ForeignAsset_RefreshControlPermissions(UserInteractionType.Grid, _cfg.Fields.ModelGroup_ForeignAssetGrid.Name)
        End Sub

        Public Sub ModelGroupItem_ForeignAssetGrid_GridChanged(sender As Object, row As Controls.Grids.GridRow)
            If row IsNot Nothing Then
                row(Fields.ModelGroupItem_ForeignAssetGrid_Columns.COLUMN_ISVALID) = ModelGroupItem_ForeignAssetGrid_RowIsValid(row)
            End If
            ModelGroupItem_ForeignAsset_RefreshControlPermissions(UserInteractionType.Grid, _cfg.Fields.ModelGroupItem_ForeignAssetGrid.Name)
        End Sub

        Public Sub ModelGroup_RepatAssetGrid_GridChanged(sender As Object, row As Controls.Grids.GridRow)
            If row IsNot Nothing Then
                row(Fields.ModelGroup_RepatAssetGrid_Columns.COLUMN_ISVALID) = ModelGroup_RepatAssetGrid_RowIsValid(row)
            End If
            ModelGroup_RepatAsset_RefreshControlPermissions(UserInteractionType.Grid, _cfg.Fields.ModelGroup_RepatAssetGrid.Name)
        End Sub

        Public Sub ModelGroupItem_RepatAssetGrid_GridChanged(sender As Object, row As Controls.Grids.GridRow)
            If row IsNot Nothing Then
                row(Fields.ModelGroupItem_RepatAssetGrid_Columns.COLUMN_ISVALID) = ModelGroupItem_RepatAssetGrid_RowIsValid(row)
            End If
            ModelGroupItem_RepatAsset_RefreshControlPermissions(UserInteractionType.Grid, _cfg.Fields.ModelGroupItem_RepatAssetGrid.Name)
        End Sub
#End Region

#End Region


#Region "Grid: Cell-specific BUSINESS RULES: Cell Value Changed..."

#Region "Contact tab..."
        Public Sub ContactGrid_CellValueChanged(ByVal sender As Object, ByVal column As Controls.Grids.GridColumn, ByVal row As Controls.Grids.GridRow)
            'Calls the 'GridChanged' event, which fires numerous events that check tab and/or other IsValid on each change...
            With _cfg.Fields
                'Update the IsValid column for any row changes (the RowIsInvalid column will not display duplicates [Primary Key issue])
                ContactGrid_GridChanged(sender, row)
                ' Acts only when the key contact box is ticked. Unticking it leaves every other
                ' row unchanged.
                If column Is Fields.ContactGrid_Columns.IsKeyContact AndAlso CBool(row(column)) Then
                    'New key contact selected, so unselected any others in this client/repat asset...
                    For Each Record As DataRow In .ContactGrid.Data.Rows
                        ' The edited row matches its own ContactID and keeps its flag. Every other
                        ' record in the grid data is cleared, so at most one key contact remains.
                        If Record.Field(Of Integer?)(DAL.Silos.Contact_List.Fields.CONTACTID) <> row(Fields.ContactGrid_Columns.ContactID) Then
                            ' Other rows are changed through SetField without calling GridChanged,
                            ' so their IsValid values are not recomputed here. Only the edited row
                            ' was revalidated above.
                            Record.SetField(DAL.Silos.Contact_List.Fields.ISKEYCONTACT, False)
                        End If
                    Next
                End If
            End With
        End Sub
#End Region

#Region "Asset Models and Asset Types tab..."
        Public Sub ClientAssetModelGrid_CellValueChanged(ByVal sender As Object, ByVal column As Controls.Grids.GridColumn, ByVal row As Controls.Grids.GridRow)
            Dim fld As Fields = _cfg.Fields
            'Calls the 'GridChanged' event, which fires numerous events that check tab and/or other IsValid on each change...
            'Update the IsValid column for any row changes (the RowIsInvalid column will not display duplicates [Primary Key issue])
            ClientAssetModelGrid_GridChanged(sender, row)
            'DO NOT return the 'ClientID' by server, since it is a static field in this screen (passed in, or copied from a Client filter, so we know our Client)...
            If column.ColumnName = Fields.ClientAssetModelGrid_Columns.AssetTypeID.ColumnName Then
                ' An asset model belongs to an asset type, and the model combo is filtered by
                ' AssetTypeID. A new type therefore makes the old model stale, so it is cleared.
                row(Fields.ClientAssetModelGrid_Columns.AssetModelID) = Nothing
                ' The recursive call runs the cell rules for the cleared column. It cannot recurse
                ' again because the column is no longer AssetTypeID.
                ClientAssetModelGrid_CellValueChanged(sender, Fields.ClientAssetModelGrid_Columns.AssetModelID, row)
                ' The row is revalidated again after the clear, so IsValid and permissions reflect
                ' the empty AssetModelID rather than the value checked at the top.
                ClientAssetModelGrid_GridChanged(sender, row)
            End If
        End Sub

        Public Sub ModelGroupItem_ForeignAssetGrid_CellValueChanged(ByVal sender As Object, ByVal column As Controls.Grids.GridColumn, ByVal row As Controls.Grids.GridRow)
            Dim fld As Fields = _cfg.Fields
            'Calls the 'GridChanged' event, which fires numerous events that check tab and/or other IsValid on each change...
            'Update the IsValid column for any row changes (the RowIsInvalid column will not display duplicates [Primary Key issue])
            ModelGroupItem_ForeignAssetGrid_GridChanged(sender, row)
            'DO NOT return the 'ClientID' by server, since it is a static field in this screen (passed in, or copied from a Client filter, so we know our Client)...
            If column.ColumnName = Fields.ModelGroupItem_ForeignAssetGrid_Columns.AssetTypeID.ColumnName Then
                ' Both AssetModelID and ModelGroupID depend on the asset type. The model group
                ' combo is also fetched by AssetTypeID, so both values are cleared when the type
                ' changes.
                row(Fields.ModelGroupItem_ForeignAssetGrid_Columns.AssetModelID) = Nothing
                ModelGroupItem_ForeignAssetGrid_CellValueChanged(sender, Fields.ModelGroupItem_ForeignAssetGrid_Columns.AssetModelID, row)
                row(Fields.ModelGroupItem_ForeignAssetGrid_Columns.ModelGroupID) = Nothing
                ModelGroupItem_ForeignAssetGrid_CellValueChanged(sender, Fields.ModelGroupItem_ForeignAssetGrid_Columns.ModelGroupID, row)
                ' A final revalidation after both clears, so IsValid reflects the row with neither
                ' dependent value set.
                ModelGroupItem_ForeignAssetGrid_GridChanged(sender, row)
            End If
        End Sub

        Public Sub ModelGroupItem_RepatAssetGrid_CellValueChanged(ByVal sender As Object, ByVal column As Controls.Grids.GridColumn, ByVal row As Controls.Grids.GridRow)
            Dim fld As Fields = _cfg.Fields
            'Calls the 'GridChanged' event, which fires numerous events that check tab and/or other IsValid on each change...
            'Update the IsValid column for any row changes (the RowIsInvalid column will not display duplicates [Primary Key issue])
            ModelGroupItem_RepatAssetGrid_GridChanged(sender, row)
            'DO NOT return the 'ClientID' by server, since it is a static field in this screen (passed in, or copied from a Client filter, so we know our Client)...
            If column.ColumnName = Fields.ModelGroupItem_RepatAssetGrid_Columns.AssetTypeID.ColumnName Then
                row(Fields.ModelGroupItem_RepatAssetGrid_Columns.AssetModelID) = Nothing
                ModelGroupItem_RepatAssetGrid_CellValueChanged(sender, Fields.ModelGroupItem_RepatAssetGrid_Columns.AssetModelID, row)
                row(Fields.ModelGroupItem_RepatAssetGrid_Columns.ModelGroupID) = Nothing
                ModelGroupItem_RepatAssetGrid_CellValueChanged(sender, Fields.ModelGroupItem_RepatAssetGrid_Columns.ModelGroupID, row)
                ModelGroupItem_RepatAssetGrid_GridChanged(sender, row)
            End If
        End Sub

#End Region

#End Region


#Region "Grid: Cell-specific BUSINESS RULES: Cell Editor Initialised..."

#Region "Invoice and Defects tab..."
        Public Sub ClientInvoiceGroupGrid_CellEditorInitialised(ByVal sender As Object, ByVal column As Controls.Grids.GridColumn, ByVal row As Controls.Grids.GridRow)
            With _cfg.Fields
                ' A null ID marks a row not yet saved. ClientID is filled only when it is also
                ' empty, so this handler, which runs on every editor start, never overwrites a
                ' value already present.
                If row(Fields.ClientInvoiceGroupGrid_Columns.ClientInvoiceGroupID) Is Nothing AndAlso row(Fields.ClientInvoiceGroupGrid_Columns.ClientID) Is Nothing Then
                    'New row and ClientID value not set, so default it to context Client...
                    row(Fields.ClientInvoiceGroupGrid_Columns.ClientID) = .ClientID
                End If
            End With
        End Sub
#End Region

#Region "Asset Models and Asset Types tab..."
        Public Sub ClientAssetModelGrid_CellEditorInitialised(ByVal sender As Object, ByVal column As Controls.Grids.GridColumn, ByVal row As Controls.Grids.GridRow)
            With _cfg.Fields
                If row(Fields.ClientAssetModelGrid_Columns.ClientAssetModelID) Is Nothing AndAlso row(Fields.ClientAssetModelGrid_Columns.ClientID) Is Nothing Then
                    'New row and ClientID value not set, so default it to context Client...
                    row(Fields.ClientAssetModelGrid_Columns.ClientID) = .ClientID
                End If

                'Catch and pre-populate the AssetModel combo (in the Grid (NOT the server)) - but it MUST be triggered by the right column... ugh!
                If column.ColumnName = Fields.ClientAssetModelGrid_Columns.AssetModelID.ColumnName Then
                    ' The asset model list is filtered by the row's asset type. With no type
                    ' chosen there is nothing to filter by, so the combo is rebound with Nothing.
                    If row(Fields.ClientAssetModelGrid_Columns.AssetTypeID) IsNot Nothing Then
                        Dim cache As CacheItem = APSV.DataLayer.AssetModel_SimpleList.Get(Nothing, DirectCast(row(Fields.ClientAssetModelGrid_Columns.AssetTypeID), Integer?), True)
                        ' A failed lookup throws a ScreenDataException. Nothing in this method
                        ' catches it, so it reaches the caller before the combo is rebound.
                        If Not cache.Success Then
                            Throw New GALROREN.Common.Structures.ScreenDataException(cache, False, False)
                        End If
                        .ClientAssetModelGrid.RebindCombo(cache.Data)
                    Else
                        .ClientAssetModelGrid.RebindCombo(Nothing)
                    End If
                End If
            End With
        End Sub

        Public Sub ClientBadgeLabelGrid_CellEditorInitialised(ByVal sender As Object, ByVal column As Controls.Grids.GridColumn, ByVal row As Controls.Grids.GridRow)
            With _cfg.Fields
                If row(Fields.ClientBadgeLabelGrid_Columns.ClientBadgeLabelID) Is Nothing AndAlso row(Fields.ClientBadgeLabelGrid_Columns.ClientID) Is Nothing Then
                    'New row and ClientID value not set, so default it to context Client...
                    row(Fields.ClientBadgeLabelGrid_Columns.ClientID) = .ClientID
                End If

                If column.ColumnName = Fields.ClientBadgeLabelGrid_Columns.BadgeLabelClientID.ColumnName Then
                    'Catch and pre-populate the BadgeLabel combo (in the Grid (NOT the server)) - but it MUST be triggered by the right column... ugh!
                    If row(Fields.ClientBadgeLabelGrid_Columns.ClientBadgeLabelID) Is Nothing Then
                        Dim cache As CacheItem = GALROREN.Common.Helpers.APSV.DataLayer.Client_OwnerList.Get(True, True, Nothing, Nothing)
                        If Not cache.Success Then
                            Throw New GALROREN.Common.Structures.ScreenDataException(cache, False, False)
                        End If
                        .ClientBadgeLabelGrid.RebindCombo(cache.Data)
                    End If
                End If
            End With
        End Sub
#End Region

#Region "ReplenishmentAssets tab..."
        Public Sub ModelGroup_ForeignAssetGrid_CellEditorInitialised(ByVal sender As Object, ByVal column As Controls.Grids.GridColumn, ByVal row As Controls.Grids.GridRow)
            With _cfg.Fields
                If row(Fields.ModelGroup_ForeignAssetGrid_Columns.ModelGroupID) Is Nothing AndAlso row(Fields.ModelGroup_ForeignAssetGrid_Columns.ClientID) Is Nothing Then
                    'New row and ClientID value not set, so default it to context Client...
                    row(Fields.ModelGroup_ForeignAssetGrid_Columns.ClientID) = .ClientID
                End If
                ' A new row takes the foreign asset flag from the tab filter, so it carries the
                ' same flag as the rows the grid is showing. An existing row or a flag already set
                ' is left alone.
                If row(Fields.ModelGroup_ForeignAssetGrid_Columns.ModelGroupID) Is Nothing AndAlso row(Fields.ModelGroup_ForeignAssetGrid_Columns.IsForeignAssetModelGroup) Is Nothing Then
                    row(Fields.ModelGroup_ForeignAssetGrid_Columns.IsForeignAssetModelGroup) = .ModelGroup_ForeignAsset_IsForeignAssetModelGroupFilter
                End If
            End With
        End Sub

        Public Sub ModelGroupItem_ForeignAssetGrid_CellEditorInitialised(ByVal sender As Object, ByVal column As Controls.Grids.GridColumn, ByVal row As Controls.Grids.GridRow)
            With _cfg.Fields
                If row(Fields.ModelGroupItem_ForeignAssetGrid_Columns.ModelGroupItemID) Is Nothing AndAlso row(Fields.ModelGroupItem_ForeignAssetGrid_Columns.ClientID) Is Nothing Then
                    'New row and ClientID value not set, so default it to context Client...
                    row(Fields.ModelGroupItem_ForeignAssetGrid_Columns.ClientID) = .ClientID
                End If
                If row(Fields.ModelGroupItem_ForeignAssetGrid_Columns.ModelGroupItemID) Is Nothing AndAlso row(Fields.ModelGroupItem_ForeignAssetGrid_Columns.IsForeignAssetModelGroup) Is Nothing Then
                    ' A new row takes this flag from the tab's own filter.
                    row(Fields.ModelGroupItem_ForeignAssetGrid_Columns.IsForeignAssetModelGroup) = .ModelGroupItem_ForeignAsset_IsForeignAssetModelGroupFilter
                End If
                If row(Fields.ModelGroupItem_ForeignAssetGrid_Columns.ModelGroupItemID) Is Nothing AndAlso row(Fields.ModelGroupItem_ForeignAssetGrid_Columns.IsNotDefault) Is Nothing Then
                    ' IsNotDefault for a new row follows the filter check box at the moment the
                    ' editor opens.
                    row(Fields.ModelGroupItem_ForeignAssetGrid_Columns.IsNotDefault) = .ModelGroupItem_ForeignAsset_IsNotDefaultFilterCheckBox.IsChecked
                End If

                ' The defaults above must run before this Select. The model group lookup needs
                ' ClientID, which they have just filled for a new row.
                Select Case column.ColumnName
                    Case Fields.ModelGroupItem_ForeignAssetGrid_Columns.ModelGroupID.ColumnName
                        'Catch and pre-populate the ModelGroup combo (in the Grid (NOT the server)) - but it MUST be triggered by the right column... ugh!
                        If row(Fields.ModelGroupItem_ForeignAssetGrid_Columns.AssetTypeID) IsNot Nothing And row(Fields.ModelGroupItem_ForeignAssetGrid_Columns.ClientID) IsNot Nothing Then
                            ' Model groups are fetched by both asset type and client. If either is
                            ' missing, no list is loaded and the combo is rebound with Nothing.
                            Dim cache As CacheItem = GALROREN.Common.Helpers.APSV.DataLayer.ModelGroup.Get(Nothing, Nothing, DirectCast(row(Fields.ModelGroupItem_ForeignAssetGrid_Columns.AssetTypeID), Integer?), DirectCast(row(Fields.ModelGroupItem_ForeignAssetGrid_Columns.ClientID), Integer?), True, False, False, True)
                            If Not cache.Success Then
                                Throw New GALROREN.Common.Structures.ScreenDataException(cache, False, False)
                            End If
                            .ModelGroupItem_ForeignAssetGrid.RebindCombo(cache.Data)
                        Else
                            .ModelGroupItem_ForeignAssetGrid.RebindCombo(Nothing)
                        End If
                    Case Fields.ModelGroupItem_ForeignAssetGrid_Columns.AssetModelID.ColumnName
                        'Catch and pre-populate the AssetModel combo (in the Grid (NOT the server)) - but it MUST be triggered by the right column... ugh!
                        If row(Fields.ModelGroupItem_ForeignAssetGrid_Columns.AssetTypeID) IsNot Nothing Then
                            ' Same asset model lookup as on the asset models tab, filtered only by
                            ' the row's asset type.
                            Dim cache As CacheItem = APSV.DataLayer.AssetModel_SimpleList.Get(Nothing, DirectCast(row(Fields.ModelGroupItem_ForeignAssetGrid_Columns.AssetTypeID), Integer?), True)
                            If Not cache.Success Then
                                Throw New GALROREN.Common.Structures.ScreenDataException(cache, False, False)
                            End If
                            .ModelGroupItem_ForeignAssetGrid.RebindCombo(cache.Data)
                        Else
                            .ModelGroupItem_ForeignAssetGrid.RebindCombo(Nothing)
                        End If
                End Select
            End With
        End Sub

        Public Sub ModelGroup_RepatAssetGrid_CellEditorInitialised(ByVal sender As Object, ByVal column As Controls.Grids.GridColumn, ByVal row As Controls.Grids.GridRow)
            With _cfg.Fields
                If row(Fields.ModelGroup_RepatAssetGrid_Columns.ModelGroupID) Is Nothing AndAlso row(Fields.ModelGroup_RepatAssetGrid_Columns.ClientID) Is Nothing Then
                    'New row and ClientID value not set, so default it to context Client...
                    row(Fields.ModelGroup_RepatAssetGrid_Columns.ClientID) = .ClientID
                End If
                ' A new repat row takes IsRepatAssetModelGroup from the tab filter. Existing rows,
                ' and rows where the flag is already set, keep their value.
                If row(Fields.ModelGroup_RepatAssetGrid_Columns.ModelGroupID) Is Nothing AndAlso row(Fields.ModelGroup_RepatAssetGrid_Columns.IsRepatAssetModelGroup) Is Nothing Then
                    row(Fields.ModelGroup_RepatAssetGrid_Columns.IsRepatAssetModelGroup) = .ModelGroup_RepatAsset_IsRepatAssetModelGroupFilter
                End If
            End With
        End Sub


#End Region

#End Region


    End Class

End Namespace
