Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Helpers
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Helpers

Namespace Movement.List

    ''' <summary>
    ''' Event handlers and filter logic for the asset movement list. This file was missing from the
    ''' screen; it is written from its callers (Controller.vb, Configuration.vb) and follows the
    ''' sibling screen StockLocationMovement.List (BusinessLogic.vb). The screen has no super
    ''' filter, so ResetSuperFilterValues only releases the filters' lock permissions.
    ''' </summary>
    Public Class BusinessLogic

        ''' <summary>
        ''' The screen's Configuration, set once in the constructor. Every handler reads and writes
        ''' the screen's shared state through it: the Fields controls, the DataBinder, the
        ''' IsInitialised, IsFilterButtonClicked and IsAbortAndClose flags, and the
        ''' CustomMethodResult slot. This class keeps no state of its own beyond this reference.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' The Configuration passed in is kept for the life of this object. Nothing here checks it
        ''' for Nothing, so every handler depends on it being supplied.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

#Region "Custom Methods"

        ''' <summary>
        ''' Export runs through CustomMethods. The result it returns is kept in CustomMethodResult
        ''' rather than in a local, so code that shares the Configuration can read the last export
        ''' outcome afterwards.
        ''' </summary>
        Public Sub ExportMovementReportButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try
                ' A failed export is logged and shown, and leaves the screen open.
                _cfg.CustomMethodResult = _cfg.CustomMethods.ExportMovementReportButton_Click(sender, e)

                ' A message box appears only when the custom method sets a message. A successful
                ' export with no message returns silently.
                If _cfg.CustomMethodResult.HasMessage Then
                    MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                End If

            Catch ex As Exception
                ' Unlike the other handlers in this class, this catch never calls
                ' SetAbortAndClose. The exception goes to the custom-method log with the handler's
                ' name instead.
                MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Movement\Movement.List\BusinessLogic.vb", "ExportMovementReportButton_Click")
                MessageBoxHelper.ShowOK(ex.Message)
            End Try
        End Sub

#End Region

#Region "Screen Methods"

        ''' <summary>
        ''' F4 highlights the expand or collapse button; Alt+F filters and Alt+L clears when the
        ''' button is Available.
        ''' </summary>
        Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
            ' KeyDown uses the same error pattern as the filter handlers. A ScreenDataException
            ' passes its own message, parameter text and user message on. Any other exception
            ' passes Nothing for these. The ScreenDataException catch must stay first, or the
            ' general Exception catch would take it.
            Try
                With _cfg
                    ' F11 and Alt+C leave at once and change nothing on this screen.
                    If e.KeyCode = Keys.F11 Then Exit Sub
                    ' In VB, = binds tighter than And, so this reads as e.Alt And (e.KeyCode =
                    ' Keys.C). Both sides are Boolean, so the non-short-circuit And gives the same
                    ' result as AndAlso.
                    If e.Alt And e.KeyCode = Keys.C Then Exit Sub

                    ' The width of the expanded filter panel column shows which way F4 acts. A
                    ' width of 0 means the panel is collapsed, so the expand button is
                    ' highlighted. Any other width, for example 250, falls to the next branch and
                    ' highlights the collapse button.
                    If e.KeyCode = Keys.F4 AndAlso App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                        .Fields.FilterPanelExpandButton.Highlight()
                        Exit Sub
                    ElseIf e.KeyCode = Keys.F4 Then
                        .Fields.FilterPanelCollapseButton.Highlight()
                        Exit Sub
                    ElseIf e.Alt And e.KeyCode = Keys.F Then
                        ' Alt+F works only while the filter button is Available. Disabled or
                        ' ReadOnly means the shortcut does nothing, which matches what the mouse
                        ' allows.
                        If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Available Then
                            ' Select moves focus to the button before filtering. The focused
                            ' filter control therefore loses focus first, and its Leave handler
                            ' (such as the date range checks below) runs before FilterButton_Click
                            ' reads the values.
                            .Fields.FilterPanelFilterButton.Select()
                            ' Nothing is passed for sender and e because FilterButton_Click never
                            ' reads them.
                            FilterButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub
                    ElseIf e.Alt And e.KeyCode = Keys.L Then
                        ' Alt+L works the same way as Alt+F: it is gated on the clear button being
                        ' Available, and focus moves to the button before the clear runs.
                        If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Available Then
                            .Fields.FilterPanelClearButton.Select()
                            ClearFilterButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub
                    End If
                End With
            Catch ex As ScreenDataException
                ' A ScreenDataException carries its own user-facing text into SetAbortAndClose.
                ' The general catch below passes Nothing for those three parts.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Movement\Movement.List\BusinessLogic.vb", "KeyDown")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Movement\Movement.List\BusinessLogic.vb", "KeyDown")
            Finally
                ' This check runs after either catch, and also when no exception was thrown. If
                ' IsAbortAndClose was already set on the Configuration before this handler ran,
                ' the critical-error close still happens here.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#End Region

#Region "GridTab"

        ''' <summary>
        ''' The grid is initialised once; rows are reloaded before the screen is initialised, when
        ''' the grid is dirty, or when the cached data is invalid.
        ''' </summary>
        Public Sub RefreshGrids_GridTab(Optional ByVal sender As System.Object = Nothing, Optional ByVal e As System.EventArgs = Nothing)
            ' The optional sender and e let this be called directly as well as from an event.
            With _cfg
                ' The grid is initialised only on the first call. Later calls skip straight to the
                ' reload check.
                If Not .Fields.Grid.IsInitialised Then .Fields.Grid.Initialise()

                ' Any one of three conditions forces a reload. On an initialised screen with a
                ' clean grid and a valid cache, none holds, so the rows already shown stay and the
                ' DataBinder is not called.
                If Not .IsInitialised OrElse .Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid() Then
                    ' Refresh_Grid reloads the rows through the DataBinder. The grid's dependency
                    ' permission is then set to Available, but only after a reload. When no reload
                    ' happens, it keeps whatever value it had.
                    .DataBinder.Refresh_Grid()
                    .Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Available
                End If
            End With
        End Sub

#End Region

#Region "Grid"

        ''' <summary>
        ''' Row buttons open the stocktake (on its items tab) or the asset of the row. Rows without
        ''' a MovementID are ignored.
        ''' </summary>
        Public Sub Grid_ButtonClick(ByVal sender As System.Object, ByVal buttonName As System.String, ByVal row As GridRow)
            ' f is a shorthand for the Fields used to read the row's column values.
            Dim f = _cfg.Fields

            ' The button names are compared as exact strings. They must match the names given to
            ' the grid's button columns. Any other name falls through the Select Case and does
            ' nothing.
            Select Case buttonName
                Case "GRID_EDITSTOCKTAKEBUTTON"
                    ' The guard checks the row's MovementID, while the screen is opened with the
                    ' row's StocktakeID, passed as it is.
                    If row.Value(f.Grid_Columns.MovementID) IsNot Nothing Then
                        ' IsStocktakeItemTab = True asks the stocktake details screen to open on
                        ' its items tab rather than its default tab.
                        App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.Stocktake.Details.Configuration), New GALROREN.Main.Screens.Stocktake.Details.SpawnParameters() With {.IsStocktakeItemTab = True, .StocktakeID = row.Value(f.Grid_Columns.StocktakeID)}, False)
                    End If

                Case "GRID_EDITASSETBUTTON"
                    ' As for the stocktake button, a row with no MovementID opens nothing.
                    ' Otherwise the asset details screen opens for the row's AssetID.
                    If row.Value(f.Grid_Columns.MovementID) IsNot Nothing Then
                        App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.Asset.Details.Configuration), New GALROREN.Main.Screens.Asset.Details.SpawnParameters() With {.AssetID = row.Value(f.Grid_Columns.AssetID)}, False)
                    End If
            End Select
        End Sub

        ''' <summary>
        ''' A double-click acts as the asset button when that button is Available, or ReadOnly and
        ''' neither a data action nor modal.
        ''' </summary>
        Friend Sub Grid_RowDoubleClick(ByVal sender As System.Object, ByVal row As GridRow)
            Dim f = _cfg.Fields
            ' Three examples show the double-click rule. If the asset button is Available, the
            ' asset opens. If it is ReadOnly, not a data action and not modal, the asset also
            ' opens. If it is ReadOnly but modal, or if it is Disabled, nothing happens. The call
            ' goes through Grid_ButtonClick, so that method's MovementID guard still applies.
            If f.Grid_Columns.EditAssetButton.ControlPermissions.CurrentPermissionType = PermissionType.Available OrElse (f.Grid_Columns.EditAssetButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly AndAlso Not f.Grid_Columns.EditAssetButton.IsDataAction AndAlso Not f.Grid_Columns.EditAssetButton.ControlPermissions.IsModal) Then
                Grid_ButtonClick(sender, "GRID_EDITASSETBUTTON", row)
            End If
        End Sub

#End Region

#Region "Panel Events"

        Public Sub FilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            Dim f = _cfg.Fields
            ' Validation messages are collected in a list so that further checks can be added. All
            ' failures then show together in one message box, one per line.
            Dim validationErrors As New List(Of String)

            ' The check is a strict greater-than. A From date of 10/03 with a To date of 05/03 is
            ' rejected, but equal dates pass, so a single day can be filtered.
            If f.AddedFromDateFilterDatePicker.Value > f.AddedToDateFilterDatePicker.Value Then validationErrors.Add("'From Date' cannot be after 'To Date'")

            ' On any validation error the cache and flags are left untouched, and the grid keeps
            ' its current state.
            If validationErrors.Count > 0 Then
                MessageBoxHelper.ShowOK(String.Join(vbNewLine, validationErrors), False)
            Else
                ' Clearing the cached rows makes the following Refresh load fresh data instead of
                ' reusing the last result.
                Grid_DATA.CacheItem = Nothing
                ' The clicked flag is set before Refresh, so the refresh sees that the user asked
                ' for results. ClearFilterButton_Click sets the flag to False before refreshing.
                _cfg.IsFilterButtonClicked = True
                _cfg.Refresh()
            End If
        End Sub

        Public Sub ClearFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            Dim f = _cfg.Fields

            ' The cache is dropped first, so nothing from the previous filter survives the clear.
            Grid_DATA.CacheItem = Nothing
            ' A fresh SpawnParameters replaces the one the screen was opened with. Values passed
            ' in at open no longer apply after a clear.
            _cfg.SpawnParameters = New SpawnParameters
            ' Each filter's super-filter lock is released to Available before its value is cleared
            ' below.
            ResetSuperFilterValues()

            ' Every filter value is set to Nothing. The list matches the filters released in
            ' ResetSuperFilterValues, so a filter added to the screen needs an entry in both
            ' places and a change handler below.
            f.FromLocationIDFilterComboBox.SelectedValue = Nothing
            f.MovementTypeIDFilterComboBox.SelectedValue = Nothing
            f.ConsignmentClientIDFilterComboBox.SelectedValue = Nothing
            f.CompositeOwnerClientIDFilterComboBox.SelectedValue = Nothing
            f.DispatchOrderIDFilterComboBox.SelectedValue = Nothing
            f.ChargeableDispatchOrderIDFilterComboBox.SelectedValue = Nothing
            f.AssetTypeIDFilterComboBox.SelectedValue = Nothing
            f.AssetModelIDFilterComboBox.SelectedValue = Nothing
            f.WorkflowTypeIDFilterComboBox.SelectedValue = Nothing
            f.ServiceContractIDFilterComboBox.SelectedValue = Nothing
            f.ModelGroupIDFilterComboBox.SelectedValue = Nothing
            f.ReturnReasonIDFilterComboBox.SelectedValue = Nothing
            f.ManufacturerIDFilterComboBox.SelectedValue = Nothing
            f.AddedByUIDFilterComboBox.SelectedValue = Nothing
            f.FilterFromStockLocationNameFilterTextBox.Value = Nothing
            f.FilterToStockLocationNameFilterTextBox.Value = Nothing
            f.AssetSerialNoFilterTextBox.Value = Nothing
            ' Both date pickers are cleared too, so the next FilterButton_Click starts with no
            ' date range.
            f.AddedFromDateFilterDatePicker.Value = Nothing
            f.AddedToDateFilterDatePicker.Value = Nothing

            ' The clicked flag goes back to False before Refresh. The refresh therefore runs as if
            ' Filter has not been pressed.
            _cfg.IsFilterButtonClicked = False
            _cfg.Refresh()
        End Sub

        Public Sub CollapseFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            ' The panel collapses first. Focus then moves from the first child of the content
            ' panel to the next control, going forward. This needs the content panel to have at
            ' least one child control.
            App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)

            _cfg.SelectNextControl(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing).Controls(0), True)
        End Sub

        Public Sub ExpandFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            ' After expanding, focus goes to the first filter so the user can type straight away.
            App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)

            _cfg.SelectFirstFilter()
        End Sub

#End Region

#Region "Filters"

        ''' <summary>
        ''' Every filter change enables Filter only while the filters are valid, drops the cached
        ''' rows and, once initialised, hides the results until Filter is pressed again.
        ''' </summary>
        Public Sub FromLocationIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' Every filter change handler below follows the same four steps. First, Filter is
            ' enabled or disabled by the DataBinder's validity check. Second, the cached rows are
            ' dropped. Third, once the screen is initialised, the clicked flag is cleared and the
            ' results are hidden. Fourth, RefreshState recomputes the buttons.
            Try
                With _cfg.Fields
                    ' The modal permission is the one used to switch Filter on or off. While
                    ' Filters_IsValid returns False, Filter stays Disabled until a later change
                    ' makes the filters valid again.
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Available
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If
                    ' With the cache gone, RefreshState below always finds no grid data. Export is
                    ' therefore disabled after any filter change.
                    Grid_DATA.CacheItem = Nothing
                    ' Before initialisation, filter values may change during setup, and the
                    ' clicked flag and content visibility are left as they are. After
                    ' initialisation, the results shown no longer match the filters, so they are
                    ' hidden until Filter is pressed again.
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    ' RefreshState runs last, after the cache is cleared. If it ran first, it
                    ' would still see the old rows and leave Export enabled.
                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Movement\Movement.List\BusinessLogic.vb", "FromLocationIDFilterComboBox_SelectedValueChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Movement\Movement.List\BusinessLogic.vb", "FromLocationIDFilterComboBox_SelectedValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' This handler follows the four steps described for the from-location handler, for the
        ''' movement type filter.
        ''' </summary>
        Public Sub MovementTypeIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    ' The validity check covers all the filters through the DataBinder, not only
                    ' this one.
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Available
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Movement\Movement.List\BusinessLogic.vb", "MovementTypeIDFilterComboBox_SelectedValueChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Movement\Movement.List\BusinessLogic.vb", "MovementTypeIDFilterComboBox_SelectedValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' This handler follows the same four steps for the consignment client filter: validity,
        ''' dropping the cache, hiding results once initialised, then RefreshState.
        ''' </summary>
        Public Sub ConsignmentClientIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Available
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If
                    ' The cached rows are dropped on every change, even when the new value matches
                    ' the old one.
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Movement\Movement.List\BusinessLogic.vb", "ConsignmentClientIDFilterComboBox_SelectedValueChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Movement\Movement.List\BusinessLogic.vb", "ConsignmentClientIDFilterComboBox_SelectedValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' This handler follows the same steps for the composite owner client filter.
        ''' </summary>
        Public Sub CompositeOwnerClientIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Available
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If
                    Grid_DATA.CacheItem = Nothing
                    ' Before initialisation, only the Filter permission, the cache and the button
                    ' states change.
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Movement\Movement.List\BusinessLogic.vb", "CompositeOwnerClientIDFilterComboBox_SelectedValueChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Movement\Movement.List\BusinessLogic.vb", "CompositeOwnerClientIDFilterComboBox_SelectedValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' This handler follows the same steps for the dispatch order filter.
        ''' </summary>
        Public Sub DispatchOrderIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Available
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Movement\Movement.List\BusinessLogic.vb", "DispatchOrderIDFilterComboBox_SelectedValueChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Movement\Movement.List\BusinessLogic.vb", "DispatchOrderIDFilterComboBox_SelectedValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' This handler follows the same steps for the chargeable dispatch order filter.
        ''' </summary>
        Public Sub ChargeableDispatchOrderIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Available
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Movement\Movement.List\BusinessLogic.vb", "ChargeableDispatchOrderIDFilterComboBox_SelectedValueChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Movement\Movement.List\BusinessLogic.vb", "ChargeableDispatchOrderIDFilterComboBox_SelectedValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' This handler follows the same steps for the asset type filter.
        ''' </summary>
        Public Sub AssetTypeIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Available
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Movement\Movement.List\BusinessLogic.vb", "AssetTypeIDFilterComboBox_SelectedValueChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Movement\Movement.List\BusinessLogic.vb", "AssetTypeIDFilterComboBox_SelectedValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' This handler follows the same steps for the asset model filter.
        ''' </summary>
        Public Sub AssetModelIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Available
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Movement\Movement.List\BusinessLogic.vb", "AssetModelIDFilterComboBox_SelectedValueChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Movement\Movement.List\BusinessLogic.vb", "AssetModelIDFilterComboBox_SelectedValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' This handler follows the same steps for the workflow type filter.
        ''' </summary>
        Public Sub WorkflowTypeIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Available
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Movement\Movement.List\BusinessLogic.vb", "WorkflowTypeIDFilterComboBox_SelectedValueChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Movement\Movement.List\BusinessLogic.vb", "WorkflowTypeIDFilterComboBox_SelectedValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' This handler follows the same steps for the service contract filter.
        ''' </summary>
        Public Sub ServiceContractIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Available
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Movement\Movement.List\BusinessLogic.vb", "ServiceContractIDFilterComboBox_SelectedValueChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Movement\Movement.List\BusinessLogic.vb", "ServiceContractIDFilterComboBox_SelectedValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' This handler follows the same steps for the model group filter.
        ''' </summary>
        Public Sub ModelGroupIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Available
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Movement\Movement.List\BusinessLogic.vb", "ModelGroupIDFilterComboBox_SelectedValueChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Movement\Movement.List\BusinessLogic.vb", "ModelGroupIDFilterComboBox_SelectedValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' This handler follows the same steps for the return reason filter.
        ''' </summary>
        Public Sub ReturnReasonIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Available
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Movement\Movement.List\BusinessLogic.vb", "ReturnReasonIDFilterComboBox_SelectedValueChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Movement\Movement.List\BusinessLogic.vb", "ReturnReasonIDFilterComboBox_SelectedValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' This handler follows the same steps for the manufacturer filter.
        ''' </summary>
        Public Sub ManufacturerIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Available
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Movement\Movement.List\BusinessLogic.vb", "ManufacturerIDFilterComboBox_SelectedValueChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Movement\Movement.List\BusinessLogic.vb", "ManufacturerIDFilterComboBox_SelectedValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' This handler follows the same steps for the added-by filter.
        ''' </summary>
        Public Sub AddedByUIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Available
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Movement\Movement.List\BusinessLogic.vb", "AddedByUIDFilterComboBox_SelectedValueChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Movement\Movement.List\BusinessLogic.vb", "AddedByUIDFilterComboBox_SelectedValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' The text box handlers run on every text change, so each keystroke re-runs the validity
        ''' check, drops the cache and hides the results.
        ''' </summary>
        Public Sub FilterFromStockLocationNameFilterTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Available
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Movement\Movement.List\BusinessLogic.vb", "FilterFromStockLocationNameFilterTextBox_TextChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Movement\Movement.List\BusinessLogic.vb", "FilterFromStockLocationNameFilterTextBox_TextChanged")
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' This handler follows the same per-keystroke steps for the to-location name text box.
        ''' </summary>
        Public Sub FilterToStockLocationNameFilterTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Available
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Movement\Movement.List\BusinessLogic.vb", "FilterToStockLocationNameFilterTextBox_TextChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Movement\Movement.List\BusinessLogic.vb", "FilterToStockLocationNameFilterTextBox_TextChanged")
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' This handler follows the same per-keystroke steps for the asset serial number text box.
        ''' </summary>
        Public Sub AssetSerialNoFilterTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Available
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Movement\Movement.List\BusinessLogic.vb", "AssetSerialNoFilterTextBox_TextChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Movement\Movement.List\BusinessLogic.vb", "AssetSerialNoFilterTextBox_TextChanged")
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' This runs on each value change, before the Leave range check. A date outside the
        ''' picker's range can therefore briefly count as the filter value until focus leaves the
        ''' picker.
        ''' </summary>
        Public Sub AddedFromDateFilterDatePicker_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Available
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Movement\Movement.List\BusinessLogic.vb", "AddedFromDateFilterDatePicker_ValueChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Movement\Movement.List\BusinessLogic.vb", "AddedFromDateFilterDatePicker_ValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' This handler follows the same steps for the To date picker. The From-after-To check is
        ''' not done here; it happens only when Filter is pressed.
        ''' </summary>
        Public Sub AddedToDateFilterDatePicker_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Available
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Movement\Movement.List\BusinessLogic.vb", "AddedToDateFilterDatePicker_ValueChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Movement\Movement.List\BusinessLogic.vb", "AddedToDateFilterDatePicker_ValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub AddedFromDateFilterDatePicker_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim f = _cfg.Fields
            ' In a single-line If, every statement after Then joined by a colon is conditional, so
            ' the value is cleared only when the message shows. For example, with MinValue
            ' 01/01/2000 and 15/06/1999 entered, the message reads "cannot be before 01/01/2000"
            ' and the value becomes Nothing.
            If f.AddedFromDateFilterDatePicker.Value IsNot Nothing AndAlso f.AddedFromDateFilterDatePicker.Value < f.AddedFromDateFilterDatePicker.MinValue Then MessageBoxHelper.ShowOK(String.Format("'From Date' cannot be before {0:dd/MM/yyyy}", f.AddedFromDateFilterDatePicker.MinValue), False) : f.AddedFromDateFilterDatePicker.Value = Nothing
            ' Once the previous line has cleared an out-of-range value, the IsNot Nothing test
            ' here fails. At most one message shows per Leave.
            If f.AddedFromDateFilterDatePicker.Value IsNot Nothing AndAlso f.AddedFromDateFilterDatePicker.Value > f.AddedFromDateFilterDatePicker.MaxValue Then MessageBoxHelper.ShowOK(String.Format("'From Date' cannot be after {0:dd/MM/yyyy}", f.AddedFromDateFilterDatePicker.MaxValue), False) : f.AddedFromDateFilterDatePicker.Value = Nothing
        End Sub

        Public Sub AddedToDateFilterDatePicker_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim f = _cfg.Fields
            ' The To date gets the same minimum check as the From date, with the bound shown in
            ' dd/MM/yyyy form before the value is cleared.
            If f.AddedToDateFilterDatePicker.Value IsNot Nothing AndAlso f.AddedToDateFilterDatePicker.Value < f.AddedToDateFilterDatePicker.MinValue Then MessageBoxHelper.ShowOK(String.Format("'To Date' cannot be before {0:dd/MM/yyyy}", f.AddedToDateFilterDatePicker.MinValue), False) : f.AddedToDateFilterDatePicker.Value = Nothing
            ' The maximum check runs only if the minimum check left a value. A date above MaxValue
            ' is reported with the bound and then cleared.
            If f.AddedToDateFilterDatePicker.Value IsNot Nothing AndAlso f.AddedToDateFilterDatePicker.Value > f.AddedToDateFilterDatePicker.MaxValue Then MessageBoxHelper.ShowOK(String.Format("'To Date' cannot be after {0:dd/MM/yyyy}", f.AddedToDateFilterDatePicker.MaxValue), False) : f.AddedToDateFilterDatePicker.Value = Nothing
        End Sub

#End Region

        ''' <summary>
        ''' Releases every filter's super filter lock.
        ''' </summary>
        Friend Sub ResetSuperFilterValues()
            ' ResetSuperFilterValues is called from ClearFilterButton_Click before the filter
            ' values are emptied.
            Dim f = _cfg.Fields

            ' Each of the nineteen filter controls has its super-filter lock set to Available:
            ' fourteen combo boxes, three text boxes and two date pickers. The list must stay in
            ' step with the filters cleared in ClearFilterButton_Click.
            f.FromLocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Available
            f.MovementTypeIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Available
            f.ConsignmentClientIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Available
            f.CompositeOwnerClientIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Available
            f.DispatchOrderIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Available
            f.ChargeableDispatchOrderIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Available
            f.AssetTypeIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Available
            f.AssetModelIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Available
            f.WorkflowTypeIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Available
            f.ServiceContractIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Available
            f.ModelGroupIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Available
            f.ReturnReasonIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Available
            f.ManufacturerIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Available
            f.AddedByUIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Available
            f.FilterFromStockLocationNameFilterTextBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Available
            f.FilterToStockLocationNameFilterTextBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Available
            f.AssetSerialNoFilterTextBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Available
            f.AddedFromDateFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Available
            f.AddedToDateFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Available
        End Sub

        ''' <summary>
        ''' Export needs grid rows: with nothing cached or an empty result it is disabled.
        ''' </summary>
        Public Sub RefreshState()
            Try
                With _cfg.Fields
                    ' There is no grid data either when nothing is cached, as after any filter
                    ' change or clear, or when the cached result is empty. For example, a Filter
                    ' that returns 0 rows still leaves Export disabled.
                    Dim hasNoGridData As Boolean = Grid_DATA.CacheItem Is Nothing OrElse GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data)

                    ' Both permission sets are reset before any state is applied. Without the
                    ' reset, a Disabled state set by an earlier call would stay in place after
                    ' rows come back.
                    .GridTab.ControlPermissions.ResetState()
                    .ExportMovementReportButton.ControlPermissions.ResetState()

                    ' Only Export is given a state here. The grid tab is reset and applied with no
                    ' state change, so it returns to its base permissions.
                    If hasNoGridData Then .ExportMovementReportButton.ControlPermissions.StatePermissionType = PermissionType.Disabled

                    ' The new state takes effect only when ApplyPermissionType runs. Setting
                    ' StatePermissionType alone does not change the control.
                    .ExportMovementReportButton.ControlPermissions.ApplyPermissionType()
                    .GridTab.ControlPermissions.ApplyPermissionType()
                End With
            Catch ex As ScreenDataException
                ' A failure while recomputing the buttons is escalated like the other handlers'
                ' failures. It sets abort-and-close, and the Finally block then closes the screen.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Movement\Movement.List\BusinessLogic.vb", "RefreshState")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Movement\Movement.List\BusinessLogic.vb", "RefreshState")
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

    End Class

End Namespace
