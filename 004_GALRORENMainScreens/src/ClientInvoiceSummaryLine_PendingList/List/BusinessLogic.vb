' Runs a pending list of client invoice summary lines: filter panel handlers, grid loading, a
' drill-down into the invoice line summary, an Excel export and keyboard shortcuts. Every filter
' change follows the same path. It re-checks DataBinder.Filters_IsValid to allow or deny the
' Filter button, drops the cached grid data, hides the content panel once the screen is
' initialised, and calls RefreshState, which denies the export while no grid rows are held. The
' Filter button clears the cache and calls _cfg.Refresh, and RefreshGrids_GridTab then reloads the
' grid because the cache is gone. Most handlers send failures to SetAbortAndClose and raise
' ScreenCriticalError in their Finally block.
#Region "Imports"

Imports RalnoRo
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants

Imports GALROREN.Common
Imports GALROREN.Common.Constants
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Interfaces

#End Region

Namespace ClientInvoiceSummaryLine_PendingList.List


' ReSharper disable once CheckNamespace
' ReSharper disable once ConvertToLambdaExpression
Public Class BusinessLogic


	''' <summary>
	''' Screen configuration, set once in the constructor, giving access to Fields, DataBinder, the
	''' screen window and the abort flags used by every handler.
	''' </summary>
	Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Replaced on each RefreshState call and exposed read-only through CurrentState.
    ''' </summary>
    Private _currentState As State
    Friend ReadOnly Property CurrentState As State
        Get
            Return _currentState
        End Get
    End Property
    Public Sub New(ByVal config As Configuration)

        _cfg = config

    End Sub

    ''' <summary>
    ''' Builds the Excel report from the current filter values and opens it; a False result from
    ''' OpenAsExcel shows the helper's ErrorMessage. A CacheItemException shows its UserErrorMessage
    ''' and any other exception shows its raw Message, and in either case the screen stays open
    ''' rather than going through SetAbortAndClose.
    ''' </summary>
    Public Sub ExportClientInvoiceSummaryLine_PendingListButton_Click(ByVal sender As Object, ByVal e As EventArgs)

        With _cfg.Fields
            Try

                ' The sales order comes from the SalesOrderID field, not the selector's display
                ' text. The arguments are positional (client, sales order, invoice group, invoice
                ' line type, asset type, hazardous battery consignment client), so they must stay
                ' in the report constructor's order.
                Dim excelReport As New RalnoRo.Reporting.Helpers.ReportHelper(New GALROREN.Common.Reports.ClientInvoiceSummaryLine_PendingList.Excel.Report(.ClientIDFilterComboBox.SelectedValue, .SalesOrderID, .ClientInvoiceGroupIDFilterComboBox.SelectedValue, .InvoiceLineTypeIDFilterComboBox.SelectedValue, .AssetTypeIDFilterComboBox.SelectedValue, .HazardousBatteryConsignmentClientIDFilterComboBox.SelectedValue))
                If Not excelReport.OpenAsExcel Then
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(excelReport.ErrorMessage, False)
                End If

            Catch ex As Structures.CacheItemException
                MainForm.LogCustomMethodException(ex)
                RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(ex.UserErrorMessage, False)
                Exit Sub

            Catch ex As Exception
                MainForm.LogCustomMethodException(ex)
                MessageBoxHelper.ShowOK(ex.Message)
                Exit Sub

            End Try

        End With

    End Sub

#Region "KeyDown"

    ''' <summary>
    ''' F4 highlights whichever filter panel button fits the panel's current state. Alt+F and Alt+L
    ''' run Filter or Clear only when that button's current permission is Add, selecting the button
    ''' first and passing Nothing for sender and args.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)

        Try

            With _cfg

                If e.KeyCode = Keys.F11 Then
                Else

                    If e.Alt And e.KeyCode = Keys.C Then
                    Else

                        If e.KeyCode = Keys.F4 Then

                            ' A zero-width expanded filter column means the panel is collapsed, so
                            ' F4 points at the Expand button; otherwise it points at Collapse.
                            If WinForms.Base.App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                                _cfg.Fields.FilterPanelExpandButton.Highlight()
                            Else
                                _cfg.Fields.FilterPanelCollapseButton.Highlight()
                            End If

                        Else

                            If e.Alt And e.KeyCode = Keys.F Then

                                If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Add Then
                                    .Fields.FilterPanelFilterButton.Select()
                                    .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                                End If

                            Else

                                If e.Alt And e.KeyCode = Keys.L Then

                                    If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Add Then
                                        .Fields.FilterPanelClearButton.Select()
                                        .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                                    End If

                                Else

                                End If

                            End If

                        End If

                    End If

                End If

            End With

        Catch ex As Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)

        Finally
            ' Runs whether or not an exception was caught, so an abort flag already set elsewhere
            ' also ends in ScreenCriticalError.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

        End Try

    End Sub

#End Region

#Region "GridTab: Grid: Customisations"

    ''' <summary>
    ''' Initialises the grid the first time only, then reloads its data through
    ''' DataBinder.Refresh_Grid in three cases: the screen is not yet initialised, the grid is
    ''' dirty, or the cached grid data is not valid. Otherwise the existing rows are kept. Only a
    ''' reload grants the grid Add dependency permission.
    ''' </summary>
    Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)

        If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()
        If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then
            _cfg.DataBinder.Refresh_Grid()
            _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = Security.PermissionType.Add
        End If

    End Sub

    ''' <summary>
    ''' Dispatches grid button clicks by button name; only the summary button is handled and any
    ''' other name does nothing.
    ''' </summary>
    Public Sub Grid_ButtonClick(sender As Object, ByVal buttonName As String, row As Controls.Grids.GridRow)

        With _cfg.Fields

            Select Case buttonName

                Case "GRID_VIEWCLIENTINVOICELINE_SUMMARYBUTTON"
                    ' Rows without an invoice line type do nothing. Otherwise the summary screen
                    ' opens with the row's asset type, client, hazardous battery client and
                    ' invoice line type, over a processed date range from the first of SysDate's
                    ' month to SysDate. For example, a SysDate on the 17th gives Day - 1 = 16, so
                    ' AddDays(-16) lands on the 1st. A Nothing SysDate makes both dates Nothing
                    ' through the ?. operators.
                    If Not row.Value(Fields.Grid_Columns.InvoiceLineTypeID) Is Nothing Then
                        ' Call the screen here with all the field values
                        WinForms.Base.App.MainForm.OpenScreen(GetType(ClientInvoiceLine_Summary.List.Configuration),
                        New ClientInvoiceLine_Summary.List.SpawnParameters() With
                        {.AssetTypeID = row.Value(Fields.Grid_Columns.AssetTypeID),
                        .ClientID = row.Value(Fields.Grid_Columns.ClientID),
                        .HazardousBatteryConsignmentClientID = row.Value(Fields.Grid_Columns.HazardousBatteryConsignmentClientID),
                        .InvoiceLineTypeID = row.Value(Fields.Grid_Columns.InvoiceLineTypeID),
                        .ProcessedFromDate = SysDate?.AddDays((SysDate?.Day - 1) * -1), 'this will change the date to the first of the month
                        .ProcessedToDate = SysDate})

                    End If


            End Select

        End With

    End Sub

#End Region

#Region "Grid: User Actions"

    ''' <summary>
    ''' AndAlso binds tighter than OrElse, so this reads as Add OR (ReadOnly AND not a data action
    ''' AND not modal). With Add permission the double click always opens the summary; with ReadOnly
    ''' it opens only when the button is neither a data action nor modal.
    ''' </summary>
    Friend Sub Grid_RowDoubleClick(ByVal sender As Object, ByVal row As Controls.Grids.GridRow)

        With _cfg.Fields

            If _
                Fields.Grid_Columns.ViewClientInvoiceLine_SummaryButton.ControlPermissions.CurrentPermissionType =
                Security.PermissionType.Add OrElse
                Fields.Grid_Columns.ViewClientInvoiceLine_SummaryButton.ControlPermissions.CurrentPermissionType =
                Security.PermissionType.ReadOnly AndAlso
                Not Fields.Grid_Columns.ViewClientInvoiceLine_SummaryButton.IsDataAction AndAlso
                Not Fields.Grid_Columns.ViewClientInvoiceLine_SummaryButton.ControlPermissions.IsModal Then
                Grid_ButtonClick(sender, "GRID_VIEWCLIENTINVOICELINE_SUMMARYBUTTON", row)
            End If

        End With

    End Sub

#End Region

#Region "Button Bindings"

    ''' <summary>
    ''' Drops the cached grid data so the refresh reloads the grid instead of reusing old rows.
    ''' IsFilterButtonClicked is set before Refresh so the refresh sees it.
    ''' </summary>
    Public Sub FilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)

        With _cfg.Fields

            Grid_DATA.CacheItem = Nothing
            _cfg.IsFilterButtonClicked = True
            _cfg.Refresh()

        End With

    End Sub

    ''' <summary>
    ''' Replaces the spawn parameters with empty ones so values passed in when the screen opened are
    ''' not reapplied. It then blanks every filter, clearing both the sales order ID and its
    ''' selector's display text because they are held separately, and refreshes with
    ''' IsFilterButtonClicked False.
    ''' </summary>
    Public Sub ClearFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)

        With _cfg.Fields

            Grid_DATA.CacheItem = Nothing
            _cfg.SpawnParameters = New SpawnParameters
            .ClientIDFilterComboBox.SelectedValue = Nothing
            .SalesOrderID = Nothing
            .SalesOrderIDFilterSelector.Value = Nothing
            .ClientInvoiceGroupIDFilterComboBox.SelectedValue = Nothing
            .InvoiceLineTypeIDFilterComboBox.SelectedValue = Nothing
            .AssetTypeIDFilterComboBox.SelectedValue = Nothing
            .HazardousBatteryConsignmentClientIDFilterComboBox.SelectedValue = Nothing
            _cfg.IsFilterButtonClicked = False
            _cfg.Refresh()

        End With

    End Sub

    ''' <summary>
    ''' Collapses the filter panel, then moves focus on from the first control in the content panel.
    ''' </summary>
    Public Sub CollapseFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)

        WinForms.Base.App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
        _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL), TableLayoutPanel).Controls.Item(0), True)

    End Sub

    ''' <summary>
    ''' Expands the filter panel and puts focus on the first filter.
    ''' </summary>
    Public Sub ExpandFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)

        WinForms.Base.App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
        _cfg.SelectFirstFilter()

    End Sub

    ''' <summary>
    ''' Opens the sales order selector scoped to the currently selected client. Any result other
    ''' than Cancel copies back the chosen ID and its full name for display; Cancel leaves the
    ''' current sales order as it was.
    ''' </summary>
    Public Sub SalesOrderIDFilterSelector_Button_Click(ByVal sender As Object, ByVal e As EventArgs)

        With _cfg.Fields

            Dim result As RalnoRo.WinForms.Layout.Screens.ScreenResult = RalnoRo.WinForms.Base.App.MainForm.OpenDialog(GetType(GALROREN.Main.Screens.SalesOrder.Selector.Configuration),
                                                                                                                                New GALROREN.Main.Screens.SalesOrder.Selector.SpawnParameters With {.Main_ConsignmentClientID = _cfg.Fields.ClientIDFilterComboBox.SelectedValue, .SalesOrderID = Nothing})

            If result.Result <> DialogResult.Cancel Then
                .SalesOrderID = CType(result.Fields, GALROREN.Main.Screens.SalesOrder.Selector.Fields).SalesOrderID
                .SalesOrderIDFilterSelector.Value = CType(result.Fields, GALROREN.Main.Screens.SalesOrder.Selector.Fields).SalesOrderFullName

            End If

        End With

    End Sub

    ''' <summary>
    ''' A client change invalidates the dependent filters. It clears the sales order, which is tied
    ''' to the previous client, and allows the selector button only while a client is chosen. It
    ''' then blanks the invoice group and either reloads its list for the new client or clears it
    ''' and makes it read-only.
    ''' </summary>
    Public Sub ClientIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

        Try

            With _cfg.Fields
                If _cfg.DataBinder.Filters_IsValid Then .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Add Else .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Deny

                .SalesOrderID = Nothing
                .SalesOrderIDFilterSelector.Value = Nothing
                If .ClientIDFilterComboBox.SelectedValue IsNot Nothing Then .SalesOrderIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = Security.PermissionType.Add Else .SalesOrderIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = Security.PermissionType.Deny
                .ClientInvoiceGroupIDFilterComboBox.SelectedValue = Nothing
                ' Dependant drop down list
                If .ClientIDFilterComboBox.SelectedValue IsNot Nothing Then
                    ' Loads the invoice groups for the chosen client; an unsuccessful load throws
                    ' ScreenDataException, which the Catch below turns into an abort and close.
                    FILTER_PANEL_DATA.ClientInvoiceGroupID_CACHEITEM = APSV.DataLayer.ClientInvoiceGroup.Get(.ClientIDFilterComboBox.SelectedValue)

                    If Not FILTER_PANEL_DATA.ClientInvoiceGroupID_CACHEITEM.Success Then Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.ClientInvoiceGroupID_CACHEITEM)

                    ' Events are suppressed while the group combo is loaded so its own
                    ' SelectedValueChanged handler does not fire during initialisation.
                    WinForms.Settings.WFSV.IsSuppressEvents = True
                    .ClientInvoiceGroupIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ClientInvoiceGroupID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.ClientInvoiceGroup.Fields.CLIENTINVOICEGROUPID, GALROREN.Common.DAL.Silos.ClientInvoiceGroup.Fields.CLIENTINVOICEGROUPNAME)
                    WinForms.Settings.WFSV.IsSuppressEvents = False

                    .ClientInvoiceGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Add
                Else
                    ' Without a client there are no groups to offer, so the combo is emptied and
                    ' locked read-only.
                    .ClientInvoiceGroupIDFilterComboBox.Clear()
                    .ClientInvoiceGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.ReadOnly

                End If

                ' After any filter change the old grid rows no longer match the filters. The cache
                ' is dropped, and once the screen is initialised the content panel is hidden and
                ' the filter flag reset until Filter is pressed again. RefreshState then denies
                ' the export because the cache is now Nothing.
                Grid_DATA.CacheItem = Nothing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If
                RefreshState()

            End With

        Catch ex As Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)

        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

        End Try

    End Sub


    ''' <summary>
    ''' Same steps as the other filter handlers: re-check filter validity, drop cached grid data,
    ''' hide results once initialised, refresh state.
    ''' </summary>
    Public Sub SalesOrderIDFilterSelector_TextChanged(ByVal sender As Object, ByVal e As EventArgs)

        Try

            With _cfg.Fields
                If _cfg.DataBinder.Filters_IsValid Then .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Add Else .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Deny

                Grid_DATA.CacheItem = Nothing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If
                RefreshState()

            End With

        Catch ex As Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)

        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

        End Try

    End Sub

    ''' <summary>
    ''' A group change only invalidates the results; it does not touch other filters.
    ''' </summary>
    Public Sub ClientInvoiceGroupIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

        Try

            With _cfg.Fields
                If _cfg.DataBinder.Filters_IsValid Then .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Add Else .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Deny

                Grid_DATA.CacheItem = Nothing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If
                RefreshState()

            End With

        Catch ex As Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)

        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

        End Try

    End Sub

    ''' <summary>
    ''' An invoice line type change only invalidates the results, as the other filter handlers do.
    ''' </summary>
    Public Sub InvoiceLineTypeIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

        Try

            With _cfg.Fields
                If _cfg.DataBinder.Filters_IsValid Then .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Add Else .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Deny

                Grid_DATA.CacheItem = Nothing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If
                RefreshState()

            End With

        Catch ex As Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)

        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

        End Try

    End Sub

    ''' <summary>
    ''' An asset type change only invalidates the results, as the other filter handlers do.
    ''' </summary>
    Public Sub AssetTypeIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

        Try

            With _cfg.Fields
                If _cfg.DataBinder.Filters_IsValid Then .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Add Else .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Deny

                Grid_DATA.CacheItem = Nothing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If
                RefreshState()

            End With

        Catch ex As Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)

        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

        End Try

    End Sub

    ''' <summary>
    ''' A hazardous battery consignment client change only invalidates the results, as the other
    ''' filter handlers do.
    ''' </summary>
    Public Sub HazardousBatteryConsignmentClientIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

        Try

            With _cfg.Fields
                If _cfg.DataBinder.Filters_IsValid Then .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Add Else .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Deny

                Grid_DATA.CacheItem = Nothing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If
                RefreshState()

            End With

        Catch ex As Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)

        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

        End Try

    End Sub

#End Region


#Region "State"

    ''' <summary>
    ''' The state's single flag is True when there is no cache item or its data is empty by
    ''' GeneralHelpers.IsEmpty. For example, it is True right after any filter change and False
    ''' after a reload that returned rows.
    ''' </summary>
    Protected Function GetState() As State

        With _cfg.Fields
            Return New State(Grid_DATA.CacheItem Is Nothing OrElse GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data))
        End With

    End Function

    ''' <summary>
    ''' Rebuilds the current state, then recalculates permissions for the grid tab and export
    ''' button. Each control is reset before any state permission is set and applied afterwards, so
    ''' a Deny from an earlier call does not linger once grid data arrives.
    ''' </summary>
    Public Sub RefreshState()

        Try

            With _cfg.Fields
                _currentState = GetState()

                .GridTab.ControlPermissions.ResetState()

                .ExportClientInvoiceSummaryLine_PendingListButton.ControlPermissions.ResetState()

                ' The export is denied only while there is no grid data; otherwise its other
                ' permission layers decide.
                If _currentState.HasNoGridData Then .ExportClientInvoiceSummaryLine_PendingListButton.ControlPermissions.StatePermissionType = Security.PermissionType.Deny

                .ExportClientInvoiceSummaryLine_PendingListButton.ControlPermissions.ApplyPermissionType()

                .GridTab.ControlPermissions.ApplyPermissionType()

            End With

        Catch ex As Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)

        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

        End Try

    End Sub

#End Region

End Class

End Namespace
