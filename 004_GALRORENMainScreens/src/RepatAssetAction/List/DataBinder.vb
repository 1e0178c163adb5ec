' Loads data into the list screen's filter combo boxes and grid through the shared Configuration.
' RefreshMainFilters fills the import status and owner client lists, and enables the Filter button
' only when Filters_IsValid passes. Refresh_Grid queries with the current filter values and adds
' client-side status columns. It then merges any error rows held by the grid into the fresh
' result, rebinds, and reports missing rows in one message. Data-layer failures are raised as
' ScreenDataException: Refresh_Grid handles them itself, while RefreshMainFilters lets them reach
' its caller.
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Helpers

Namespace RepatAssetAction.List
Public Class DataBinder

#Region " Members "

    Private ReadOnly _cfg As Configuration

#End Region

#Region " Properties "

    ''' <summary>
    ''' Configuration.Refresh reloads the filter lists whenever this is True.
    ''' </summary>
    Public Property IsDirty() As Boolean = False

#End Region

#Region " New "

    Public Sub New(ByVal configuration As Configuration)

        _cfg = configuration

    End Sub

#End Region

#Region " Refresh Grid "

    Public Sub Refresh_Grid()

        With _cfg.Fields
            Try
                Dim data As DataTable

                ' The arguments are the owner client, added date and import status filter values.
                ' The result is kept in Grid_DATA so other code can reach the cached item.
                Grid_DATA.CacheItem = APSV.DataLayer.RepatAssetAction_List.Get(.OwnerClientIDFilterComboBox.SelectedValue, .AddedDateFilterDatePicker.Value, .ImportStatusIDFilterComboBox.SelectedValue)

                ' A failed fetch becomes a ScreenDataException, which is caught below and turned
                ' into the abort state.
                If Not Grid_DATA.CacheItem.Success Then
                    Throw New GALROREN.Common.Structures.ScreenDataException(Grid_DATA.CacheItem)
                End If

                ' This is set before the rebind and only takes effect when ApplyPermissionType
                ' runs at the end.
                .Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly

                data = Grid_DATA.CacheItem.Data

                'Add columns
                data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                'check for error data
                If .Grid.ErrorData IsNot Nothing Then

                    Dim MissingRows As List(Of String) = New List(Of String)

                    For Each r As DataRow In .Grid.ErrorData.Rows

                        ' Error rows are matched on RepatAssetActionID. A null ID marks a row that
                        ' was never saved.
                        Dim errorKey As Nullable(Of Integer) = r.Field(Of Nullable(Of Integer))(Fields.Grid_Columns.RepatAssetActionID.ColumnName)

                        'insert/update
                        If errorKey.HasValue Then

                            Dim dataRows = From row As DataRow In data.Rows
                                Let d = row
                                    Where d.Field(Of Nullable(Of Integer))(Fields.Grid_Columns.RepatAssetActionID.ColumnName) = errorKey.Value
                                    Select row
                            ' No fetched row has this ID, so the record was updated or removed
                            ' since the error. Instead of merging it, its ID and error text are
                            ' collected for the message below.
                            If dataRows.Any() = False Then

                                'store message about missing result data
                                Dim errorText As String = r.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)

                                MissingRows.Add(String.Format("{0}: {1}{2}{3}", Fields.Grid_Columns.RepatAssetActionID.ColumnName, errorKey, Microsoft.VisualBasic.Constants.vbNewLine,
                                                                        If(errorText.Substring(errorText.IndexOf("*"c)) & Microsoft.VisualBasic.Constants.vbNewLine, "")))

                            Else
                                'replace row data
                                data.Rows(data.Rows.IndexOf(dataRows(0))).ItemArray = r.ItemArray

                            End If

                        Else

                            'insert new record
                            Dim newRow As DataRow = data.NewRow()
                            newRow.ItemArray = r.ItemArray
                            ' Unsaved rows go to the top of the grid.
                            data.Rows.InsertAt(newRow, 0)

                        End If

                    Next

                    'check for missing rows
                    If MissingRows.Count > 0 Then

                        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}" &
                                                                                           "Rows affected:{1}{2}", Microsoft.VisualBasic.Constants.vbNewLine & Microsoft.VisualBasic.Constants.vbNewLine, Microsoft.VisualBasic.Constants.vbNewLine & Microsoft.VisualBasic.Constants.vbNewLine,
                                                                                           String.Join(Microsoft.VisualBasic.Constants.vbNewLine, MissingRows.ToArray())))

                    End If

                    ' Counts every error row, including unsaved ones, against those that could not
                    ' be placed. For example, 3 error rows with 1 missing gives 3 > 1, so the
                    ' error button column becomes writable; if all 3 were missing it is denied.
                    If .Grid.ErrorData.Rows.Count > MissingRows.Count Then
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Write
                    Else
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied
                    End If

                    ' The grid is marked dirty because it now holds unsaved edits. Without error
                    ' data it is marked clean.
                    .Grid.IsDirty = True

                Else
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied
                    .Grid.IsDirty = False
                End If

                ' Clearing the error data stops the next refresh from merging the same errors
                ' again.
                .Grid.ErrorData = Nothing

                .Grid.RefreshGrid(data)

                .Grid.ControlPermissions.ApplyPermissionType()

            Catch sdex As GALROREN.Common.Structures.ScreenDataException

                _cfg.SetAbortAndClose(sdex, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage)

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex)

            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try
        End With

    End Sub

#End Region

#Region " Refresh Main Filters "

    Public Sub RefreshMainFilters()

        With _cfg.Fields

            ' Events are suppressed so that clearing and repopulating the combo boxes does not
            ' fire their change handlers.
            WFSV.IsSuppressEvents = True

            'dont clear search filters in view mode when the form is cached, customize view is called or the view expands
            If _cfg.IsInitialised = False Then

                .ImportStatusIDFilterComboBox.SelectedValue = Nothing
                .OwnerClientIDFilterComboBox.SelectedValue = Nothing
                .AddedDateFilterDatePicker.Value = Nothing

            End If

            ' Each combo box is bound using its ID field as the value and its name field as the
            ' text.
            FILTER_PANEL_DATA.ImportStatusID_CACHEITEM = APSV.DataLayer.ImportStatus.Get()

            If FILTER_PANEL_DATA.ImportStatusID_CACHEITEM.Success Then

                .ImportStatusIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ImportStatusID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.ImportStatus.Fields.IMPORTSTATUSID, GALROREN.Common.DAL.Silos.ImportStatus.Fields.IMPORTSTATUSNAME)

            Else

                ' This method has no Catch, so the exception reaches the caller,
                ' Configuration.Refresh, which sets the abort state.
                Throw New GALROREN.Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ImportStatusID_CACHEITEM)

            End If

            FILTER_PANEL_DATA.OwnerClientID_CACHEITEM = APSV.DataLayer.Client_OwnerList.Get()
            If FILTER_PANEL_DATA.OwnerClientID_CACHEITEM.Success Then

                .OwnerClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.OwnerClientID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.Client_OwnerList.Fields.CLIENTID, GALROREN.Common.DAL.Silos.Client_OwnerList.Fields.CLIENTNAME)

            Else
                Throw New GALROREN.Common.Structures.ScreenDataException(FILTER_PANEL_DATA.OwnerClientID_CACHEITEM)

            End If

            WFSV.IsSuppressEvents = False

            ' A ReadOnly modal permission leaves the Filter button usable, while AccessDenied
            ' blocks it until the filters are valid.
            If _cfg.DataBinder.Filters_IsValid() Then
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
            Else
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied
            End If

        End With
    End Sub

#End Region

#Region " Validate Filters "

    Public Function Filters_IsValid() As Boolean

        With _cfg.Fields

            ' Only the added date is checked, and an empty date counts as valid. A date before
            ' MinValue or after MaxValue returns False.
            If .AddedDateFilterDatePicker.Value.HasValue AndAlso .AddedDateFilterDatePicker.Value < .AddedDateFilterDatePicker.MinValue Then Return False
            If .AddedDateFilterDatePicker.Value.HasValue AndAlso .AddedDateFilterDatePicker.Value > .AddedDateFilterDatePicker.MaxValue Then Return False

            Return True

        End With
    End Function

#End Region

End Class
End Namespace
