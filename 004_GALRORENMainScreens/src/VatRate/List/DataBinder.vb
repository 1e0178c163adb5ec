Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Namespace VatRate.List
Public Class DataBinder
    Private ReadOnly _cfg As Configuration
    Public Property IsDirty As Boolean = False

    Public Sub New(ByVal configuration As Configuration)
        _cfg = configuration
    End Sub

#Region "Grid"

    ''' <summary>
    ''' Reloads the rates for the selected VAT type and merges back any rows that failed on the last
    ''' save.
    ''' </summary>
    Public Sub Refresh_Grid()
        Dim IDs As Fields = _cfg.Fields

        Try
            ' combos
            RefreshGridCombos_Grid()

            RefreshGridCombos_Grid()
            ' Grid rows are limited to the VAT type chosen in the filter.
            Grid_DATA.CacheItem = APSV.DataLayer.VATRate.Get(IDs.VatTypeIDFilterComboBox.SelectedValue) ' grid

            If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem)

            ' set roles
            IDs.Grid.ControlPermissions.RuntimePermissionType = PermissionType.ReadWrite

            ' prepare the grid
            Dim _dT As DataTable = Grid_DATA.CacheItem.Data
            ' These five columns are added after the fetch. ErrorData is cloned from the grid
            ' data, so its rows share this layout. Adding or reordering columns here changes what
            ' ItemArray copies in both directions.
            _dT.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
            _dT.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            _dT.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            _dT.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            _dT.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

            ' sort out the error data here
            If IDs.Grid.ErrorData IsNot Nothing Then
                ' sort out the error data here
                Dim updateText As New List(Of String)
                For Each ER As DataRow In IDs.Grid.ErrorData.Rows
                    ' can only add back if is not a new record
                    Dim VatRateID As Integer? = ER.Field(Of Integer?)(Fields.Grid_Columns.VATRateID.ColumnName)
                    If VatRateID.HasValue Then
                        ' find by the primary key in the new query
                        Dim rows = From row As DataRow In _dT.Rows
                                   Where row.Field(Of Integer?)(Fields.Grid_Columns.VATRateID.ColumnName) = VatRateID
                                   Select row
                        ' map and add back onto grid
                        If Not rows.Any Then
                            Dim errorText As String = ER.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                            updateText.Add($"{Fields.Grid_Columns.VATRateID.ColumnName}: {VatRateID}{vbCrLf}{errorText.Substring(errorText.IndexOf("*"c)) & vbCrLf}")
                        Else
                            ' Copy the failed row's values over the refreshed row so the user's
                            ' unsaved edit, error text and error flag come back. This relies on
                            ' ErrorData having the same column order as this table.
                            _dT.Rows(_dT.Rows.IndexOf(rows(0))).ItemArray = ER.ItemArray
                        End If
                    Else
                        ' A row without VATRateID was a failed insert, so there is nothing to
                        ' match. It goes back at the top as a new row.
                        Dim newRow As DataRow = _dT.NewRow
                        newRow.ItemArray = ER.ItemArray
                        _dT.Rows.InsertAt(newRow, 0)
                    End If
                Next

                If updateText.Count > 0 Then
                    MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, updateText.ToArray)}")
                End If

                ' Enable the error button only if at least one error row landed on the grid. For
                ' example, with 3 error rows and 1 missing, 3 > 1 enables it; with all 3 missing
                ' it stays disabled.
                If IDs.Grid.ErrorData.Rows.Count > updateText.Count Then
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
                Else
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
                End If

                ' While failed rows are shown, new rows are blocked. The grid stays dirty so the
                ' next save retries the restored rows.
                IDs.Grid.IsInsertable = False
                IDs.Grid.IsDirty = True
            Else
                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
                IDs.Grid.IsInsertable = True
                IDs.Grid.IsDirty = False
            End If

            ' Error data is used once only; the next refresh shows plain data unless a save fails
            ' again.
            IDs.Grid.ErrorData = Nothing

            ' refresh the grid
            IDs.Grid.RefreshGrid(_dT)
            ' reset the control permissions
            IDs.Grid.ControlPermissions.ApplyPermissionType()

        Catch ex0 As ScreenDataException
            ' Both handlers flag the screen to abort. The Finally block then reports it as a
            ' critical error.
            _cfg.SetAbortAndClose(ex0, ex0.Message, ex0.ParameterText, ex0.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            ' check for critical error
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    Private Sub RefreshGridCombos_Grid()
        ' prepare field accessor
        Dim IDs = _cfg.Fields

        ' vat type id
        Grid_DATA.VATTypeID_CACHEITEM = APSV.DataLayer.VATType.Get()
        If Not Grid_DATA.VATTypeID_CACHEITEM.Success Then Throw New ScreenDataException(Grid_DATA.VATTypeID_CACHEITEM)
        ' add it to the grid
        IDs.Grid.SetComboData(Fields.Grid_Columns.VATTypeID, Grid_DATA.VATTypeID_CACHEITEM?.Data)

    End Sub

#End Region

    Public Sub RefreshMainFilters()
        '' prepare field accessor
        Dim IDs = _cfg.Fields

        '' set flag to suppress control events that would cause a call to this procedure
        WFSV.IsSuppressEvents = True
        Try

        ' The filter selection is cleared only on first display, so later refreshes keep the
        ' user's choice.
        If Not _cfg.IsInitialised Then
            '' initial value, only set combobox selection on initial display
            IDs.VatTypeIDFilterComboBox.SelectedValue = Nothing
        End If

        '' refresh data source
        FILTER_PANEL_DATA.VatTypeID_CACHEITEM = APSV.DataLayer.VATType.Get()
        If Not FILTER_PANEL_DATA.VatTypeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.VatTypeID_CACHEITEM)

        '' update control
        IDs.VatTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.VatTypeID_CACHEITEM.Data, Common.DAL.Silos.VATType.Fields.VATTYPEID, Common.DAL.Silos.VATType.Fields.VATTYPENAME)

        Finally
        '' clear flag to suppress control events
        WFSV.IsSuppressEvents = False
        End Try

        '' update filter button control permisisons
        If _cfg.DataBinder.Filters_IsValid Then
            IDs.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ReadWrite
        Else
            IDs.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        IDs = Nothing
    End Sub

    Public Function Filters_IsValid() As Boolean
        ' Filtering needs a VAT type. The filter button is enabled only when this returns True.
        Return _cfg.Fields.VatTypeIDFilterComboBox.SelectedValue Is Nothing = False
    End Function


#Region "Grid Save"

    ''' <summary>
    ''' Deletes and saves flagged rows one by one. Failures are collected into ErrorData for the
    ''' next Refresh_Grid; processing continues past them.
    ''' </summary>
    Public Function Grid_Save() As Boolean
        '' prepare field accessor
        Dim IDs As Fields = _cfg.Fields

        ' When nothing is dirty, no calls are made and the counts are not reset.
        If IDs.Grid.IsDirty Then

            '' reset the success and error flags
            IDs.Grid.ResetCounts()

            'begin delete section
            For Each deletedRow In From dr In IDs.Grid.Data Where dr.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName) = True Select dr

                ' Deletes run first. The update pass below skips rows flagged deleted, so a row
                ' marked both changed and deleted is only deleted.
                Dim result As ProcResult
                result = APSV.DataLayer.VATRate.Delete(deletedRow.Field(Of Integer?)(Common.DAL.Silos.VATRate.Fields.VATRATEID))
                ' if we have a fail, record it on the grid
                If Not result.Success Then
                    ' HANDLE ANY UNKNOWN ERRORS HERE OTHERWISE BYPASSED ON SOME GRID SAVE ROUTINES AND A SCREEN SAVE ERROR IS OFTEN UNTRAPPED.
                    If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                    ' The text and flag are set before ImportRow so that the imported copy carries
                    ' them.
                    deletedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage)
                    deletedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                    ' add to the error grid
                    If IDs.Grid.ErrorData Is Nothing Then IDs.Grid.ErrorData = IDs.Grid.Data.Clone
                    IDs.Grid.ErrorData.ImportRow(deletedRow)
                    IDs.Grid.ErrorCount += 1
                Else
                    IDs.Grid.SuccessCount += 1
                End If
            Next
            'end delete section


            ' begin update and insert section
            For Each changedRow In From cr In IDs.Grid.Data Where cr.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName) = True AndAlso cr.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName) <> True Select cr

                Dim result As ProcResult
                result = APSV.DataLayer.VATRate.Save(changedRow.Field(Of Date?)(Common.DAL.Silos.VATRate.Fields.FROMDATE),
                                                     changedRow.Field(Of Decimal?)(Common.DAL.Silos.VATRate.Fields.VATRATE),
                                                     changedRow.Field(Of Integer?)(Common.DAL.Silos.VATRate.Fields.VATRATEID),
                                                     changedRow.Field(Of Integer?)(Common.DAL.Silos.VATRate.Fields.VATTYPEID)
                                                     )

                ' if we have a fail, record it on the grid
                If Not result.Success Then
                    ' HANDLE ANY UNKNOWN ERRORS HERE OTHERWISE BYPASSED ON SOME GRID SAVE ROUTINES AND A SCREEN SAVE ERROR IS OFTEN UNTRAPPED.
                    If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                    changedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage)
                    changedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                    ' add to the error grid
                    If IDs.Grid.ErrorData Is Nothing Then IDs.Grid.ErrorData = IDs.Grid.Data.Clone
                    IDs.Grid.ErrorData.ImportRow(changedRow)
                    IDs.Grid.ErrorCount += 1
                Else
                    IDs.Grid.SuccessCount += 1
                End If
            Next
            ' end update or insert section

        End If
        Return IDs.Grid.IsSuccess
    End Function

#End Region

End Class
End Namespace
