#Region "Imports"
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Data
Imports GALROREN.Common.DAL
Imports GALROREN.Common

#End Region

Namespace StockLocation_DeliveryPallet.List
    ''' <summary>
    ''' Loads filter options, grid rows and lookup descriptions into the fields held by the screen
    ''' configuration, and merges validation errors into the grid data.
    ''' </summary>
    Public Class DataBinder
        Private ReadOnly _cfg As Configuration

      Public Property IsDirty As Boolean = False

#Region "Constructors"

      Public Sub New(ByVal configuration As Configuration)
         _cfg = configuration
      End Sub

#End Region

#Region "ControlRefreshing"
        Public Sub RefreshControls()
            With _cfg.Fields
                ' Events are suppressed so that setting the field values here does not trigger the
                ' change handlers that would refresh the screen again.
                WFSV.IsSuppressEvents = True
                ' On first load the name is cleared first, so a stale description is never shown
                ' when no sales order is passed in.
                If Not _cfg.IsInitialised Then
                    .SalesOrderFullName = Nothing
                End If
                If .SalesOrderID IsNot Nothing Then
                    .SalesOrderFullName = APSV.DataLayer.SalesOrder.Get(.SalesOrderID, Nothing).GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.SalesOrder.Fields.SALESORDERFULLNAME, True)
                End If
                WFSV.IsSuppressEvents = False
                ' Loading values from the data layer is not a user edit, so the binder is marked
                ' clean.
                IsDirty = False
            End With
        End Sub

        '/// <summary>
        '///     Any static values that need be set are done here (never by the designer) and only when first instantiated
        '/// </summary>
        '/// <remarks></remarks>
        Public Sub SetControlInitialValues()
            ' Initialise the controls here with special consideration given to the DataSource, DisplayMember, ValueMember and SelectedItem and SelectedValue on ComboBox
        End Sub

#End Region
#Region "Grid"

        ''' <summary>
        ''' Computes all required data for the Grid (child items) including GridView RowData and Footer data, and refresh the grid.
        ''' Similar to Form.refreshdata() on the old code.
        ''' Any additional fields that are required will have to be added to the GridData.Columns structure.	
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub Refresh_Grid()
            Dim data As DataTable
            Dim notFoundRows As List(Of String)

            With _cfg.Fields
                Try

                    '' First let the GALROREN DataLayer retrieve the grid row data.
                    Grid_DATA.CacheItem = APSV.DataLayer.StockLocation_DeliveryPalletList.Get(.SalesOrderID, .LocationIDFilterComboBox.SelectedValue, .ParentStockLocationIDFilterComboBox.SelectedValue, .StockLocationStatusIDFilterComboBox.SelectedValue)

                    '' Check everything went fine.
                    If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem, False, False)

                    '' Set the grid Runtime permissions.
                    .Grid.ControlPermissions.RuntimePermissionType = PermissionType.ReadWrite

                    '' Add any extra columns required for data binding by the grid and child controls.
                    data = Grid_DATA.CacheItem.Data
                    ' The extra columns must be added before the error merge below, because
                    ' ItemArray is copied position by position between ErrorData rows and these
                    ' rows. Fetched rows start valid, not deleted, unchanged and without errors.
                    data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                    data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                    '' If any row level errors are in the Data Validation table then add them to the appropriate list.
                    If .Grid.ErrorData IsNot Nothing Then

                        '' Create a new listObject to hold all error rows that have no row relating to them on the grid.
                        notFoundRows = New List(Of String)
                        For Each row As DataRow In .Grid.ErrorData.Rows
                            ' An error row with no StockLocationID is a grid-level error and is
                            ' only handled in the second loop. Rows with an ID are matched to grid
                            ' rows here.
                            Dim Id As Integer? = row.Field(Of Integer?)(Fields.Grid_Columns.StockLocationID.ColumnName)
                            '' Check if error is a row error or not.
                            '' Then check if it relates to a valid row in the grid data table by comparing IDs
                            If Id Is Nothing Then
                                '' If the Id of the Error Row is empty then it is a Not a row error but a grid error, and should be thrown up on the screen in totals
                            Else
                                'assume we dont find a row
                                Dim matchRow = From newRow In data.Rows Let existingRow = DirectCast(newRow, DataRow) Let existingId = existingRow.Field(Of Integer?)(Fields.Grid_Columns.StockLocationID.ColumnName) Where existingId.HasValue AndAlso existingId.Value.Equals(Id) AndAlso existingRow IsNot Nothing Select existingRow
                                '' if row does not exist, then lets add the Error message to the list and handle after inserting or updating the valid rows
                                If Not matchRow.Any Then
                                    Dim str = row.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                    ' Only the text from the first "*" onward is shown. For
                                    ' example, "Row 3 *Name is required" gives "*Name is
                                    ' required", so the error text is expected to contain a "*".
                                    notFoundRows.Add(String.Format("{0}: {1}{2}{3}", Fields.Grid_Columns.StockLocationID.ColumnName, Id, vbNewLine, str.Substring(str.IndexOf("*"c)) & vbNewLine & ""))
                                Else
                                    ' Row exists update the data with the error validation values.
                                    Dim selectedRow As DataRow = matchRow.ElementAtOrDefault(0)
                                    ' This replaces every value in the matched grid row with the
                                    ' error row's values, so ErrorData must have the same column
                                    ' order as the grid data after the five extra columns are
                                    ' added above. The error row's values win, including any
                                    ' fields another user has since changed.
                                    data.Rows(data.Rows.IndexOf(selectedRow)).ItemArray = row.ItemArray

                                End If
                            End If
                        Next
                        '' Lets add the Grid Data rows first then throw any warning errors.
                        '' In any case it is easier to implement and add or update rows on the underlying data table
                        For Each row As DataRow In .Grid.ErrorData.Rows
                            ' This second pass runs after all row errors are merged, so inserting
                            ' rows at the top does not disturb the matching done above.
                            Dim Id As Integer? = row.Field(Of Integer?)(Fields.Grid_Columns.StockLocationID.ColumnName)
                            '' This last bit Adds all the error rows with no grid row
                            If Id Is Nothing Then
                                '' Move all row errors to the top of the data table to ensure they are always visible
                                Dim newRow = data.NewRow()
                                newRow.ItemArray = row.ItemArray
                                ' Each grid-level error row is inserted at index 0 so it sits
                                ' above the data rows. Because each one goes to the top, they end
                                ' up in reverse order: ErrorData rows A then B appear as B then A.
                                data.Rows.InsertAt(newRow, 0)
                            End If
                        Next

                        ' Errors whose grid row was not returned by the data layer cannot be shown
                        ' in a cell, so they are listed together in one message instead.
                        If notFoundRows.Count > 0 Then
                            MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, notFoundRows.ToArray)}", False)
                        End If

                        ' ErrorData counts grid-level errors, matched row errors and unmatched
                        ' ones. The error column is shown only if at least one error actually
                        ' landed in the grid. For example, 3 errors with all 3 unmatched hide it,
                        ' and 3 errors with 1 unmatched show it.
                        If .Grid.ErrorData.Rows.Count > notFoundRows.Count Then
                            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Read
                        Else
                            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hide
                        End If
                        ' The merged errors are pending changes the user still has to resolve, so
                        ' the grid is marked dirty. With no ErrorData the grid is clean.
                        .Grid.IsDirty = True
                    Else
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hide
                        .Grid.IsDirty = False
                    End If

                    '' Clear errordata from grid.
                    .Grid.ErrorData = Nothing

                    '' Refresh screen so errors get displayed.
                    .Grid.RefreshGrid(data, Nothing)

                    ' Permissions are applied after RefreshGrid so they also cover the error
                    ' column visibility set above.
                    .Grid.ControlPermissions.ApplyPermissionType()

                Catch ex As ScreenDataException
                    _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
                Catch ex As Exception
                    _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
                Finally
                    ' This runs whether the refresh succeeded or either catch set the abort flag.
                    ' The critical error is raised only once, after the exception has been
                    ' recorded.
                    If _cfg.IsAbortAndClose Then
                        MainForm.ScreenCriticalError(_cfg)
                    End If
                End Try
            End With
        End Sub

#End Region
#Region "FilterPanel"
        ''' <summary>
        ''' Refresh all options list for the filter panel
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub RefreshMainFilters()
            With _cfg.Fields
                WFSV.IsSuppressEvents = True

                If Not _cfg.IsInitialised Then
                    '' Clear out the filters on intial load, unless it gets loaded with values.
                    .SalesOrderID = Nothing

                    ''Set/Reset any filters that need set.
                    .LocationIDFilterComboBox.SelectedValue = Nothing
                    '' On updating of Refresh Controls will reset any filters that are dependant.
                    .ParentStockLocationIDFilterComboBox.SelectedValue = Nothing
                    .StockLocationStatusIDFilterComboBox.SelectedValue = Nothing
                End If

                ''Setup the filter dropdownlists
                ''If the dropdownList has no records, then it cannot be used and doesn't need to be initialized and automatically populated.
                ''if there is only 1 record in the dropdownlist, the dropdownlist can be populated and doesn't need to be automatically populated 
                ''but it does need to be initialized.
                ''If the dropdownlist has more than 1 record in the dropdownlist, 
                ''it needs to be initialized and automatically populated if the screen doesn't receive a valid spawnvalue.

                FILTER_PANEL_DATA.LocationID_CACHEITEM = APSV.DataLayer.Location.Get(Nothing)
                If Not FILTER_PANEL_DATA.LocationID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.LocationID_CACHEITEM, False, False)
                .LocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.LocationID_CACHEITEM.Data, Location.Fields.LOCATIONID, Location.Fields.LOCATIONNAME)

                ' On first load without a spawn value, the last location used is restored. The
                ' chosen value is then stored back, so a spawned location also becomes the
                ' remembered one.
                If Not _cfg.IsInitialised Then
                    If Not _cfg.SpawnParameters.HasSpawnCallValue Then
                        .LocationIDFilterComboBox.SelectedValue = FilterAutoPopulateHelper.LocationID
                    End If
                    FilterAutoPopulateHelper.LocationID = .LocationIDFilterComboBox.SelectedValue
                End If

                FILTER_PANEL_DATA.StockLocationStatusID_CACHEITEM = APSV.DataLayer.StockLocationStatus.Get(True, False, False)
                If Not FILTER_PANEL_DATA.StockLocationStatusID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.StockLocationStatusID_CACHEITEM, False, False)
                .StockLocationStatusIDFilterComboBox.Initialize(FILTER_PANEL_DATA.StockLocationStatusID_CACHEITEM.Data, StockLocationStatus.Fields.STOCKLOCATIONSTATUSID, StockLocationStatus.Fields.STOCKLOCATIONSTATUSNAME)

                ' The parent location list depends on the selected location. Without a location it
                ' is emptied and made read-only, so a parent filter never outlives its location.
                If .LocationIDFilterComboBox.SelectedValue IsNot Nothing Then
                    FILTER_PANEL_DATA.ParentStockLocationID_CACHEITEM = APSV.DataLayer.StockLocation_StockLocationList.Get(False, .LocationIDFilterComboBox.SelectedValue, Nothing, False, Nothing, Nothing)
                    If Not FILTER_PANEL_DATA.ParentStockLocationID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ParentStockLocationID_CACHEITEM, False, False)
                    .ParentStockLocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ParentStockLocationID_CACHEITEM.Data, StockLocation_StockLocationList.Fields.STOCKLOCATIONID, StockLocation_StockLocationList.Fields.STOCKLOCATIONNAME)
                    .ParentStockLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadWrite
                Else
                    .ParentStockLocationIDFilterComboBox.SelectedValue = Nothing
                    .ParentStockLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Read
                End If

                '' Refresh the SalesOrder Autocomplete.
                SalesOrderIDFilterSelector_SetDisplayValue()

                ' Events are turned back on before the filter check, which sets the validation
                ' label and the button permission.
                WFSV.IsSuppressEvents = False

                ' Show modal control - if filters are valid
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ReadWrite
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hide
                End If

            End With
        End Sub
#End Region

#Region "TabDataChildFilters"
        ''' <summary>
        ''' Refresh the Grid Filters.
        ''' </summary>
        Public Sub RefreshTabDataChildFilters_GridTab()


            With _cfg.Fields
                WFSV.IsSuppressEvents = True

                ' === Common Filters

                ' Refresh the salesOrder lookup field to ensure the description is correct.
                If .SalesOrderID IsNot Nothing Then
                    .SalesOrderFullName = APSV.DataLayer.SalesOrder.Get(.SalesOrderID, Nothing).GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.SalesOrder.Fields.SALESORDERFULLNAME, True)
                End If
                WFSV.IsSuppressEvents = False
            End With
        End Sub
#End Region

#Region "FilterValidation"

        ''' <summary>
        ''' Used by Refreshrecordlist to check the if filters are valid, including checks for whether 
        ''' this screen is a dialog screen and whether spawnvalues are used on the screen
        ''' </summary>
        ''' <remarks>Compulsory, do not rename</remarks>
        Public Function Filters_IsValid() As Boolean
            Dim isSelected As Boolean
            With _cfg.Fields
                ' Valid exactly when at least one filter is selected. No spawn or dialog rules
                ' apply on this screen.
                isSelected = Filters_IsSelected()

                ' Always return to the list screen if no spawnvalue selected
                If Not isSelected Then Return False

                Return True
            End With
        End Function

        ''' <summary>
        ''' Returns True if any one of the sales order, location, parent location or status filters
        ''' has a value.
        ''' </summary>
        Public Function Filters_IsSelected() As Boolean
            With _cfg.Fields
                ' The label is cleared on every check so an old message disappears once a filter
                ' is chosen. It is set again only when every filter is empty.
                .Filter_ValidationLabel.Caption = ""
                ''  The minimun filter values that must be entered on the filter panel for the screen to refresh the record list must be added here.
                ''  No spawnvalues are used on filter controls on the filter panel for this particular screen
                If .SalesOrderID IsNot Nothing Then
                    Return True
                ElseIf .LocationIDFilterComboBox.SelectedValue IsNot Nothing Then
                    Return True
                ElseIf .ParentStockLocationIDFilterComboBox.SelectedValue IsNot Nothing Then
                    Return True
                ElseIf .StockLocationStatusIDFilterComboBox.SelectedValue IsNot Nothing Then
                    Return True
                Else
                    .Filter_ValidationLabel.Caption = "Please select at least one filter"
                    Return False
                End If
            End With
        End Function
#End Region

#Region "AutoComplete"
        ''' <summary>
        ''' Shows the sales order's full name in the autocomplete selector, looked up from the
        ''' current SalesOrderID.
        ''' </summary>
        Public Sub SalesOrderIDFilterSelector_SetDisplayValue()
            With _cfg.Fields
                If .SalesOrderID IsNot Nothing Then
                    Dim result = APSV.DataLayer.SalesOrder_Search.Get(Nothing, Nothing, .SalesOrderID, False, False, False, False)
                    If Not result.Success Then Throw New ScreenDataException(result, False, False)
                    ' A sales order ID that the search no longer finds clears the selector rather
                    ' than leaving an old description.
                    If Not result.IsEmpty Then
                        .SalesOrderIDFilterSelector.Value = result.Data.Rows(0).Field(Of String)(SalesOrder_Search.Fields.SALESORDERFULLNAME)
                    Else
                        .SalesOrderIDFilterSelector.Value = Nothing
                    End If
                Else
                    .SalesOrderIDFilterSelector.Value = Nothing
                End If
            End With

        End Sub
#End Region

#Region "SubTitle"
        Public Function GetScreenSubTitle() As String
            With _cfg.Fields
                ' This is Nothing until a sales order is selected and its name has been looked up.
                Return .SalesOrderFullName
            End With
        End Function
#End Region
    End Class
End Namespace
