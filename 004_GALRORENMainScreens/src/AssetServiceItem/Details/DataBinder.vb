' Keeps an asset service item details screen in step with the data layer by reading from and
' writing to the shared field set held by the Configuration passed in at construction.
' RefreshMainFilters decides the sales order line and service item type filters, loads the type
' list and enables or hides the filter button. RefreshControls and
' RefreshTabDataChildFilters_MainTab then copy the sales order line's values into the fields, and
' Refresh_Grid loads the item list and merges in any rows that failed validation. These refreshes
' read the SalesOrderLineID that RefreshMainFilters fills. Field updates happen while
' Settings.WFSV.IsSuppressEvents is set to True.
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Grid
Imports GALROREN.Common.Helpers.Security
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Helpers
Imports GALROREN.Common.Structures


Namespace AssetServiceItem.Details


    ''' <summary>
    ''' Has no state of its own beyond the configuration reference and the dirty flag, so each call
    ''' reads the current screen fields afresh.
    ''' </summary>
    Public Class DataBinder

        ''' <summary>
        ''' Shared screen state: the fields, the initialised flag, spawn parameters and the
        ''' abort-and-close handling all come through this reference.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ' Store the current dirty state.
        Public Property IsDirty As Boolean = False


        ''' <summary>
        ''' Only stores the configuration; nothing is loaded until one of the refresh methods is
        ''' called.
        ''' </summary>
        Public Sub New(ByVal configuration As Configuration)
            _cfg = configuration
        End Sub


        ''' <summary>
        ''' Fills the sales order line fields from the data layer and then marks the screen as in
        ''' sync; unlike RefreshTabDataChildFilters_MainTab it also clears those fields first on a
        ''' screen that is not yet initialised.
        ''' </summary>
        Public Sub RefreshControls()

            With _cfg.Fields

                ' Event suppression stops the field assignments below from triggering the screen's
                ' change handlers while values are set in code.
                Settings.WFSV.IsSuppressEvents = True

                ' Reset the sales order line details when the screen is not yet initialised
                If _cfg.IsInitialised = False Then
                    ' On first load the fields are cleared, so a screen with no sales order line
                    ' shows empty values instead of leftovers from an earlier state.
                    .DeliveryPalletStockLocationID = Nothing
                    .DeliveryPalletStockLocationName = Nothing
                    .IsDispatchApproved = False
                    .IsProcessingLocked = False
                    .IsStockLocationRequiredAfterProcessing = False
                    .IsTransferredOrDispatchOrDestructionApproved = False
                    .NextAssetServiceItemID = Nothing
                    .SalesOrderID = Nothing
                    .SalesOrderLineText = Nothing
                    .StockLocationID = Nothing
                End If

                ' -------------------------------------
                ' Handle the MainTab view child filters
                ' -------------------------------------
                If .SalesOrderLineID IsNot Nothing Then
                    ' Each field issues its own Get for the same SalesOrderLineID and reads one
                    ' column from the result; when SalesOrderLineID is Nothing the field keeps
                    ' whatever it held before, which on first load is the reset value above.
                    .DeliveryPalletStockLocationID = APSV.DataLayer.SalesOrderLine_AssetServiceItem.Get(.SalesOrderLineID).GetSingleValue(Of Integer?)(DAL.Silos.SalesOrderLine_AssetServiceItem.Fields.DELIVERYPALLETSTOCKLOCATIONID, True)
                End If

                If .SalesOrderLineID IsNot Nothing Then
                    .DeliveryPalletStockLocationName = APSV.DataLayer.SalesOrderLine_AssetServiceItem.Get(.SalesOrderLineID).GetSingleValue(Of String)(DAL.Silos.SalesOrderLine_AssetServiceItem.Fields.DELIVERYPALLETSTOCKLOCATIONNAME, True)
                End If

                If .SalesOrderLineID IsNot Nothing Then
                    .IsDispatchApproved = APSV.DataLayer.SalesOrderLine_AssetServiceItem.Get(.SalesOrderLineID).GetSingleValue(Of Boolean)(DAL.Silos.SalesOrderLine_AssetServiceItem.Fields.ISDISPATCHAPPROVED, True)
                End If

                If .SalesOrderLineID IsNot Nothing Then
                    .IsProcessingLocked = APSV.DataLayer.SalesOrderLine_AssetServiceItem.Get(.SalesOrderLineID).GetSingleValue(Of Boolean)(DAL.Silos.SalesOrderLine_AssetServiceItem.Fields.ISPROCESSINGLOCKED, True)
                End If

                If .SalesOrderLineID IsNot Nothing Then
                    .IsStockLocationRequiredAfterProcessing = APSV.DataLayer.SalesOrderLine_AssetServiceItem.Get(.SalesOrderLineID).GetSingleValue(Of Boolean)(DAL.Silos.SalesOrderLine_AssetServiceItem.Fields.ISSTOCKLOCATIONREQUIREDAFTERPROCESSING, True)
                End If

                If _cfg.IsInitialised = False Then
                    .IsTransferredOrDispatchOrDestructionApproved = False
                End If
                If .SalesOrderLineID IsNot Nothing Then
                    .IsTransferredOrDispatchOrDestructionApproved = APSV.DataLayer.SalesOrderLine_AssetServiceItem.Get(.SalesOrderLineID).GetSingleValue(Of Boolean)(DAL.Silos.SalesOrderLine_AssetServiceItem.Fields.ISTRANSFERREDORDISPATCHORDESTRUCTIONAPPROVED, True)
                End If

                If .SalesOrderLineID IsNot Nothing Then
                    .NextAssetServiceItemID = APSV.DataLayer.SalesOrderLine_AssetServiceItem.Get(.SalesOrderLineID).GetSingleValue(Of Integer?)(DAL.Silos.SalesOrderLine_AssetServiceItem.Fields.NEXTASSETSERVICEITEMID, True)
                End If

                If .SalesOrderLineID IsNot Nothing Then
                    .SalesOrderID = APSV.DataLayer.SalesOrderLine_AssetServiceItem.Get(.SalesOrderLineID).GetSingleValue(Of Integer?)(DAL.Silos.SalesOrderLine_AssetServiceItem.Fields.SALESORDERID, True)
                End If

                If .SalesOrderLineID IsNot Nothing Then
                    .SalesOrderLineText = APSV.DataLayer.SalesOrderLine_AssetServiceItem.Get(.SalesOrderLineID).GetSingleValue(Of String)(DAL.Silos.SalesOrderLine_AssetServiceItem.Fields.SALESORDERLINETEXT, True)
                End If

                If .SalesOrderLineID IsNot Nothing Then
                    ' StockLocationID is read from the STOCKLAYERSTOCKLOCATIONID column, not from
                    ' a column of the same name.
                    .StockLocationID = APSV.DataLayer.SalesOrderLine_AssetServiceItem.Get(.SalesOrderLineID).GetSingleValue(Of Integer?)(DAL.Silos.SalesOrderLine_AssetServiceItem.Fields.STOCKLAYERSTOCKLOCATIONID, True)
                End If


                ' Events are turned back on only after every field has been assigned.
                Settings.WFSV.IsSuppressEvents = False

                ' This screen has *just* been loaded, so the data is in sync
                Me.IsDirty = False

            End With

        End Sub


        Public Sub SetControlInitialValues()

        End Sub


        ''' <summary>
        ''' Loads the grid for the selected service item type and sales order line, appends the
        ''' tracking columns, overlays any pending error rows and shows the result read-only; any
        ''' failure routes through the configuration's abort-and-close handling.
        ''' </summary>
        Public Sub Refresh_Grid()

            Try


                With _cfg.Fields

                    ' Retrieve the grid data
                    Grid_DATA.CacheItem = APSV.DataLayer.AssetServiceItem_List.Get(.ServiceItemTypeIDFilterComboBox.SelectedValue, .SalesOrderLineID)
                    ' A failed data call is turned into a ScreenDataException so the first Catch
                    ' below can pass on its parameter and user message.
                    If Grid_DATA.CacheItem.Success = False Then
                        Throw New ScreenDataException(Grid_DATA.CacheItem)
                    End If

                    ' The grid is read-only at runtime; the permission only takes effect when
                    ' ApplyPermissionType runs after the refresh.
                    .Grid.ControlPermissions.RuntimePermissionType = Security.PermissionType.ReadOnly


                    ' Get the table returned by the SP
                    Dim dt As DataTable = Grid_DATA.CacheItem.Data

                    ' Add additional columns we will use to manage the grid (editing, deletion, validation error display)
                    dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                    ' Added tracking columns start every loaded row as valid, not deleted,
                    ' unchanged and error-free, with empty error text.
                    dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                    ' Error rows left on the grid are written back over the fresh data so the user
                    ' still sees the rejected values and their messages.
                    If Not .Grid.ErrorData Is Nothing Then

                        Dim updateErrorsNotFound As New List(Of String)

                        For Each rowWithError As DataRow In .Grid.ErrorData.Rows

                            ' A row with no AssetServiceItemID is not matched against the loaded
                            ' data; it is inserted at the top of the table.
                            Dim _IDfield = rowWithError.Field(Of Integer?)(Fields.Grid_Columns.AssetServiceItemID.ColumnName)
                            If (_IDfield IsNot Nothing) Then
                                ' Finds loaded rows with the same AssetServiceItemID as the error
                                ' row.
                                Dim _gridRow As IEnumerable(Of DataRow) = (From row As DataRow In dt.Rows.Cast(Of Object)() _
                                                                    Where (row.Field(Of Integer?)(Fields.Grid_Columns.AssetServiceItemID.ColumnName) = _IDfield) Select row)
                                If Not _gridRow.Any() Then
                                    Dim sError As String = rowWithError.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                    ' The message keeps the error text from its first '*' onwards;
                                    ' for ID 42 and text "x *Name required" the entry reads as the
                                    ' ID column name, ": 42", a line break, then "*Name required".
                                    updateErrorsNotFound.Add(String.Format("{0}: {1}{2}{3}", Fields.Grid_Columns.AssetServiceItemID.ColumnName, _IDfield, vbNewLine, (sError.Substring(sError.IndexOf("*"c)) & vbNewLine) & ""))
                                Else
                                    ' The whole first matching row is overwritten with the error
                                    ' row's values, so both tables must have the same columns in
                                    ' the same order.
                                    dt.Rows(dt.Rows.IndexOf(_gridRow.ElementAtOrDefault(0))).ItemArray = rowWithError.ItemArray
                                End If
                            Else
                                Dim newrow As DataRow = dt.NewRow
                                newrow.ItemArray = rowWithError.ItemArray
                                ' Inserting at position 0 places rows without an ID above the
                                ' loaded data.
                                dt.Rows.InsertAt(newrow, 0)
                            End If
                        Next

                        If updateErrorsNotFound.Count > 0 Then
                            ' All unmatched IDs are reported together in one message after the
                            ' loop.
                            MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}Rows affected:{vbNewLine & vbNewLine}{String.Join(vbNewLine, updateErrorsNotFound.ToArray())}")
                        End If

                        ' The error button shows only if at least one error row was placed on the
                        ' grid: 3 error rows with 1 unmatched leaves it ReadWrite, while 3 with 3
                        ' unmatched hides it.
                        If .Grid.ErrorData.Rows.Count > updateErrorsNotFound.Count Then
                            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.ReadWrite
                        Else
                            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Invisible
                        End If
                        ' Error rows carry values not yet saved, so the grid is flagged dirty
                        ' whenever error data was merged.
                        .Grid.IsDirty = True


                    Else
                        ' With no pending errors the error button is hidden and the freshly loaded
                        ' grid counts as clean.
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Invisible

                        .Grid.IsDirty = False
                    End If

                    ' Error data is cleared after use so a later refresh does not apply the same
                    ' error rows again.
                    .Grid.ErrorData = Nothing


                    ' Update the grid
                    .Grid.RefreshGrid(dt, Nothing)

                    ' Permissions are reapplied after the grid is rebuilt so the read-only and
                    ' error button settings above take effect.
                    .Grid.ControlPermissions.ApplyPermissionType()

                End With

            Catch ex As ScreenDataException

                ' Passes on the parameter text and user message carried by the exception so they
                ' can be shown when the screen closes.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
                Exit Sub

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)
                Exit Sub

            Finally

                ' Finally also runs after the Exit Sub in either Catch, so the main form is told
                ' of the critical error whenever an abort was flagged.
                If _cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg)
                End If

            End Try

        End Sub


        ''' <summary>
        ''' Sets the filter values, reloads the service item type list, updates the selector text
        ''' and enables or hides the filter button by whether the filters are valid.
        ''' </summary>
        Public Sub RefreshMainFilters()

            With _cfg.Fields
                Settings.WFSV.IsSuppressEvents = True

                ' -------------------------------------
                ' Handle the Filters
                ' -------------------------------------

                ' Default filters
                If _cfg.IsInitialised = False Then
                    ' On first load the filters start empty; a value given by the spawning call
                    ' replaces SalesOrderLineID just below.
                    .SalesOrderLineID = Nothing

                    .ServiceItemTypeIDFilterComboBox.SelectedValue = Nothing

                End If
                ' Spawn parameters only apply on first load, so later refreshes keep whatever line
                ' the user has chosen since.
                If _cfg.IsInitialised = False AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then
                    .SalesOrderLineID = _cfg.SpawnParameters.SalesOrderLineID
                End If

                ' Update the filter lists
                FILTER_PANEL_DATA.ServiceItemTypeID_CACHEITEM = APSV.DataLayer.ServiceItemType.Get()
                If FILTER_PANEL_DATA.ServiceItemTypeID_CACHEITEM.Success = False Then
                    Throw New ScreenDataException(FILTER_PANEL_DATA.ServiceItemTypeID_CACHEITEM)
                End If
                ' The combo box is rebuilt from the type list on every call, with the type ID as
                ' value and the type name as display text.
                .ServiceItemTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ServiceItemTypeID_CACHEITEM.Data, DAL.Silos.ServiceItemType.Fields.SERVICEITEMTYPEID, DAL.Silos.ServiceItemType.Fields.SERVICEITEMTYPENAME)

                ' Handle user-selectable filters
                If _cfg.IsInitialised = False Then
                    ' Without a spawn value the previously remembered service item type is
                    ' restored; with one, the combo stays cleared.
                    If _cfg.SpawnParameters.HasSpawnCallValue = False Then
                        .ServiceItemTypeIDFilterComboBox.SelectedValue = FilterAutoPopulateHelper.ServiceItemTypeID
                    End If

                    ' The remembered type is updated from the combo, so a spawned screen with no
                    ' type also stores Nothing.
                    FilterAutoPopulateHelper.ServiceItemTypeID = .ServiceItemTypeIDFilterComboBox.SelectedValue
                End If

                ' --------------------------------------------------------------------------------
                ' Filters Selectors
                ' --------------------------------------------------------------------------------
                SalesOrderLineIDFilterSelector_SetDisplayValue()

                Settings.WFSV.IsSuppressEvents = False

                ' The filter button is ReadOnly when a sales order line is chosen and Invisible
                ' when none is.
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.ReadOnly
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Invisible
                End If

            End With

        End Sub


        ' Handle the MainTab child filters
        Public Sub RefreshTabDataChildFilters_MainTab()

            ' Same field loading as in RefreshControls, but nothing is reset beforehand and
            ' IsDirty is left unchanged.
            With _cfg.Fields

                Settings.WFSV.IsSuppressEvents = True

                ' -------------------------------------
                ' Handle the MainTab view child filters
                ' -------------------------------------
                'refresh delivery pallet StockLocationID filter
                If .SalesOrderLineID IsNot Nothing Then
                    ' When SalesOrderLineID is Nothing none of these fields change.
                    .DeliveryPalletStockLocationID = APSV.DataLayer.SalesOrderLine_AssetServiceItem.Get(.SalesOrderLineID).GetSingleValue(Of Integer?)(DAL.Silos.SalesOrderLine_AssetServiceItem.Fields.DELIVERYPALLETSTOCKLOCATIONID, True)
                End If
                'refresh delivery pallet StockLocationName filter
                If .SalesOrderLineID IsNot Nothing Then
                    .DeliveryPalletStockLocationName = APSV.DataLayer.SalesOrderLine_AssetServiceItem.Get(.SalesOrderLineID).GetSingleValue(Of String)(DAL.Silos.SalesOrderLine_AssetServiceItem.Fields.DELIVERYPALLETSTOCKLOCATIONNAME, True)
                End If
                'refresh IsDispatchApproved filter
                If .SalesOrderLineID IsNot Nothing Then
                    .IsDispatchApproved = APSV.DataLayer.SalesOrderLine_AssetServiceItem.Get(.SalesOrderLineID).GetSingleValue(Of Boolean)(DAL.Silos.SalesOrderLine_AssetServiceItem.Fields.ISDISPATCHAPPROVED, True)
                End If
                'refresh IsProcessingLocked filter
                If .SalesOrderLineID IsNot Nothing Then
                    .IsProcessingLocked = APSV.DataLayer.SalesOrderLine_AssetServiceItem.Get(.SalesOrderLineID).GetSingleValue(Of Boolean)(DAL.Silos.SalesOrderLine_AssetServiceItem.Fields.ISPROCESSINGLOCKED, True)
                End If
                'refresh IsStockLocationRequiredAfterProcessing filter
                If .SalesOrderLineID IsNot Nothing Then
                    .IsStockLocationRequiredAfterProcessing = APSV.DataLayer.SalesOrderLine_AssetServiceItem.Get(.SalesOrderLineID).GetSingleValue(Of Boolean)(DAL.Silos.SalesOrderLine_AssetServiceItem.Fields.ISSTOCKLOCATIONREQUIREDAFTERPROCESSING, True)
                End If
                'refresh IsTransferredOrDispatchOrDestructionApproved filter
                If .SalesOrderLineID IsNot Nothing Then
                    .IsTransferredOrDispatchOrDestructionApproved = APSV.DataLayer.SalesOrderLine_AssetServiceItem.Get(.SalesOrderLineID).GetSingleValue(Of Boolean)(DAL.Silos.SalesOrderLine_AssetServiceItem.Fields.ISTRANSFERREDORDISPATCHORDESTRUCTIONAPPROVED, True)
                End If
                'refresh NextAssetServiceItem filter
                If .SalesOrderLineID IsNot Nothing Then
                    .NextAssetServiceItemID = APSV.DataLayer.SalesOrderLine_AssetServiceItem.Get(.SalesOrderLineID).GetSingleValue(Of Integer?)(DAL.Silos.SalesOrderLine_AssetServiceItem.Fields.NEXTASSETSERVICEITEMID, True)
                End If
                'refresh SalesOrderID filter
                If .SalesOrderLineID IsNot Nothing Then
                    .SalesOrderID = APSV.DataLayer.SalesOrderLine_AssetServiceItem.Get(.SalesOrderLineID).GetSingleValue(Of Integer?)(DAL.Silos.SalesOrderLine_AssetServiceItem.Fields.SALESORDERID, True)
                End If
                'refresh SalesOrderLineText filter
                If .SalesOrderLineID IsNot Nothing Then
                    .SalesOrderLineText = APSV.DataLayer.SalesOrderLine_AssetServiceItem.Get(.SalesOrderLineID).GetSingleValue(Of String)(DAL.Silos.SalesOrderLine_AssetServiceItem.Fields.SALESORDERLINETEXT, True)
                End If
                'refresh StockLocationID filter
                If .SalesOrderLineID IsNot Nothing Then
                    .StockLocationID = APSV.DataLayer.SalesOrderLine_AssetServiceItem.Get(.SalesOrderLineID).GetSingleValue(Of Integer?)(DAL.Silos.SalesOrderLine_AssetServiceItem.Fields.STOCKLAYERSTOCKLOCATIONID, True)
                End If

                ' Events are turned back on once all child filter fields have been set.
                Settings.WFSV.IsSuppressEvents = False

            End With

        End Sub


        ''' <summary>
        ''' The filters count as valid only when a sales order line is chosen; the service item type
        ''' filter is not checked.
        ''' </summary>
        Public Function Filters_IsValid() As Boolean

            If _cfg.Fields.SalesOrderLineID Is Nothing Then
                Return False
            Else
                Return True
            End If

        End Function


        ''' <summary>
        ''' Shows the asset serial number of the chosen sales order line in the selector, or clears
        ''' it when there is no line or the search returns no rows.
        ''' </summary>
        Public Sub SalesOrderLineIDFilterSelector_SetDisplayValue()

            With _cfg.Fields

                If .SalesOrderLineID IsNot Nothing Then
                    Dim _cacheItem As CacheItem
                    ' The search is called with Nothing as its first argument and the line ID as
                    ' its second.
                    _cacheItem = APSV.DataLayer.SalesOrderLine_ProcessingSearch.Get(Nothing, .SalesOrderLineID)
                    If _cacheItem.Success = False Then
                        Throw New ScreenDataException(_cacheItem)
                    End If
                    If _cacheItem.IsEmpty = False Then
                        ' Only the first returned row is used for the display value.
                        .SalesOrderLineIDFilterSelector.Value = _cacheItem.Data.Rows(0).Field(Of String)(DAL.Silos.SalesOrderLine_ProcessingSearch.Fields.ASSETSERIALNO)
                    Else
                        .SalesOrderLineIDFilterSelector.Value = Nothing
                    End If
                Else
                    .SalesOrderLineIDFilterSelector.Value = Nothing
                End If

            End With

        End Sub

        ''' <summary>
        ''' Returns the sales order line text loaded by the refresh methods, so it is Nothing until
        ''' a line has been loaded.
        ''' </summary>
        Public Function GetScreenSubTitle() As String
            Return _cfg.Fields.SalesOrderLineText
        End Function

    End Class

End Namespace
