Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls.Layout
Imports RalnoRo.WinForms.Enums
Imports RalnoRo.WinForms.Layout.Screens
Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Enums
Imports RalnoRo.WinForms.Base

Namespace SalesOrderLine_OriginalServiceContract.Details

    Public Class BusinessLogic

        Private ReadOnly _cfg As Configuration
        Private _currentState As State

        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        Public Sub EDITSALESORDERBUTTON_Click(sender As System.Object, e As System.EventArgs)
            With _cfg.Fields
                Dim sp As Screens.SalesOrder.Details.SpawnParameters = New Screens.SalesOrder.Details.SpawnParameters
                sp.IsSalesOrderLineTab = True
                sp.SalesOrderID = _cfg.Fields.SalesOrderID
                App.MainForm.OpenScreen(GetType(Screens.SalesOrder.Details.Configuration), sp, False)
            End With
        End Sub


        Public Sub Grid_OriginalServiceContractAssignButton_Click(sender As System.Object, e As System.EventArgs)
            With _cfg.Fields
                _cfg.BusinessLogic.SalesOrderLine_OriginalServiceContractID()
            End With
        End Sub


        Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)
            Try
                With _cfg
                    If e.KeyCode = Keys.F7 Then
                        ' move to next input control
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                    ElseIf e.KeyCode = Keys.F8 Then
                        ' move to previous input control
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                    ElseIf e.KeyCode = Keys.F12 Then
                        If .Fields.Tabs.SelectedTab = "Grid" Then
                            _cfg.Fields.GridSaveButton.Select()
                        End If
                    ElseIf e.Alt And e.KeyCode = Keys.S Then
                        ' save
                        If .Fields.GridSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            If .Fields.Tabs.SelectedTab = "Grid" Then
                                .Fields.GridSaveButton.Select()
                                .BusinessLogic.GridSaveButton_Click(Nothing, Nothing)
                            End If
                        End If
                    ElseIf e.KeyCode = Keys.F11 Then
                        If .Fields.Tabs.SelectedTab = "Grid" Then
                            _cfg.Fields.GridCancelButton.Select()
                        End If

                    ElseIf e.Alt And e.KeyCode = Keys.C Then
                        ' cancel
                        If .Fields.GridCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            If .Fields.Tabs.SelectedTab = "Grid" Then
                                .Fields.GridCancelButton.Select()
                                .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                            End If
                        End If
                        'Keyboard shortcuts standardisation
                    ElseIf e.KeyCode = Keys.F4 Then
                        If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                            _cfg.Fields.FilterPanelExpandButton.Highlight()
                        Else
                            _cfg.Fields.FilterPanelCollapseButton.Highlight()
                        End If
                    ElseIf e.Alt And e.KeyCode = Keys.F Then
                        ' filter
                        If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            .Fields.FilterPanelFilterButton.Select()
                            .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                        End If
                    ElseIf e.Alt And e.KeyCode = Keys.L Then
                        ' clear filters
                        If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            .Fields.FilterPanelClearButton.Select()
                            .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                        End If
                    End If
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText,
                                       ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_OriginalServiceContract\SalesOrderLine_OriginalServiceContract.Details\BusinessLogic.vb", "KeyDown")

            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_OriginalServiceContract\SalesOrderLine_OriginalServiceContract.Details\BusinessLogic.vb", "KeyDown")
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        '''<summary>
        ''' Only refresh grids on the tab that is clicked. If a grid is initialised
        ''' then set it to dirty so that when it is shown, it refreshes.
        '''</summary>
        Public Sub RefreshGrids_GridTab(sender As System.Object, e As System.EventArgs)
            If Not (_cfg.Fields.Grid.IsInitialised) Then
                _cfg.Fields.Grid.Initialise()
            End If
            If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid() Then
                _cfg.DataBinder.Refresh_Grid()
                _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
            End If
        End Sub


        ''' <summary>
        ''' Validation method that will be called after each change in the grid and validate its rows
        ''' </summary>
        Public Sub Grid_GridChanged(sender As System.Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)
            If row IsNot Nothing Then
                ' this method will fire many times on loading data
                row.Value(Fields.Grid_Columns.COLUMN_ISVALID) = Grid_RowIsValid(row)
            End If
            Grid_RefreshControlPermissions(UserInteractionType.ValueChanged, _cfg.Fields.Grid.Name)
        End Sub


        ''' <summary>
        ''' Handle the cell value changed to check if the row was selected
        ''' </summary>
        Public Sub Grid_CellValueChanged(sender As System.Object, column As RalnoRo.WinForms.Controls.Grids.GridColumn, row As RalnoRo.WinForms.Controls.Grids.GridRow)
            With _cfg.Fields
                ' test if a grid level validation is needed
                Grid_GridChanged(sender, row)
                ' make sure that the selected property is set if a relevant column was changed
                If column Is Fields.Grid_Columns.IsSelected Then
                    If row.Value(Fields.Grid_Columns.IsSelected) = False Then
                        row.Value(Fields.Grid_Columns.COLUMN_HASCHANGED) = False
                    End If
                Else
                    row.Value(Fields.Grid_Columns.IsSelected) = True
                End If
                If GeneralHelpers.IsEmpty(GeneralHelpers.Filter(.Grid.Data, Fields.Grid_Columns.IsSelected.ColumnName, True)) Then
                    .Grid.IsDirty = False
                    _cfg.BusinessLogic.Grid_RefreshControlPermissions(UserInteractionType.ValueChanged, .Grid.Name)
                End If
            End With
        End Sub


        Friend Sub Grid_RowClick(sender As Object, column As RalnoRo.WinForms.Controls.Grids.GridColumn, row As RalnoRo.WinForms.Controls.Grids.GridRow)
            With _cfg.Fields

                If column.Equals(Fields.Grid_Columns.COLUMN_ERRORBUTTON) AndAlso row.Value(Fields.Grid_Columns.COLUMN_ERRORFLAG) Then

                    If row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT) <> "" Then
                        MessageBoxHelper.ShowOK(row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT), False)
                    Else
                        MessageBoxHelper.ShowOK("The error message could not be retrieved", False)
                    End If

                End If

            End With
        End Sub

        Public Sub FilterButton_Click(sender As System.Object, e As System.EventArgs)
            With _cfg.Fields
                Grid_DATA.CacheItem = Nothing
                _cfg.IsFilterButtonClicked = True
                _cfg.Refresh()
            End With
        End Sub


        Public Sub ClearFilterButton_Click(sender As System.Object, e As System.EventArgs)
            With _cfg.Fields
                Grid_DATA.CacheItem = Nothing
                _cfg.SpawnParameters = New SpawnParameters
                .ConsignmentClientIDFilterComboBox.SelectedValue = Nothing
                .SalesOrderID = Nothing
                .SalesOrderIDFilterSelector.Value = Nothing
                .OriginalAssetTypeIDFilterComboBox.SelectedValue = Nothing
                .OriginalAssetModelIDFilterComboBox.SelectedValue = Nothing
                .OriginalManufacturerIDFilterComboBox.SelectedValue = Nothing
                .OriginalManufactureYearFilterComboBox.SelectedValue = Nothing
                _cfg.IsFilterButtonClicked = False
                _cfg.Refresh()
            End With
        End Sub


        Public Sub CollapseFilterButton_Click(sender As System.Object, e As System.EventArgs)
            App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing), TableLayoutPanel).Controls(0), True)
        End Sub

        Public Sub ExpandFilterButton_Click(sender As System.Object, e As System.EventArgs)
            App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectFirstFilter()
        End Sub


        Public Sub SalesOrderIDFilterSelector_Button_Click(sender As System.Object, e As System.EventArgs)
            With _cfg.Fields
                Dim sr = App.MainForm.OpenDialog(GetType(Screens.SalesOrder.Selector.Configuration), New Screens.SalesOrder.Selector.SpawnParameters With {.Main_ConsignmentClientID = _cfg.Fields.ConsignmentClientIDFilterComboBox.SelectedValue, .SalesOrderID = Nothing})
                If sr.Result <> DialogResult.Cancel Then
                    .SalesOrderID = CType(sr.Fields, Screens.SalesOrder.Selector.Fields).SalesOrderID
                    .SalesOrderIDFilterSelector.Value = CType(sr.Fields, Screens.SalesOrder.Selector.Fields).SalesOrderFullName
                End If
            End With
        End Sub


        Public Sub ConsignmentClientIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If
                    .SalesOrderID = Nothing
                    .SalesOrderIDFilterSelector.Value = Nothing
                    If .ConsignmentClientIDFilterComboBox.SelectedValue IsNot Nothing Then
                        .SalesOrderIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                    Else
                        .SalesOrderIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Disabled
                    End If

                    Settings.WFSV.IsSuppressEvents = True
                    If .ConsignmentClientIDFilterComboBox.SelectedValue IsNot Nothing Then
                        .ConsignmentClientID = APSV.DataLayer.Client.Get(.ConsignmentClientIDFilterComboBox.SelectedValue).GetSingleValue(Of Integer?)(DAL.Silos.Client.Fields.ClientId, True)
                    Else
                        .ConsignmentClientID = Nothing
                    End If
                    Settings.WFSV.IsSuppressEvents = False
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText,
                       ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_OriginalServiceContract\SalesOrderLine_OriginalServiceContract.Details\BusinessLogic.vb", "ConsignmentClientIDFilterComboBox_SelectedValueChanged")

            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_OriginalServiceContract\SalesOrderLine_OriginalServiceContract.Details\BusinessLogic.vb", "ConsignmentClientIDFilterComboBox_SelectedValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        Public Sub SalesOrderIDFilterSelector_TextChanged(sender As System.Object, e As System.EventArgs)
            Try
                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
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
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText,
                       ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_OriginalServiceContract\SalesOrderLine_OriginalServiceContract.Details\BusinessLogic.vb", "SalesOrderIDFilterSelector_TextChanged")

            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_OriginalServiceContract\SalesOrderLine_OriginalServiceContract.Details\BusinessLogic.vb", "SalesOrderIDFilterSelector_TextChanged")
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        Public Sub OriginalAssetTypeIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)

            Try

                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If
                    .OriginalAssetModelIDFilterComboBox.SelectedValue = Nothing
                    If .OriginalAssetTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
                        ' first, get the data cache item used to populate the dropdown

                        FILTER_PANEL_DATA.OriginalAssetModelID_CACHEITEM = APSV.DataLayer.AssetModel_InclUnknown.Get(.OriginalAssetTypeIDFilterComboBox.SelectedValue, False, Nothing)

                        If Not FILTER_PANEL_DATA.OriginalAssetModelID_CACHEITEM.Success Then
                            Throw New ScreenDataException(FILTER_PANEL_DATA.OriginalAssetModelID_CACHEITEM,
                               False, False)
                        End If

                        Settings.WFSV.IsSuppressEvents = True
                        .OriginalAssetModelIDFilterComboBox.Initialize(FILTER_PANEL_DATA.OriginalAssetModelID_CACHEITEM.Data, DAL.Silos.AssetModel_InclUnknown.Fields.AssetModelId, DAL.Silos.AssetModel_InclUnknown.Fields.AssetModelName)
                        Settings.WFSV.IsSuppressEvents = False

                        .OriginalAssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                    Else
                        .OriginalAssetModelIDFilterComboBox.Clear()
                        .OriginalAssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
                    End If

                    Settings.WFSV.IsSuppressEvents = True
                    If .OriginalAssetTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
                        .AssetTypeID = APSV.DataLayer.AssetType.Get(.OriginalAssetTypeIDFilterComboBox.SelectedValue).GetSingleValue(Of Integer?)(DAL.Silos.AssetType.Fields.AssetTypeId, True)
                    Else
                        .AssetTypeID = Nothing
                    End If
                    Settings.WFSV.IsSuppressEvents = False

                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText,
                  ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_OriginalServiceContract\SalesOrderLine_OriginalServiceContract.Details\BusinessLogic.vb", "OriginalAssetTypeIDFilterComboBox_SelectedValueChanged")

            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_OriginalServiceContract\SalesOrderLine_OriginalServiceContract.Details\BusinessLogic.vb", "OriginalAssetTypeIDFilterComboBox_SelectedValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        Public Sub OriginalAssetModelIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)
            Try
                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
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
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText,
                       ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_OriginalServiceContract\SalesOrderLine_OriginalServiceContract.Details\BusinessLogic.vb", "OriginalAssetModelIDFilterComboBox_SelectedValueChanged")

            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_OriginalServiceContract\SalesOrderLine_OriginalServiceContract.Details\BusinessLogic.vb", "OriginalAssetModelIDFilterComboBox_SelectedValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        Public Sub OriginalManufacturerIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)
            Try
                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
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
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText,
                      ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_OriginalServiceContract\SalesOrderLine_OriginalServiceContract.Details\BusinessLogic.vb", "OriginalManufacturerIDFilterComboBox_SelectedValueChanged")

            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_OriginalServiceContract\SalesOrderLine_OriginalServiceContract.Details\BusinessLogic.vb", "OriginalManufacturerIDFilterComboBox_SelectedValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        Public Sub OriginalManufactureYearFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)
            Try
                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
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
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText,
                      ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_OriginalServiceContract\SalesOrderLine_OriginalServiceContract.Details\BusinessLogic.vb", "OriginalManufactureYearFilterComboBox_SelectedValueChanged")

            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_OriginalServiceContract\SalesOrderLine_OriginalServiceContract.Details\BusinessLogic.vb", "OriginalManufactureYearFilterComboBox_SelectedValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        Public Sub AssetTypeID_TextChanged(sender As System.Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                    .OriginalServiceContractIDComboBox.SelectedValue = Nothing
                    If .AssetTypeID IsNot Nothing And .ConsignmentClientID IsNot Nothing Then
                        .OriginalServiceContractIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                        SCREENDATA.OriginalServiceContractIDComboBox_CACHEITEM = APSV.DataLayer.ServiceContract_SimpleList.Get(Nothing, .AssetTypeID, Nothing, .ConsignmentClientID, True, True, False, True)
                        If Not SCREENDATA.OriginalServiceContractIDComboBox_CACHEITEM.Success Then
                            Throw New ScreenDataException(SCREENDATA.OriginalServiceContractIDComboBox_CACHEITEM, False, False)
                        End If
                        Settings.WFSV.IsSuppressEvents = True
                        .OriginalServiceContractIDComboBox.Initialize(SCREENDATA.OriginalServiceContractIDComboBox_CACHEITEM.Data, DAL.Silos.ServiceContract_SimpleList.Fields.ServiceContractId, DAL.Silos.ServiceContract_SimpleList.Fields.ServiceContractName)
                        Settings.WFSV.IsSuppressEvents = False
                    Else
                        .OriginalServiceContractIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
                    End If
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText,
                   ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_OriginalServiceContract\SalesOrderLine_OriginalServiceContract.Details\BusinessLogic.vb", "AssetTypeID_TextChanged")

            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_OriginalServiceContract\SalesOrderLine_OriginalServiceContract.Details\BusinessLogic.vb", "AssetTypeID_TextChanged")
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        Public Sub ConsignmentClientID_TextChanged(sender As System.Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                    .OriginalServiceContractIDComboBox.SelectedValue = Nothing
                    If .AssetTypeID IsNot Nothing And .ConsignmentClientID IsNot Nothing Then
                        .OriginalServiceContractIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                        SCREENDATA.OriginalServiceContractIDComboBox_CACHEITEM = APSV.DataLayer.ServiceContract_SimpleList.Get(Nothing, .AssetTypeID, Nothing, .ConsignmentClientID, True, True, False, True)
                        If Not SCREENDATA.OriginalServiceContractIDComboBox_CACHEITEM.Success Then
                            Throw New ScreenDataException(SCREENDATA.OriginalServiceContractIDComboBox_CACHEITEM, False, False)
                        End If
                        Settings.WFSV.IsSuppressEvents = True
                        .OriginalServiceContractIDComboBox.Initialize(SCREENDATA.OriginalServiceContractIDComboBox_CACHEITEM.Data, DAL.Silos.ServiceContract_SimpleList.Fields.ServiceContractId, DAL.Silos.ServiceContract_SimpleList.Fields.ServiceContractName)
                        Settings.WFSV.IsSuppressEvents = False
                    Else
                        .OriginalServiceContractIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
                    End If
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText,
                   ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_OriginalServiceContract\SalesOrderLine_OriginalServiceContract.Details\BusinessLogic.vb", "ConsignmentClientID_TextChanged")

            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_OriginalServiceContract\SalesOrderLine_OriginalServiceContract.Details\BusinessLogic.vb", "ConsignmentClientID_TextChanged")
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        Public Sub OriginalServiceContractIDComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                    Grid_RefreshControlPermissions(UserInteractionType.ControlValueSelected)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText,
                    ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_OriginalServiceContract\SalesOrderLine_OriginalServiceContract.Details\BusinessLogic.vb", "OriginalServiceContractIDComboBox_SelectedValueChanged")

            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_OriginalServiceContract\SalesOrderLine_OriginalServiceContract.Details\BusinessLogic.vb", "OriginalServiceContractIDComboBox_SelectedValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        Public Sub Grid_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)

            Static _isModal As Boolean
            Dim modalPermissionType As PermissionType, nonModalPermissionType As PermissionType

            With _cfg.Fields

                Dim isModal As Boolean = _cfg.DataBinder.IsDirty

                'if the grid is dirty make sure we set the form to modal
                If _cfg.Fields.Grid.IsDirty Then
                    isModal = True
                End If

                Dim isValid As Boolean = True
                If Not Grid_IsValid() Then
                    isValid = False
                End If

                ' Update optimisation: only change control enabled/disabled state if it has changed (reduces flicker).
                If isModal <> _isModal Then
                    _isModal = isModal
                    ' if the screen is busy, disable changing screen
                    App.MainForm.IsModal = isModal

                    If isModal Then
                        modalPermissionType = PermissionType.ReadOnly
                        nonModalPermissionType = PermissionType.Disabled
                    Else
                        modalPermissionType = PermissionType.Enabled
                        nonModalPermissionType = PermissionType.Enabled
                    End If
                    App.MainForm.SetNonActiveWindows(modalPermissionType)

                    App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = modalPermissionType
                    App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = modalPermissionType


                    .ConsignmentClientIDFilterComboBox.ControlPermissions.ModalPermissionType = modalPermissionType
                    .SalesOrderIDFilterSelector.ControlPermissions.ModalPermissionType = modalPermissionType
                    .SalesOrderIDFilterSelector_Button.ControlPermissions.ModalPermissionType = nonModalPermissionType
                    .OriginalAssetTypeIDFilterComboBox.ControlPermissions.ModalPermissionType = modalPermissionType
                    .OriginalAssetModelIDFilterComboBox.ControlPermissions.ModalPermissionType = modalPermissionType
                    .OriginalManufacturerIDFilterComboBox.ControlPermissions.ModalPermissionType = modalPermissionType
                    .OriginalManufactureYearFilterComboBox.ControlPermissions.ModalPermissionType = modalPermissionType
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = nonModalPermissionType
                    .FilterPanelClearButton.ControlPermissions.ModalPermissionType = nonModalPermissionType
                    .EditSalesOrderButton.ControlPermissions.ModalPermissionType = nonModalPermissionType
                    If userInteractionType = UserInteractionType.ValueChanged OrElse userInteractionType = UserInteractionType.Screen Then
                        .OriginalServiceContractIDComboBox.ControlPermissions.ModalPermissionType = modalPermissionType
                    ElseIf userInteractionType = UserInteractionType.ControlValueSelected Then
                        .Grid.ControlPermissions.ModalPermissionType = modalPermissionType
                    ElseIf userInteractionType = UserInteractionType.ControlValueSelectedAndValueChanged Then
                        .Grid.ControlPermissions.ModalPermissionType = modalPermissionType
                        .OriginalServiceContractIDComboBox.ControlPermissions.ModalPermissionType = modalPermissionType
                    End If
                    .Grid_OriginalServiceContractAssignButton.ControlPermissions.ModalPermissionType = nonModalPermissionType
                End If

                If isModal AndAlso
                      isValid Then
                    .GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                If isModal Then
                    .GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                .Grid.ApplyPermissionType()

            End With
        End Sub

        Public Function Grid_IsValid() As Boolean
            With _cfg.Fields

                If .Grid.ControlPermissions.CurrentPermissionType = PermissionType.Disabled OrElse (.Grid.Data Is Nothing) Then
                    Return True
                End If

                ' check all rows
                Dim hasInvalid As Boolean = .Grid.Data.AsEnumerable().Any(Function(row) Not row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName))
                ' However, first ensure that the most up to date information is included (any changes will not yet be reflected in the data)
                If Not hasInvalid AndAlso .Grid.IsDirty Then
                    Return Grid_RowIsValid(.Grid.CurrentRow(True))
                Else
                    Return Not hasInvalid
                End If
            End With
        End Function

        Public Function Grid_RowIsValid(row As RalnoRo.WinForms.Controls.Grids.GridRow) As Boolean
            With _cfg.Fields

                If row Is Nothing Then
                    Return False
                End If

                Return True
            End With
        End Function

        Protected Function GetState() As State
            With _cfg.Fields
                Return New State(Grid_DATA.CacheItem Is Nothing, .SalesOrderID Is Nothing)
            End With
        End Function

        ''' <summary>
        ''' This method will refresh various button related control permission types based on the state of the form.
        ''' </summary>
        Public Sub RefreshState()
            Try
                With _cfg.Fields
                    _currentState = GetState()

                    ' reset before enter
                    .GridTab.ControlPermissions.ResetState()
                    .EditSalesOrderButton.ControlPermissions.ResetState()
                    .Grid_OriginalServiceContractAssignButton.ControlPermissions.ResetState()

                    If _currentState.HasNoSalesOrderIDFilter Then
                        .EditSalesOrderButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If

                    If _currentState.HasInvalidGrid Then
                        .Grid_OriginalServiceContractAssignButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If

                    ' this method will update control permission type based on its interaction with state permission types 
                    .EditSalesOrderButton.ControlPermissions.ApplyPermissionType()
                    .Grid_OriginalServiceContractAssignButton.ControlPermissions.ApplyPermissionType()

                    .GridTab.ControlPermissions.ApplyPermissionType()

                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText,
                    ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_OriginalServiceContract\SalesOrderLine_OriginalServiceContract.Details\BusinessLogic.vb", "RefreshState")

            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_OriginalServiceContract\SalesOrderLine_OriginalServiceContract.Details\BusinessLogic.vb", "RefreshState")
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        Public Sub GridSaveButton_Click(sender As System.Object, e As System.EventArgs)

            ' 0 Set default variables
            Dim isValid As Boolean = True
            Dim hasChanges As Boolean = True
            With _cfg.Fields
                If .GridSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then

                    ' 1 Custom error checking
                    Try
                        _cfg.CustomMethodResult = _cfg.CustomMethods.Grid_PreSave(sender, e)
                        If Not _cfg.CustomMethodResult.Success Then
                            If _cfg.CustomMethodResult.HasMessage Then
                                MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                            End If
                            Exit Sub
                        End If
                    Catch ex As Exception
                        MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_OriginalServiceContract\SalesOrderLine_OriginalServiceContract.Details\BusinessLogic.vb", "GridSaveButton_Click")
                        Exit Sub
                    End Try

                    ' 2 Save actions
                    If isValid Then
                        If hasChanges Then
                            hasChanges = _cfg.DataBinder.Grid_Save()
                        End If
                        If .Grid.HasError Then
                            .Grid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .Grid.ErrorCount)
                        Else
                            .Grid.SaveErrorMessage = Nothing
                        End If
                    End If

                    ' 3 Post save (success/failure)
                    If isValid And hasChanges Then
                        _cfg.Refresh()
                    ElseIf isValid Then
                        _cfg.DataBinder.Refresh_Grid()
                        If .Grid.HasError Then
                            MessageBoxHelper.ShowOK(.Grid.SaveErrorMessage, False)
                        End If
                    End If

                End If
            End With
        End Sub

        Public Sub CancelButton_Click(sender As System.Object, e As System.EventArgs)
            With _cfg.Fields
                _cfg.Refresh()
            End With
        End Sub


        '''<summary>
        ''' Test for a valid grid record before leaving the grid. If the current new row is invalid then delete it.
        '''</summary>
        Friend Sub Grid_Leave(sender As Object, e As EventArgs)
            With _cfg.Fields
                If .Grid.CurrentRow(False) IsNot Nothing AndAlso .Grid.CurrentRow(False).IsNewRow AndAlso Not Grid_RowIsValid(.Grid.CurrentRow(False)) Then
                    .Grid.DeleteCurrentRow()
                End If
            End With
        End Sub


        Friend Function SalesOrderLine_OriginalServiceContractID() As Boolean


            With _cfg.Fields
                'get the service contract name
                Dim serviceContractName As String = .OriginalServiceContractIDComboBox.SelectedText
                ' Display message (warning if serviceContractName is not selected yet)
                Dim msg As String = $"Are you sure you want to assign the Service Contract '{If(serviceContractName, "BLANK")}' to {.Grid.Data.Rows.Count} Assets?"
                ' ask user before proceeding
                If Not String.IsNullOrEmpty(msg) AndAlso
                        MessageBoxHelper.ShowYesNo(msg, False) = DialogResult.No Then
                    Return False
                End If

                ' 1 Do transaction
                Dim pr As ProcResult
                Dim isSuccess As Boolean = True
                pr = APSV.DataLayer.SalesOrderLine_OriginalServiceContractID.Execute(.ConsignmentClientIDFilterComboBox.SelectedValue, .OriginalAssetModelIDFilterComboBox.SelectedValue, .OriginalAssetTypeIDFilterComboBox.SelectedValue, .OriginalManufacturerIDFilterComboBox.SelectedValue, .OriginalManufactureYearFilterComboBox.SelectedValue, .OriginalServiceContractIDComboBox.SelectedValue, .SalesOrderID, Nothing)
                If Not pr.Success Then
                    isSuccess = False
                    If pr.IsNotValidation Then
                        MainForm.LogScreenProcResultError(pr, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_OriginalServiceContract\SalesOrderLine_OriginalServiceContract.Details\BusinessLogic.vb", "SalesOrderLine_OriginalServiceContractID")
                    End If
                    MessageBoxHelper.ShowOK(pr.UserErrorMessage(Nothing, Nothing), False)
                End If

                ' 2 Post save
                _cfg.Refresh()

                Return isSuccess
            End With
        End Function


    End Class

End Namespace
