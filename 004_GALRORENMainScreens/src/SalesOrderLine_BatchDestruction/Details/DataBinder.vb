Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports GALROREN.Main.Screens.SalesOrderLine_BatchDestruction.Details.Fields.Grid_Columns

Namespace SalesOrderLine_BatchDestruction.Details

  Public Class DataBinder

    Private ReadOnly _cfg As Configuration

    Public Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)

      '  Set the current configuration for use by this class.

      _cfg = configuration

    End Sub

    Public Sub RefreshControls()

      '  Gets the fields used by this form.

      With _cfg.Fields

        ' Events stay suppressed while fields are set, so change handlers do not fire.
        WFSV.IsSuppressEvents = True

        If Not _cfg.IsInitialised Then

          '  Perform any control level data binding tasks that occur 
          '  only once regardless of situation such as:
          '
          .IsHandlingUnit = False
          .IsInternal = False
          .IsMarkAsInactive = False
          '
          '  Fields that do not vary depending on whether a record is being reloaded
          '  or refreshed should also be set here.

        End If

        WFSV.IsSuppressEvents = False
        Me.IsDirty = False

      End With

    End Sub

    Public Sub SetControlInitialValues()
    End Sub

    Public Sub Refresh_Grid()

      '  Gets the fields used by this form.

      With _cfg.Fields

        Try

          Grid_DATA.CacheItem =
            APSV.DataLayer.SalesOrderLine_DestructionList.Get(.DestroyedDateFilterDatePicker.Value, CStr(.StockLocationNameFilterTextBox.Value))
          If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem)
          ' The grid is enabled only after a successful load. A failed load throws before this
          ' line.
          .Grid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled

          '  Add column(s) to the data table that will hold "system" fields i.e.
          '  special columns used to determine how the row will appear/process or
          '  which may contain meta data about the row.

          Dim data As DataTable = Grid_DATA.CacheItem.Data
          ' The restored error rows are copied by position through ItemArray, so these system
          ' columns must keep this order and match the columns of the error data. Rows already
          ' loaded take the default values.
          data.Columns.Add(New DataColumn(COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
          data.Columns.Add(New DataColumn(COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          data.Columns.Add(New DataColumn(COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          data.Columns.Add(New DataColumn(COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          data.Columns.Add(New DataColumn(COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

          '  Deal with any previous errors which the user has requested be displayed
          '  on the grid.

          If .Grid.ErrorData IsNot Nothing Then

            Dim warning As New List(Of String)
            For Each errorRow As DataRow In .Grid.ErrorData.Rows

              '  Locate the error row on the new grid data table. Spin through each error
              '  row and locate its associated grid row by matching on its key. If an associated
              '  grid row is not found, flag it as an error in the warning text that gets displayed 
              '  after this process.

              Dim key As Integer? = errorRow.Field(Of Integer?)(SalesOrderLineID.ColumnName)
              ' A row without a SalesOrderLineID cannot be matched to loaded data, so it is
              ' inserted at the top instead. Only keyed rows can produce a warning.
              If Not key Is Nothing Then

                Dim updateRows =
                  From row As DataRow In data.Rows
                  Where row.Field(Of Integer?)(SalesOrderLineID.ColumnName) = key
                  Select row

                ' Only the first row with a matching key takes the error row's values, including
                ' its error flags and earlier entered text.
                If Not updateRows.Any Then

                  '  No associated grid row found.

                  Dim errorText As String = errorRow.Field(Of String)(COLUMN_ERRORTEXT.ColumnName)
                  ' Only the part of the error text from its first "*" onward goes into the
                  ' warning.
                  warning.Add($"{SalesOrderLineID.ColumnName}: {key}{vbNewLine}{errorText.Substring(errorText.IndexOf("*"c)) & vbNewLine}")

                Else

                  '  Associated grid row found. Overwrite its values with those
                  '  from the error row data to display it's error flags and earlier
                  '  entered values.

                  data.Rows(data.Rows.IndexOf(updateRows(0))).ItemArray = errorRow.ItemArray

                End If

              Else

                Dim addRow As DataRow = data.NewRow
                addRow.ItemArray = errorRow.ItemArray
                data.Rows.InsertAt(addRow, 0)

              End If

            Next

            If warning.Count > 0 Then

              MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine}{vbNewLine}Rows affected:{vbNewLine}{vbNewLine}{String.Join(vbNewLine, warning.ToArray)}")

            End If

            '  Turn the error data button on or off depending on if there are error rows which need to be displayed.
            If .Grid.ErrorData.Rows.Count > warning.Count Then

              ' The error button shows only if at least one error row reached the grid. For
              ' example, 3 error rows with 2 warnings leave it visible, and 2 with 2 hide it.
              COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Visible

            Else

              COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Invisible

            End If

            ' Restored error rows carry unsaved values, so the grid starts dirty.
            .Grid.IsDirty = True

          Else

            COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Invisible
            .Grid.IsDirty = False

          End If

          ' Clearing the error data stops a later refresh from applying the same errors again.
          .Grid.ErrorData = Nothing
          .Grid.RefreshGrid(data)
          .Grid.ControlPermissions.ApplyPermissionType()

        Catch ex As ScreenDataException

          _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception

          _cfg.SetAbortAndClose(ex)

        Finally

          ' This runs after either catch, and the critical error path follows only when a catch
          ' asked to abort.
          If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

        End Try

      End With

    End Sub

    Public Sub RefreshMainFilters()

      '  Gets the fields used by this form.

      With _cfg.Fields

        WFSV.IsSuppressEvents = True

        If Not _cfg.IsInitialised Then

          .DestroyedDateFilterDatePicker.Value = Nothing
          .StockLocationNameFilterTextBox.Value = Nothing

        End If

        ' The date defaults to today only on first load when no spawn value was passed.
        If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then

          .DestroyedDateFilterDatePicker.Value = APSV.SysDate

        End If

        WFSV.IsSuppressEvents = False

        If _cfg.DataBinder.Filters_IsValid Then

          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled

        Else

          ' With invalid filters the filter button is hidden, not just disabled.
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Invisible

        End If

      End With

    End Sub

    Public Function Filters_IsValid() As Boolean

      '  Validate the user entered filter values.

      With _cfg.Fields

        If .DestroyedDateFilterDatePicker.Value Is Nothing Then Return False
        If .StockLocationNameFilterTextBox.Value Is Nothing Then Return False
        If .DestroyedDateFilterDatePicker.Value < .DestroyedDateFilterDatePicker.MinValue Then Return False
        If .DestroyedDateFilterDatePicker.Value > .DestroyedDateFilterDatePicker.MaxValue Then Return False

        Return True

      End With

    End Function

  End Class

End Namespace
