' Loads and refreshes a filtered grid of asset service items. One routine fills the filter panel's
' lookup combo boxes and sets first-time defaults. Another fetches grid rows for the current
' filter values and merges back error rows kept from a previous save. Two predicates decide
' whether the filter button may be used. Every method reaches the screen's controls through the
' shared Configuration's Fields, and fetched lists are kept in the GRID_DATA and FILTER_PANEL_DATA
' caches. Refresh_Grid reads the filter values that RefreshMainFilters sets, so the filters need
' values before the grid query runs.
Option Explicit On
Option Infer Off
Option Strict On
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Enums
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Enums
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports Telerik.WinControls.UI

Namespace AssetServiceItem_CodeAndFailure.List
    Public Class DataBinder

        ''' <summary>
        ''' Shared screen configuration. It supplies the controls, the initialisation and spawn
        ''' state, and the abort-and-close mechanism used on failure.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        Public Property IsDirty As Boolean = False

        Public Sub New(ByVal configuration As Configuration)

            _cfg = configuration

        End Sub

        ''' <summary>
        ''' Re-queries the grid with the current filter values, adds bookkeeping columns, and
        ''' re-applies pending error rows so that a failed save is shown again on top of fresh data.
        ''' </summary>
        Public Sub Refresh_Grid()

            Dim f As Fields = _cfg.Fields

            ' Any failure here, including a data-layer result that is not successful, becomes an
            ' abort request on the configuration instead of escaping to the caller.
            Try

                '------------------------------------------------------------------------
                ' get the new data
                '------------------------------------------------------------------------

                GRID_DATA.CACHEITEM = APSV.DataLayer.AssetServiceItem_CodeAndFailureList.Get(f.ProcessedFromDateFilterDatePicker.Value, f.ProcessedToDateFilterDatePicker.Value, f.AssetModelIDFilterComboBox.SelectedValue, CStr(f.AssetSerialNoFilterTextBox.Value), f.AssetTypeIDFilterComboBox.SelectedValue, f.ConsignmentClientIDFilterComboBox.SelectedValue, f.FailureCategoryIDFilterComboBox.SelectedValue, f.FilterAssetServiceItemStatusIDFilterComboBox.SelectedValue, f.IsInStockFilterCheckBox.IsChecked.Value, f.IsLastFilterCheckBox.IsChecked.Value, f.RepairSuccessYNAnswerIDFilterComboBox.SelectedValue, f.ServiceContractIDFilterComboBox.SelectedValue, f.ServiceItemTypeIDFilterComboBox.SelectedValue)
                ' The result carries a success flag instead of throwing, so it is checked here.
                ' The cached item itself is wrapped in the exception so its details reach the
                ' abort handler.
                If Not GRID_DATA.CACHEITEM.Success Then Throw New ScreenDataException(GRID_DATA.CACHEITEM, False, False)
                ' Only the runtime permission is set here. It takes effect when
                ' ApplyPermissionType runs after the grid has been refreshed.
                f.Grid.ControlPermissions.RuntimePermissionType = PermissionType.AllowedToEdit

                '------------------------------------------------------------------------
                ' Add additional columns required for the grid
                '------------------------------------------------------------------------

                Dim df As DataTable = GRID_DATA.CACHEITEM.Data
                ' The query does not return these five columns. They are added before error rows
                ' are merged because the ItemArray copies below need the error rows to have the
                ' same column layout as this table, extra columns included. New rows take the
                ' defaults: valid, not deleted, unchanged, no error.
                df.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                df.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                df.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                df.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                df.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                '------------------------------------------------------------------------
                ' If there are Grid_ErrorData then set the errors on the grid
                '------------------------------------------------------------------------

                If Not f.Grid.ErrorData Is Nothing Then
                    ' Collects a description of each error row whose item no longer appears in the
                    ' fresh data, so they can be shown in one message after the loop.
                    Dim unfoundErrorRows As New List(Of String)
                    For Each dr As DataRow In f.Grid.ErrorData.Rows

                        '------------------------------------------------------------------------
                        ' set the error on the grid datatable so it can display on the grid
                        ' Match unique key must set the error worst error on the grid datatable only
                        '------------------------------------------------------------------------

                        Dim match_AssetServiceItemID As Integer? = dr.Field(Of Integer?)(Fields.Grid_Columns.AssetServiceItemID.ColumnName)

                        ' The ID is nullable, so a null ID makes this comparison Nothing, which If
                        ' treats as False. Null, zero and negative IDs all take the insert branch,
                        ' as rows that have no saved counterpart.
                        If match_AssetServiceItemID > 0 Then

                            ' Finds the fresh row with the same AssetServiceItemID so the error
                            ' row's values, including its error flags and text, can replace it.
                            Dim gridDataRow As IEnumerable(Of DataRow) = From row As DataRow In df.AsEnumerable() Where row.Field(Of Integer?)(Fields.Grid_Columns.AssetServiceItemID.ColumnName) = match_AssetServiceItemID Select row

                            If Not gridDataRow.Any Then
                                Dim rowErrorText As String = dr.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                ' Only the part of the error text from the first asterisk onward
                                ' is shown. For example, "Save failed *Name required" adds "*Name
                                ' required" and a line break. Text without an asterisk adds
                                ' nothing after the ID line.
                                unfoundErrorRows.Add($"{Fields.Grid_Columns.AssetServiceItemID.ColumnName}: {match_AssetServiceItemID}{vbNewLine}{If(rowErrorText IsNot Nothing AndAlso rowErrorText.IndexOf("*"c) >= 0, rowErrorText.Substring(rowErrorText.IndexOf("*"c)) & vbNewLine, "")}")
                            Else
                                ' Overwrites every column of the matching row in place, so the
                                ' grid shows the error row's values instead of the values just
                                ' read from the database.
                                df.Rows(df.Rows.IndexOf(gridDataRow(0))).ItemArray = dr.ItemArray
                            End If

                        Else

                            ' Rows without a positive ID have no match in the fresh data, so they
                            ' are added as new rows. Each is inserted at position 0, so several
                            ' such rows end up in reverse order: error rows A then B appear as B,
                            ' A at the top of the grid.
                            Dim newRow As DataRow = df.NewRow
                            newRow.ItemArray = dr.ItemArray
                            df.Rows.InsertAt(newRow, 0)

                        End If

                    Next

                    ' Rows that could not be placed are reported together in one message instead
                    ' of being dropped without notice.
                    If unfoundErrorRows.Count > 0 Then
                        MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}Rows affected:{vbNewLine & vbNewLine}{String.Join(vbNewLine, unfoundErrorRows.ToArray)}", False)
                    End If

                    ' The error button is shown only if at least one error row made it onto the
                    ' grid. With three error rows and all three unfound, the counts are equal and
                    ' the button is hidden.
                    If f.Grid.ErrorData.Rows.Count > unfoundErrorRows.Count Then
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.AllowedToView
                    Else
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.AllowedToNeither
                    End If
                    ' When error data existed the grid holds the re-applied rows, so it is marked
                    ' dirty. Otherwise the rows come straight from the query and the grid is
                    ' marked clean.
                    f.Grid.IsDirty = True
                Else
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.AllowedToNeither
                    f.Grid.IsDirty = False
                End If

                '------------------------------------------------------------------------
                ' Now Refresh the Grid
                ' Reset the grid Error Data
                '------------------------------------------------------------------------

                f.Grid.ErrorData = Nothing
                ' ErrorData is cleared just before this so a later refresh does not apply the same
                ' errors again. The merged table, with its inserted and overwritten rows, becomes
                ' the grid's source.
                f.Grid.RefreshGrid(df, Nothing)

                '------------------------------------------------------------------------
                'Apply Permission Types
                '------------------------------------------------------------------------

                f.Grid.ControlPermissions.ApplyPermissionType()

            Catch ex As ScreenDataException

                ' The abort receives the exception together with the message, parameter text and
                ' user message taken from it.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                ' Any other exception aborts with only the exception itself.
                _cfg.SetAbortAndClose(ex)

            Finally

                ' Runs after both success and failure. The critical-error screen is raised
                ' whenever the configuration is flagged to abort.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If

            End Try

        End Sub


        ''' <summary>
        ''' Loads every filter lookup list and applies first-time defaults unless the screen was
        ''' opened with spawn values. It then refreshes the filters that depend on other filters and
        ''' enables or disables the filter button.
        ''' </summary>
        Public Sub RefreshMainFilters()

            Dim f As Fields = _cfg.Fields

            ' Event suppression stops change handlers from firing while values are set in code.
            ' The Finally block turns it back on even when a lookup load throws, and that
            ' exception still reaches the caller because it is not caught here.
            WFSV.IsSuppressEvents = True
            Try

            '------------------------------------------------------------------------
            ' Reset selected values
            '------------------------------------------------------------------------

            If Not _cfg.IsInitialised Then
                ' On the first pass every filter starts empty, so the defaults applied below begin
                ' from a known state.
                f.ConsignmentClientIDFilterComboBox.SelectedValue = Nothing
                f.ProcessedFromDateFilterDatePicker.Value = Nothing
                f.ProcessedToDateFilterDatePicker.Value = Nothing
                f.AssetTypeIDFilterComboBox.SelectedValue = Nothing
                f.AssetModelIDFilterComboBox.SelectedValue = Nothing
                f.ServiceContractIDFilterComboBox.SelectedValue = Nothing
                f.ServiceItemTypeIDFilterComboBox.SelectedValue = Nothing
                f.FailureCategoryIDFilterComboBox.SelectedValue = Nothing
                f.RepairSuccessYNAnswerIDFilterComboBox.SelectedValue = Nothing
                f.FilterAssetServiceItemStatusIDFilterComboBox.SelectedValue = Nothing
                f.AssetSerialNoFilterTextBox.Value = Nothing
                f.IsInStockFilterCheckBox.IsChecked = False
                f.IsLastFilterCheckBox.IsChecked = False

            End If

            '------------------------------------------------------------------------
            ' Refresh LookupLists for Filters
            '------------------------------------------------------------------------

            FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM = APSV.DataLayer.Client_OwnerList.Get(False, True, Nothing, Nothing)
            ' Each lookup follows the same pattern: fetch the list into the cache, throw if the
            ' result failed, then bind the combo box to the list's ID and name columns.
            If Not FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM, False, False)
            f.ConsignmentClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM.Data, Client_OwnerList.Fields.CLIENTID, Client_OwnerList.Fields.CLIENTNAME)

            '------------------------------------------------------------------------
            ' Get initial value for ProcessedFromDateFilterDatePicker Value
            ' if the value is not initialised without a spawn value
            '------------------------------------------------------------------------

            If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then
                ' Sets a seven-day window ending on the system date: a system date on day 10 of a
                ' month gives day 3 to day 10. If SysDate is Nothing, the null-conditional leaves
                ' the from date empty.
                f.ProcessedFromDateFilterDatePicker.Value = APSV.SysDate?.AddDays(-7.0)
            End If

            '------------------------------------------------------------------------
            ' Get initial value for ProcessedToDateFilterDatePicker Value
            ' if the value is not initialised without a spawn value
            '------------------------------------------------------------------------

            If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then
                f.ProcessedToDateFilterDatePicker.Value = APSV.SysDate
            End If

            FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = APSV.DataLayer.AssetType_SimpleList.Get(Nothing, Nothing)
            If Not FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM, False, False)
            f.AssetTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Data, AssetType_SimpleList.Fields.ASSETTYPEID, AssetType_SimpleList.Fields.ASSETTYPENAME)

            FILTER_PANEL_DATA.AssetModelID_CACHEITEM = APSV.DataLayer.AssetModel_SimpleList.Get(Nothing, Nothing, False)
            If Not FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.AssetModelID_CACHEITEM, False, False)
            f.AssetModelIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Data, AssetModel_SimpleList.Fields.ASSETMODELID, AssetModel_SimpleList.Fields.ASSETMODELNAME)

            FILTER_PANEL_DATA.ServiceItemTypeID_CACHEITEM = APSV.DataLayer.ServiceItemType.Get(Nothing)
            If Not FILTER_PANEL_DATA.ServiceItemTypeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ServiceItemTypeID_CACHEITEM, False, False)
            f.ServiceItemTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ServiceItemTypeID_CACHEITEM.Data, ServiceItemType.Fields.SERVICEITEMTYPEID, ServiceItemType.Fields.SERVICEITEMTYPENAME)

            '------------------------------------------------------------------------
            ' set if the screen is not already initialised
            '------------------------------------------------------------------------

            If Not _cfg.IsInitialised Then
                '------------------------------------------------------------------------
                ' Set Selected Values depending on Spawn becasue it uses lookups
                ' and spawn values can be lookup IDs or lookup text.
                '------------------------------------------------------------------------

                If Not _cfg.SpawnParameters.HasSpawnCallValue Then
                    ' Without spawn values, the service item type is restored from the value held
                    ' in FilterAutoPopulateHelper.
                    f.ServiceItemTypeIDFilterComboBox.SelectedValue = FilterAutoPopulateHelper.ServiceItemTypeID
                End If

                ' Writes the current selection back to the helper on every first pass, including
                ' when spawn values were supplied.
                FilterAutoPopulateHelper.ServiceItemTypeID = f.ServiceItemTypeIDFilterComboBox.SelectedValue

            End If

            FILTER_PANEL_DATA.RepairSuccessYNAnswerID_CACHEITEM = APSV.DataLayer.YNAnswer_PassFail.Get()
            If Not FILTER_PANEL_DATA.RepairSuccessYNAnswerID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.RepairSuccessYNAnswerID_CACHEITEM, False, False)
            f.RepairSuccessYNAnswerIDFilterComboBox.Initialize(FILTER_PANEL_DATA.RepairSuccessYNAnswerID_CACHEITEM.Data, YNAnswer_PassFail.Fields.YNANSWERID, YNAnswer_PassFail.Fields.YNANSWERNAME)
            ' The default selections here (0, and -2 for the status combo box below) are applied
            ' only on a first load without spawn values, after each list has been bound.
            If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then f.RepairSuccessYNAnswerIDFilterComboBox.SelectedValue = 0

            FILTER_PANEL_DATA.FilterAssetServiceItemStatusID_CACHEITEM = APSV.DataLayer.AssetServiceItemStatus.Get()
            If Not FILTER_PANEL_DATA.FilterAssetServiceItemStatusID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.FilterAssetServiceItemStatusID_CACHEITEM, False, False)
            f.FilterAssetServiceItemStatusIDFilterComboBox.Initialize(FILTER_PANEL_DATA.FilterAssetServiceItemStatusID_CACHEITEM.Data, AssetServiceItemStatus.Fields.ASSETSERVICEITEMSTATUSID, AssetServiceItemStatus.Fields.ASSETSERVICEITEMSTATUSNAME)
            If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then f.FilterAssetServiceItemStatusIDFilterComboBox.SelectedValue = -2

            ' Both check boxes were cleared above and are set to checked here. Filters_IsSelected
            ' counts an unchecked box as a selection.
            If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then f.IsInStockFilterCheckBox.IsChecked = True

            If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then f.IsLastFilterCheckBox.IsChecked = True

            '------------------------------------------------------------------------
            ' Refresh Filters that are dependent on other filters
            ' Apply Permission Types
            '------------------------------------------------------------------------

            If f.ConsignmentClientIDFilterComboBox.SelectedValue IsNot Nothing Then
                ' Service contracts are listed only for the selected client, so this step runs
                ' after the client combo box is bound. With no client selected, the contract
                ' filter is cleared and made view-only.
                FILTER_PANEL_DATA.ServiceContractID_CACHEITEM = APSV.DataLayer.ServiceContract_SimpleList.Get(Nothing, Nothing, Nothing, f.ConsignmentClientIDFilterComboBox.SelectedValue, False, False, False, False)
                If Not FILTER_PANEL_DATA.ServiceContractID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ServiceContractID_CACHEITEM, False, False)
                f.ServiceContractIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ServiceContractID_CACHEITEM.Data, ServiceContract_SimpleList.Fields.SERVICECONTRACTID, ServiceContract_SimpleList.Fields.SERVICECONTRACTNAME)
                f.ServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.AllowedToEdit
            Else
                f.ServiceContractIDFilterComboBox.SelectedValue = Nothing
                f.ServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.AllowedToView
            End If

            If f.ServiceItemTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
                ' Failure categories likewise depend on the service item type chosen above,
                ' including a value restored from FilterAutoPopulateHelper. Without a type, the
                ' category filter is cleared and made view-only.
                FILTER_PANEL_DATA.FailureCategoryID_CACHEITEM = APSV.DataLayer.FailureCategory_List.Get(Nothing, False, f.ServiceItemTypeIDFilterComboBox.SelectedValue, Nothing)
                If Not FILTER_PANEL_DATA.FailureCategoryID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.FailureCategoryID_CACHEITEM, False, False)
                f.FailureCategoryIDFilterComboBox.Initialize(FILTER_PANEL_DATA.FailureCategoryID_CACHEITEM.Data, FailureCategory_List.Fields.FAILURECATEGORYID, FailureCategory_List.Fields.FAILURECATEGORYNAME)
                f.FailureCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.AllowedToEdit
            Else
                f.FailureCategoryIDFilterComboBox.SelectedValue = Nothing
                f.FailureCategoryIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.AllowedToView
            End If

            Finally
            WFSV.IsSuppressEvents = False
            End Try

            ' Runs after event suppression ends. The filter button is editable only when the
            ' configuration's DataBinder finds the filters valid; otherwise it can be neither
            ' viewed nor edited.
            If _cfg.DataBinder.Filters_IsValid Then
                f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.AllowedToEdit
            Else
                f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.AllowedToNeither
            End If

            f = Nothing

        End Sub

        ''' <summary>
        ''' Requires a client, both processed dates and an asset type, each date within its picker's
        ''' minimum and maximum, and at least one filter selected.
        ''' </summary>
        Public Function Filters_IsValid() As Boolean
            Dim f As Fields = _cfg.Fields

            If f.ConsignmentClientIDFilterComboBox.SelectedValue Is Nothing Then Return False

            If f.ProcessedFromDateFilterDatePicker.Value Is Nothing Then Return False

            If f.ProcessedToDateFilterDatePicker.Value Is Nothing Then Return False

            If f.AssetTypeIDFilterComboBox.SelectedValue Is Nothing Then Return False

            ' The range checks come after the null checks, so each date compared here is present.
            If f.ProcessedFromDateFilterDatePicker.Value < f.ProcessedFromDateFilterDatePicker.MinValue Then Return False
            If f.ProcessedFromDateFilterDatePicker.Value > f.ProcessedFromDateFilterDatePicker.MaxValue Then Return False

            If f.ProcessedToDateFilterDatePicker.Value < f.ProcessedToDateFilterDatePicker.MinValue Then Return False
            If f.ProcessedToDateFilterDatePicker.Value > f.ProcessedToDateFilterDatePicker.MaxValue Then Return False

            If Filters_IsSelected() = False Then Return False

            Return True

        End Function

        ''' <summary>
        ''' Returns True as soon as any filter differs from the cleared state set on first load: a
        ''' non-null combo box, date or serial number, or a check box that is not checked.
        ''' </summary>
        Public Function Filters_IsSelected() As Boolean
            Dim f As Fields = _cfg.Fields

            If f.ConsignmentClientIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
            If f.ProcessedFromDateFilterDatePicker.Value IsNot Nothing Then Return True
            If f.ProcessedToDateFilterDatePicker.Value IsNot Nothing Then Return True
            If f.AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
            If f.AssetModelIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
            If f.ServiceContractIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
            If f.ServiceItemTypeIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
            If f.FailureCategoryIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
            If f.RepairSuccessYNAnswerIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
            If f.FilterAssetServiceItemStatusIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
            If f.AssetSerialNoFilterTextBox.Value IsNot Nothing Then Return True
            ' IsChecked is nullable (Refresh_Grid reads its Value), so a null state compares as
            ' Nothing and does not count as a selection. Only an explicit False counts.
            If f.IsInStockFilterCheckBox.IsChecked = False Then Return True
            If f.IsLastFilterCheckBox.IsChecked = False Then Return True

            Return False

        End Function

    End Class

End Namespace
