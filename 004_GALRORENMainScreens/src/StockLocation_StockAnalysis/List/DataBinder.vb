' Loads and binds data for a stock analysis list screen. Refresh_Grid fetches rows using the
' filter panel's current values, adds client-side status columns, and merges any rows held in the
' grid's ErrorData back in before handing the table to the grid. RefreshMainFilters resets the
' filters on first load and repopulates the lookup combo boxes from the data layer while events
' are suppressed. It then enables or hides the filter button according to Filters_IsValid, which
' in turn relies on Filters_IsSelected. ReportTab_BindReport builds an Excel report from the same
' filter values, and data failures raised as ScreenDataException end in the configuration's
' abort-and-close path.
Imports RalnoRo.WinForms.Helpers
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Helpers.APSV
Imports GALROREN.Common.Structures
Imports Security = RalnoRo.WinForms.Security

Namespace StockLocation_StockAnalysis.List
Public Class DataBinder
    ''' <summary>
    ''' Screen configuration through which every method here reads and writes the filter controls,
    ''' the grid and the abort state.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)
        _cfg = configuration
    End Sub

    ''' <summary>
    ''' Rebuilds the grid from the data layer. Any failure is routed to SetAbortAndClose instead of
    ''' propagating to the caller.
    ''' </summary>
    Public Sub Refresh_Grid()
        With _cfg.Fields
            Try

                ' The result is kept in the shared Grid_DATA cache item. The argument order here
                ' differs from the order used for the report below, so each value must stay
                ' matched to its parameter.
                Grid_DATA.CacheItem = DataLayer.CalcStockLocation_StockAnalysis.Get(.ConsignmentClientIDFilterComboBox.SelectedValue, .HasMixedStatusFilterCheckBox.IsChecked, .LocationIDFilterComboBox.SelectedValue, .ParentStockLocationStockLocationIDFilterComboBox.SelectedValue, .StockLocationNameFilterTextBox.Value, .AssetTypeIDFilterComboBox.SelectedValue, .IsAllDestructionApprovedFilterCheckBox.IsChecked, .IsAllDispatchApprovedFilterCheckBox.IsChecked, .HasAssetFilterCheckBox.IsChecked)
                If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem)

                .Grid.ControlPermissions.RuntimePermissionType = Security.PermissionType.Enabled
                Dim dt As DataTable = Grid_DATA.CacheItem.Data

                ' These columns are added to the freshly fetched table, so every fetched row
                ' starts as valid, not deleted, unchanged and without error text. Copying
                ' ErrorData rows by ItemArray below assigns values by position, so it depends on
                ' ErrorData having this same column layout.
                dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                If .Grid.ErrorData IsNot Nothing Then
                    Dim lst As New List(Of String)
                    For Each r As DataRow In .Grid.ErrorData.Rows
                        ' A row with an ID refers to an existing record and is matched against the
                        ' fresh data. A row with no ID is treated as a new row and is inserted
                        ' instead.
                        Dim pCalcStockLocationStockAnalysisID As Integer? = r.Field(Of Integer?)(Fields.Grid_Columns.CalcStockLocationStockAnalysisID.ColumnName)
                        If pCalcStockLocationStockAnalysisID IsNot Nothing Then
                            ' Does the row still exist on the grid?
                            Dim SelectFrom As IEnumerable(Of DataRow) = From row As DataRow In dt.Rows
                                                                                              Where row.Field(Of Integer?)(Fields.Grid_Columns.CalcStockLocationStockAnalysisID.ColumnName) = pCalcStockLocationStockAnalysisID
                                                                Select row
                            ' The record no longer came back from the fetch, so its error cannot
                            ' be shown on the grid. It is collected for a single message, using
                            ' the error text from its first asterisk onward.
                            If SelectFrom.Any = False Then
                                Dim pErrorText As String = r.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                lst.Add(String.Format("{0}: {1}{2}{3}", Fields.Grid_Columns.CalcStockLocationStockAnalysisID.ColumnName, pCalcStockLocationStockAnalysisID, vbNewLine, pErrorText.Substring(pErrorText.IndexOf("*"c)) & vbNewLine))
                            Else
                                ' The fresh row is overwritten with the error row's values, so the
                                ' grid shows the held values and error flags rather than the
                                ' stored ones.
                                dt.Rows(dt.Rows.IndexOf(SelectFrom(0))).ItemArray = r.ItemArray
                            End If
                        Else
                            Dim pNewRow As DataRow = dt.NewRow
                            pNewRow.ItemArray = r.ItemArray
                            ' Each new row goes to index 0. If rows A and then B have no ID, B
                            ' ends up above A, which reverses their original order.
                            dt.Rows.InsertAt(pNewRow, 0)
                        End If
                    Next
                    ' All unplaceable errors are reported together in one dialog rather than one
                    ' dialog per row.
                    If lst.Count > 0 Then MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbNewLine & vbNewLine, vbNewLine & vbNewLine, String.Join(vbNewLine, lst.ToArray)), False)
                    ' The error button is shown only if at least one error row landed on the grid.
                    ' With 3 error rows and 1 unplaceable, 3 > 1 makes it visible; with 2 rows
                    ' that are both unplaceable, 2 > 2 is false and it is hidden.
                    If .Grid.ErrorData.Rows.Count > lst.Count Then
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Visible
                    Else
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
                    End If
                    ' Merged rows carry values that differ from the stored data, so the grid is
                    ' flagged dirty.
                    .Grid.IsDirty = True
                Else
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Hidden
                    .Grid.IsDirty = False
                End If
                ' ErrorData is cleared so that a later refresh does not merge the same rows again.
                .Grid.ErrorData = Nothing

                .Grid.RefreshGrid(dt, Nothing)
                ' Permissions are applied after binding, which picks up the Enabled grid setting
                ' and the error button's visibility.
                .Grid.ControlPermissions.ApplyPermissionType()

            Catch ex As ScreenDataException
                ' A ScreenDataException passes on its parameter text and user message. Any other
                ' exception goes to the next handler with only the exception itself.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)

            Finally
                ' This runs on success as well, so the critical-error handler fires only when the
                ' abort flag is set.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try
        End With
    End Sub

    ''' <summary>
    ''' Exceptions thrown here are not caught in this method and go to the caller. The Finally block
    ''' still restores event handling.
    ''' </summary>
    Public Sub RefreshMainFilters()
        With _cfg.Fields
            ' Event suppression stays on while control values are set and combo boxes are
            ' reinitialised.
            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
            Try

            ' On first load every filter is cleared. Later calls keep whatever the user selected.
            If Not _cfg.IsInitialised Then
                .StockLocationNameFilterTextBox.Value = Nothing
                .AssetTypeIDFilterComboBox.SelectedValue = Nothing
                .LocationIDFilterComboBox.SelectedValue = Nothing
                .ParentStockLocationStockLocationIDFilterComboBox.SelectedValue = Nothing
                .ConsignmentClientIDFilterComboBox.SelectedValue = Nothing

                .HasMixedStatusFilterCheckBox.IsChecked = False
                .HasAssetFilterCheckBox.IsChecked = False
                .IsAllDestructionApprovedFilterCheckBox.IsChecked = False
                .IsAllDispatchApprovedFilterCheckBox.IsChecked = False
            End If

            FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = DataLayer.AssetType_SimpleList.Get(Nothing, Nothing)
            If Not FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM)
            .AssetTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.AssetType_SimpleList.Fields.ASSETTYPEID, GALROREN.Common.DAL.Silos.AssetType_SimpleList.Fields.ASSETTYPENAME)

            FILTER_PANEL_DATA.LocationID_CACHEITEM = DataLayer.Location.Get()
            If Not FILTER_PANEL_DATA.LocationID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.LocationID_CACHEITEM)
            .LocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.LocationID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.Location.Fields.LOCATIONID, GALROREN.Common.DAL.Silos.Location.Fields.LOCATIONNAME)
            If Not _cfg.IsInitialised Then
                ' Without a spawn call value, the location comes from the auto-populate helper.
                ' The final selection is then written back to the helper so that it carries
                ' forward.
                If Not _cfg.SpawnParameters.HasSpawnCallValue Then .LocationIDFilterComboBox.SelectedValue = FilterAutoPopulateHelper.LocationID
                FilterAutoPopulateHelper.LocationID = .LocationIDFilterComboBox.SelectedValue
            End If

            FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM = DataLayer.Client_SimpleList.Get(Nothing)
            If Not FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM)
            .ConsignmentClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.Client_SimpleList.Fields.CLIENTID, GALROREN.Common.DAL.Silos.Client_SimpleList.Fields.CLIENTNAME)
            ' Default filter state when the screen is not spawned with a call value: the has-asset
            ' box is ticked and both approval boxes are unticked.
            If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then .HasAssetFilterCheckBox.IsChecked = True
            If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then .IsAllDestructionApprovedFilterCheckBox.IsChecked = False
            If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then .IsAllDispatchApprovedFilterCheckBox.IsChecked = False

            ' The parent stock location list depends on the chosen location. With no location
            ' selected, that combo box is cleared and only made visible, not enabled.
            If .LocationIDFilterComboBox.SelectedValue IsNot Nothing Then
                FILTER_PANEL_DATA.ParentStockLocationStockLocationID_CACHEITEM = APSV.DataLayer.StockLocation_StockLocationList.Get(False, .LocationIDFilterComboBox.SelectedValue)
                If Not FILTER_PANEL_DATA.ParentStockLocationStockLocationID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ParentStockLocationStockLocationID_CACHEITEM)
                .ParentStockLocationStockLocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ParentStockLocationStockLocationID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.StockLocation_StockLocationList.Fields.STOCKLOCATIONID, GALROREN.Common.DAL.Silos.StockLocation_StockLocationList.Fields.STOCKLOCATIONNAME)
                .ParentStockLocationStockLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled
            Else
                .ParentStockLocationStockLocationIDFilterComboBox.SelectedValue = Nothing
                .ParentStockLocationStockLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Visible
            End If

            Finally
                RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
            End Try

            ' This is checked after event suppression has ended, so the button reflects the final
            ' filter values.
            If _cfg.DataBinder.Filters_IsValid() Then
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
            Else
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Hidden
            End If
        End With
    End Sub


    ''' <summary>
    ''' Validity currently comes down to whether at least one filter is selected.
    ''' </summary>
    Public Function Filters_IsValid() As Boolean
        With _cfg.Fields
            If Filters_IsSelected() = False Then Return False
        End With
        Return True
    End Function
    ''' <summary>
    ''' Returns True at the first filter that differs from the empty state. The label is cleared
    ''' first so that a stale message disappears. The has-asset box counts as a filter only when it
    ''' is unticked. For example, with everything empty and has-asset ticked the result is False and
    ''' the message is shown, while unticking has-asset alone gives True.
    ''' </summary>
    Public Function Filters_IsSelected() As Boolean
        With _cfg.Fields
            .Filter_ValidationLabel.Caption = ""

            If .StockLocationNameFilterTextBox.Value IsNot Nothing Then Return True
            If .AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
            If .LocationIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
            If .ParentStockLocationStockLocationIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
            If .ConsignmentClientIDFilterComboBox.SelectedValue IsNot Nothing Then Return True

            If .HasMixedStatusFilterCheckBox.IsChecked = True Then Return True
            If Not .HasAssetFilterCheckBox.IsChecked Then Return True
            If .IsAllDestructionApprovedFilterCheckBox.IsChecked = True Then Return True
            If .IsAllDispatchApprovedFilterCheckBox.IsChecked = True Then Return True
            .Filter_ValidationLabel.Caption = "Please select at least one filter"
            Return False
        End With
    End Function

    ''' <summary>
    ''' Builds the report from the current filters. A CacheItemException clears the report and shows
    ''' its user message; any other exception propagates to the caller.
    ''' </summary>
    Public Sub ReportTab_BindReport()
        With _cfg.Fields
            Try
                .Report_TabReport = New Common.Reports.StockLocation_StockAnalysis.Excel.Report(.StockLocationNameFilterTextBox.Value, .AssetTypeIDFilterComboBox.SelectedValue, .LocationIDFilterComboBox.SelectedValue, .ParentStockLocationStockLocationIDFilterComboBox.SelectedValue, .ConsignmentClientIDFilterComboBox.SelectedValue, .HasMixedStatusFilterCheckBox.IsChecked, .HasAssetFilterCheckBox.IsChecked, .IsAllDestructionApprovedFilterCheckBox.IsChecked, .IsAllDispatchApprovedFilterCheckBox.IsChecked)
            Catch ex As CacheItemException
                .Report_TabReport = Nothing
                MessageBoxHelper.ShowOK(ex.UserErrorMessage)
            End Try
        End With
    End Sub

End Class
End Namespace
