' Written for SalesOrderLine_Destruction.List from its callers (Configuration, BusinessLogic, CustomMethods),
' following the DataBinders of the sibling list screens SalesOrderLine_AssetSerialNo.List and
' SalesOrderLine_MissingFileRefID.List.
Namespace SalesOrderLine_Destruction.List

''' <summary>
''' Fills the destruction grid from the data layer and keeps the stock cage filter and Filter button
''' in step; it reaches the controls, the abort flags and IsInitialised through the Configuration it
''' is given.
''' </summary>
Public Class DataBinder

    Private ReadOnly _cfg As Configuration
    Public Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)
        _cfg = configuration
    End Sub

    ''' <summary>Reads the stock cage filter and data-binds the destruction grid.</summary>
    Public Sub Refresh_Grid()

        With _cfg.Fields
            Try
                ' The fetched entry goes into the module-level Grid_DATA.CacheItem, so one copy is
                ' shared across the application and is what Grid_DATA.IsValid later checks.
                Grid_DATA.CacheItem = GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OperativeDestructionList.Get(.StockCageStockLocationNameFilterTextBox.Value)

                ' A failed fetch is turned into a ScreenDataException so the first Catch below can
                ' close the screen with the entry's message details.
                If Not Grid_DATA.CacheItem.Success Then Throw New GALROREN.Common.Structures.ScreenDataException(Grid_DATA.CacheItem, False, False)

                .Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                Dim DataTable = Grid_DATA.CacheItem.Data
                ' Five bookkeeping columns are added to the fetched table. Their defaults mean
                ' each row starts valid, not deleted, unchanged and without an error flag or error
                ' text. If the table already had a column with one of these names, Add would throw
                ' and the general Catch would handle it.
                DataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                DataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                DataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                DataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                DataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
                .Grid.IsDirty = False
                .Grid.ErrorData = Nothing
                .Grid.RefreshGrid(Grid_DATA.CacheItem.Data, Nothing)
                ' Permissions are applied only after binding, so the Enabled grid and the
                ' Invisible error-button column both take effect on the new rows.
                .Grid.ControlPermissions.ApplyPermissionType()

            Catch ex As GALROREN.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' This check sits in Finally so ScreenCriticalError runs once for either Catch
                ' path.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End With

    End Sub

    ''' <summary>Clears the stock cage filter on first load and sets the Filter button from its validity.</summary>
    Public Sub RefreshMainFilters()
        With _cfg.Fields
            ' The clear runs with IsSuppressEvents raised. The flag is then set back to False
            ' unconditionally, not restored to an earlier value.
            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
            If Not _cfg.IsInitialised Then
                .StockCageStockLocationNameFilterTextBox.Value = Nothing
            End If
            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False

            ' With no stock cage value, the Filter button is Disabled.
            If Filters_IsValid() Then
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible
            Else
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
            End If
        End With
    End Sub

    ''' <summary>The stock cage reference is a required filter ("Stock Cage Ref: *").</summary>
    Public Function Filters_IsValid() As Boolean
        ' Only Nothing fails this check; any other value passes, whatever its content.
        Return _cfg.Fields.StockCageStockLocationNameFilterTextBox.Value IsNot Nothing
    End Function

End Class
End Namespace
