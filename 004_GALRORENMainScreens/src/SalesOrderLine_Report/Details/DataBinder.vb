' Loads data into a sales order line report screen and keeps its filter panel consistent, working
' on the controls reached through the configuration object's Fields. RefreshMainFilters fills the
' client, asset type and service type lists and sets default dates on first load. It then enables
' or clears the dependent asset model, service contract and sales order controls before deciding
' whether the filter button shows. Refresh_SalesOrderLine_Summary_ReportGrid reads the current
' filter values, fetches the report rows, merges any error rows the grid still holds, and rebinds
' the grid. Data layer failures raise ScreenDataException, and only the grid refresh catches it,
' flagging the configuration to abort and close the screen.
#Region "Option Statements"

Option Explicit On
Option Strict On
Option Infer Off

#End Region

#Region "Imports Statements"

Imports GALROREN.Common.DAL
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Structures

#End Region

Namespace SalesOrderLine_Report.Details

    ''' <summary>
    ''' Holds no data of its own beyond the configuration reference and a dirty flag; every method
    ''' reads and writes controls through _cfg.Fields, so the configuration's fields must exist
    ''' before any method here is called.
    ''' </summary>
    Public Class DataBinder

#Region " Variables, Enums, etc."

        ''' <summary> A reference to our configuration object. </summary>
        Private ReadOnly _cfg As Configuration


#Region " Property 'IsDirty'"

        ''' <summary>
        ''' Backing store for IsDirty; the constructor sets it to False and no method in this class
        ''' changes it afterwards.
        ''' </summary>
        Private _IsDirty As Boolean

        ''' <summary> Returns / Sets if the form has unsaved changes. </summary>
        Public Property IsDirty() As Boolean
            Get
                Return _IsDirty
            End Get
            Set(value As Boolean)
                _IsDirty = value
            End Set
        End Property

#End Region


#End Region

#Region " Constructor and Destructor "

        ''' <summary> The constructor. </summary>
        Public Sub New(configuration As Configuration)

            ' Flag that the form is currently not dirty, as NOTHING has been bound yet.
            IsDirty = False

            ' Assign the configuration object.
            _cfg = configuration


        End Sub

#End Region

#Region " Screen Specific Code Region "

        ''' <summary>
        ''' Rebuilds the report grid from the current filter values and folds in error rows left in
        ''' the grid's ErrorData, so rows that failed earlier stay visible with their error text.
        ''' </summary>
        Public Sub Refresh_SalesOrderLine_Summary_ReportGrid()

            ' Get a reference to the fields
            With _cfg.Fields

                ' Errors raised anywhere in the block, including ScreenDataException thrown on a
                ' failed fetch, end up in the Catch clauses below rather than reaching the caller.
                Try

                    ' Refresh the grid
                    SalesOrderLine_Summary_ReportGrid_DATA.CacheItem = APSV.DataLayer.SalesOrderLine_Summary_ReportList.Get(.AssetModelIDFilterComboBox.SelectedValue,
                                 .AssetTypeIDFilterComboBox.SelectedValue,
                                 .ConsignmentClientIDFilterComboBox.SelectedValue,
                                 CType(.ActualDeliveryDateFromFilterDatePicker, DateTimePicker).Value,
                                 CType(.ActualDeliveryDateToFilterDatePicker, DateTimePicker).Value,
                                 CType(.CheckedInDateFromFilterDatePicker, DateTimePicker).Value,
                                 CType(.CheckedInDateToFilterDatePicker, DateTimePicker).Value,
                                 .FilterSalesOrderID,
                                 .FilterServiceContractIDFilterComboBox.SelectedValue,
                                 .FilterServiceTypeIDFilterComboBox.SelectedValue)

                    ' A failed fetch is turned into ScreenDataException so the first Catch records
                    ' its parameter and user message before the screen is closed.
                    If Not SalesOrderLine_Summary_ReportGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(SalesOrderLine_Summary_ReportGrid_DATA.CacheItem, False, False)

                    ' Set runtime permissions.
                    .SalesOrderLine_Summary_ReportGrid.ControlPermissions.RuntimePermissionType = PermissionType.Editable

                    ' The five status columns are added before any error rows are merged, because
                    ' ItemArray copies values by position and the error rows carry these columns
                    ' too; the error data therefore has to keep the same column order as this
                    ' table.
                    Dim table As DataTable = SalesOrderLine_Summary_ReportGrid_DATA.CacheItem.Data

                    ' Add error columns
                    table.Columns.Add(New DataColumn(Fields.SalesOrderLine_Summary_ReportGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                    table.Columns.Add(New DataColumn(Fields.SalesOrderLine_Summary_ReportGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    table.Columns.Add(New DataColumn(Fields.SalesOrderLine_Summary_ReportGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    table.Columns.Add(New DataColumn(Fields.SalesOrderLine_Summary_ReportGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                    table.Columns.Add(New DataColumn(Fields.SalesOrderLine_Summary_ReportGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                    ' ErrorData is the only input for the merge and is set to Nothing after it, so
                    ' each set of error rows is merged once per refresh.
                    If .SalesOrderLine_Summary_ReportGrid.ErrorData IsNot Nothing Then

                        ' Collects a message for each error row whose matching grid row is no
                        ' longer in the freshly fetched data.
                        Dim rowErrs As New List(Of String)
                        For Each errorRow As DataRow In .SalesOrderLine_Summary_ReportGrid.ErrorData.Rows

                            ' ConsignmentClientID is the key used to pair an error row with a
                            ' fetched row; a null key means the error row has no counterpart to
                            ' look for.
                            Dim ConsignmentClientID As Integer? = errorRow.Field(Of Integer?)(Fields.SalesOrderLine_Summary_ReportGrid_Columns.ConsignmentClientID.ColumnName)

                            If ConsignmentClientID IsNot Nothing Then
                                ' The nullable comparison yields Nothing for fetched rows whose
                                ' key is null, so those rows never match; if several rows share
                                ' the key, only the first is replaced below.
                                Dim newRow As IEnumerable(Of DataRow) = From row As DataRow In table.AsEnumerable() Where row.Field(Of Integer?)(Fields.SalesOrderLine_Summary_ReportGrid_Columns.ConsignmentClientID.ColumnName) = ConsignmentClientID Select row

                                If Not newRow.Any Then

                                    Dim errorText As String = errorRow.Field(Of String)(Fields.SalesOrderLine_Summary_ReportGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                    ' Each lost row is reported by its key followed by the part of
                                    ' its error text that starts at the first asterisk.
                                    rowErrs.Add($"{Fields.SalesOrderLine_Summary_ReportGrid_Columns.ConsignmentClientID.ColumnName}: {ConsignmentClientID}{vbNewLine}{errorText.Substring(errorText.IndexOf("*"c))}{vbNewLine}" & "")

                                Else

                                    ' Overwrites the whole fetched row with the error row's
                                    ' values, so the user sees the values that failed rather than
                                    ' the stored ones.
                                    table.Rows(table.Rows.IndexOf(newRow(0))).ItemArray = errorRow.ItemArray

                                End If

                            Else

                                ' Error rows without a key cannot be matched, so they are added as
                                ' new rows at position 0 and appear at the top of the grid.
                                Dim newRow As DataRow = table.NewRow()
                                newRow.ItemArray = errorRow.ItemArray
                                table.Rows.InsertAt(newRow, 0)

                            End If

                        Next

                        ' Shown once for all lost rows rather than once per row.
                        If rowErrs.Count > 0 Then MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbNewLine & vbNewLine}Rows affected:{vbNewLine & vbNewLine}{String.Join(vbNewLine, rowErrs.ToArray())}", False)

                        ' The error button stays available only if at least one error row reached
                        ' the grid. For example, 3 error rows with 1 lost gives 3 > 1 and the
                        ' button is Disabled; 3 rows all lost gives 3 > 3, which is false, so it
                        ' is Hidden.
                        If .SalesOrderLine_Summary_ReportGrid.ErrorData.Rows.Count > rowErrs.Count Then
                            Fields.SalesOrderLine_Summary_ReportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
                        Else
                            Fields.SalesOrderLine_Summary_ReportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                        End If

                        ' Merged error rows hold values that differ from the stored data, so the
                        ' grid is marked dirty; without error data it is marked clean.
                        .SalesOrderLine_Summary_ReportGrid.IsDirty = True

                    Else

                        Fields.SalesOrderLine_Summary_ReportGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Hidden
                        .SalesOrderLine_Summary_ReportGrid.IsDirty = False

                    End If

                    ' Cleared here so a later refresh does not merge the same errors again.
                    .SalesOrderLine_Summary_ReportGrid.ErrorData = Nothing

                    ' refresh the grid
                    .SalesOrderLine_Summary_ReportGrid.RefreshGrid(table, Nothing)

                    ' Apply the runtime permissions.
                    .SalesOrderLine_Summary_ReportGrid.ControlPermissions.ApplyPermissionType()

                Catch ex1 As ScreenDataException
                    ' Passes the exception's parameter text and user message, plus the source
                    ' location and method name, so the abort can be reported before the screen
                    ' closes.
                    _cfg.SetAbortAndClose(ex1, ex1.Message, ex1.ParameterText, ex1.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_Report\SalesOrderLine_Report.Details\DataBinder.vb", "Refresh_SalesOrderLine_Summary_ReportGrid")
                Catch ex As Exception
                    ' Any other exception aborts the screen too, but without parameter or user
                    ' message text.
                    _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_Report\SalesOrderLine_Report.Details\DataBinder.vb", "Refresh_SalesOrderLine_Summary_ReportGrid")
                Finally
                    ' Runs after either Catch, and on success too, so the critical error handler
                    ' runs whenever the configuration holds the abort flag.
                    If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
                End Try

            End With

        End Sub

        ''' <summary>
        ''' Reloads the filter lists and sets the enabled or hidden state of each dependent filter
        ''' control and the filter button; call it again after a filter changes so dependent lists
        ''' follow the new selection.
        ''' </summary>
        Public Sub RefreshMainFilters()

            With _cfg.Fields

                ' Suppress control events.
                WFSV.IsSuppressEvents = True
                ' Events are suppressed for the whole refill so that setting values and lists does
                ' not fire change handlers midway; the Finally restores them even when a fetch
                ' throws, and any ScreenDataException here goes on to the caller.
                Try

                ' Only on the first pass before initialisation are all filters cleared; later
                ' calls keep the user's selections while the lists reload.
                If Not _cfg.IsInitialised Then
                    .ConsignmentClientIDFilterComboBox.SelectedValue = Nothing
                    .AssetTypeIDFilterComboBox.SelectedValue = Nothing
                    .AssetModelIDFilterComboBox.SelectedValue = Nothing
                    .FilterServiceTypeIDFilterComboBox.SelectedValue = Nothing
                    .FilterServiceContractIDFilterComboBox.SelectedValue = Nothing
                    .FilterSalesOrderID = Nothing
                    CType(.CheckedInDateFromFilterDatePicker, DateTimePicker).Value = Nothing
                    CType(.CheckedInDateToFilterDatePicker, DateTimePicker).Value = Nothing
                    CType(.ActualDeliveryDateFromFilterDatePicker, DateTimePicker).Value = Nothing
                    CType(.ActualDeliveryDateToFilterDatePicker, DateTimePicker).Value = Nothing
                End If

                ' ConsignmentClient
                FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM = APSV.DataLayer.Client_SimpleList.Get(Nothing, False, False, False, False, True, False, False, False, Nothing)
                ' Each list fetch is checked before its combo box is initialised, so a combo box
                ' is never bound to a failed result.
                If Not FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM, False, False)
                .ConsignmentClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM.Data, Client_SimpleList.Fields.CLIENTID, Client_SimpleList.Fields.CLIENTNAME)

                ' Asset Type
                FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = APSV.DataLayer.AssetType_SimpleList.Get(Nothing, Nothing)
                If Not FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM, False, False)
                .AssetTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Data, AssetType_SimpleList.Fields.ASSETTYPEID, AssetType_SimpleList.Fields.ASSETTYPENAME)

                ' Service Type
                FILTER_PANEL_DATA.FilterServiceTypeID_CACHEITEM = APSV.DataLayer.ServiceType.Get(Nothing)
                If Not FILTER_PANEL_DATA.FilterServiceTypeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.FilterServiceTypeID_CACHEITEM, False, False)
                .FilterServiceTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.FilterServiceTypeID_CACHEITEM.Data, ServiceType.Fields.SERVICETYPEID, ServiceType.Fields.SERVICETYPENAME)

                ' Defaults the checked-in range to one month up to the system date, but only on
                ' first load and only when the screen was not opened with a spawn call value.
                ' AddMonths clamps the day, so a system date on the 31st gives the last day of the
                ' previous month, and a null SysDate leaves both pickers empty.
                If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then CType(.CheckedInDateFromFilterDatePicker, DateTimePicker).Value = APSV.SysDate?.AddMonths(-1)
                If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then CType(.CheckedInDateToFilterDatePicker, DateTimePicker).Value = APSV.SysDate
                ' Refresh the Asset Model Combo-Box.
                If .AssetTypeIDFilterComboBox.SelectedValue.HasValue Then
                    ' The asset model list depends on the chosen asset type, so it is reloaded
                    ' from that type; with no type the model is cleared and disabled.
                    FILTER_PANEL_DATA.AssetModelID_CACHEITEM = APSV.DataLayer.AssetModel_SimpleList.Get(Nothing, .AssetTypeIDFilterComboBox.SelectedValue, False)
                    If Not FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.AssetModelID_CACHEITEM, False, False)
                    .AssetModelIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Data, AssetModel_SimpleList.Fields.ASSETMODELID, AssetModel_SimpleList.Fields.ASSETMODELNAME)
                    .AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Editable
                Else
                    .AssetModelIDFilterComboBox.SelectedValue = Nothing
                    .AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Disabled
                End If

                ' Refresh the ServiceContract Combo-Box.
                If .AssetTypeIDFilterComboBox.SelectedValue.HasValue And
                            .ConsignmentClientIDFilterComboBox.SelectedValue.HasValue And
                            .FilterServiceTypeIDFilterComboBox.SelectedValue.HasValue Then
                    ' Service contracts need an asset type, a service type and a client all
                    ' selected; if any is missing the contract is cleared and disabled.
                    FILTER_PANEL_DATA.FilterServiceContractID_CACHEITEM = APSV.DataLayer.ServiceContract_SimpleList.Get(Nothing, .AssetTypeIDFilterComboBox.SelectedValue, .FilterServiceTypeIDFilterComboBox.SelectedValue, .ConsignmentClientIDFilterComboBox.SelectedValue, False, False, False, False)
                    If Not FILTER_PANEL_DATA.FilterServiceContractID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.FilterServiceContractID_CACHEITEM, False, False)
                    .FilterServiceContractIDFilterComboBox.Initialize(FILTER_PANEL_DATA.FilterServiceContractID_CACHEITEM.Data, ServiceContract_SimpleList.Fields.SERVICECONTRACTID, ServiceContract_SimpleList.Fields.SERVICECONTRACTNAME)
                    .FilterServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Editable
                Else
                    .FilterServiceContractIDFilterComboBox.SelectedValue = Nothing
                    .FilterServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Disabled
                End If

                ' The sales order selector button is shown only once a client is chosen.
                If .ConsignmentClientIDFilterComboBox.SelectedValue.HasValue Then
                    .FilterSalesOrderIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Editable
                Else
                    .FilterSalesOrderIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Hidden
                End If

                ' Set the values for any selectors.
                FilterSalesOrderIDFilterSelector_SetDisplayValue()

                Finally
                ' Resume control events.
                WFSV.IsSuppressEvents = False
                End Try

                ' Set the enabled status of the Filter Button.
                If _cfg.DataBinder.Filters_IsValid() Then
                    ' Outside the Try, so this runs only if every fetch succeeded; the button is
                    ' hidden while the filters are invalid.
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                End If

            End With
        End Sub

#Region " Filter Panel Methods "

        ''' <summary>
        ''' Valid means a client is chosen, every date that is set lies within its picker's MinValue
        ''' and MaxValue, and at least one filter is set.
        ''' </summary>
        Public Function Filters_IsValid() As Boolean
            With _cfg.Fields

                ' The client filter is mandatory; without it the filter button stays hidden.
                If Not .ConsignmentClientIDFilterComboBox.SelectedValue.HasValue Then Return False
                ' Each check runs only when the picker has a value, so an empty date is allowed
                ' and passes.
                If CType(.CheckedInDateFromFilterDatePicker, DateTimePicker).Value.HasValue AndAlso CType(.CheckedInDateFromFilterDatePicker, DateTimePicker).Value < CType(.CheckedInDateFromFilterDatePicker, DateTimePicker).MinValue Then Return False
                If CType(.CheckedInDateFromFilterDatePicker, DateTimePicker).Value.HasValue AndAlso CType(.CheckedInDateFromFilterDatePicker, DateTimePicker).Value > CType(.CheckedInDateFromFilterDatePicker, DateTimePicker).MaxValue Then Return False
                If CType(.CheckedInDateToFilterDatePicker, DateTimePicker).Value.HasValue AndAlso CType(.CheckedInDateToFilterDatePicker, DateTimePicker).Value < CType(.CheckedInDateToFilterDatePicker, DateTimePicker).MinValue Then Return False
                If CType(.CheckedInDateToFilterDatePicker, DateTimePicker).Value.HasValue AndAlso CType(.CheckedInDateToFilterDatePicker, DateTimePicker).Value > CType(.CheckedInDateToFilterDatePicker, DateTimePicker).MaxValue Then Return False
                If CType(.ActualDeliveryDateFromFilterDatePicker, DateTimePicker).Value.HasValue AndAlso CType(.ActualDeliveryDateFromFilterDatePicker, DateTimePicker).Value < CType(.ActualDeliveryDateFromFilterDatePicker, DateTimePicker).MinValue Then Return False
                If CType(.ActualDeliveryDateFromFilterDatePicker, DateTimePicker).Value.HasValue AndAlso CType(.ActualDeliveryDateFromFilterDatePicker, DateTimePicker).Value > CType(.ActualDeliveryDateFromFilterDatePicker, DateTimePicker).MaxValue Then Return False
                If CType(.ActualDeliveryDateToFilterDatePicker, DateTimePicker).Value.HasValue AndAlso CType(.ActualDeliveryDateToFilterDatePicker, DateTimePicker).Value < CType(.ActualDeliveryDateToFilterDatePicker, DateTimePicker).MinValue Then Return False
                If CType(.ActualDeliveryDateToFilterDatePicker, DateTimePicker).Value.HasValue AndAlso CType(.ActualDeliveryDateToFilterDatePicker, DateTimePicker).Value > CType(.ActualDeliveryDateToFilterDatePicker, DateTimePicker).MaxValue Then Return False

                ' Filters_IsSelected returns True as soon as a client is chosen, which the first
                ' check has already required.
                If Not Me.Filters_IsSelected Then Return False

                Return True

            End With
        End Function

        ''' <summary>
        ''' Returns True on the first filter found with a value, checking them in the order listed,
        ''' and False only when every filter is empty.
        ''' </summary>
        Public Function Filters_IsSelected() As Boolean
            With _cfg.Fields
                If .ConsignmentClientIDFilterComboBox.SelectedValue.HasValue Then Return True
                If .AssetTypeIDFilterComboBox.SelectedValue.HasValue Then Return True
                If .AssetModelIDFilterComboBox.SelectedValue.HasValue Then Return True
                If .FilterServiceTypeIDFilterComboBox.SelectedValue.HasValue Then Return True
                If .FilterServiceContractIDFilterComboBox.SelectedValue.HasValue Then Return True
                If .FilterSalesOrderID.HasValue Then Return True
                If CType(.CheckedInDateFromFilterDatePicker, DateTimePicker).Value.HasValue Then Return True
                If CType(.CheckedInDateToFilterDatePicker, DateTimePicker).Value.HasValue Then Return True
                If CType(.ActualDeliveryDateFromFilterDatePicker, DateTimePicker).Value.HasValue Then Return True
                If CType(.ActualDeliveryDateToFilterDatePicker, DateTimePicker).Value.HasValue Then Return True

                ' Reached only when all ten filters are empty.
                Return False
            End With
        End Function

#End Region

#End Region

#Region " Standard ButtonEdit Selector Code Region "

        ''' <summary>
        ''' Shows the name of the selected sales order in the selector box, looking it up by ID; the
        ''' stored ID itself is not changed here.
        ''' </summary>
        Public Sub FilterSalesOrderIDFilterSelector_SetDisplayValue()

            With _cfg.Fields

                ' With no sales order ID the display is cleared without a data layer call.
                If .FilterSalesOrderID.HasValue Then

                    ' Get the display text for the current value.
                    Dim salesOrderCacheItem As CacheItem = APSV.DataLayer.SalesOrder_Search.Get(Nothing, Nothing, .FilterSalesOrderID, False, False, False, False)
                    ' The exception is not caught here, so it travels to the caller, such as
                    ' RefreshMainFilters.
                    If Not salesOrderCacheItem.Success Then Throw New ScreenDataException(salesOrderCacheItem, False, False)

                    ' If the data layer returned a record then set the display value. Otherwise clear it.
                    If Not salesOrderCacheItem.IsEmpty Then
                        ' Only the first returned row is used for the display text.
                        .FilterSalesOrderIDFilterSelector.Value = salesOrderCacheItem.Data.Rows(0).Field(Of String)(SalesOrder_Search.Fields.SALESORDERFULLNAME)
                    Else
                        ' An ID that matches no record leaves the display empty while the ID stays
                        ' set.
                        .FilterSalesOrderIDFilterSelector.Value = Nothing
                    End If

                Else

                    ' Clear the display value.
                    .FilterSalesOrderIDFilterSelector.Value = Nothing

                End If

            End With

        End Sub

#End Region

    End Class

End Namespace
