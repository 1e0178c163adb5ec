' Loads and binds the movement grid, and sets the filter defaults for the details screen.
' Refresh_Grid fetches the movement list using the two filter checkboxes and adds bookkeeping
' columns. It then merges error rows the grid kept from an earlier attempt back onto the fresh
' rows and rebinds the grid. RefreshMainFilters chooses the checkbox states on the first pass and
' enables the filter button. Configuration.Refresh reads IsDirty and Filters_IsValid to decide
' when to rebuild the filters.
Option Explicit On

Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Helpers
Imports GALROREN.Common.Helpers

Namespace Movement_CheckedIn.Details

  Public Class DataBinder

    Private ReadOnly _cfg As Movement_CheckedIn.Details.Configuration


    ''' <summary>
    ''' Configuration.Refresh reloads the filters while this is True. No code in this class sets it.
    ''' </summary>
    Public Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)
      _cfg = configuration
    End Sub

    Public Sub Refresh_Grid()

      With _cfg.Fields
        Try
          Grid_DATA.CacheItem = APSV.DataLayer.Movement_CheckInMovedFromConveyorList.Get(.IsCurrentUserFilterCheckBox.IsChecked.Value, .IsRecentFilterCheckBox.IsChecked.Value)

          ' A failed fetch is raised as a ScreenDataException. The first Catch handles it using
          ' the exception's user message.
          If Not Grid_DATA.CacheItem.Success Then Throw New Common.Structures.ScreenDataException(Grid_DATA.CacheItem, False, False)
          .Grid.ControlPermissions.RuntimePermissionType = Security.PermissionType.AccessGranted

          Dim dt As DataTable = Grid_DATA.CacheItem.Data
          ' Every fetched row starts valid, not deleted, unchanged and without an error, with
          ' empty error text.
          dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName(), GetType(System.Boolean)) With {.DefaultValue = True})
          dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName(), GetType(System.Boolean)) With {.DefaultValue = False})
          dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName(), GetType(System.Boolean)) With {.DefaultValue = False})
          dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName(), GetType(System.Boolean)) With {.DefaultValue = False})
          dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName(), GetType(System.String)) With {.DefaultValue = ""})

          ' Each error row with a MovementID overwrites the matching fetched row in full, which
          ' carries its error flags across. If no row matches, the error is listed for the message
          ' box. Error rows without a MovementID are inserted at the top as new rows.
          If .Grid.ErrorData IsNot Nothing Then
            Dim lst As New List(Of String)
            For Each row As DataRow In .Grid.ErrorData.Rows
              Dim rowId = row.Field(Of Integer?)(Fields.Grid_Columns.MovementID.ColumnName())
              If rowId.HasValue Then
                Dim invalid = From row_ As DataRow In dt.Rows Where row_.Field(Of Integer?)(Fields.Grid_Columns.MovementID.ColumnName()) = rowId Select row_
                If invalid.Any() Then
                  dt.Rows.Item(dt.Rows.IndexOf(invalid(0))).ItemArray() = row.ItemArray()
                Else
                  Dim errorText As String = row.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName())
                  ' Each entry shows the MovementID, then the error text from its first "*"
                  ' onward.
                  lst.Add(String.Format("{0}: {1}{2}{3}", Fields.Grid_Columns.MovementID.ColumnName, rowId, vbCrLf, String.Concat(errorText.Substring(errorText.IndexOf("*"c)), vbCrLf) & ""))
                End If
              Else
                Dim newRow As DataRow = dt.NewRow()
                newRow.ItemArray() = row.ItemArray()
                dt.Rows.InsertAt(newRow, 0)
              End If
            Next

            If lst.Count > 0 Then _
              MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbCrLf & vbCrLf, vbCrLf & vbCrLf, String.Join(vbCrLf, lst.ToArray())), False)

            ' The error column is shown read-only when at least one error row found a place on the
            ' grid. For example, 3 error rows with 1 unmatched gives 3 > 1, so the column shows.
            ' With 2 error rows that are both unmatched, 2 > 2 is false, so it stays denied.
            If .Grid.ErrorData.Rows.Count > lst.Count Then
              Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.ModalReadOnly
            Else
              Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.AccessDenied
            End If

            .Grid.IsDirty = True
          Else
            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.AccessDenied
            .Grid.IsDirty = False
          End If

          ' Clearing the error data stops the next refresh from merging the same errors again.
          .Grid.ErrorData = Nothing
          .Grid.RefreshGrid(dt, Nothing)

          .Grid.ControlPermissions.ApplyPermissionType()

        Catch ex As GALROREN.Common.Structures.ScreenDataException

          _cfg.SetAbortAndClose(ex, ex.UserErrorMessage, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Movement_CheckedIn\Movement_CheckedIn.Details\DataBinder.vb", "Refresh_Grid")

        Catch ex As Exception

          _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Movement_CheckedIn\Movement_CheckedIn.Details\DataBinder.vb", "Refresh_Grid")

        Finally

          If _cfg.IsAbortAndClose Then
            MainForm.ScreenCriticalError(_cfg)
          End If

        End Try
      End With

    End Sub

    Public Sub RefreshMainFilters()

      With _cfg.Fields

        Settings.WFSV.IsSuppressEvents = True

        ' On the first pass both checkboxes are cleared. Without a spawn call value, the next two
        ' steps check them both again. A spawned screen therefore starts with both filters off,
        ' and a normal open starts with both on.
        If Me._cfg.IsInitialised = False Then
          .IsRecentFilterCheckBox.IsChecked = False
          .IsCurrentUserFilterCheckBox.IsChecked = False
        End If

        If Me._cfg.IsInitialised = False AndAlso Me._cfg.SpawnParameters.HasSpawnCallValue = False Then
          .IsRecentFilterCheckBox.IsChecked = True
        End If

        If Me._cfg.IsInitialised = False AndAlso Me._cfg.SpawnParameters.HasSpawnCallValue = False Then
          .IsCurrentUserFilterCheckBox.IsChecked = True
        End If

        Settings.WFSV.IsSuppressEvents = False

        If Me._cfg.DataBinder.Filters_IsValid() Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.AccessGranted
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.AccessDenied
        End If

      End With

    End Sub

    ''' <summary>
    ''' Always returns True, so the filter button is always granted and Refresh always treats the
    ''' filters as valid.
    ''' </summary>
    Public Function Filters_IsValid() As Boolean
      With _cfg.Fields
        Return True
      End With
    End Function

  End Class

End Namespace
