Option Explicit On
Option Strict On

Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers

Namespace Asset_Overview.List
    ''' <summary>
    ''' Loads the asset list into the grid and fills the filter panel. Rejected edits held in the
    ''' grid's ErrorData are merged back into freshly fetched data.
    ''' </summary>
    Public Class DataBinder

#Region " Private Members "
        Private ReadOnly _cfg As Configuration
#End Region

#Region " Public Properties "
        Public Property IsDirty As Boolean = False
#End Region

#Region " Constructor "
        ''' <summary>
        ''' Initialises a new instance of the <see cref="DataBinder"/> class.
        ''' </summary>
        Sub New(configuration As Configuration)
            _cfg = configuration
        End Sub
#End Region

#Region " Delegated "
        Public Sub Refresh_Grid()
            Dim fields = _cfg.Fields
            Try

                ' All four filters go to the query as they stand, so an unset filter reaches the
                ' data layer as Nothing.
                Grid_DATA.CacheItem = APSV.DataLayer.Asset_OverviewList.Get(fields.LocationIDFilterComboBox.SelectedValue,
                                                                            fields.ManufactureYearFilterComboBox.SelectedValue,
                                                                            CStr(fields.InStockStockCageStockLocationNameFilterTextBox.Value),
                                                                            CStr(fields.InStockStockLayerStockLocationNameFilterTextBox.Value))
                ' Failure is raised as ScreenDataException so the catch below aborts and closes
                ' the screen, not showing a partial grid.
                If Not Grid_DATA.CacheItem.Success Then
                    Throw New Structures.ScreenDataException(Grid_DATA.CacheItem, False, False)
                End If

                ' Set the permission type so that the ListEditor grid has the correct control user permissions
                fields.Grid.ControlPermissions.RuntimePermissionType = PermissionType.Visible

                Dim gridTable As DataTable = Grid_DATA.CacheItem.Data

                ' Allow for maintaining grid state when deleting rows
                ' There are other ways for calculated id's, but for now, a separate retained column is a simple option.
                gridTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                gridTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                gridTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                gridTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                gridTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                If fields.Grid.ErrorData IsNot Nothing Then
                    ' Add in any grid errors that caused a reject.
                    Dim displayedRowErrors = New List(Of String)
                    For Each row In fields.Grid.ErrorData.Rows
                        ' A Nothing AssetID marks a rejected insert, since only saved rows carry a
                        ' key.
                        Dim AssetID = CType(row, DataRow).Field(Of Integer?)(Fields.Grid_Columns.AssetID.ColumnName)
                        If AssetID IsNot Nothing Then
                            Dim gridErrorRow = From row_FromGrid As DataRow In gridTable.AsEnumerable() Where row_FromGrid.Field(Of Integer?)(Fields.Grid_Columns.AssetID.ColumnName) = AssetID
                            Dim GridRowWithError = From row_FromGridWithError In gridErrorRow Select row_FromGridWithError

                            ' If no row has been returned with the above criteria, a row with the same unique DB PK number doesn't exist on the grid
                            ' In this case, the grid row may have been deleted from the grid or been modified by another user so that any entered filters would no longer be applied to the grid row
                            ' In this case, the record will not be shown on the grid
                            If Not (GridRowWithError.Any) Then
                                Dim ErrorText = CType(row, DataRow).Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                ' Each missing row is listed as "AssetID: <id>" followed by the
                                ' part of its error text from the first "*" onward.
                                displayedRowErrors.Add($"{Fields.Grid_Columns.AssetID.ColumnName}: {AssetID}{vbNewLine}{If(ErrorText IsNot Nothing AndAlso ErrorText.IndexOf("*"c) >= 0, ErrorText.Substring(ErrorText.IndexOf("*"c)) & vbNewLine, "")}")
                            Else
                                ' Overwrites the fetched row with the rejected values so the user
                                ' sees their edit and its error rather than the database state.
                                ' ItemArray assignment requires ErrorData to keep this table's
                                ' column layout, including the five columns added above.
                                gridTable.Rows(gridTable.Rows.IndexOf(GridRowWithError(0))).ItemArray = CType(row, DataRow).ItemArray
                            End If
                        Else
                            ' This row refers to a row insert (new record) that was rejected, insert the data back into the grid.
                            Dim rw = gridTable.NewRow
                            rw.ItemArray = CType(row, DataRow).ItemArray
                            ' Rejected new rows go to the top of the grid, in reverse order of
                            ' ErrorData.
                            gridTable.Rows.InsertAt(rw, 0)
                        End If
                    Next

                    If displayedRowErrors.Count > 0 Then
                        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The " &
                                                        "related grid row may have been updated or deleted by another user." & vbNewLine & vbNewLine &
                                                        "Rows affected:" & vbNewLine & vbNewLine &
                                                        String.Join(vbNewLine, displayedRowErrors.ToArray),
                                                        False)
                    End If

                    ' The error button is shown only if at least one error row landed on the grid.
                    ' For example, 3 error rows with 1 unplaced leaves 2 shown, so the button is
                    ' enabled; 2 rows with both unplaced hides it.
                    If fields.Grid.ErrorData.Rows.Count > displayedRowErrors.Count Then
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Enabled
                    Else
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Invisible
                    End If
                    ' Tell the list editor that there are unsaved changes.
                    fields.Grid.IsDirty = True
                Else
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Invisible
                    fields.Grid.IsDirty = False
                End If

                ' Cleared once merged, so the next refresh does not reapply the same errors.
                fields.Grid.ErrorData = Nothing

                fields.Grid.RefreshGrid(
                            data:=gridTable)

                ' Now, apply the database permissions and default missing permissions based on default design settings of the control.
                fields.Grid.ControlPermissions.ApplyPermissionType()

            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

            Finally
                ' Runs after either catch, so any failure in the load ends in the critical-error
                ' handling.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If

            End Try
        End Sub

        Public Sub RefreshMainFilters()

            Dim fields = _cfg.Fields

            ' Stops filter change handlers from firing while values and lists are set below.
            WFSV.IsSuppressEvents = True

            'Only make the attempt to refresh them all if doing a pure initialise - i.e. not a refresh after processing
            If Not _cfg.IsInitialised Then
                'Initialise default value for the filters where appropriate
                fields.LocationIDFilterComboBox.SelectedValue = Nothing
                ' Filters are cleared only on the first load; later refreshes keep the user's
                ' choices.
                fields.InStockStockCageStockLocationNameFilterTextBox.Value = Nothing
                fields.InStockStockLayerStockLocationNameFilterTextBox.Value = Nothing
                fields.ManufactureYearFilterComboBox.SelectedValue = Nothing
            End If


            FILTER_PANEL_DATA.LocationID_CACHEITEM = APSV.DataLayer.Location.Get(Nothing)
            If Not FILTER_PANEL_DATA.LocationID_CACHEITEM.Success Then
                Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.LocationID_CACHEITEM, False, False)
            End If
            fields.LocationIDFilterComboBox.Initialize(
                        data:=FILTER_PANEL_DATA.LocationID_CACHEITEM.Data,
                        valueMember:=Silos.Location.Fields.LOCATIONID,
                        displayMember:=Silos.Location.Fields.LOCATIONNAME)
            If Not _cfg.IsInitialised Then
                If Not _cfg.SpawnParameters.HasSpawnCallValue Then
                    ' A spawn call value takes precedence over the remembered location.
                    fields.LocationIDFilterComboBox.SelectedValue = FilterAutoPopulateHelper.LocationID
                End If
                ' Stores the selection so the next opening of a screen starts with this location.
                FilterAutoPopulateHelper.LocationID = fields.LocationIDFilterComboBox.SelectedValue
            End If
            FILTER_PANEL_DATA.ManufactureYear_CACHEITEM = APSV.DataLayer.ManufactureYear.Get(True)
            If Not FILTER_PANEL_DATA.ManufactureYear_CACHEITEM.Success Then
                Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.ManufactureYear_CACHEITEM, False, False)
            End If
            fields.ManufactureYearFilterComboBox.Initialize(
                        data:=FILTER_PANEL_DATA.ManufactureYear_CACHEITEM.Data,
                        valueMember:=Silos.ManufactureYear.Fields.MANUFACTUREYEAR,
                        displayMember:=Silos.ManufactureYear.Fields.MANUFACTUREYEARTEXT)


            WFSV.IsSuppressEvents = False

            'Set the status of the main filter button based on if the minimum data filter is validated (and it passes in the provided parameters)
            If _cfg.DataBinder.Filters_IsValid() Then
                fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Visible
            Else
                fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Invisible
            End If

        End Sub

        ''' <summary>
        ''' Location and stock cage name are required; stock layer name and manufacture year are
        ''' optional. Only Nothing counts as unset, so an empty cage name passes.
        ''' </summary>
        Public Function Filters_IsValid() As Boolean

            Dim fields = _cfg.Fields
            If fields.LocationIDFilterComboBox.SelectedValue Is Nothing Then
                Return False
            End If
            If fields.InStockStockCageStockLocationNameFilterTextBox.Value Is Nothing Then
                Return False
            End If

            If Not Filters_IsSelected() Then
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' True as soon as any one of the four filters has a value.
        ''' </summary>
        Public Function Filters_IsSelected() As Boolean

            Dim fields = _cfg.Fields
            If fields.LocationIDFilterComboBox.SelectedValue IsNot Nothing Then
                Return True
            End If
            If fields.InStockStockCageStockLocationNameFilterTextBox.Value IsNot Nothing Then
                Return True
            End If
            If fields.InStockStockLayerStockLocationNameFilterTextBox.Value IsNot Nothing Then
                Return True
            End If
            If fields.ManufactureYearFilterComboBox.SelectedValue IsNot Nothing Then
                Return True
            End If


            Return False
        End Function

#End Region

    End Class
End Namespace
