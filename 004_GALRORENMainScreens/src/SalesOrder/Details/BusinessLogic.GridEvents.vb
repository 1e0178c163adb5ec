' Handles grid events on the sales order details screen: button clicks on the transfer line,
' delivery pallet and file grids, clicks on an error column in four grids, row double-clicks, and
' filter combobox changes. The double-click handlers reuse the ButtonClick handlers by passing a
' fixed button name, so those strings must match the Case labels exactly. Both delete buttons
' either remove an unsaved row or toggle its is-deleted flag, then repaint the row, mark the grid
' dirty and run the grid's GridChanged handler. The filter handlers clear a tab's cached grid data
' and refresh that tab, turning any exception into an abort-and-close of the screen.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports Telerik.WinControls.UI
Imports RalnoRo.WinForms.Security
Imports GALROREN.Main.Screens.Asset.Editor
Imports RalnoRo.Common.Enumerations
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls
Imports GALROREN.Common.Enumerations
Imports GALROREN.Main.Screens.Asset.Details
Imports GALROREN.Main.Screens.ServiceContract.Details
Imports GALROREN.Main.Screens.StockLocation_Move.Editor
Imports GALROREN.Common.Helpers.Types
Imports GALROREN.Common.Helpers

Namespace SalesOrder.Details

    Partial Public Class BusinessLogic

#Region "Grid Button Events"

        ''' <summary>
        ''' Dispatches on the button name. The delete branch works on the grid's CurrentRow, while
        ''' the edit branches use the row argument, and each edit branch opens a screen only when
        ''' the row has a TransferFromSalesOrderLineID.
        ''' </summary>
        Public Sub SalesOrderTransferLineGrid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As GridRow)

            Dim _Fields As Fields = Me._cfg.Fields

            Select Case buttonName

                Case "SALESORDERTRANSFERLINEGRID_DELETEBUTTON"

                    'only work on rows marked for deletion that arent added
                    If Not _Fields.SalesOrderTransferLineGrid.CurrentRow.IsAdded AndAlso _Fields.SalesOrderTransferLineGrid.CurrentRow.Value(Fields.SalesOrderTransferLineGrid_Columns.TransferFromSalesOrderLineID) Is Nothing Then
                        ' A row that is not newly added but whose TransferFromSalesOrderLineID is
                        ' Nothing is refused here. A DBNull ID passes this check and is handled by
                        ' the removal branch below.
                        MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database")
                        Exit Sub
                    End If

                    'delete row
                    If _Fields.SalesOrderTransferLineGrid.CurrentRow.Value(Fields.SalesOrderTransferLineGrid_Columns.TransferFromSalesOrderLineID) Is Nothing OrElse _Fields.SalesOrderTransferLineGrid.CurrentRow.Value(Fields.SalesOrderTransferLineGrid_Columns.TransferFromSalesOrderLineID) Is DBNull.Value Then
                        ' Rows without a stored ID are taken out of the grid. A Nothing ID reaches
                        ' this line only on an added row, because the guard above exits otherwise.
                        _Fields.SalesOrderTransferLineGrid.DeleteCurrentRow()
                    Else
                        ' Rows with an ID are only flagged, and the flag is inverted rather than
                        ' set. A second click therefore undoes the first: False becomes True, and
                        ' True becomes False again.
                        _Fields.SalesOrderTransferLineGrid.CurrentRow.Value(Fields.SalesOrderTransferLineGrid_Columns.COLUMN_ISDELETED) = Not _Fields.SalesOrderTransferLineGrid.CurrentRow.Value(Fields.SalesOrderTransferLineGrid_Columns.COLUMN_ISDELETED)
                    End If
                    ' The repaint lets the row's new deleted state show at once. IsDirty marks the
                    ' grid as changed for both removal and flagging.
                    _Fields.SalesOrderTransferLineGrid.RepaintCurrentRow()
                    _Fields.SalesOrderTransferLineGrid.IsDirty = True

                    'run one off code
                    SalesOrderTransferLineGrid_GridChanged(_Fields.SalesOrderTransferLineGrid, _Fields.SalesOrderTransferLineGrid.CurrentRow)

                Case "SALESORDERTRANSFERLINEGRID_EDITASSETBUTTON"
                    ' The ID check gates the action, but the screen is opened with the row's
                    ' AssetID. The asset details screen receives it through its own
                    ' SpawnParameters.
                    If Not row.Value(Fields.SalesOrderTransferLineGrid_Columns.TransferFromSalesOrderLineID) Is Nothing Then
                        Dim _sp As New Asset.Details.SpawnParameters
                        _sp.AssetID = row.Value(Fields.SalesOrderTransferLineGrid_Columns.AssetID)
                        App.MainForm.OpenScreen(GetType(Asset.Details.Configuration), _sp)
                    End If

                Case "SALESORDERTRANSFERLINEGRID_EDITSALESORDERBUTTON"
                    If Not row.Value(Fields.SalesOrderTransferLineGrid_Columns.TransferFromSalesOrderLineID) Is Nothing Then
                        ' SpawnParameters and Configuration are unqualified here. They are
                        ' resolved against the enclosing namespace before any Imports, and the
                        ' opened screen receives the row's CurrentSalesOrderID.
                        Dim _sp As New SpawnParameters
                        _sp.SalesOrderID = row.Value(Fields.SalesOrderTransferLineGrid_Columns.CurrentSalesOrderID)
                        App.MainForm.OpenScreen(GetType(Configuration), _sp)
                    End If

                ' Opens the service contract from the CurrentServiceContractID column. The next
                ' case opens the one from the ServiceContractID column instead.
                Case "SALESORDERTRANSFERLINEGRID_EDITSERVICECONTRACT_CURRENTBUTTON"
                    If Not row.Value(Fields.SalesOrderTransferLineGrid_Columns.TransferFromSalesOrderLineID) Is Nothing Then
                        Dim _sp As New ServiceContract.Details.SpawnParameters
                        _sp.ServiceContractID = row.Value(Fields.SalesOrderTransferLineGrid_Columns.CurrentServiceContractID)
                        App.MainForm.OpenScreen(GetType(ServiceContract.Details.Configuration), _sp)
                    End If

                Case "SALESORDERTRANSFERLINEGRID_EDITSERVICECONTRACTBUTTON"
                    If Not row.Value(Fields.SalesOrderTransferLineGrid_Columns.TransferFromSalesOrderLineID) Is Nothing Then
                        Dim _sp As New ServiceContract.Details.SpawnParameters
                        _sp.ServiceContractID = row.Value(Fields.SalesOrderTransferLineGrid_Columns.ServiceContractID)
                        App.MainForm.OpenScreen(GetType(ServiceContract.Details.Configuration), _sp)
                    End If

            End Select

        End Sub

        ''' <summary>
        ''' Handles delivery pallet grid buttons. The move and print cases work from the row
        ''' argument, and the check-in and undo cases hand the row to BusinessLogic methods.
        ''' </summary>
        Public Sub StockLocation_DeliveryPalletGrid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As GridRow)

            Dim _Fields As Fields = Me._cfg.Fields

            Select Case buttonName

                Case "STOCKLOCATION_DELIVERYPALLETGRID_EDITSTOCKLOCATION_MOVEBUTTON"

                    ' A row with no StockLocationID does nothing. The move editor is opened only
                    ' when a location is present.
                    If row.Value(Fields.StockLocation_DeliveryPalletGrid_Columns.StockLocationID) Is Nothing Then

                    Else

                        Dim _sp As New GALROREN.Main.Screens.StockLocation_Move.Editor.SpawnParameters
                        _sp.StockLocationID = row.Value(Fields.StockLocation_DeliveryPalletGrid_Columns.StockLocationID)
                        ' The screen is refreshed after OpenDialog returns, so its data is
                        ' reloaded once the move editor has been used.
                        App.MainForm.OpenDialog(GetType(GALROREN.Main.Screens.StockLocation_Move.Editor.Configuration), _sp)
                        _cfg.Refresh()

                    End If

                Case "STOCKLOCATION_DELIVERYPALLETGRID_PRINTLABELBUTTON"

                    Try
                        ' Label printing is delegated to a custom method. Its result is kept on
                        ' _cfg.CustomMethodResult, and its message is shown only when HasMessage
                        ' is set.
                        _cfg.CustomMethodResult = _cfg.CustomMethods.StockLocation_DeliveryPalletGrid_PrintLabelButton_Click(sender, row)
                        If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                    Catch ex As Exception
                        ' Exceptions from the custom method are logged and the handler exits. They
                        ' are not rethrown to the grid.
                        MainForm.LogCustomMethodException(ex)
                        Exit Sub
                    End Try

                Case "STOCKLOCATION_DELIVERYPALLETGRID_STOCKLOCATION_DELIVERPALLETCHECKINBUTTON"

                    ' Check-in and undo pass the clicked row straight to BusinessLogic. No ID
                    ' check or refresh is done in this handler.
                    Me._cfg.BusinessLogic.StockLocation_DeliveryPalletCheckIn(row)

                Case "STOCKLOCATION_DELIVERYPALLETGRID_STOCKLOCATION_UNDODELIVERYPALLETCHECKINBUTTON"

                    Me._cfg.BusinessLogic.StockLocation_UndoDeliveryPalletCheckIn(row)

            End Select


        End Sub


        ''' <summary>
        ''' Handles file grid buttons. Download and view use the row argument, and delete follows
        ''' the same remove-or-toggle pattern as the transfer line grid, keyed by SalesOrderFileID.
        ''' </summary>
        Public Sub SalesOrderFileGrid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As GridRow)

            Dim _Fields As Fields = Me._cfg.Fields

            Select Case buttonName

                Case "SALESORDERFILEGRID_DOWNLOADFILEBUTTON"

                    Try
                        ' The download result is held in a local variable, unlike the print label
                        ' result, which is stored on _cfg.
                        Dim _customMethodResult As Common.Structures.ICustomMethodResult = _cfg.BusinessLogic.SalesOrderFileGrid_DownloadFileButton_Action(row)
                        If _customMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_customMethodResult.UserMessage)
                    Catch ex As Exception
                        MainForm.LogCustomMethodException(ex)
                        Exit Sub
                    End Try


                Case "SALESORDERFILEGRID_VIEWFILEBUTTON"

                    ' The row's FileRefID is what gets passed to the viewer.
                    MainFormHelpers.ViewItem(row.Value(Fields.SalesOrderFileGrid_Columns.FileRefID))

                Case "SALESORDERFILEGRID_DELETEBUTTON"

                    'only work on rows marked for deletion that arent added
                    If Not _Fields.SalesOrderFileGrid.CurrentRow.IsAdded AndAlso _Fields.SalesOrderFileGrid.CurrentRow.Value(Fields.SalesOrderFileGrid_Columns.SalesOrderFileID) Is Nothing Then
                        ' Refuses rows that were not added but still lack a SalesOrderFileID. A
                        ' DBNull ID falls through to removal instead.
                        MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database")
                        Exit Sub
                    End If

                    'delete row
                    If _Fields.SalesOrderFileGrid.CurrentRow.Value(Fields.SalesOrderFileGrid_Columns.SalesOrderFileID) Is Nothing OrElse _Fields.SalesOrderFileGrid.CurrentRow.Value(Fields.SalesOrderFileGrid_Columns.SalesOrderFileID) Is DBNull.Value Then
                        ' A file row with no stored ID is dropped from the grid instead of being
                        ' flagged.
                        _Fields.SalesOrderFileGrid.DeleteCurrentRow()
                    Else
                        ' Flipping the flag lets a second click restore a row that was marked for
                        ' deletion.
                        _Fields.SalesOrderFileGrid.CurrentRow.Value(Fields.SalesOrderFileGrid_Columns.COLUMN_ISDELETED) = Not _Fields.SalesOrderFileGrid.CurrentRow.Value(Fields.SalesOrderFileGrid_Columns.COLUMN_ISDELETED)
                    End If
                    _Fields.SalesOrderFileGrid.RepaintCurrentRow()
                    ' IsDirty is set after either branch, so removing an unsaved row also marks
                    ' the grid as changed.
                    _Fields.SalesOrderFileGrid.IsDirty = True

                    'run one off code
                    SalesOrderFileGrid_GridChanged(_Fields.SalesOrderFileGrid, _Fields.SalesOrderFileGrid.CurrentRow)

            End Select


        End Sub
#End Region

#Region "Row Click Events"
        ''' <summary>
        ''' Acts only when the clicked column is the error button and the row's error flag is true.
        ''' Any other column, or an unflagged row, does nothing.
        ''' </summary>
        Friend Sub SalesOrderLineGrid_RowClick(sender As Object, ByVal column As GridColumn, ByVal row As GridRow)

            Dim _Fields As Fields = _cfg.Fields
            If column.Equals(Fields.SalesOrderLineGrid_Columns.COLUMN_ERRORBUTTON) Then
                If row.Value(Fields.SalesOrderLineGrid_Columns.COLUMN_ERRORFLAG) Then
                    ' An empty error text shows a generic message instead, so the user always gets
                    ' feedback after clicking a flagged row.
                    If row.Value(Fields.SalesOrderLineGrid_Columns.COLUMN_ERRORTEXT) <> "" Then
                        MessageBoxHelper.ShowOK(CType(row.Value(Fields.SalesOrderLineGrid_Columns.COLUMN_ERRORTEXT), String))
                    Else
                        MessageBoxHelper.ShowOK("The error message could not be retrieved")
                    End If
                End If
            End If

        End Sub

        ''' <summary>
        ''' Same error-button check as the sales order line grid, using the transfer line grid's
        ''' error columns.
        ''' </summary>
        Friend Sub SalesOrderTransferLineGrid_RowClick(sender As Object, ByVal column As GridColumn, ByVal row As GridRow)

            Dim _Fields As Fields = _cfg.Fields
            If column.Equals(Fields.SalesOrderTransferLineGrid_Columns.COLUMN_ERRORBUTTON) Then
                If row.Value(Fields.SalesOrderTransferLineGrid_Columns.COLUMN_ERRORFLAG) Then
                    If row.Value(Fields.SalesOrderTransferLineGrid_Columns.COLUMN_ERRORTEXT) <> "" Then
                        MessageBoxHelper.ShowOK(CType(row.Value(Fields.SalesOrderTransferLineGrid_Columns.COLUMN_ERRORTEXT), String))
                    Else
                        MessageBoxHelper.ShowOK("The error message could not be retrieved")
                    End If
                End If
            End If

        End Sub

        ''' <summary>
        ''' Same error-button check, applied to the asset type grid's error flag and text columns.
        ''' </summary>
        Friend Sub SalesOrderAssetTypeGrid_RowClick(sender As Object, ByVal column As GridColumn, ByVal row As GridRow)

            Dim _Fields As Fields = _cfg.Fields
            If column.Equals(Fields.SalesOrderAssetTypeGrid_Columns.COLUMN_ERRORBUTTON) Then
                If row.Value(Fields.SalesOrderAssetTypeGrid_Columns.COLUMN_ERRORFLAG) Then
                    If row.Value(Fields.SalesOrderAssetTypeGrid_Columns.COLUMN_ERRORTEXT) <> "" Then
                        MessageBoxHelper.ShowOK(CType(row.Value(Fields.SalesOrderAssetTypeGrid_Columns.COLUMN_ERRORTEXT), String))
                    Else
                        MessageBoxHelper.ShowOK("The error message could not be retrieved")
                    End If
                End If
            End If

        End Sub

        ''' <summary>
        ''' Same error-button check, applied to the file grid's error flag and text columns.
        ''' </summary>
        Friend Sub SalesOrderFileGrid_RowClick(sender As Object, ByVal column As GridColumn, ByVal row As GridRow)

            Dim _Fields As Fields = _cfg.Fields
            If column.Equals(Fields.SalesOrderFileGrid_Columns.COLUMN_ERRORBUTTON) Then
                If row.Value(Fields.SalesOrderFileGrid_Columns.COLUMN_ERRORFLAG) Then
                    If row.Value(Fields.SalesOrderFileGrid_Columns.COLUMN_ERRORTEXT) <> "" Then
                        MessageBoxHelper.ShowOK(CType(row.Value(Fields.SalesOrderFileGrid_Columns.COLUMN_ERRORTEXT), String))
                    Else
                        MessageBoxHelper.ShowOK("The error message could not be retrieved")
                    End If
                End If
            End If

        End Sub
#End Region

#Region "Row Double Click Events"

        ''' <summary>
        ''' Double-click acts as the edit button when that button has Full permission. It also does
        ''' so with ReadOnly permission, but only when the button is neither a data action nor
        ''' modal.
        ''' </summary>
        Friend Sub SalesOrderLineGrid_RowDoubleClick(sender As Object, row As GridRow)

            Dim _Fields As Fields = _cfg.Fields

            If Fields.SalesOrderLineGrid_Columns.EditSalesOrderLineButton.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
                SalesOrderLineGrid_ButtonClick(sender, "SALESORDERLINEGRID_EDITSALESORDERLINEBUTTON", row)

            ElseIf Fields.SalesOrderLineGrid_Columns.EditSalesOrderLineButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly AndAlso Not Fields.SalesOrderLineGrid_Columns.EditSalesOrderLineButton.IsDataAction AndAlso Not Fields.SalesOrderLineGrid_Columns.EditSalesOrderLineButton.ControlPermissions.IsModal Then
                SalesOrderLineGrid_ButtonClick(sender, "SALESORDERLINEGRID_EDITSALESORDERLINEBUTTON", row)

            End If

        End Sub

        Friend Sub SalesOrderTransferLineGrid_RowDoubleClick(sender As Object, row As GridRow)

            Dim _Fields As Fields = _cfg.Fields

            ' Permission is read from the first menu item of the grid's dropdown button, index 0.
            ' When allowed, the double-click runs the edit asset case.
            If Fields.SalesOrderTransferLineGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.CurrentPermissionType = PermissionType.Full Then
                SalesOrderTransferLineGrid_ButtonClick(sender, "SALESORDERTRANSFERLINEGRID_EDITASSETBUTTON", row)

            ElseIf Fields.SalesOrderTransferLineGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly AndAlso Not Fields.SalesOrderTransferLineGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).IsDataAction AndAlso Not Fields.SalesOrderTransferLineGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.IsModal Then
                SalesOrderTransferLineGrid_ButtonClick(sender, "SALESORDERTRANSFERLINEGRID_EDITASSETBUTTON", row)

            End If

        End Sub

        Friend Sub StockLocation_DeliveryPalletGrid_RowDoubleClick(sender As Object, row As GridRow)

            Dim _Fields As Fields = _cfg.Fields

            ' AndAlso binds tighter than OrElse, so the parentheses read as Full OrElse (ReadOnly
            ' AndAlso not data action AndAlso not modal). The row must also be active in both
            ' cases: with Full permission and IsActive False, nothing opens.
            If (Fields.StockLocation_DeliveryPalletGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.CurrentPermissionType = PermissionType.Full OrElse Fields.StockLocation_DeliveryPalletGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly AndAlso Not Fields.StockLocation_DeliveryPalletGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).IsDataAction AndAlso Not Fields.StockLocation_DeliveryPalletGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.IsModal) AndAlso CType(row.Value(Fields.StockLocation_DeliveryPalletGrid_Columns.IsActive), Boolean) Then
                StockLocation_DeliveryPalletGrid_ButtonClick(sender, "STOCKLOCATION_DELIVERYPALLETGRID_EDITSTOCKLOCATION_MOVEBUTTON", row)

            End If

        End Sub

        Friend Sub SalesOrderFileGrid_RowDoubleClick(sender As Object, row As GridRow)

            Dim _Fields As Fields = _cfg.Fields

            ' Double-click views the file under the same Full or ReadOnly, non-data-action,
            ' non-modal rule used by the other grids.
            If Fields.SalesOrderFileGrid_Columns.ViewFileButton.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
                SalesOrderFileGrid_ButtonClick(sender, "SALESORDERFILEGRID_VIEWFILEBUTTON", row)

            ElseIf Fields.SalesOrderFileGrid_Columns.ViewFileButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly AndAlso Not Fields.SalesOrderFileGrid_Columns.ViewFileButton.IsDataAction AndAlso Not Fields.SalesOrderFileGrid_Columns.ViewFileButton.ControlPermissions.IsModal Then
                SalesOrderFileGrid_ButtonClick(sender, "SALESORDERFILEGRID_VIEWFILEBUTTON", row)

            End If

        End Sub
#End Region

#Region "Filter Change Events"

        ''' <summary>
        ''' Clears the sales order line grid's cache and then refreshes that tab. Without the cache
        ''' reset, the refresh could reuse data loaded under the previous filter value.
        ''' </summary>
        Public Sub SalesOrderLine_FilterAssetMatchTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            'This event occurs when the user selects an item in the filter combobox
            Try
                Dim _Fields As Fields = Me._cfg.Fields

                ' The tally is raised before the cache is cleared and lowered before the refresh,
                ' so the count is back down when RefreshGrids runs.
                Me._cfg.TabFilterEventTally.Increment()

                'clear grid cache
                SalesOrderLineGrid_DATA.CacheItem = Nothing


                Me._cfg.TabFilterEventTally.Decrement()

                'refresh grids on tab
                Me._cfg.BusinessLogic.RefreshGrids_SalesOrderLineTab(sender, e)


            Catch exScreenData As Common.Structures.ScreenDataException
                ' ScreenDataException is caught before the general Exception so its parameter text
                ' and user message are kept. The general catch passes only the exception.
                Me._cfg.SetAbortAndClose(exScreenData, exScreenData.Message, exScreenData.ParameterText, exScreenData.UserErrorMessage)
            Catch ex As Exception
                Me._cfg.SetAbortAndClose(ex)
            Finally
                ' The abort flag lives on _cfg, so a critical error is reported whenever it is set
                ' after this handler, not only when this handler set it.
                If Me._cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(Me._cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Same clear-and-refresh sequence for the asset status filter on the sales order line tab.
        ''' </summary>
        Public Sub SalesOrderLine_AssetStatusIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            'This event occurs when the user selects an item in the filter combobox
            Try
                Dim _Fields As Fields = Me._cfg.Fields

                Me._cfg.TabFilterEventTally.Increment()

                'clear grid cache
                SalesOrderLineGrid_DATA.CacheItem = Nothing


                Me._cfg.TabFilterEventTally.Decrement()

                'refresh grids on tab
                Me._cfg.BusinessLogic.RefreshGrids_SalesOrderLineTab(sender, e)


            Catch exScreenData As Common.Structures.ScreenDataException
                Me._cfg.SetAbortAndClose(exScreenData, exScreenData.Message, exScreenData.ParameterText, exScreenData.UserErrorMessage)
            Catch ex As Exception
                Me._cfg.SetAbortAndClose(ex)
            Finally
                If Me._cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(Me._cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Same clear-and-refresh sequence for the original service contract filter on the sales
        ''' order line tab.
        ''' </summary>
        Public Sub SalesOrderLine_OriginalServiceContractIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            'This event occurs when the user selects an item in the filter combobox
            Try
                Dim _Fields As Fields = Me._cfg.Fields

                Me._cfg.TabFilterEventTally.Increment()

                'clear grid cache
                SalesOrderLineGrid_DATA.CacheItem = Nothing


                Me._cfg.TabFilterEventTally.Decrement()

                'refresh grids on tab
                Me._cfg.BusinessLogic.RefreshGrids_SalesOrderLineTab(sender, e)


            Catch exScreenData As Common.Structures.ScreenDataException
                Me._cfg.SetAbortAndClose(exScreenData, exScreenData.Message, exScreenData.ParameterText, exScreenData.UserErrorMessage)
            Catch ex As Exception
                Me._cfg.SetAbortAndClose(ex)
            Finally
                If Me._cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(Me._cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Clears the transfer line grid's cache and refreshes the transfer line tab, using the
        ''' same tally and error handling as the other filter handlers.
        ''' </summary>
        Public Sub SalesOrderTransferLine_AssetTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            'This event occurs when the user selects an item in the filter combobox
            Try
                Dim _Fields As Fields = Me._cfg.Fields

                Me._cfg.TabFilterEventTally.Increment()

                'clear grid cache
                SalesOrderTransferLineGrid_DATA.CacheItem = Nothing


                Me._cfg.TabFilterEventTally.Decrement()

                'refresh grids on tab
                Me._cfg.BusinessLogic.RefreshGrids_SalesOrderTransferLineTab(sender, e)


            Catch exScreenData As Common.Structures.ScreenDataException
                Me._cfg.SetAbortAndClose(exScreenData, exScreenData.Message, exScreenData.ParameterText, exScreenData.UserErrorMessage)
            Catch ex As Exception
                Me._cfg.SetAbortAndClose(ex)
            Finally
                If Me._cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(Me._cfg)
            End Try

        End Sub

#End Region

    End Class

End Namespace
