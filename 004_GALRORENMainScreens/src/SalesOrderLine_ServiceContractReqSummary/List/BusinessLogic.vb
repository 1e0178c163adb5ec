' Handles the list screen's user actions: shortcut keys, filter panel buttons, filter combo
' changes and grid row actions. Each handler reaches screen state through the shared
' Configuration. Filter and Clear set Configuration.IsFilterButtonClicked and call
' Configuration.Refresh, which decides whether content shows. Combo changes instead hide content
' until the filter is run again. Each filter change first clears Grid_DATA.CacheItem, so the next
' grid refresh reloads data.
Imports System.Windows.Forms
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Base.App
Imports RalnoRo.WinForms.Controls.Base

Namespace SalesOrderLine_ServiceContractReqSummary.List
    Public Class BusinessLogic

        Private ReadOnly _cfg As Configuration

        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Each matched key exits early, so only one action runs. F11 is marked handled so it is
        ''' not processed further, and Alt+C returns without doing anything.
        ''' </summary>
        Public Sub KeyDown(e As KeyEventArgs)
            Try
                With _cfg
                    If e.KeyCode = Keys.F11 Then
                        e.Handled = True
                        Exit Sub
                    End If
                    If e.Alt And e.KeyCode = Keys.C Then
                        Exit Sub
                    End If
                    ' F4 picks a button by the filter column's width: a width of 0 means the panel
                    ' is collapsed, so the expand button is highlighted, otherwise the collapse
                    ' button.
                    If e.KeyCode = Keys.F4 Then
                        If MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                            _cfg.Fields.FilterPanelExpandButton.Highlight()
                        Else
                            _cfg.Fields.FilterPanelCollapseButton.Highlight()
                        End If
                        Exit Sub
                    End If
                    ' Alt+F and Alt+L act like clicks on Filter and Clear, but only while that
                    ' button is Editable; the handlers ignore sender and e, so Nothing is passed.
                    If e.Alt And e.KeyCode = Keys.F Then
                        If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable Then
                            .Fields.FilterPanelFilterButton.Select()
                            .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub
                    End If
                    If e.Alt And e.KeyCode = Keys.L Then
                        If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable Then
                            .Fields.FilterPanelClearButton.Select()
                            .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub
                    End If
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Configuration.Refresh calls this only on the Grid tab while content shows. The grid is
        ''' initialised lazily, then reloaded on first show, when dirty, or when Grid_DATA is no
        ''' longer valid, which the filter handlers force by clearing its cache.
        ''' </summary>
        Public Sub RefreshGrids_GridTab(sender As System.Object, e As System.EventArgs)
            If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()
            If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid() Then
                _cfg.DataBinder.Refresh_Grid()
                _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Editable
            End If

        End Sub

        ''' <summary>
        ''' Only the view button is handled; other names fall through. The details screen opens only
        ''' when the row has a ConsignmentClientID, and it gets that value and the row's AssetTypeID
        ''' as spawn parameters.
        ''' </summary>
        Public Sub Grid_ButtonClick(ByVal sender As Object,
                                    ByVal buttonName As String,
                                    ByVal row As GridRow)

            With _cfg.Fields
                Select Case buttonName

                    Case "GRID_VIEWSALESORDERLINE_SERVICECONTRACTREQBUTTON"
                        If row.Value(Fields.Grid_Columns.ConsignmentClientID) IsNot Nothing Then
                            MainForm.OpenScreen(GetType(GALROREN.Main.Screens.SalesOrderLine_ServiceContractReq.Details.Configuration), New GALROREN.Main.Screens.SalesOrderLine_ServiceContractReq.Details.SpawnParameters With {.AssetTypeID = row.Value(Fields.Grid_Columns.AssetTypeID), .ConsignmentClientID = row.Value(Fields.Grid_Columns.ConsignmentClientID)})
                        End If

                End Select
            End With
        End Sub
        Friend Sub Grid_RowDoubleClick(ByVal sender As System.Object,
                                                     ByVal row As GridRow)

            With _cfg.Fields
                ' AndAlso binds tighter than OrElse, so this reads Editable OrElse (ReadOnly
                ' AndAlso not a data action AndAlso not modal): an Editable button always
                ' qualifies, a modal ReadOnly one does not. Routing through Grid_ButtonClick keeps
                ' its ConsignmentClientID check.
                If Fields.Grid_Columns.ViewSalesOrderLine_ServiceContractReqButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable OrElse
                    Fields.Grid_Columns.ViewSalesOrderLine_ServiceContractReqButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly AndAlso
                    Not Fields.Grid_Columns.ViewSalesOrderLine_ServiceContractReqButton.IsDataAction AndAlso Not Fields.Grid_Columns.ViewSalesOrderLine_ServiceContractReqButton.ControlPermissions.IsModal Then
                    Grid_ButtonClick(sender, "GRID_VIEWSALESORDERLINE_SERVICECONTRACTREQBUTTON", row)
                End If
            End With
        End Sub


        ''' <summary>
        ''' Also runs on Enter in either filter combo and on Alt+F. Setting the flag before Refresh
        ''' makes Refresh show content whenever the filters are valid.
        ''' </summary>
        Public Sub FilterButton_Click(sender As System.Object,
                           e As System.EventArgs)
            With _cfg.Fields
                Grid_DATA.CacheItem = Nothing
                _cfg.IsFilterButtonClicked = True
                _cfg.Refresh()
            End With
        End Sub


        Public Sub ClearFilterButton_Click(sender As System.Object,
                           e As System.EventArgs)
            With _cfg.Fields
                Grid_DATA.CacheItem = Nothing
                _cfg.SpawnParameters = New SpawnParameters
                .ConsignmentClientIDFilterComboBox.SelectedValue = Nothing
                .AssetTypeIDFilterComboBox.SelectedValue = Nothing


                ' With the flag False, Refresh keeps the content panel hidden even if the cleared
                ' filters are valid, until Filter is run again.
                _cfg.IsFilterButtonClicked = False
                _cfg.Refresh()
            End With
        End Sub

        Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
            MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
            ' After collapsing, focus moves to the next tab stop after the content panel's first
            ' control, wrapping if needed.
            _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL), TableLayoutPanel).Controls(0), True)
        End Sub

        Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)
            MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectFirstFilter()
        End Sub

        ''' <summary>
        ''' A filter change invalidates the shown results. The Filter button is visible (Editable)
        ''' only while the filters are valid, and the grid cache is dropped. Once the screen is
        ''' initialised, the content panel is hidden and the flag cleared, so results return only
        ''' after Filter. Before initialisation, visibility is left to Refresh.
        ''' </summary>
        Public Sub ConsignmentClientIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub
        ''' <summary>
        ''' Same steps as the consignment client handler, for the asset type filter.
        ''' </summary>
        Public Sub AssetTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub
    End Class
End Namespace
