' Handles the events of a list screen for sales order lines on a conveyor: the clear-conveyor
' button, keyboard shortcuts, grid buttons and the filter controls. Every handler reads and writes
' shared screen state through the Configuration held in _cfg, reaching its Fields, DataBinder,
' CustomMethods and Refresh. Filter changes drop the cached grid data and call RefreshState, which
' builds a State from whether that cache is empty and makes the clear-conveyor button unavailable
' while it is. Clearing the conveyor first runs the custom pre-check, then asks for confirmation,
' executes the data-layer call and refreshes the screen. The keyboard, filter and state handlers
' route exceptions to SetAbortAndClose, and their Finally blocks report a critical screen error
' once the abort flag is set.
#Region " Imports "

Imports System.Windows.Forms.Keys

Imports GALROREN.Common.Helpers

Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants

#End Region

Namespace SalesOrderLine_Conveyor.List

    Public Class BusinessLogic

#Region " Class Level Fields "

        ''' <summary>
        ''' Set once in the constructor and shared by every handler here; all field, data binder,
        ''' custom method and refresh access goes through it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Holds the State last built by RefreshState; it stays Nothing until RefreshState has run
        ''' once.
        ''' </summary>
        Private _currentState As State

#End Region

#Region " Properties "

        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property

#End Region

#Region " Constructors "

        Public Sub New(config As Configuration)
            _cfg = config

        End Sub

#End Region

#Region " Subs & Functions "

#Region "SalesOrderLine_Conveyor"

#Region "LayoutPanel> SALESORDERLINE_HEADER_PANEL"

#Region "Button> SalesOrderLine_ClearConveyorButton"

        ''' <summary>
        ''' The clear only runs when the pre-check returns success. A failed result shows its
        ''' message, if it has one, and stops. An exception thrown by the pre-check is logged and
        ''' also stops the clear.
        ''' </summary>
        Public Sub SalesOrderLine_ClearConveyorButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            With _cfg.Fields

                Try
                    _cfg.CustomMethodResult = _cfg.CustomMethods.SALESORDERLINE_CLEARCONVEYORBUTTON_PreNav(sender, e)
                    If Not _cfg.CustomMethodResult.Success Then
                        If _cfg.CustomMethodResult.HasMessage Then
                            Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                        End If
                        Exit Sub
                    End If
                Catch exp As System.Exception
                    MainForm.LogCustomMethodException(exp)
                    Exit Sub
                End Try
                ' Reaches the clear through the configuration's BusinessLogic rather than calling
                ' it directly on this instance.
                _cfg.BusinessLogic.SalesOrderLine_ClearConveyor()
            End With
        End Sub
#End Region

#End Region

#End Region

#Region "Keyboard Shortcuts"

        ''' <summary>
        ''' Each matched shortcut exits straight after it is handled, so at most one shortcut acts
        ''' per key press. F11 and Alt+C are matched here but take no action.
        ''' </summary>
        Public Sub KeyDown(e As KeyEventArgs)
            Try

                With _cfg
                    Select Case e.KeyCode

                        Case F11
                            ' First control on grids
                            Exit Sub

                    End Select

                    If e.Alt And e.KeyCode = Keys.C Then
                        ' Colour Codes
                        Exit Sub
                    End If

                    ' A zero width on the expanded filter panel's column means the panel is
                    ' collapsed, so the expand button is highlighted. Any other width highlights
                    ' the collapse button.
                    If e.KeyCode = Keys.F4 Then
                        ' Collapse Filter Panel
                        If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                            .Fields.FilterPanelExpandButton.Highlight()
                        Else
                            .Fields.FilterPanelCollapseButton.Highlight()
                        End If
                        Exit Sub
                    End If

                    ' The filter button is selected before its click handler runs, which moves
                    ' focus onto it. Nothing is passed for sender and e because the handler never
                    ' reads them.
                    If e.Alt And e.KeyCode = Keys.F Then
                        ' Filter Grid
                        If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
                            Call .Fields.FilterPanelFilterButton.Select()
                            .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub
                    End If

                    ' Works like Alt+F, but only runs the clear-filter handler when that button's
                    ' permission is Enabled.
                    If e.Alt And e.KeyCode = Keys.L Then
                        ' Clear Filter Grid
                        If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
                            Call .Fields.FilterPanelClearButton.Select()
                            .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub
                    End If

                End With

            Catch dataExp As GALROREN.Common.Structures.ScreenDataException
                ' A ScreenDataException passes its parameter text and user message on to the
                ' abort. Any other exception uses the single-argument overload. In both cases the
                ' Finally block escalates to a critical screen error.
                _cfg.SetAbortAndClose(dataExp, dataExp.Message, dataExp.ParameterText, dataExp.UserErrorMessage)
            Catch exp As Exception
                _cfg.SetAbortAndClose(exp)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

#End Region

#Region "Grid"

#Region "TabPage> Grid tab"
        ''' <summary>
        ''' Runs when the grid tab is activated. The grid is initialised only once. Its data is
        ''' reloaded when the screen is not yet initialised, when the grid is dirty or when the
        ''' cached data is not valid. The grid's dependency permission is enabled only after such a
        ''' reload.
        ''' </summary>
        Public Sub RefreshGrids_GridTab(sender As Object, e As System.EventArgs)

            With _cfg.Fields
                'This is the first tab to become active. The other tab's grids will be initialised, and populated the first time their tab is activated.
                If Not .Grid.IsInitialised Then .Grid.Initialise()

                'Fill the grid if not initialised or cache item has changed.
                If (Not _cfg.IsInitialised OrElse .Grid.IsDirty OrElse (Not Grid_DATA.IsValid)) Then
                    _cfg.DataBinder.Refresh_Grid()

                    .Grid.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled
                End If
            End With
        End Sub

        ''' <summary>
        ''' Dispatches grid buttons by name; an unknown name does nothing. Both cases skip any row
        ''' with no SalesOrderLineID, including the asset button, which reads only AssetID.
        ''' </summary>
        Public Sub Grid_ButtonClick(ByVal sender As System.Object, ByVal buttonName As String, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)
            With _cfg.Fields

                Select Case buttonName
                    Case "GRID_EDITASSETBUTTON"
                        If row.Value(Screens.SalesOrderLine_Conveyor.List.Fields.Grid_Columns.SalesOrderLineID) Is Nothing Then Exit Select
                        App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.Asset.Details.Configuration), New GALROREN.Main.Screens.Asset.Details.SpawnParameters With {.AssetID = row.Value(Screens.SalesOrderLine_Conveyor.List.Fields.Grid_Columns.AssetID)})

                    Case "GRID_EDITSALESORDERLINE_WORKREQBUTTON"
                        If row.Value(Screens.SalesOrderLine_Conveyor.List.Fields.Grid_Columns.SalesOrderLineID) Is Nothing Then Exit Select
                        ' Opens the work-request editor for this row with IsCloseOnSave set, then
                        ' refreshes the screen once the OpenDialog call returns.
                        App.MainForm.OpenDialog(GetType(GALROREN.Main.Screens.SalesOrderLine_WorkReq.Editor.Configuration), New GALROREN.Main.Screens.SalesOrderLine_WorkReq.Editor.SpawnParameters With {.IsCloseOnSave = True, .SalesOrderLineID = row.Value(Screens.SalesOrderLine_Conveyor.List.Fields.Grid_Columns.SalesOrderLineID)})
                        _cfg.Refresh()

                End Select

            End With
        End Sub

        ''' <summary>
        ''' A double-click acts as the work-request button when that column's permission is Enabled.
        ''' It also does so when the permission is Disabled and the column is neither a data action
        ''' nor modal. Any other permission type ignores the double-click.
        ''' </summary>
        Friend Sub Grid_RowDoubleClick(sender As System.Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)
            With _cfg.Fields
                If Screens.SalesOrderLine_Conveyor.List.Fields.Grid_Columns.EditSalesOrderLine_WorkReqButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled _
                    OrElse (Screens.SalesOrderLine_Conveyor.List.Fields.Grid_Columns.EditSalesOrderLine_WorkReqButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Disabled _
                    AndAlso Not Screens.SalesOrderLine_Conveyor.List.Fields.Grid_Columns.EditSalesOrderLine_WorkReqButton.IsDataAction _
                    AndAlso Not Screens.SalesOrderLine_Conveyor.List.Fields.Grid_Columns.EditSalesOrderLine_WorkReqButton.ControlPermissions.IsModal) Then
                    Call Grid_ButtonClick(sender, "GRID_EDITSALESORDERLINE_WORKREQBUTTON", row)
                End If
            End With
        End Sub

#End Region

#End Region

#Region "Filtering"

        ''' <summary>
        ''' Drops the cached grid data and marks the filter as explicitly requested before Refresh
        ''' runs, so the refresh sees both values.
        ''' </summary>
        Public Sub FilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                Grid_DATA.CacheItem = Nothing
                _cfg.IsFilterButtonClicked = True
                _cfg.Refresh()
            End With
        End Sub

        ''' <summary>
        ''' Resets the spawn parameters to a new default instance and empties all four filter
        ''' controls. It then clears the filter-requested flag and refreshes.
        ''' </summary>
        Public Sub ClearFilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                Grid_DATA.CacheItem = Nothing
                _cfg.SpawnParameters = New SpawnParameters

                ' Filters
                .AssetTypeIDFilterComboBox.SelectedValue = Nothing

                .AssetModelIDFilterComboBox.SelectedValue = Nothing

                .ManufacturerIDFilterComboBox.SelectedValue = Nothing

                .AssetSerialNoFilterTextBox.Value = Nothing

                _cfg.IsFilterButtonClicked = False
                _cfg.Refresh()
            End With
        End Sub

        ''' <summary>
        ''' After collapsing, focus moves to the first control of the content panel. This needs the
        ''' found panel to be a TableLayoutPanel holding at least one control, or the cast or
        ''' Controls(0) throws.
        ''' </summary>
        Public Sub CollapseFilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing), System.Windows.Forms.TableLayoutPanel).Controls(0), True)


        End Sub

        ''' <summary>
        ''' After expanding, focus goes to the first filter control.
        ''' </summary>
        Public Sub ExpandFilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectFirstFilter()
        End Sub

        ''' <summary>
        ''' Asset type drives the asset model filter. The model selection is cleared first. When a
        ''' type is chosen, models for that type are loaded, and a failed load throws a
        ''' ScreenDataException that the Catch below turns into an abort. With no type, the model
        ''' combo is cleared and its dependency permission disabled.
        ''' </summary>
        Public Sub AssetTypeIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields
                    ' The filter button is enabled only while the data binder reports the current
                    ' filters as valid; otherwise it is made unavailable.
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Unavailable
                    End If

                    'filter cfg.fields.assetmodelidfiltercombo dataset from this

                    .AssetModelIDFilterComboBox.SelectedValue = Nothing
                    If .AssetTypeIDFilterComboBox.SelectedValue.HasValue Then
                        FILTER_PANEL_DATA.AssetModelID_CACHEITEM = GALROREN.Common.Helpers.APSV.DataLayer.AssetModel_SimpleList.Get(Nothing, .AssetTypeIDFilterComboBox.SelectedValue)
                        If Not FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Success Then Throw New GALROREN.Common.Structures.ScreenDataException(FILTER_PANEL_DATA.AssetModelID_CACHEITEM)

                        ' Event suppression is turned on only around Initialize, so refilling the
                        ' model list does not fire its SelectedValueChanged handler.
                        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True    ' We don't want to trigger the SelectedValueChange because the grid is empty anyway)
                        .AssetModelIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.AssetModel_SimpleList.Fields.ASSETMODELID, GALROREN.Common.DAL.Silos.AssetModel_SimpleList.Fields.ASSETMODELNAME)
                        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
                        .AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled

                    Else
                        .AssetModelIDFilterComboBox.Clear()
                        .AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Disabled
                    End If

                    ' With the cache gone, GetState builds a State from an empty cache, so
                    ' RefreshState below makes the clear-conveyor button unavailable. Once the
                    ' screen is initialised, the content panel is also hidden and the
                    ' filter-requested flag reset until the user filters again.
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With

            Catch dataExp As GALROREN.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(dataExp, dataExp.Message, dataExp.ParameterText, dataExp.UserErrorMessage)
            Catch exp As Exception
                _cfg.SetAbortAndClose(exp)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Follows the same steps as the asset type handler: update filter button availability,
        ''' drop the cache, hide the content once initialised, then refresh state. It has no
        ''' dependent combo to reload.
        ''' </summary>
        Public Sub AssetModelIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Unavailable
                    End If

                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With

            Catch dataExp As GALROREN.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(dataExp, dataExp.Message, dataExp.ParameterText, dataExp.UserErrorMessage)
            Catch exp As Exception
                _cfg.SetAbortAndClose(exp)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Follows the same invalidation steps as the asset model handler, applied to the
        ''' manufacturer filter.
        ''' </summary>
        Public Sub ManufacturerIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Unavailable
                    End If

                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With

            Catch dataExp As GALROREN.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(dataExp, dataExp.Message, dataExp.ParameterText, dataExp.UserErrorMessage)
            Catch exp As Exception
                _cfg.SetAbortAndClose(exp)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Runs on every text change, so each keystroke in the serial number filter drops the
        ''' cached grid data and hides the content once the screen is initialised.
        ''' </summary>
        Public Sub AssetSerialNoFilterTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Unavailable
                    End If

                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With

            Catch dataExp As GALROREN.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(dataExp, dataExp.Message, dataExp.ParameterText, dataExp.UserErrorMessage)
            Catch exp As Exception
                _cfg.SetAbortAndClose(exp)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

#End Region

#Region "Data State"

        ''' <summary>
        ''' The State depends on a single flag: whether the cached grid data is Nothing.
        ''' </summary>
        Protected Function GetState() As State
            With _cfg.Fields


                Return New State(Grid_DATA.CacheItem Is Nothing)

            End With
        End Function

        ''' <summary>
        ''' Each permission is reset before the state is reapplied. Without the reset, an
        ''' Unavailable set while the cache was empty would persist after data returns. Both
        ''' permissions are applied only after the clear button's state has been decided.
        ''' </summary>
        Public Sub RefreshState()
            Try
                With _cfg.Fields


                    _currentState = GetState()

                    .GridTab.ControlPermissions.ResetState()


                    .SalesOrderLine_ClearConveyorButton.ControlPermissions.ResetState()
                    If _currentState.HasInvalidGrid Then
                        .SalesOrderLine_ClearConveyorButton.ControlPermissions.StatePermissionType = Security.PermissionType.Unavailable

                    End If
                    .SalesOrderLine_ClearConveyorButton.ControlPermissions.ApplyPermissionType()
                    .GridTab.ControlPermissions.ApplyPermissionType()

                End With
            Catch dataExp As GALROREN.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(dataExp, dataExp.Message, dataExp.ParameterText, dataExp.UserErrorMessage)
            Catch exp As Exception
                _cfg.SetAbortAndClose(exp)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#End Region

#Region "New Functions"

        ''' <summary>
        ''' Returns False when the user declines or the data-layer call fails, and True otherwise.
        ''' The screen is refreshed after both success and failure, but not when the user answers
        ''' No.
        ''' </summary>
        Friend Function SalesOrderLine_ClearConveyor() As Boolean

            With _cfg.Fields
                ' The count comes from the rows currently in the grid; with 12 rows, the prompt
                ' reads "12 Assets currently thought to be on the Conveyor will be moved to
                ' 'Uncaged'". The formatted message is never empty, so the Yes/No prompt below is
                ' always shown.
                Dim message As String = String.Format("{0} Assets currently thought to be on the Conveyor will be moved to 'Uncaged'", .Grid.Data.Rows.Count)

                If Not String.IsNullOrEmpty(message) _
                    AndAlso Helpers.MessageBoxHelper.ShowYesNo(message) = DialogResult.No Then Return False

                Dim confirmationSaveContinue As Boolean = True
                Dim result As Common.DAL.Framework.ProcResult

                result = APSV.DataLayer.SalesOrderLine_ClearConveyor.Execute()

                ' On failure, only results flagged as not being validation failures are logged.
                ' The user message is shown for both kinds.
                If Not result.Success Then
                    confirmationSaveContinue = False
                    If result.IsNotValidation Then
                        MainForm.LogScreenProcResultError(result)
                    End If
                    Call Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage)

                End If

                _cfg.Refresh()
                Return confirmationSaveContinue

            End With

        End Function

#End Region
#End Region


    End Class

End Namespace
