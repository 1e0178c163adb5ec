Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Helpers
Imports System.ComponentModel
Imports RalnoRo.WinForms.Attributes
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.Constants
Imports GALROREN.Common.Helpers.APSV
Namespace DispatchOrder_Dispatch.List
''' <summary>
''' Loads the dispatched-order list into the grid and merges back unsaved rows that failed
''' validation. It also fills the filter panel and decides whether the filter button is enabled.
''' </summary>
Public Class DataBinder

    Private ReadOnly _cfg As Configuration
    Public Property IsDirty As Boolean = False


    '**********************************************************************************************************
    'Method : New
    ' 
    'Purpose: Constructor
    '***********************************************************************************************************
    Public Sub New(configuration As Configuration)

        Me._cfg = configuration

    End Sub

    '**********************************************************************************************************
    'Method : Refresh_Grid
    ' 
    'Purpose: Refresh the Grid (such as on-open, refresh button click, cancel button click)
    '***********************************************************************************************************
    Public Sub Refresh_Grid()
        Dim screenFields As Fields = _cfg.Fields

        Try

            'Remote data call to get the records and place data directly into component
            Grid_DATA.CacheItem = GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder_DispatchList.Get(screenFields.DispatchedDateFromFilterDatePicker.Value, screenFields.DispatchedDateToFilterDatePicker.Value, screenFields.ConsignmentClientIDFilterComboBox.SelectedValue, screenFields.HasNonZeroTransportCostDispatchLoadOrderFilterCheckBox.IsChecked.Value)

            ' A failed data call is turned into a ScreenDataException. The handler below then
            ' closes the screen instead of binding a failed result.
            If Not Grid_DATA.CacheItem.Success Then
                Throw New ScreenDataException(Grid_DATA.CacheItem)
            End If

            'Determine whether some, all or no users can see the error column, based on the datatable current values at time of refresh (this can only be determined
            'programmatically using this technique - not done using SET PERMISSION AT DESIGN TIME
            screenFields.Grid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled

            Dim myTable As DataTable = Grid_DATA.CacheItem.Data

            'Add hidden standard columns at the start of every refresh
            myTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
            myTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            myTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            myTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            myTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})


            'insert rows from errorlist into myTable
            ' - might need to update existing rows because the refresh contains changes that overwrite the errors that have not yet been saved to the server

            'Only bother to insert rows if there are any errors
            If screenFields.Grid.ErrorData IsNot Nothing Then

                'List to track errors
                Dim errorList As List(Of String) = New List(Of String)

                For Each errorRow As DataRow In screenFields.Grid.ErrorData.Rows

                    'Get Primary key of row in error
                    Dim errorlist_UNIQUE_CHANGE_ID As Integer? = errorRow.Field(Of Integer?)(Fields.Grid_Columns.DispatchOrderID.ColumnName)

                    'Detect whether an unsaved error record exists for a record that represents a change to an existing record on the server
                    If errorlist_UNIQUE_CHANGE_ID Is Nothing Then

                        ' if the error row is for a new record on the server, we need to add the row back in here to the refreshed data.
                        Dim newRow As DataRow = myTable.NewRow
                        newRow.ItemArray = errorRow.ItemArray
                        ' Inserting at position 0 keeps unsaved new records at the top of the
                        ' grid. Each later one goes above the earlier ones, so re-added rows end
                        ' up in reverse of their ErrorData order.
                        myTable.Rows.InsertAt(newRow, 0)


                    Else

                        ' if the error row is for a changed existing record on the server
                        ' then we need to find the rows with the same ID and replace them, of which there should be only 1?

                        Dim targetRows As IEnumerable(Of DataRow) =
                                    From row As DataRow In myTable.Rows
                                    Where row.Field(Of Integer?)(Fields.Grid_Columns.DispatchOrderID.ColumnName) = errorlist_UNIQUE_CHANGE_ID
                                    Select row

                        ' No refreshed row has this ID, so the record was removed or changed on
                        ' the server since the error was raised. The error cannot be shown in the
                        ' grid and is reported to the user instead.
                        If Not targetRows.Any Then
                            Dim errorText As String = errorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                            ' Only the part of the error text from the first '*' onward is shown.
                            ' The error text must contain a '*', and must not be null, for this
                            ' line to work.
                            errorList.Add($"{Fields.Grid_Columns.DispatchOrderID.ColumnName}: {errorlist_UNIQUE_CHANGE_ID}{vbNewLine}{errorText.Substring(errorText.IndexOf("*"c))}{vbNewLine}" & "")
                        Else
                            ' targetRows is a deferred query, so it is evaluated here again. Only
                            ' the first row with a matching DispatchOrderID is overwritten.
                            ' Copying the whole ItemArray also carries the error row's hidden flag
                            ' and error-text values onto the refreshed row.
                            myTable.Rows(myTable.Rows.IndexOf(targetRows(0))).ItemArray = errorRow.ItemArray
                        End If

                    End If

                Next

                ' The user gets one message listing every error that could not be placed, rather
                ' than one message per row.
                If errorList.Count > 0 Then

                    MessageBoxHelper.ShowOK(
                    $"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}" &
                    $"Rows affected:{vbNewLine & vbNewLine}" &
                    $"{String.Join(vbNewLine, errorList.ToArray)}")

                End If

                'Test to see if the datatable contains more rows than the number of errors
                If screenFields.Grid.ErrorData.Rows.Count > errorList.Count Then
                    'We have both error and non-error records in the datatable so allow the user to see the Error column
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Visible
                Else
                    'We only have rows in the datatable that are entirely in error so DO NOT show the Error column
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                End If

                'IsDirty is a field assigned only when errors are being added to the grid
                'The refreshgrid routine, if it detects a clearly added record (zero rows -> 1 row), sets IsDirty to TRUE
                'In the case of an error being resolved, IsDirty is set to true because the grid is clearly being changed from zero errors to one or more errors.
                screenFields.Grid.IsDirty = True

            Else
                'The refreshgrid routine, if it detects a clearly added record (zero rows -> 1 row), sets IsDirty to TRUE
                'In the case of an error being resolved, IsDirty must be manually set to FALSE because the REFRESHGRID method will detect that we are going from
                'zero rows to 1 or more rows - as the error columns NOT the error rows are being shown (EXPAND GRID BUTTON IS SELECTED), when all errors are
                'fixed, the last error makes the grid go from zero to 1 rows and so the REFRESHGRID method will think that grid changes exist. Therefore we
                'must manually set the IsDirty to FALSE to allow the user to go to another menu option.
                'To summarise, this special case handled here is ONLY RELEVANT WHEN EXPAND GRID BUTTON - ON MODAL DIALOGS - IS SELECTED.

                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                screenFields.Grid.IsDirty = False

            End If

            'Very important to NULL the errors as we may carry out several add/deletes from the errorlist without clicking the SAVE button.
            'failure to perform this step will result in the SAVE button validation, to see if previous errors exist, will see current errors present.
            screenFields.Grid.ErrorData = Nothing

            ' Refresh grid. There is already a data table of errors so just pass Nothing.
            screenFields.Grid.RefreshGrid(myTable, Nothing)

            'Apply control permissions to related controls - particularly the grid component and any controls that are dependent on grid values.
            screenFields.Grid.ControlPermissions.ApplyPermissionType()


        Catch ex As ScreenDataException

            ' This passes on the parameter text and the user-facing message that were carried by
            ' the failed cache item.
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception

            _cfg.SetAbortAndClose(ex)

        Finally

            ' This runs after either handler, and also after a successful refresh. The screen is
            ' closed only when one of the handlers flagged it for abort.
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If

        End Try

    End Sub





    '**********************************************************************************************************
    'Method : RefreshMainFilters
    ' 
    'Purpose: Fills the combo controls of value required for the data controlled by the main form. This method is called
    ' on-open and when the Refresh button is selected. This method is not called when a single control within the filter panel
    ' has its value changed (see PROPERTY CHANGED event, FilterPanel.vb
    '***********************************************************************************************************


    Public Sub RefreshMainFilters()

        Dim screenFields As Fields = _cfg.Fields

        ' Control value changes below must not raise filter or grid events until the filters are
        ' fully set. Events are turned back on after the spawn-parameter step, or before a failed load is thrown.
        WFSV.IsSuppressEvents = True


        'Set default control values ***ONLY*** when the screen is first open and the Filter Panel has just been displayed.
        If Not _cfg.IsInitialised Then


            ' Both dates start empty on first open. Filters_IsValid therefore returns False, and
            ' the filter button starts hidden until both dates are entered.
            screenFields.DispatchedDateFromFilterDatePicker.Value = Nothing
            screenFields.DispatchedDateToFilterDatePicker.Value = Nothing

            screenFields.ConsignmentClientIDFilterComboBox.SelectedValue = Nothing

            screenFields.HasNonZeroTransportCostDispatchLoadOrderFilterCheckBox.IsChecked = False
        End If

        '----------------------------------------------------------------------------------------------------------------------------------
        'REFRESH ALL COMBO BOXES and TREEVIEWS FROM THE SAME SOURCE DATA THAT POPULATES THEM ON-OPEN
        '----------------------------------------------------------------------------------------------------------------------------------
        FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM = GALROREN.Common.Helpers.APSV.DataLayer.Client_SimpleList.Get()
        ' A failed client list load throws here. No Try block in this method catches it, so it
        ' goes back to the caller.
        If Not FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM.Success Then
            WFSV.IsSuppressEvents = False
            Throw New ScreenDataException(FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM)
        End If

        ' The combo stores CLIENTID as its value and shows CLIENTNAME. Refresh_Grid passes the
        ' selected ID straight to the data call.
        screenFields.ConsignmentClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.Client_SimpleList.Fields.CLIENTID, GALROREN.Common.DAL.Silos.Client_SimpleList.Fields.CLIENTNAME)

        '----------------------------------------------------------------------------------------------------------------------------------
        'SPECIFIC VALUES ONLY
        '----------------------------------------------------------------------------------------------------------------------------------
        'SOMETIMES AN EXTERNAL PROCESS (OUTSIDE OF THIS FORM) MIGHT SPAWN THIS FORM AND ALSO PASS THROUGH PARAMETERS THAT RELATE TO CONTROL VALUES THAT SHOULD BE SET.
        'THIS IS COMMON WITH TRANSACTION DOCUMENT FORMS (E.G. INVOICE) YET MIGHT NOT BE COMMON FOR A LIST FORM
        'THIS IS BEST COMPLETED AT THE END OF THIS ROUTINE AS WE DO NOT WANT SOME UNRELATED FILTER SELECTION OR GRID COLUMN FILTER EVENT TRIGGERED PART-WAY
        'THROUGH BY CHANGES IN CONTROL VALUES INITIALLY TAKES PLACE BUT BECAUSE THE SCREEN HAS NOT YET BEEN INITIALISED, WE ARE NOT ACTUALLY WISHING 
        'TO APPLY A SEARCH / FILTER
        If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then

            ' The default is applied again only when no spawn values were passed, so parameters
            ' supplied by a spawning process are left as set.
            screenFields.HasNonZeroTransportCostDispatchLoadOrderFilterCheckBox.IsChecked = False

        End If

        WFSV.IsSuppressEvents = False

        ' This check runs after events are turned back on, so the button state reflects the final
        ' control values.
        If _cfg.DataBinder.Filters_IsValid Then
            screenFields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
            screenFields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
        End If

        screenFields = Nothing

    End Sub

    '**********************************************************************************************************
    'Method : Filters_IsValid
    ' 
    'Purpose: On filter click check the form is valid.
    '***********************************************************************************************************
    Public Function Filters_IsValid() As Boolean

        'Filters imply comparison, mixing, mathematics, truth evaluation and logic.
        'This function should be used whenever business decisions need to be made in data collection and preparation

        Dim screenFields As Fields = _cfg.Fields

        'A date field has no value (empty)?
        If Not screenFields.DispatchedDateFromFilterDatePicker.Value.HasValue OrElse Not screenFields.DispatchedDateToFilterDatePicker.Value.HasValue Then
            ' Both dates are required. If either one is empty, the filter is invalid and no range
            ' checks are done.
            Return False
        End If

        'The current value of a date field has exceeded an allowed range (can only happen via manual keyboard entry)
        If screenFields.DispatchedDateFromFilterDatePicker.Value.HasValue AndAlso screenFields.DispatchedDateFromFilterDatePicker.Value.Value < screenFields.DispatchedDateFromFilterDatePicker.MinValue Then Return False
        ' Values outside the picker's MinValue to MaxValue range can only arrive through typed
        ' entry. Each date is checked against its own picker's limits.
        If screenFields.DispatchedDateFromFilterDatePicker.Value.HasValue AndAlso screenFields.DispatchedDateFromFilterDatePicker.Value.Value > screenFields.DispatchedDateFromFilterDatePicker.MaxValue Then Return False
        If screenFields.DispatchedDateToFilterDatePicker.Value.HasValue AndAlso screenFields.DispatchedDateToFilterDatePicker.Value.Value < screenFields.DispatchedDateToFilterDatePicker.MinValue Then Return False
        If screenFields.DispatchedDateToFilterDatePicker.Value.HasValue AndAlso screenFields.DispatchedDateToFilterDatePicker.Value.Value > screenFields.DispatchedDateToFilterDatePicker.MaxValue Then Return False

        Return True
    End Function

End Class
End Namespace
