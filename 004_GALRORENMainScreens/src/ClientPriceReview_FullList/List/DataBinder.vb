' Loads the client price review list screen and binds it to its grid. RefreshMainFilters fills the
' client and status filter combo boxes from the data layer while events are suppressed, then shows
' or hides the filter button using Filters_IsValid. Refresh_Grid queries the list with the six
' filter values and appends bookkeeping columns. It then merges back any error rows the grid kept
' from an earlier operation and rebinds the grid. All shared state is reached through the
' Configuration given to the constructor, and the grid's error data is cleared after each refresh.
Namespace ClientPriceReview_FullList.List

  Public Class DataBinder

    Private ReadOnly _cfg As Configuration

    Public Property IsDirty As Boolean = False

    Public Sub New(ByVal configuration As Configuration)
      _cfg = configuration
    End Sub

    Public Sub Refresh_Grid()
      With _cfg.Fields
        Try
          ' The six filter values are passed in this order. A failed load is detected through the
          ' cache item's Success flag just below and turned into a ScreenDataException, which the
          ' first Catch handles.
          Grid_DATA.CacheItem = Common.Helpers.APSV.DataLayer.ClientPriceReview_FullList.Get(
            .LastPriceReviewFromDateFilterDatePicker.Value,
            .LastPriceReviewToDateFilterDatePicker.Value,
            .NextPriceReviewDueFromDateFilterDatePicker.Value,
            .NextPriceReviewDueToDateFilterDatePicker.Value,
            .ClientIDFilterComboBox.SelectedValue,
            .FilterClientPriceReviewStatusIDFilterComboBox.SelectedValue)

          If Not Grid_DATA.CacheItem.Success Then Throw New Common.Structures.ScreenDataException(Grid_DATA.CacheItem)
          ' Only sets the permission; it takes effect when ApplyPermissionType runs after the grid
          ' is rebound.
          .Grid.ControlPermissions.RuntimePermissionType = Security.PermissionType.Read

          Dim results_data As DataTable = Grid_DATA.CacheItem.Data
          ' Each fetched row starts valid, not deleted, unchanged and error free through these
          ' defaults. Error rows are later copied in by ItemArray, which is positional, so this
          ' column layout must line up with the grid's error table.
          results_data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
          results_data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          results_data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          results_data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          results_data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

          ' Rows that failed earlier are laid back over the fresh data so their errors stay
          ' visible.
          If .Grid.ErrorData IsNot Nothing Then
            Dim abCouldNotRefresh As New List(Of String)
            For Each errorRow As DataRow In .Grid.ErrorData.Rows
              Dim clientId = errorRow.Field(Of Integer?)(Fields.Grid_Columns.ClientID.ColumnName)

              ' A row with a ClientID replaces the fresh row for that client, or is reported if
              ' that client is no longer returned. A row without one is inserted as a new row.
              If clientId.HasValue Then
                Dim resultDataRows = From row As Data.DataRow In results_data.Rows() Where row.Field(Of Integer?)(Fields.Grid_Columns.ClientID.ColumnName) = clientId Select row
                If Not resultDataRows.Any Then
                  Dim errorText = errorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                  ' Builds a report line for an error row whose client no longer appears in the
                  ' results. Only the error text from its first '*' onwards is kept.
                  abCouldNotRefresh.Add(String.Format("{0}: {1}{2}{3}", Fields.Grid_Columns.ClientID.ColumnName, clientId, vbNewLine, errorText.Substring(errorText.IndexOf("*"c)) & vbNewLine & ""))
                Else
                  ' Overwrites every value of the first matching fresh row, error columns
                  ' included, with the error row's values.
                  results_data.Rows(results_data.Rows.IndexOf(resultDataRows(0))).ItemArray = errorRow.ItemArray
                End If
              Else
                Dim newRow = results_data.NewRow
                newRow.ItemArray = errorRow.ItemArray
                ' Inserted at index 0, so rows without a ClientID show at the top of the grid.
                results_data.Rows.InsertAt(newRow, 0)
              End If
            Next

            If abCouldNotRefresh.Count > 0 Then
              WinForms.Helpers.MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine}{vbNewLine}Rows affected:{vbNewLine}{vbNewLine}{String.Join(vbNewLine, abCouldNotRefresh.ToArray)}")
            End If

            ' The error button is enabled if at least one error row landed on the grid. For
            ' example, 3 error rows with 1 unplaced gives 3 > 1, so it is enabled. With 2 rows and
            ' both unplaced, 2 > 2 is false, so it is hidden.
            If .Grid.ErrorData.Rows.Count > abCouldNotRefresh.Count Then
              Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Enable
            Else
              Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Hide
            End If

            ' The grid now holds unsaved error rows, so it is marked dirty; with no error data it
            ' is reset to clean.
            .Grid.IsDirty = True
          Else
            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Hide
            .Grid.IsDirty = False
          End If
          ' Cleared so the next refresh does not merge the same errors again.
          .Grid.ErrorData = Nothing

          .Grid.RefreshGrid(results_data, Nothing)
          .Grid.ControlPermissions.ApplyPermissionType()
        Catch ex As Common.Structures.ScreenDataException
          ' Exit Sub still lets the Finally block run.
          _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing) : Exit Sub
        Catch ex As Exception
          _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing) : Exit Sub
        Finally
          ' Runs on every path, so any abort flagged in either Catch reaches the critical error
          ' handler.
          If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
      End With
    End Sub

    Public Sub RefreshMainFilters()
      With _cfg.Fields
        ' Suppresses events while the combo boxes are cleared and re-initialised, so change
        ' handlers do not react to these assignments.
        Settings.WFSV.IsSuppressEvents = True

        ' Filters are cleared only before the screen is initialised; later calls keep the user's
        ' choices. The combo lists below are reloaded on every call.
        If Not _cfg.IsInitialised Then
          .ClientIDFilterComboBox.SelectedValue = Nothing
          .FilterClientPriceReviewStatusIDFilterComboBox.SelectedValue = Nothing
          .LastPriceReviewFromDateFilterDatePicker.Value = Nothing
          .LastPriceReviewToDateFilterDatePicker.Value = Nothing
          .NextPriceReviewDueFromDateFilterDatePicker.Value = Nothing
          .NextPriceReviewDueToDateFilterDatePicker.Value = Nothing
        End If

        FILTER_PANEL_DATA.ClientID_CACHEITEM = Common.Helpers.APSV.DataLayer.Client_SimpleList.Get(Nothing, False, False, False, False, False, False, False, True, Nothing)
        ' This method has no Catch, so the exception goes to the caller.
        If Not FILTER_PANEL_DATA.ClientID_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ClientID_CACHEITEM)
        .ClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ClientID_CACHEITEM.Data,
                                           Common.DAL.Silos.Client_SimpleList.Fields.CLIENTID,
                                           Common.DAL.Silos.Client_SimpleList.Fields.CLIENTNAME)
        FILTER_PANEL_DATA.FilterClientPriceReviewStatusID_CACHEITEM = Common.Helpers.APSV.DataLayer.ClientPriceReviewStatus.Get
        If Not FILTER_PANEL_DATA.FilterClientPriceReviewStatusID_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.FilterClientPriceReviewStatusID_CACHEITEM)
        .FilterClientPriceReviewStatusIDFilterComboBox.Initialize(FILTER_PANEL_DATA.FilterClientPriceReviewStatusID_CACHEITEM.Data,
                                                                 Common.DAL.Silos.ClientPriceReviewStatus.Fields.CLIENTPRICEREVIEWSTATUSID,
                                                                 Common.DAL.Silos.ClientPriceReviewStatus.Fields.CLIENTPRICEREVIEWSTATUSNAME)
        ' The status filter gets a default of -1 only on the first load, and only when the screen
        ' was not opened with a spawn call value.
        If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then .FilterClientPriceReviewStatusIDFilterComboBox.SelectedValue = -1


        WinForms.Settings.WFSV.IsSuppressEvents = False

        ' The filter button is shown only while every date filter lies within its picker's range.
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Read
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Hide
        End If
      End With
    End Sub

    ''' <summary>
    ''' Returns False at the first date that lies outside its own picker's MinValue or MaxValue.
    ''' Empty pickers pass. A from date later than its matching to date is not checked and still
    ''' passes.
    ''' </summary>
    Public Function Filters_IsValid() As Boolean
      With _cfg.Fields
        If .LastPriceReviewFromDateFilterDatePicker.Value.HasValue AndAlso .LastPriceReviewFromDateFilterDatePicker.Value < .LastPriceReviewFromDateFilterDatePicker.MinValue Then Return False
        If .LastPriceReviewFromDateFilterDatePicker.Value.HasValue AndAlso .LastPriceReviewFromDateFilterDatePicker.Value > .LastPriceReviewFromDateFilterDatePicker.MaxValue Then Return False
        If .LastPriceReviewToDateFilterDatePicker.Value.HasValue AndAlso .LastPriceReviewToDateFilterDatePicker.Value < .LastPriceReviewToDateFilterDatePicker.MinValue Then Return False
        If .LastPriceReviewToDateFilterDatePicker.Value.HasValue AndAlso .LastPriceReviewToDateFilterDatePicker.Value > .LastPriceReviewToDateFilterDatePicker.MaxValue Then Return False
        If .NextPriceReviewDueFromDateFilterDatePicker.Value.HasValue AndAlso .NextPriceReviewDueFromDateFilterDatePicker.Value < .NextPriceReviewDueFromDateFilterDatePicker.MinValue Then Return False
        If .NextPriceReviewDueFromDateFilterDatePicker.Value.HasValue AndAlso .NextPriceReviewDueFromDateFilterDatePicker.Value > .NextPriceReviewDueFromDateFilterDatePicker.MaxValue Then Return False
        If .NextPriceReviewDueToDateFilterDatePicker.Value.HasValue AndAlso .NextPriceReviewDueToDateFilterDatePicker.Value < .NextPriceReviewDueToDateFilterDatePicker.MinValue Then Return False
        If .NextPriceReviewDueToDateFilterDatePicker.Value.HasValue AndAlso .NextPriceReviewDueToDateFilterDatePicker.Value > .NextPriceReviewDueToDateFilterDatePicker.MaxValue Then Return False
      End With
      Return True
    End Function

  End Class

End Namespace
