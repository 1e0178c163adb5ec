' Reloads a list screen's grid from the data layer using the filter panel's current values, and
' loads the filter panel's client list. Refresh_Grid adds status columns to the fetched table and
' merges any pending save error rows from Grid.ErrorData back into it before handing it to the
' grid. RefreshMainFilters clears the filters on first load and fills the client combo while
' events are suppressed, then sets the filter button's permission from Filters_IsValid. All
' controls, cached data and abort state are reached through the shared Configuration, and load
' failures in Refresh_Grid end in a screen critical error.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls.Structures
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Namespace SIMIMEI_Recovery.List

    Public Class DataBinder

        ''' <summary>
        ''' Supplies the screen's Fields, initialisation flag and abort state; every method here
        ''' works through it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#Region " Public Properties "
        Private _IsDirty As Boolean = False
        Public Property IsDirty As Boolean
            Get
                Return _IsDirty
            End Get
            Set(ByVal value As Boolean)
                _IsDirty = value
            End Set
        End Property

#End Region

#Region " Public Subs and Functions "

        Public Sub New(ByVal configuration As Configuration)
            _cfg = configuration
        End Sub

        Public Sub Refresh_Grid()

            With _cfg.Fields
                Try
                    ' An unsuccessful result is raised as a ScreenDataException so the first Catch
                    ' below passes its parameter text and user message to SetAbortAndClose.
                    Grid_DATA.CacheItem = APSV.DataLayer.SIMIMEI_RecoveryList.Get(
                            .DBSearchTextFilterTextBox.Value,
                            .RecoveryFromDateFilterDatePicker.Value,
                            .RecoveryToDateFilterDatePicker.Value,
                            .ConsignmentClientIDFilterComboBox.SelectedValue
                        )

                    If Not Grid_DATA.CacheItem.Success Then
                        Throw New ScreenDataException(Grid_DATA.CacheItem)
                    End If

                    .Grid.ControlPermissions.RuntimePermissionType = PermissionType.Permitted

                    Dim _gridDT As DataTable = Grid_DATA.CacheItem.Data

                    ' The five status columns are appended after the fetched columns, and their
                    ' defaults mark each loaded row as valid, not deleted, unchanged and error
                    ' free. Error rows are later copied in by ItemArray, which assigns by
                    ' position, so ErrorData must share this exact column order.
                    _gridDT.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                    _gridDT.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    _gridDT.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    _gridDT.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    _gridDT.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(System.String)) With {.DefaultValue = ""})


                    '<SAVE ERROR>
                    If .Grid.ErrorData IsNot Nothing Then
                        Dim _errorList As New List(Of String)
                        ' Error rows are matched to fresh rows by SalesOrderLineID, and a null ID
                        ' is handled as a row with no stored counterpart.
                        For Each _errorRow As DataRow In .Grid.ErrorData.Rows
                            Dim _rowErrorId As Integer? = _errorRow.Field(Of Integer?)(Fields.Grid_Columns.SalesOrderLineID.ColumnName)
                            If _rowErrorId IsNot Nothing Then
                                Dim _errorRows = _gridDT.Rows.Cast(Of DataRow)().Where(
                                    Function(row)
                                        Dim _rowId As Integer? = row.Field(Of Integer?)(Fields.Grid_Columns.SalesOrderLineID.ColumnName)
                                        ' Fresh rows with a null ID never match, so only stored
                                        ' rows can receive an error row's values.
                                        Return (_rowId.HasValue And _rowErrorId.HasValue) AndAlso _rowId.Value = _rowErrorId.Value
                                    End Function).Select(Function(row) row)
                                ' No fresh row carries this ID, so the error cannot be shown on
                                ' the grid and is queued for the message instead.
                                If Not _errorRows.Any() Then
                                    Dim _errorText As String = _errorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                    _errorList.Add($"{Fields.Grid_Columns.SalesOrderLineID.ColumnName}: {_rowErrorId}{vbCrLf}{ (_errorText.Substring(_errorText.IndexOf("*"c)) + vbCrLf)}")
                                Else
                                    ' Overwrites the first matching row with the error row's
                                    ' values, including its error flag and text.
                                    _gridDT.Rows(_gridDT.Rows.IndexOf(_errorRows(0))).ItemArray = _errorRow.ItemArray
                                End If
                            Else
                                ' An error row without an ID is inserted at index 0. Because each
                                ' one goes to the top, error rows A then B end up as B above A.
                                Dim _addRow As DataRow = _gridDT.NewRow()
                                _addRow.ItemArray = _errorRow.ItemArray
                                _gridDT.Rows.InsertAt(_addRow, 0)
                            End If
                        Next

                        If _errorList.Count > 0 Then
                            MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf }Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, _errorList.ToArray())}")
                        End If


                        ' The error button is shown only if at least one error row reached the
                        ' grid. For example, 3 error rows with 1 unmatched gives 3 > 1 and
                        ' EditAdd, while 2 rows with both unmatched gives 2 > 2 is false and the
                        ' button is hidden.
                        If .Grid.ErrorData.Rows.Count > _errorList.Count Then
                            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.EditAdd
                        Else
                            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.HidedDisabled
                        End If

                        'Explicitly set the IsDirty to True to flag errors exist to allow saving of other validated rows
                        .Grid.IsDirty = True
                    Else
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.HidedDisabled
                        .Grid.IsDirty = False
                        '</SAVE ERROR>
                    End If

                    ' Clearing ErrorData means a later refresh will not merge the same errors
                    ' again.
                    .Grid.ErrorData = Nothing
                    .Grid.RefreshGrid(_gridDT)

                    ' Applies the Permitted runtime type set earlier. An exception before that
                    ' point skips this step.
                    .Grid.ControlPermissions.ApplyPermissionType()

                Catch ex As ScreenDataException
                    _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
                Catch ex As Exception
                    _cfg.SetAbortAndClose(ex)
                Finally
                    ' Either Catch sets the abort flag, so a failed load always reaches
                    ' ScreenCriticalError, while a successful one does not.
                    If _cfg.IsAbortAndClose Then
                        MainForm.ScreenCriticalError(_cfg)
                    End If
                End Try

            End With

        End Sub

        Public Sub RefreshMainFilters()
            With _cfg.Fields

                'Supress events so things like filter defaults do not trigger a filter change.
                Settings.WFSV.IsSuppressEvents = True
                Try

                ' Filters are cleared only before the screen is initialised, so later calls keep
                ' the user's choices.
                If Not _cfg.IsInitialised Then
                    .ConsignmentClientIDFilterComboBox.SelectedValue = Nothing
                    .RecoveryFromDateFilterDatePicker.Value = Nothing
                    .RecoveryToDateFilterDatePicker.Value = Nothing
                    .DBSearchTextFilterTextBox.Value = Nothing
                End If

                FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM = APSV.DataLayer.Client_SimpleList.Get(Nothing,
                                False, False,
                                False, False,
                                True, False,
                                False, False, Nothing)
                ' No Catch exists here, so this exception leaves the method after Finally runs,
                ' and the filter button update below is skipped.
                If Not FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM)
                ' The combo binds CLIENTID as the value and CLIENTNAME as the display text.
                .ConsignmentClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM.Data, Client_SimpleList.Fields.CLIENTID, Client_SimpleList.Fields.CLIENTNAME)


                Finally
                    ' Runs even when the client load fails, so events are never left suppressed.
                    Settings.WFSV.IsSuppressEvents = False
                End Try

                ' Validation permission on the filter button corresponds to any False result from
                ' Filters_IsValid.
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Permitted
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Validation
                End If

            End With
        End Sub

#End Region

#Region " Private Subs and Functions "


        ''' <summary>
        ''' A client must be selected. Each date may be empty, but when set it must lie within its
        ''' own picker's MinValue to MaxValue range. The two dates are checked independently of each
        ''' other.
        ''' </summary>
        Public Function Filters_IsValid() As Boolean

            With _cfg.Fields

                If Not .ConsignmentClientIDFilterComboBox.SelectedValue.HasValue Then Return False

                If .RecoveryFromDateFilterDatePicker.Value IsNot Nothing Then
                    If .RecoveryFromDateFilterDatePicker.Value < .RecoveryFromDateFilterDatePicker.MinValue Then Return False
                End If

                If .RecoveryFromDateFilterDatePicker.Value IsNot Nothing Then
                    If .RecoveryFromDateFilterDatePicker.Value > .RecoveryFromDateFilterDatePicker.MaxValue Then Return False
                End If

                If .RecoveryToDateFilterDatePicker.Value IsNot Nothing Then
                    If .RecoveryToDateFilterDatePicker.Value < .RecoveryToDateFilterDatePicker.MinValue Then Return False
                End If

                If .RecoveryToDateFilterDatePicker.Value IsNot Nothing Then
                    If .RecoveryToDateFilterDatePicker.Value > .RecoveryToDateFilterDatePicker.MaxValue Then Return False
                End If

            End With

            Return True
        End Function


#End Region


    End Class

End Namespace
