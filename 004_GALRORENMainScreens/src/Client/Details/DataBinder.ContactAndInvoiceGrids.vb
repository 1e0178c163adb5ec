' Each Refresh_ routine reloads one grid on the client details screen for the current client. It
' fetches a table from APSV.DataLayer and appends the tracking columns. Error rows left on the
' grid are merged back in by key, and then the table is pushed to the grid and its permissions are
' set. All three work through the shared _cfg.Fields: ClientID, the grid controls and each grid's
' ErrorData, which is consumed and cleared on every refresh. Exceptions are handed to
' _cfg.SetAbortAndClose, and the Finally block calls MainForm.ScreenCriticalError whenever the
' abort flag is set.
Imports RalnoRo.WinForms.Helpers
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports GALROREN.Main.Screens.Client.Details


Namespace Client.Details
Partial Public Class DataBinder

#Region "Grid Data Refresh Methods"

  ''' <summary>
  ''' Reloads the contact grid keyed by ContactID. When ClientID has no value, nothing is fetched
  ''' and the grid is only design-disabled, so the table, the error button and ErrorData are left
  ''' untouched.
  ''' </summary>
  Public Sub Refresh_ContactGrid()
    Try
      With _cfg.Fields
        If .ClientID.HasValue Then
          ' The second argument is fixed at False here, while the two invoice grids pass the value
          ' of a filter checkbox.
          ContactGrid_DATA.CacheItem = APSV.DataLayer.Contact_List.Get(.ClientID, False)
          ' A failed fetch is turned into a ScreenDataException so the first Catch can pass its
          ' message, parameter text and user message to SetAbortAndClose.
          If ContactGrid_DATA.CacheItem.Success = False Then Throw New ScreenDataException(ContactGrid_DATA.CacheItem)
          .ContactGrid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
          Dim da As DataTable = ContactGrid_DATA.CacheItem.Data
          'add extra columns used on the web app
          da.Columns.Add(New DataColumn(Fields.ContactGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
          da.Columns.Add(New DataColumn(Fields.ContactGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          da.Columns.Add(New DataColumn(Fields.ContactGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          da.Columns.Add(New DataColumn(Fields.ContactGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          da.Columns.Add(New DataColumn(Fields.ContactGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
          ' ErrorData holds rows with errors that were on the grid before this refresh. Each one
          ' is matched to a fresh row by ContactID, inserted as a new row, or reported as lost.
          If .ContactGrid.ErrorData IsNot Nothing Then
            Dim rowList As New List(Of String)
            For Each row As DataRow In .ContactGrid.ErrorData.Rows
              ' A null key means the error row cannot be matched to any fetched row; such rows
              ' fall to the Else branch and are inserted.
              Dim rowKey As Int32? = row.Field(Of Int32?)(Fields.ContactGrid_Columns.ContactID.ColumnName)
              If rowKey.HasValue = True Then
                ' Fetched rows with a DBNull key are skipped before CInt, so they never match.
                Dim newErrorRows = From row1 As DataRow In da.Rows Where Not IsDBNull(row1(Fields.ContactGrid_Columns.ContactID.ColumnName)) AndAlso CInt(row1(Fields.ContactGrid_Columns.ContactID.ColumnName)) = CInt(rowKey) Select row1
                If newErrorRows.Any = False Then
                  Dim errorText As String = row.Field(Of String)(Fields.ContactGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                  ' Each lost row is listed as the key column name and key value, followed by the
                  ' error text from its first "*" onward. For example, key 42 with text "Name *
                  ' required" gives a line with the key and 42, then "* required".
                  rowList.Add($"{Fields.ContactGrid_Columns.ContactID.ColumnName}: {rowKey}{vbCrLf}{If(String.Concat(errorText.Substring(errorText.IndexOf("*"c)), vbCrLf), "")}")
                Else
                  ' ItemArray copies values by position, so ErrorData must have the same column
                  ' order as the fetched table, extra columns included. The matched row then takes
                  ' the error row's values, error flag and text among them.
                  da.Rows(da.Rows.IndexOf(newErrorRows(0))).ItemArray = row.ItemArray
                End If
              Else
                Dim nr As DataRow = da.NewRow
                nr.ItemArray = row.ItemArray
                ' Inserting at index 0 puts unmatched error rows at the top of the grid.
                da.Rows.InsertAt(nr, 0)
              End If
            Next
            If rowList.Count > 0 Then
              ' One message lists every error that had no row to land on, rather than one message
              ' per row.
              MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}Rows affected:{vbCrLf}{vbCrLf}{String.Join(vbCrLf, rowList.ToArray)}")
            End If
            ' The error button shows only if at least one error row reached the grid. For example,
            ' 3 error rows with 1 lost gives 3 > 1, so it is visible; 2 rows with both lost gives
            ' 2 > 2, so it is disabled.
            If .ContactGrid.ErrorData.Rows.Count > rowList.Count Then
              Fields.ContactGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible
            Else
              Fields.ContactGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
            End If
            ' The grid stays dirty while merged errors are on it, so the rows are still treated as
            ' unsaved.
            .ContactGrid.IsDirty = True
          Else
            Fields.ContactGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
            .ContactGrid.IsDirty = False
          End If
          ' Clearing ErrorData before the rebind stops the same errors from being merged again on
          ' the next refresh.
          .ContactGrid.ErrorData = Nothing
          .ContactGrid.RefreshGrid(da, Nothing)
          .ContactGrid.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
        Else
          .ContactGrid.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
        End If
        ' This runs on both branches, so the runtime and design settings made above take effect
        ' together.
        .ContactGrid.ControlPermissions.ApplyPermissionType()
      End With
    Catch ex As ScreenDataException
      ' The ScreenDataException Catch must come before the general one, or its extra details would
      ' never reach SetAbortAndClose.
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      ' The Finally block runs after success and after either Catch, so any set abort flag,
      ' whether set here or earlier, escalates to a critical screen error.
      If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' Same flow as the contact grid, keyed by InvoiceLineTypeID, with the fetch filtered by the "is
  ''' selected" checkbox.
  ''' </summary>
  Public Sub Refresh_ClientInvoiceLineTypeGrid()
    Try
      With _cfg.Fields
        If .ClientID.HasValue Then
          ' IsChecked.Value requires the checkbox to hold a value at refresh time.
          ClientInvoiceLineTypeGrid_DATA.CacheItem = APSV.DataLayer.ClientInvoiceLineType_GridList.Get(.ClientID, .ClientInvoiceLineType_IsSelectedFilterCheckBox.IsChecked.Value)
          If ClientInvoiceLineTypeGrid_DATA.CacheItem.Success = False Then Throw New ScreenDataException(ClientInvoiceLineTypeGrid_DATA.CacheItem)
          .ClientInvoiceLineTypeGrid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
          Dim da As DataTable = ClientInvoiceLineTypeGrid_DATA.CacheItem.Data
          'add extra columns used on the web app
          da.Columns.Add(New DataColumn(Fields.ClientInvoiceLineTypeGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
          da.Columns.Add(New DataColumn(Fields.ClientInvoiceLineTypeGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          da.Columns.Add(New DataColumn(Fields.ClientInvoiceLineTypeGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          da.Columns.Add(New DataColumn(Fields.ClientInvoiceLineTypeGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          da.Columns.Add(New DataColumn(Fields.ClientInvoiceLineTypeGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
          If .ClientInvoiceLineTypeGrid.ErrorData IsNot Nothing Then
            Dim rowList As New List(Of String)
            For Each errRow As DataRow In .ClientInvoiceLineTypeGrid.ErrorData.Rows
              ' The key is read from errRow, the error row; row1 below ranges over the freshly
              ' fetched rows.
              Dim rowKey As Int32? = errRow.Field(Of Int32?)(Fields.ClientInvoiceLineTypeGrid_Columns.InvoiceLineTypeID.ColumnName)
              If rowKey.HasValue = True Then
                Dim newErrorRows = From row1 As DataRow In da.Rows Where Not IsDBNull(row1(Fields.ClientInvoiceLineTypeGrid_Columns.InvoiceLineTypeID.ColumnName)) AndAlso CInt(row1(Fields.ClientInvoiceLineTypeGrid_Columns.InvoiceLineTypeID.ColumnName)) = CInt(rowKey) Select row1
                If newErrorRows.Any = False Then
                  Dim errorText As String = errRow.Field(Of String)(Fields.ClientInvoiceLineTypeGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                  ' Lost rows are reported by InvoiceLineTypeID with the part of the error text
                  ' from "*" onward.
                  rowList.Add($"{Fields.ClientInvoiceLineTypeGrid_Columns.InvoiceLineTypeID.ColumnName}: {rowKey}{vbCrLf}{If(String.Concat(errorText.Substring(errorText.IndexOf("*"c)), vbCrLf), "")}")
                Else
                  ' The column order of ErrorData must match the fetched table, because the
                  ' overwrite is by position.
                  da.Rows(da.Rows.IndexOf(newErrorRows(0))).ItemArray = errRow.ItemArray
                End If
              Else
                Dim nr As DataRow = da.NewRow
                nr.ItemArray = errRow.ItemArray
                da.Rows.InsertAt(nr, 0)
              End If
            Next
            If rowList.Count > 0 Then
              MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}Rows affected:{vbCrLf}{vbCrLf}{String.Join(vbCrLf, rowList.ToArray)}")
            End If
            ' Same visibility rule as the contact grid: the button is visible only when some error
            ' rows were placed in the table.
            If .ClientInvoiceLineTypeGrid.ErrorData.Rows.Count > rowList.Count Then
              Fields.ClientInvoiceLineTypeGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible
            Else
              Fields.ClientInvoiceLineTypeGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
            End If
            ' IsDirty stays True after merging errors; a clean fetch with no ErrorData resets it
            ' to False.
            .ClientInvoiceLineTypeGrid.IsDirty = True
          Else
            Fields.ClientInvoiceLineTypeGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
            .ClientInvoiceLineTypeGrid.IsDirty = False
          End If
          ' ErrorData is consumed here so a later refresh loads only fresh data.
          .ClientInvoiceLineTypeGrid.ErrorData = Nothing
          .ClientInvoiceLineTypeGrid.RefreshGrid(da, Nothing)
          .ClientInvoiceLineTypeGrid.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
        Else
          .ClientInvoiceLineTypeGrid.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
        End If
        ' Applied whether or not a client is loaded, so a screen without a client shows this grid
        ' design-disabled.
        .ClientInvoiceLineTypeGrid.ControlPermissions.ApplyPermissionType()
      End With

    Catch ex As ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

  ''' <summary>
  ''' Same flow again, keyed by ClientInvoiceGroupID and filtered by the "is active" checkbox. This
  ''' grid also switches row insertion off while merged errors are shown.
  ''' </summary>
  Public Sub Refresh_ClientInvoiceGroupGrid()
    Try
      With _cfg.Fields
        If .ClientID.HasValue Then
          ' The filter checkbox must have a value, because .Value is read directly.
          ClientInvoiceGroupGrid_DATA.CacheItem = APSV.DataLayer.ClientInvoiceGroup.Get(.ClientID, .ClientInvoiceGroup_IsActiveFilterCheckBox.IsChecked.Value)
          If ClientInvoiceGroupGrid_DATA.CacheItem.Success = False Then Throw New ScreenDataException(ClientInvoiceGroupGrid_DATA.CacheItem)
          .ClientInvoiceGroupGrid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
          Dim da As DataTable = ClientInvoiceGroupGrid_DATA.CacheItem.Data
          'add extra columns used on the web app
          da.Columns.Add(New DataColumn(Fields.ClientInvoiceGroupGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
          da.Columns.Add(New DataColumn(Fields.ClientInvoiceGroupGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          da.Columns.Add(New DataColumn(Fields.ClientInvoiceGroupGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          da.Columns.Add(New DataColumn(Fields.ClientInvoiceGroupGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          da.Columns.Add(New DataColumn(Fields.ClientInvoiceGroupGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
          If .ClientInvoiceGroupGrid.ErrorData IsNot Nothing Then
            Dim rowList As New List(Of String)
            For Each errRow As DataRow In .ClientInvoiceGroupGrid.ErrorData.Rows
              Dim rowKey As Int32? = errRow.Field(Of Int32?)(Fields.ClientInvoiceGroupGrid_Columns.ClientInvoiceGroupID.ColumnName)
              If rowKey.HasValue = True Then
                ' Only rows with a non-null ClientInvoiceGroupID equal to the error row's key
                ' count as matches.
                Dim newErrorRows = From row1 As DataRow In da.Rows Where Not IsDBNull(row1(Fields.ClientInvoiceGroupGrid_Columns.ClientInvoiceGroupID.ColumnName)) AndAlso CInt(row1(Fields.ClientInvoiceGroupGrid_Columns.ClientInvoiceGroupID.ColumnName)) = CInt(rowKey) Select row1
                If newErrorRows.Any = False Then
                  Dim errorText As String = errRow.Field(Of String)(Fields.ClientInvoiceGroupGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                  rowList.Add($"{Fields.ClientInvoiceGroupGrid_Columns.ClientInvoiceGroupID.ColumnName}: {rowKey}{vbCrLf}{If(String.Concat(errorText.Substring(errorText.IndexOf("*"c)), vbCrLf), "")}")
                Else
                  da.Rows(da.Rows.IndexOf(newErrorRows(0))).ItemArray = errRow.ItemArray
                End If
              Else
                Dim nr As DataRow = da.NewRow
                nr.ItemArray = errRow.ItemArray
                ' Unkeyed error rows go to the top of the grid, as in the other two grids.
                da.Rows.InsertAt(nr, 0)
              End If
            Next
            If rowList.Count > 0 Then
              MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}Rows affected:{vbCrLf}{vbCrLf}{String.Join(vbCrLf, rowList.ToArray)}")
            End If
            ' With 4 error rows and 4 lost, 4 > 4 is false, so the button is disabled even though
            ' errors exist.
            If .ClientInvoiceGroupGrid.ErrorData.Rows.Count > rowList.Count Then
              Fields.ClientInvoiceGroupGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible
            Else
              Fields.ClientInvoiceGroupGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
            End If
            ' New rows cannot be added while merged error rows are on the grid; the clean branch
            ' below turns insertion back on.
            .ClientInvoiceGroupGrid.IsInsertable = False
            .ClientInvoiceGroupGrid.IsDirty = True
          Else
            Fields.ClientInvoiceGroupGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
            ' Insertion is restored only by a refresh that finds no ErrorData.
            .ClientInvoiceGroupGrid.IsInsertable = True
            .ClientInvoiceGroupGrid.IsDirty = False
          End If
          .ClientInvoiceGroupGrid.ErrorData = Nothing
          ' ErrorData is already Nothing when the grid is rebound, so the merged table is the only
          ' copy of the errors left.
          .ClientInvoiceGroupGrid.RefreshGrid(da, Nothing)
          .ClientInvoiceGroupGrid.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
        Else
          .ClientInvoiceGroupGrid.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
        End If
        .ClientInvoiceGroupGrid.ControlPermissions.ApplyPermissionType()
      End With
    Catch ex As ScreenDataException
      ' The data layer's failure details reach SetAbortAndClose through the exception's
      ' properties.
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

#End Region

End Class
End Namespace
