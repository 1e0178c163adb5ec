Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL
Imports GALROREN.Common.CacheItem
Imports GALROREN.Common.CacheItemSet
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Utils
#If FRAMEWORK=".NETFramework,Version=v4.7.2" Then
#Else
Imports Telerik.WinControls.UI
#End If
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings

Namespace ReportFile.List

  ''' <summary>
  ''' Binds the report file list screen: loads the filter choices, checks the filters and fills the
  ''' grid, placing saved row errors back on their rows.
  ''' </summary>
  Public Class DataBinder

    Private ReadOnly _cfg As Configuration

    Public Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)

      _cfg = configuration

    End Sub

    ''' <summary>
    ''' Any failure, including a failed cache item, ends in SetAbortAndClose, and the Finally block
    ''' then raises a critical screen error.
    ''' </summary>
    Public Sub Refresh_Grid()

      Dim fields As Fields = _cfg.Fields

      Try

        'Get the cache item.
        Grid_DATA.CacheItem = APSV.DataLayer.ReportFile.Get(
                       fields.ClientIDFilterComboBox.SelectedValue,
                       fields.ReportTypeIDFilterComboBox.SelectedValue,
                       fields.IsMonthFilterCheckBox.IsChecked.Value,
                       fields.IsWeekFilterCheckBox.IsChecked.Value,
                       fields.IsActiveFilterCheckBox.IsChecked.Value,
                       fields.DateFromFilterDatePicker.Value,
                       fields.DateToFilterDatePicker.Value
                       )

        'Cache item failed. Abort.
        If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem)

        'Force apply permissions to refer the latest state list to refresh the grid readonly status.
        fields.Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly

        'Get a reference to the unfiltered grid table and add the substitute overlay columns.
        Dim unfiltered_grid_table As DataTable = Grid_DATA.CacheItem.Data
        ' These columns must be added before the error rows are placed, because the ItemArray
        ' copies below rely on the error table having the same columns in the same order. Rows
        ' already loaded take each column's DefaultValue.
        unfiltered_grid_table.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName _
                                                         , GetType(Boolean)) With {.DefaultValue = True})
        unfiltered_grid_table.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName _
                                                         , GetType(Boolean)) With {.DefaultValue = False})
        unfiltered_grid_table.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName _
                                                         , GetType(Boolean)) With {.DefaultValue = False})
        unfiltered_grid_table.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName _
                                                         , GetType(Boolean)) With {.DefaultValue = False})
        unfiltered_grid_table.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName _
                                                         , GetType(String)) With {.DefaultValue = ""})

        'De-serialise to see if any screen validation errors exist on the object.
        If fields.Grid.ErrorData IsNot Nothing Then

          'A de-serialiser error object exists. Try to reconcile the error data to the grid rows.
          Dim errors_not_shown As New List(Of String)
          ' An error row with a ReportFileID updates the matching grid row. An error row with no
          ' ID is a new row and is inserted instead.
          For Each error_row As DataRow In fields.Grid.ErrorData.Rows
            'Step 1 - grab the row's values out for finding easiness.
            Dim row_ID As Integer? = error_row.Field(Of Integer?)(Fields.Grid_Columns.ReportFileID.ColumnName)
            Dim error_text_value As String = error_row.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)

            'Step 2 - reconcile the row objects to the grid based on primary keys values.
            If row_ID IsNot Nothing Then
              'Reconcile ID based rows (Combo Boxes).
              Dim id_rows = From row In unfiltered_grid_table.Rows
                            Let f_row As DataRow = CType(row, DataRow)
                            Where f_row.Field(Of Integer?)(Fields.Grid_Columns.ReportFileID.ColumnName) = row_ID
                            Select row

              'The results give no result - cannot find the row to populate. 
              If Not id_rows.Any Then
                ' Only the text from the first "*" onward is shown, so the error text is expected
                ' to contain one.
                errors_not_shown.Add($"{Fields.Grid_Columns.ReportFileID.ColumnName}: {row_ID}{vbNewLine}{error_text_value.Substring(error_text_value.IndexOf("*"c))}{vbNewLine}" & "")
                ' An unplaced error leaves the grid unchanged and is only reported in the message
                ' below.
                Continue For

              End If

              'Validation passed. Update the existing row with the values from the Error table row.
              unfiltered_grid_table.Rows(unfiltered_grid_table.Rows.IndexOf(id_rows(0))).ItemArray = error_row.ItemArray


            Else
              'Insert an new row row. This is a new row data to be added to the grid.
              Dim new_row As DataRow = unfiltered_grid_table.NewRow()
              ' A whole-row copy, so the column layouts of the two tables must match.
              new_row.ItemArray = error_row.ItemArray
              ' New rows are inserted at the top, ahead of the loaded rows.
              unfiltered_grid_table.Rows.InsertAt(new_row, 0)

            End If

          Next

          'Output any unmapped errors to the user.
          If errors_not_shown.Count > 0 Then
            MessageBoxHelper.ShowOK(
              $"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}" _
              & $"Rows affected:{vbNewLine & vbNewLine}{String.Join(vbNewLine, errors_not_shown.ToArray)}"
              )

          End If

          'If not all rows have errors, we need to enable the error confirm button.
          If fields.Grid.ErrorData.Rows.Count > errors_not_shown.Count Then
            ' Enabled when at least one error was placed, and new rows count as placed. With 3
            ' error rows and 1 unplaced, 3 > 1 enables the button. With all 3 unplaced, it is
            ' hidden.
            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
          Else
            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
          End If

          'Mark as dirty.
          fields.Grid.IsDirty = True

        Else
          ' No saved errors means nothing to confirm and nothing unsaved.
          Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
          fields.Grid.IsDirty = False
        End If

        'Clear after use.
        fields.Grid.ErrorData = Nothing

        ' ErrorData was cleared above, so a later refresh will not place the same errors again.
        fields.Grid.RefreshGrid(unfiltered_grid_table, Nothing)

        'Apply the allowed permissions for the row.
        fields.Grid.ControlPermissions.ApplyPermissionType()


      Catch sdex As ScreenDataException
        _cfg.SetAbortAndClose(sdex, sdex.UserErrorMessage, sdex.ParameterText)

      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)

      Finally

        If _cfg.IsAbortAndClose Then
          ' Runs only when one of the Catch blocks has set the abort flag.
          MainForm.ScreenCriticalError(_cfg)
        End If

      End Try


    End Sub

    ''' <summary>
    ''' Fills both combo boxes and sets filter defaults while events are suppressed, then sets the
    ''' filter button state.
    ''' </summary>
    Public Sub RefreshMainFilters()

      Dim fields As Fields = _cfg.Fields

      'Run a mass suppress of all events since we are binding the data from a startup context and there are many subs that would otherwise fire (endlessly).
      'This also prevents us running unnecessary binds and functionality whilst we *programatically* change the control values.
      WFSV.IsSuppressEvents = True

      'Initialise the form controls to default values.
      If Not _cfg.IsInitialised Then

        'Layout-Initialisation Section
        fields.DateFromFilterDatePicker.Value = Nothing
        ' On first initialisation every filter is cleared before the defaults below are applied.
        fields.DateToFilterDatePicker.Value = Nothing

        'Set the combo boxes to nothing selected.
        fields.ClientIDFilterComboBox.SelectedValue = Nothing
        fields.ReportTypeIDFilterComboBox.SelectedValue = Nothing
        fields.IsMonthFilterCheckBox.IsChecked = False
        fields.IsWeekFilterCheckBox.IsChecked = False
        fields.IsActiveFilterCheckBox.IsChecked = False

      End If

      'Set default value defaults.
      If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then
        ' First day of the current month, minus three months. If the system date is day 17, it
        ' moves back 16 days to day 1 and then back three months. If SysDate is Nothing, the value
        ' stays Nothing and the filters are invalid.
        fields.DateFromFilterDatePicker.Value = APSV.SysDate?.AddDays(CDbl((APSV.SysDate?.Day - 1) * -1)).AddMonths(-3)

      End If

      ' The defaults apply only on first initialisation and only when the screen was not spawned
      ' with call values.
      If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then
        fields.DateToFilterDatePicker.Value = APSV.SysDate

      End If

      'Load values.
      'Get the data for load.
      FILTER_PANEL_DATA.ClientID_CACHEITEM = APSV.DataLayer.Client_SimpleList.Get(Nothing, False, False, False, False, False, False, False, False, Nothing)

      'Cache item failed. Abort.
      If Not FILTER_PANEL_DATA.ClientID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ClientID_CACHEITEM, False, False)

      ' The data source is loaded on every call, even after initialisation, and events are still
      ' suppressed here.
      fields.ClientIDFilterComboBox.Initialize(
                     FILTER_PANEL_DATA.ClientID_CACHEITEM.Data,
                     DAL.Silos.Client_SimpleList.Fields.CLIENTID,
                     DAL.Silos.Client_SimpleList.Fields.CLIENTNAME
                     )

      'Get the data for load.
      FILTER_PANEL_DATA.ReportTypeID_CACHEITEM = APSV.DataLayer.ReportType.Get(Nothing)

      'Cache item failed. Abort.
      If Not FILTER_PANEL_DATA.ReportTypeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ReportTypeID_CACHEITEM, False, False)

      fields.ReportTypeIDFilterComboBox.Initialize(
                     FILTER_PANEL_DATA.ReportTypeID_CACHEITEM.Data,
                     DAL.Silos.ReportType.Fields.REPORTTYPEID,
                     DAL.Silos.ReportType.Fields.REPORTTYPENAME
                     )

      If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then
        fields.IsMonthFilterCheckBox.IsChecked = True

      End If

      If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then
        fields.IsWeekFilterCheckBox.IsChecked = False

      End If

      If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then
        fields.IsActiveFilterCheckBox.IsChecked = True

      End If

      'Remove the event suppression.
      WFSV.IsSuppressEvents = False

      'Set the filter button validation status colour.
      If _cfg.DataBinder.Filters_IsValid Then
        ' This check runs after suppression is removed, so it sees the final filter values.
        ' Invalid filters make the filter button read-only.
        fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
      Else
        fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
      End If

      fields = Nothing

    End Sub
    ''' <summary>
    ''' Both dates are required and must lie within their own picker's MinValue and MaxValue.
    ''' </summary>
    Public Function Filters_IsValid() As Boolean

      Dim fields As Fields = _cfg.Fields

      'Mandatory field checks.
      If fields.DateFromFilterDatePicker.Value Is Nothing Then Return False
      If fields.DateToFilterDatePicker.Value Is Nothing Then Return False

      'Field validation range checks. 
      'Check date values against the limits.
      If fields.DateFromFilterDatePicker.Value IsNot Nothing _
        AndAlso fields.DateFromFilterDatePicker.Value < fields.DateFromFilterDatePicker.MinValue Then _
       Return False

      If fields.DateFromFilterDatePicker.Value IsNot Nothing _
        AndAlso fields.DateFromFilterDatePicker.Value > fields.DateFromFilterDatePicker.MaxValue Then _
        Return False

      If fields.DateToFilterDatePicker.Value IsNot Nothing _
        AndAlso fields.DateToFilterDatePicker.Value < fields.DateToFilterDatePicker.MinValue Then _
        Return False

      If fields.DateToFilterDatePicker.Value IsNot Nothing _
        AndAlso fields.DateToFilterDatePicker.Value > fields.DateToFilterDatePicker.MaxValue Then _
        Return False

      Return True

    End Function

  End Class

End Namespace
