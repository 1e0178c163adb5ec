' Builds the dispatch order list screen: it fills the filter controls and their lookup lists,
' checks filter ranges, and reloads the grid from the data layer using the current filter values.
' Refresh_Grid reads every filter control and fetches a table. It then appends bookkeeping columns
' and merges any pending error rows held on the grid back into the fresh data before rebinding.
' RefreshMainFilters turns event suppression on while it assigns filter values, so those
' assignments do not start a refresh, and ends by showing or hiding the filter button according to
' Filters_IsValid. Failures in Refresh_Grid are passed to the configuration's abort-and-close
' handling, and the main form is then told of a critical error.
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports GALROREN.Main.Screens.DispatchOrder.List.Fields

Namespace DispatchOrder.List
''' <summary>
''' Works only through the screen configuration it is given, reading the controls from its Fields
''' and its initialisation, spawn and abort state.
''' </summary>
Public Class DataBinder

    ''' <summary>
    ''' Shared by every method here, and each method reads it without a null check, so it must be
    ''' set before any method is called.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Property IsDirty As Boolean = False

    ''' <summary>
    ''' The configuration is stored as given, with nothing else set up here.
    ''' </summary>
    Public Sub New(configuration As Configuration)
        _cfg = configuration
    End Sub

#Region "Grid"
    Public Sub Refresh_Grid()

        ' Read outside the Try, so a failure at this point does not reach SetAbortAndClose.
        Dim f As Fields = _cfg.Fields

        Try

            ' The filter values are passed by position, so their order must match the parameter
            ' order of the data layer call. The checkbox values are read with .Value, which
            ' assumes each IsChecked holds a value; RefreshMainFilters sets them all to False on
            ' first load.
            Grid_DATA.CacheItem =
                APSV.DataLayer.DispatchOrder_List.Get(f.ClientPORefFilterTextBox.Value,
                                                      f.DispatchOrderNoFilterTextBox.Value,
                                                      f.DispatchToClientIDFilterComboBox.SelectedValue,
                                                      f.DispatchOrderTypeIDFilterComboBox.SelectedValue,
                                                      f.OrderDateFromFilterDatePicker.Value,
                                                      f.OrderDateToFilterDatePicker.Value,
                                                      f.ConsignmentClientIDFilterComboBox.SelectedValue,
                                                      f.FilterDispatchOrderStatusIDFilterComboBox.SelectedValue,
                                                      f.IsSpecifiedSerialNoFilterCheckBox.IsChecked.Value,
                                                      f.IsNotSpecifiedSerialNoFilterCheckBox.IsChecked.Value,
                                                      f.DispatchOrderPriorityIDFilterComboBox.SelectedValue,
                                                      f.IsRepatriationFilterCheckBox.IsChecked.Value,
                                                      f.OwnerClientIDFilterComboBox.SelectedValue,
                                                      f.HasNonZeroTransportCostDispatchLoadOrderFilterCheckBox.IsChecked.Value)

            ' A failed fetch is turned into a ScreenDataException so that the first Catch can
            ' forward its message, parameter text and user message.
            If (Not Grid_DATA.CacheItem.Success) Then
                Throw New ScreenDataException(Grid_DATA.CacheItem, False, False)
            End If

            ' This permission only takes effect when ApplyPermissionType runs after the rebind.
            f.Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Visible

            ' COLUMNS ADDED BY CODE
            Dim dt As DataTable = Grid_DATA.CacheItem.Data
            ' These five columns give every downloaded row the defaults valid, not deleted,
            ' unchanged, no error flag and empty error text. They must be added before the merge
            ' below, because error rows are copied by ItemArray and their values have to line up
            ' with this column layout.
            dt.Columns.Add(New DataColumn(Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
            dt.Columns.Add(New DataColumn(Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            dt.Columns.Add(New DataColumn(Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            dt.Columns.Add(New DataColumn(Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            dt.Columns.Add(New DataColumn(Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

            ' ADD BACK AFTER REFRESH ANY CHANGES ALREADY MADE
            If (f.Grid.ErrorData IsNot Nothing) Then

                ' REMOVE ERROR ROWS FROM THE DOWNLOADED DATA IF THAT ROW HAS A CORRESPONDING ERROR ROW
                Dim errorText As New List(Of String)
                ' Each pending error row is matched to the fresh data by DispatchOrderID. For
                ' example, an error row with ID 42 replaces the downloaded row 42 wholesale, which
                ' keeps the user's edits and error state. If 42 is no longer downloaded, it is
                ' listed for the message. A row with no ID is treated as new and inserted.
                For Each row As DataRow In f.Grid.ErrorData.Rows

                    ' Field(Of Integer?) returns Nothing for a DBNull ID, and a DBNull ID is what
                    ' sends a row to the new-row branch.
                    Dim PK_DispatchOrderID As Integer? = row.Field(Of Integer?)(Grid_Columns.DispatchOrderID.ColumnName)
                    If (PK_DispatchOrderID IsNot Nothing) Then

                        ' This is a linear scan of the downloaded rows for each error row. A
                        ' downloaded row whose ID is DBNull compares to Nothing and is never
                        ' selected. The query is deferred, so Any and result(0) each evaluate it,
                        ' and if the ID appears twice only the first match is used.
                        Dim result = From row2 As DataRow In dt.Rows
                                     Let row1 As DataRow = row2
                                     Where row1.Field(Of Integer?)(Grid_Columns.DispatchOrderID.ColumnName) = PK_DispatchOrderID
                                     Select row1

                        If (Not result.Any) Then
                            ' Each entry holds the ID column's name and the ID, then the error
                            ' text starting from its first asterisk.
                            Dim text = row.Field(Of String)(Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                            errorText.Add($"{Grid_Columns.DispatchOrderID.ColumnName}: {PK_DispatchOrderID}{vbCrLf}{text.Substring(text.IndexOf("*"c))}{vbCrLf}" & "")
                        Else
                            ' The row is overwritten in place through its index, so it keeps its
                            ' position in the downloaded order.
                            dt.Rows(dt.Rows.IndexOf(result(0))).ItemArray = row.ItemArray
                        End If
                    Else
                        ' COULD BE A NEW ROW
                        Dim newRow As DataRow = dt.NewRow()
                        ' The new row takes the error row's values, including its error flag and
                        ' text, before it is added to the table.
                        newRow.ItemArray = row.ItemArray
                        ' Inserting at index 0 puts unsaved rows at the top. Several new rows end
                        ' up in reverse order: if A comes before B in ErrorData, B is shown above
                        ' A.
                        dt.Rows.InsertAt(newRow, 0)

                    End If

                Next

                ' All orphaned errors are reported in a single message box rather than one box per
                ' row.
                If (errorText.Count > 0) Then
                    MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}" &
                                $"Rows affected:{vbCrLf}{vbCrLf}{String.Join(vbCrLf, errorText.ToArray)}", False)
                End If

                ' The error button column can be edited only if at least one error row reached the
                ' grid, new rows included. For example, 3 error rows with 1 orphaned gives 3 > 1,
                ' so CanEdit. With all 3 orphaned, 3 > 3 is false, so None.
                If (f.Grid.ErrorData.Rows.Count > errorText.Count) Then
                    Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.CanEdit

                Else
                    Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None

                End If

                ' mark the GRID as being IsDirty = True
                f.Grid.IsDirty = True

            Else
                ' With no pending errors there is nothing to show, so the error button column is
                ' switched off and the grid is marked clean.
                Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.None

                ' mark the GRID as being IsDirty = False
                f.Grid.IsDirty = False

            End If

            ' execute the refresh
            f.Grid.ErrorData = Nothing
            ' ErrorData was cleared just above because its rows are now part of dt; left in place,
            ' the next refresh would merge them a second time.
            f.Grid.RefreshGrid(dt, Nothing)

            ' Applied after the rebind so that the Visible setting made earlier and the error
            ' button permission take effect on the new grid.
            f.Grid.ControlPermissions.ApplyPermissionType()

        Catch ex As ScreenDataException
            ' Screen data failures forward the details carried by the exception, while the general
            ' Catch below passes Nothing for them.
            _cfg.SetAbortAndClose(ex,
                                  ex.Message,
                                  ex.ParameterText,
                                  ex.UserErrorMessage,
                                  Nothing,
                                  "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\DispatchOrder\DispatchOrder.List\DataBinder.vb",
                                  "Refresh_Grid")

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex,
                                  Nothing,
                                  Nothing,
                                  Nothing,
                                  Nothing,
                                  "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\DispatchOrder\DispatchOrder.List\DataBinder.vb",
                                  "Refresh_Grid")

        Finally
            ' Runs whether or not an exception occurred; the main form is told of a critical error
            ' only when the configuration reports an abort.
            If (_cfg.IsAbortAndClose) Then
                MainForm.ScreenCriticalError(_cfg)
            End If

        End Try

    End Sub

#End Region

#Region "Filters"

    ''' <summary>
    ''' Has no Try, so a ScreenDataException from a failed lookup fetch goes to the caller. The
    ''' lookup lists are reloaded on every call, while selected values are set only before the
    ''' configuration is initialised.
    ''' </summary>
    Public Sub RefreshMainFilters()

        Dim f As Fields = _cfg.Fields

        WFSV.IsSuppressEvents = True ' SUPPRESS FILTER TRIGGERED REFRESH BEFORE FILLING IN FILTER CONTROL VALUES FROM CODE

        ' FILTER CONTROL INITIAL VALUES
        If (Not _cfg.IsInitialised) Then
            ' On first load every filter is cleared. Later calls keep whatever the user has
            ' chosen, and the blocks below may replace some of these values with spawn parameters.
            f.FilterDispatchOrderStatusIDFilterComboBox.SelectedValue = Nothing
            f.DispatchOrderNoFilterTextBox.Value = Nothing
            f.DispatchOrderPriorityIDFilterComboBox.SelectedValue = Nothing
            f.DispatchOrderTypeIDFilterComboBox.SelectedValue = Nothing
            f.IsSpecifiedSerialNoFilterCheckBox.IsChecked = False
            f.IsNotSpecifiedSerialNoFilterCheckBox.IsChecked = False
            f.ConsignmentClientIDFilterComboBox.SelectedValue = Nothing
            f.OwnerClientIDFilterComboBox.SelectedValue = Nothing
            f.DispatchToClientIDFilterComboBox.SelectedValue = Nothing
            f.ClientPORefFilterTextBox.Value = Nothing
            f.IsRepatriationFilterCheckBox.IsChecked = False
            f.HasNonZeroTransportCostDispatchLoadOrderFilterCheckBox.IsChecked = False
            f.OrderDateFromFilterDatePicker.Value = Nothing
            f.OrderDateToFilterDatePicker.Value = Nothing
        End If

        ' FILTER COMBOBOX VALUES
        FILTER_PANEL_DATA.FilterDispatchOrderStatusID_CACHEITEM = APSV.DataLayer.DispatchOrderStatus.Get()
        ' Each lookup result is stored in FILTER_PANEL_DATA and checked for success before its
        ' control is bound, so a combo box is never bound to a failed result.
        If (Not FILTER_PANEL_DATA.FilterDispatchOrderStatusID_CACHEITEM.Success) Then
            Throw New ScreenDataException(FILTER_PANEL_DATA.FilterDispatchOrderStatusID_CACHEITEM, False, False)
        End If
        ' Binds the table using the status ID as the value and the status name as the text shown.
        f.FilterDispatchOrderStatusIDFilterComboBox.Initialize(FILTER_PANEL_DATA.FilterDispatchOrderStatusID_CACHEITEM.Data,
                                                               DispatchOrderStatus.Fields.DISPATCHORDERSTATUSID,
                                                               DispatchOrderStatus.Fields.DISPATCHORDERSTATUSNAME)
        ' On first load the status filter is set to -1 when the screen is opened without spawn
        ' values, and to the spawned status otherwise.
        If (Not _cfg.IsInitialised) Then
            If (Not _cfg.SpawnParameters.HasSpawnCallValue) Then
                f.FilterDispatchOrderStatusIDFilterComboBox.SelectedValue = -1
            End If
            If (_cfg.SpawnParameters.HasSpawnCallValue) Then
                f.FilterDispatchOrderStatusIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.FilterDispatchOrderStatusID
            End If
        End If

        ' FILTER COMBOBOX VALUES
        FILTER_PANEL_DATA.DispatchOrderPriorityID_CACHEITEM = APSV.DataLayer.DispatchOrderPriority.Get()
        If (Not FILTER_PANEL_DATA.DispatchOrderPriorityID_CACHEITEM.Success) Then
            Throw New ScreenDataException(FILTER_PANEL_DATA.DispatchOrderPriorityID_CACHEITEM, False, False)
        End If
        ' Priority and type only reload their lists; their selection stays at the Nothing set on
        ' first load.
        f.DispatchOrderPriorityIDFilterComboBox.Initialize(FILTER_PANEL_DATA.DispatchOrderPriorityID_CACHEITEM.Data,
                                                           DispatchOrderPriority.Fields.DISPATCHORDERPRIORITYID,
                                                           DispatchOrderPriority.Fields.PRIORITYNAME)

        ' FILTER COMBOBOX VALUES
        FILTER_PANEL_DATA.DispatchOrderTypeID_CACHEITEM = APSV.DataLayer.DispatchOrderType.Get()
        If (Not FILTER_PANEL_DATA.DispatchOrderTypeID_CACHEITEM.Success) Then
            Throw New ScreenDataException(FILTER_PANEL_DATA.DispatchOrderTypeID_CACHEITEM, False, False)
        End If
        f.DispatchOrderTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.DispatchOrderTypeID_CACHEITEM.Data,
                                                       DispatchOrderType.Fields.DISPATCHORDERTYPEID,
                                                       DispatchOrderType.Fields.DISPATCHORDERTYPENAME)

        ' FILTER CHECKBOX INITIAL VALUES
        If (Not _cfg.IsInitialised) Then
            If (Not _cfg.SpawnParameters.HasSpawnCallValue) Then
                f.IsSpecifiedSerialNoFilterCheckBox.IsChecked = False
            End If
        End If

        ' FILTER CHECKBOX INITIAL VALUES
        If (Not _cfg.IsInitialised) Then
            If (Not _cfg.SpawnParameters.HasSpawnCallValue) Then
                f.IsNotSpecifiedSerialNoFilterCheckBox.IsChecked = False
            End If
        End If

        ' FILTER COMBOBOX VALUES
        FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM = APSV.DataLayer.Client_SimpleList.[Get](Nothing, False, False, False, False, True, False, False, False, Nothing)
        ' The consignment list is requested with its sixth argument True, while the dispatch-to
        ' list further down passes all these flags False; both bind CLIENTID as the value and
        ' CLIENTNAME as the text.
        If (Not FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM.Success) Then
            Throw New ScreenDataException(FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM, False, False)
        End If
        f.ConsignmentClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM.Data,
                                                       Client_SimpleList.Fields.CLIENTID,
                                                       Client_SimpleList.Fields.CLIENTNAME)
        If (Not _cfg.IsInitialised) Then
            If (_cfg.SpawnParameters.HasSpawnCallValue) Then
                ' A spawned consignment client is applied only on first load; otherwise the
                ' selection stays at Nothing or at the user's choice.
                f.ConsignmentClientIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.ConsignmentClientID
            End If
        End If

        ' FILTER COMBOBOX VALUES
        FILTER_PANEL_DATA.OwnerClientID_CACHEITEM = APSV.DataLayer.Client_OwnerList.[Get](False, True, Nothing, Nothing)
        ' The owner list comes from a separate client query but binds the same ID and name
        ' columns.
        If (Not FILTER_PANEL_DATA.OwnerClientID_CACHEITEM.Success) Then
            Throw New ScreenDataException(FILTER_PANEL_DATA.OwnerClientID_CACHEITEM, False, False)
        End If
        f.OwnerClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.OwnerClientID_CACHEITEM.Data,
                                                 Client_OwnerList.Fields.CLIENTID,
                                                 Client_OwnerList.Fields.CLIENTNAME)
        If (Not _cfg.IsInitialised) Then
            If (_cfg.SpawnParameters.HasSpawnCallValue) Then
                ' A spawned owner is applied only on first load.
                f.OwnerClientIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.OwnerClientID
            End If
        End If

        ' FILTER COMBOBOX VALUES
        FILTER_PANEL_DATA.DispatchToClientID_CACHEITEM = APSV.DataLayer.Client_SimpleList.[Get](Nothing, False, False, False, False, False, False, False, False, Nothing)
        If (Not FILTER_PANEL_DATA.DispatchToClientID_CACHEITEM.Success) Then
            Throw New ScreenDataException(FILTER_PANEL_DATA.DispatchToClientID_CACHEITEM, False, False)
        End If
        f.DispatchToClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.DispatchToClientID_CACHEITEM.Data,
                                                      Client_SimpleList.Fields.CLIENTID,
                                                      Client_SimpleList.Fields.CLIENTNAME)
        If (Not _cfg.IsInitialised) Then
            If (_cfg.SpawnParameters.HasSpawnCallValue) Then
                ' A spawned dispatch-to client is applied only on first load.
                f.DispatchToClientIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.DispatchToClientID
            End If
        End If

        ' FILTER CHECKBOX INITIAL VALUES
        If (Not _cfg.IsInitialised) Then
            ' Repatriation starts as False, or as the spawned value when the screen is opened with
            ' spawn values.
            If (Not _cfg.SpawnParameters.HasSpawnCallValue) Then
                f.IsRepatriationFilterCheckBox.IsChecked = False
            End If
            If (_cfg.SpawnParameters.HasSpawnCallValue) Then
                f.IsRepatriationFilterCheckBox.IsChecked = _cfg.SpawnParameters.IsRepatriation
            End If
        End If

        ' FILTER CHECKBOX INITIAL VALUES
        If (Not _cfg.IsInitialised) Then
            If (Not _cfg.SpawnParameters.HasSpawnCallValue) Then
                f.HasNonZeroTransportCostDispatchLoadOrderFilterCheckBox.IsChecked = False
            End If
        End If

        WFSV.IsSuppressEvents = False ' STOP FILTER TRIGGERED REFRESH EVENT

        ' Reached through the configuration's DataBinder rather than this instance directly. The
        ' filter button can be executed while the filters are valid and is hidden otherwise.
        If (_cfg.DataBinder.Filters_IsValid) Then
            f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Execute
        Else
            f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
        End If

        ' This only drops the local reference; the controls keep their values.
        f = Nothing

    End Sub

    ' FILTER VALIDATION
    Public Function Filters_IsValid() As Boolean

        ' relevant fields
        Dim f As Fields = _cfg.Fields

        ' get the invalid RANGES
        If (f.DispatchOrderNoFilterTextBox.Value IsNot Nothing AndAlso f.DispatchOrderNoFilterTextBox.Value < f.DispatchOrderNoFilterTextBox.MinValue) Then Return False
        ' Each filled value is checked against its own control's MinValue and MaxValue, and an
        ' empty value always passes. For example, if MinValue were 1, a DispatchOrderNo of 0 would
        ' return False. The From and To dates are not compared with each other.
        If (f.DispatchOrderNoFilterTextBox.Value IsNot Nothing AndAlso f.DispatchOrderNoFilterTextBox.Value > f.DispatchOrderNoFilterTextBox.MaxValue) Then Return False
        If (f.OrderDateFromFilterDatePicker.Value IsNot Nothing AndAlso f.OrderDateFromFilterDatePicker.Value < f.OrderDateFromFilterDatePicker.MinValue) Then Return False
        If (f.OrderDateFromFilterDatePicker.Value IsNot Nothing AndAlso f.OrderDateFromFilterDatePicker.Value > f.OrderDateFromFilterDatePicker.MaxValue) Then Return False
        If (f.OrderDateToFilterDatePicker.Value IsNot Nothing AndAlso f.OrderDateToFilterDatePicker.Value < f.OrderDateToFilterDatePicker.MinValue) Then Return False
        If (f.OrderDateToFilterDatePicker.Value IsNot Nothing AndAlso f.OrderDateToFilterDatePicker.Value > f.OrderDateToFilterDatePicker.MaxValue) Then Return False

        ' Reached when all six range checks have passed or were skipped for empty values.
        Return True

    End Function

#End Region

#Region "Grid Save"

#End Region

End Class
End Namespace
