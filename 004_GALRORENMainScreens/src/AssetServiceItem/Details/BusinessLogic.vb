' Drives a details screen that lists asset service items, filtered by a sales order line and a
' service item type. The button handlers open editor or selector dialogs through
' App.MainForm.OpenDialog and then usually call _cfg.Refresh. The filter handlers clear
' Grid_DATA.CacheItem, mark the filter as not applied and hide the content panel, so data reloads
' only when the filter button is pressed. Changing the sales order line filter loads every
' dependent field from the SalesOrderLine_AssetServiceItem data layer, then RefreshState builds a
' State from two IDs and enables or disables the two edit buttons. Failures in the guarded
' handlers go to SetAbortAndClose and, when that flags the screen, to
' MainForm.ScreenCriticalError.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Structures
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports System.Threading.Thread
Imports GALROREN.Main.Screens.Asset_Query.Editor
Imports GALROREN.Main.Screens.AssetServiceItem_File.Editor
Imports GALROREN.Main.Screens.Asset_Query.Selector
Imports GALROREN.Main.Screens.AssetServiceItem.Editor
Imports GALROREN.Main.Screens.SalesOrderLine_Processing.Selector
Imports GALROREN.Main.Screens.SalesOrderLine_StockLayerStockLocationID.Editor
Imports GALROREN.Common
Namespace AssetServiceItem.Details
    ''' <summary>
    ''' Holds only the screen configuration and the last computed State. All field values live on
    ''' _cfg.Fields, so each handler reads them fresh from there.
    ''' </summary>
    Public Class BusinessLogic
        ''' <summary>
        ''' Passed in by the constructor. Gives every handler access to Fields, DataBinder,
        ''' CustomMethods and the refresh and abort machinery.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Set only by RefreshState from GetState, so it stays unset until RefreshState first runs.
        ''' </summary>
        Private _currentState As State
        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Opens the stock location editor for the line chosen in the filter. RefreshState disables
        ''' this button when SalesOrderLineID is missing, so the editor normally receives a non-null
        ''' ID.
        ''' </summary>
        Public Sub EDITSALESORDERLINE_STOCKLAYERSTOCKLOCATIONIDBUTTON_Click(sender As Object, e As EventArgs)
            Dim fields As Fields
            fields = _cfg.Fields

            Dim dialogResult As ScreenResult = App.MainForm.OpenDialog(GetType(Screens.SalesOrderLine_StockLayerStockLocationID.Editor.Configuration),
                                                                    New Screens.SalesOrderLine_StockLayerStockLocationID.Editor.SpawnParameters() With {
                                                                        .SalesOrderLineID = _cfg.Fields.SalesOrderLineID
                                                                    })
            ' The dialog result is never inspected, so the screen reloads after both saving and
            ' cancelling.
            _cfg.Refresh()
        End Sub

        ''' <summary>
        ''' Opens the asset service item editor for NextAssetServiceItemID, a value loaded when the
        ''' sales order line filter changes. RefreshState disables the button when that ID or the
        ''' line filter is missing.
        ''' </summary>
        Public Sub EDITASSETSERVICEITEMBUTTON_Click(sender As Object, e As EventArgs)
            Dim fields As Fields
            fields = _cfg.Fields

            Dim dialogResult As ScreenResult = App.MainForm.OpenDialog(GetType(Screens.AssetServiceItem.Editor.Configuration),
                                                                    New Screens.AssetServiceItem.Editor.SpawnParameters() With {
                                                                        .AssetServiceItemID = _cfg.Fields.NextAssetServiceItemID
                                                                    })
            _cfg.Refresh()
        End Sub

        ''' <summary>
        ''' Opens the query editor with empty spawn parameters, so it starts without preset values.
        ''' </summary>
        Public Sub ADDASSET_QUERYBUTTON_Click(sender As Object, e As EventArgs)
            Dim fields As Fields
            fields = _cfg.Fields

            Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(Screens.Asset_Query.Editor.Configuration),
                                                                    New Screens.Asset_Query.Editor.SpawnParameters())
            ' Refreshes unless the dialog was cancelled with no row version validation. For
            ' example, OK refreshes, and Cancel with HasRowVersionValidation True also refreshes,
            ' but Cancel with False does not.
            If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                _cfg.Refresh()
            End If

            ' On Cancel, focus returns to the first filter control. A cancel that carries row
            ' version validation both refreshes and refocuses.
            If result.Result = DialogResult.Cancel Then
                _cfg.SelectFirstFilter()
            End If
        End Sub

        ''' <summary>
        ''' Handles screen-level shortcuts first and then hands the key to the custom KeyDown hook.
        ''' Every branch that matches ends with Exit Sub, which still runs the Finally block but
        ''' skips the custom hook below.
        ''' </summary>
        Public Sub KeyDown(e As KeyEventArgs)

            Try
                With _cfg
                    ' F11 and Alt+C are swallowed here, so neither reaches the custom hook.
                    If e.KeyCode = Keys.F11 Then
                        Exit Sub
                    ElseIf e.Alt And e.KeyCode = Keys.C Then
                        Exit Sub
                    ElseIf e.KeyCode = Keys.F4 Then
                        'If the users presses F4 expand/collapse the filter panel
                        If App.MainForm.ScreenDock.GetColumnByLayoutPanel(View.EXPANDED_FILTER_PANEL).Width = 0 Then
                            _cfg.Fields.FilterPanelExpandButton.Highlight()
                        Else
                            _cfg.Fields.FilterPanelCollapseButton.Highlight()
                        End If
                        Exit Sub
                    ElseIf e.Alt And e.KeyCode = Keys.F Then
                        'If the users presses Alt+F set focus to filters button
                        If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            .Fields.FilterPanelFilterButton.Select()
                            .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub
                    ElseIf e.Alt And e.KeyCode = Keys.L Then
                        'If the users presses Alt+L set focus to Clear Filters button
                        If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then

                            .Fields.FilterPanelClearButton.Select()
                            .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub
                    End If
                End With

            Catch e1 As ScreenDataException
                ' A ScreenDataException passes its parameter text and user message along; any
                ' other exception aborts with the exception alone.
                _cfg.SetAbortAndClose(e1, e1.Message, e1.ParameterText, e1.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' Runs after every path through the Try, including the Exit Sub branches, so an
                ' abort flagged in a Catch is always reported.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

            ' Reached only for keys not handled above. Exceptions from the custom hook are logged
            ' and do not abort the screen.
            Try
                _cfg.CustomMethods.KeyDown(e)
            Catch customEx As Exception
                MainForm.LogCustomMethodException(customEx)
            End Try
        End Sub

        ''' <summary>
        ''' Initialises the grid on its first visit. It then rebinds only when the screen is not yet
        ''' initialised, the grid is dirty, or the cached grid data is no longer valid.
        ''' </summary>
        Public Sub RefreshGrids_MainTab(sender As Object, e As EventArgs)
            '   This is called when the user clicks on the Grid tab

            With _cfg
                If Not _cfg.Fields.Grid.IsInitialised Then
                    _cfg.Fields.Grid.Initialise()
                End If

                If Not .IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid() Then
                    .DataBinder.Refresh_Grid()
                    ' Once data is bound, the grid's dependency permission is raised to Enabled.
                    _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                End If
            End With

        End Sub

        ''' <summary>
        ''' Dispatches grid button clicks by name. Only GRID_EDITASSETSERVICEITEM_FILEBUTTON is
        ''' handled; other names fall through and do nothing.
        ''' </summary>
        Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
            Dim fields As Fields
            fields = _cfg.Fields

            Select Case buttonName
                Case "GRID_EDITASSETSERVICEITEM_FILEBUTTON"
                    ' A row with no AssetServiceItemID skips both the dialog and the refresh.
                    If row.Value(fields.Grid_Columns.AssetServiceItemID) IsNot Nothing Then
                        Dim dialogResult As ScreenResult = App.MainForm.OpenDialog(GetType(Screens.AssetServiceItem_File.Editor.Configuration),
                                                             New Screens.AssetServiceItem_File.Editor.SpawnParameters() With {
                                                                 .AssetServiceItemID = CType(row.Value(fields.Grid_Columns.AssetServiceItemID), Integer?)
                                                             })
                        _cfg.Refresh()
                    End If
            End Select
        End Sub

        ''' <summary>
        ''' Treats a row double-click as a press of the file edit button when that button is usable
        ''' and the row allows a file. Grid_ButtonClick is called directly with the button's name
        ''' string, so the two names must stay in step.
        ''' </summary>
        Friend Sub Grid_RowDoubleClick(sender As Object, row As GridRow)
            Dim fields As Fields = _cfg.Fields

            ' AndAlso binds tighter than OrElse, so this reads: (Enabled, or ReadOnly and neither
            ' a data action nor modal) and CanHaveAssetServiceFile. CBool of Nothing gives False,
            ' so a row with no value never opens the dialog.
            If (fields.Grid_Columns.EditAssetServiceItem_FileButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse
        fields.Grid_Columns.EditAssetServiceItem_FileButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly AndAlso Not fields.Grid_Columns.EditAssetServiceItem_FileButton.IsDataAction AndAlso Not fields.Grid_Columns.EditAssetServiceItem_FileButton.ControlPermissions.IsModal) AndAlso
           CBool(row.Value(fields.Grid_Columns.CanHaveAssetServiceFile)) Then
                Grid_ButtonClick(sender, "GRID_EDITASSETSERVICEITEM_FILEBUTTON", row)
            End If
        End Sub
        ''' <summary>
        ''' Marks the filter as applied and drops the cached grid data before Refresh, so the next
        ''' load uses the current filter values rather than earlier results.
        ''' </summary>
        Public Sub FilterButton_Click(sender As Object, e As EventArgs)
            '   Force a data refresh
            Dim fields As Fields = _cfg.Fields
            Grid_DATA.CacheItem = Nothing
            _cfg.IsFilterButtonClicked = True
            '   Setting visibility with update state
            _cfg.Refresh()

        End Sub

        ''' <summary>
        ''' Returns the screen to an unfiltered start: cached data is dropped and the spawn
        ''' parameters are replaced with a fresh instance.
        ''' </summary>
        Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)
            Dim fields As Fields = _cfg.Fields
            '   Force a data refresh
            Grid_DATA.CacheItem = Nothing

            '   reset spawn params
            _cfg.SpawnParameters = New SpawnParameters()

            ' The line filter has two parts, the ID in Fields and the text shown in the selector,
            ' so both are cleared together.
            fields.SalesOrderLineID = Nothing
            fields.SalesOrderLineIDFilterSelector.Value = Nothing
            fields.ServiceItemTypeIDFilterComboBox.SelectedValue = Nothing


            ' Unlike FilterButton_Click, this leaves the filter flagged as not applied before
            ' refreshing.
            _cfg.IsFilterButtonClicked = False
            '   Setting visibility with update state
            _cfg.Refresh()
        End Sub

        ''' <summary>
        ''' After collapsing, focus moves forward from the first control inside the content panel.
        ''' </summary>
        Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
            App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectNextControl(_cfg.ScreenWindow.ScreenPanel.FindPanelById(View.CONTENT_PANEL, Nothing).Controls(0), True)
        End Sub

        ''' <summary>
        ''' Expanding the filter panel puts focus on the first filter control.
        ''' </summary>
        Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)
            App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectFirstFilter()
        End Sub

        ''' <summary>
        ''' Opens the sales order line selector with no preselected line and IsAutoSelect set. On a
        ''' non-cancel result, the filter stores the line ID but displays the asset serial number,
        ''' so the shown text and the key differ.
        ''' </summary>
        Public Sub SalesOrderLineIDFilterSelector_Button_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(Screens.SalesOrderLine_Processing.Selector.Configuration),
                                                                    New Screens.SalesOrderLine_Processing.Selector.SpawnParameters() With {
                                                                        .SalesOrderLineID = Nothing,
                                                                        .IsAutoSelect = True
                                                                    })

                If result.Result <> DialogResult.Cancel Then
                    .SalesOrderLineID = CType(result.Fields, Screens.SalesOrderLine_Processing.Selector.Fields).SalesOrderLineID
                    .SalesOrderLineIDFilterSelector.Value = CType(result.Fields, Screens.SalesOrderLine_Processing.Selector.Fields).AssetSerialNo

                End If
            End With
        End Sub


        ''' <summary>
        ''' Runs when the line filter changes. It sets the filter button's enabled state, reloads
        ''' every dependent field for the chosen line, invalidates cached grid data, runs the custom
        ''' hook and finally recomputes button states.
        ''' </summary>
        Public Sub SalesOrderLineIDFilterSelector_TextChanged(sender As Object, e As EventArgs)

            Try
                Dim fields As Fields = _cfg.Fields
                ' Filters_IsValid decides the filter button's permission at the modal level, so
                ' invalid filters disable it.
                If _cfg.DataBinder.Filters_IsValid() Then
                    fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                ' Events are suppressed while each field is assigned, and the flag is reset after
                ' each block. The Finally block clears it again, so an exception part way through
                ' cannot leave events suppressed.
                WFSV.IsSuppressEvents = True

                With fields

                    ' Each block follows one pattern. With a line selected, the value comes from
                    ' the data layer row for that SalesOrderLineID; without one, nullable fields
                    ' become Nothing.
                    If .SalesOrderLineID IsNot Nothing Then
                        .DeliveryPalletStockLocationID = APSV.DataLayer.SalesOrderLine_AssetServiceItem.Get(
                                                            fields.SalesOrderLineID) _
                                                                .GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.SalesOrderLine_AssetServiceItem.Fields.DELIVERYPALLETSTOCKLOCATIONID, True)

                    Else
                        .DeliveryPalletStockLocationID = Nothing

                    End If

                End With

                WFSV.IsSuppressEvents = False
                WFSV.IsSuppressEvents = True

                With fields

                    If .SalesOrderLineID IsNot Nothing Then
                        .DeliveryPalletStockLocationName = APSV.DataLayer.SalesOrderLine_AssetServiceItem.Get(
                                                            fields.SalesOrderLineID) _
                                                                .GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.SalesOrderLine_AssetServiceItem.Fields.DELIVERYPALLETSTOCKLOCATIONNAME, True)

                    Else
                        .DeliveryPalletStockLocationName = Nothing

                    End If

                End With

                WFSV.IsSuppressEvents = False
                WFSV.IsSuppressEvents = True

                With fields

                    If .SalesOrderLineID IsNot Nothing Then
                        ' With no line selected, Boolean flags such as this fall back to False
                        ' rather than Nothing.
                        .IsDispatchApproved = APSV.DataLayer.SalesOrderLine_AssetServiceItem.Get(
                                                            fields.SalesOrderLineID) _
                                                                .GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.SalesOrderLine_AssetServiceItem.Fields.ISDISPATCHAPPROVED, True)

                    Else
                        .IsDispatchApproved = False

                    End If

                End With

                WFSV.IsSuppressEvents = False
                WFSV.IsSuppressEvents = True

                With fields

                    If .SalesOrderLineID IsNot Nothing Then
                        .IsProcessingLocked = APSV.DataLayer.SalesOrderLine_AssetServiceItem.Get(
                                                            fields.SalesOrderLineID) _
                                                                .GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.SalesOrderLine_AssetServiceItem.Fields.ISPROCESSINGLOCKED, True)

                    Else
                        .IsProcessingLocked = False

                    End If

                End With

                WFSV.IsSuppressEvents = False
                WFSV.IsSuppressEvents = True

                With fields

                    If .SalesOrderLineID IsNot Nothing Then
                        .IsStockLocationRequiredAfterProcessing = APSV.DataLayer.SalesOrderLine_AssetServiceItem.Get(
                                                            fields.SalesOrderLineID) _
                                                                .GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.SalesOrderLine_AssetServiceItem.Fields.ISSTOCKLOCATIONREQUIREDAFTERPROCESSING, True)

                    Else
                        .IsStockLocationRequiredAfterProcessing = False

                    End If

                End With

                WFSV.IsSuppressEvents = False
                WFSV.IsSuppressEvents = True

                With fields

                    If .SalesOrderLineID IsNot Nothing Then
                        .IsTransferredOrDispatchOrDestructionApproved = APSV.DataLayer.SalesOrderLine_AssetServiceItem.Get(
                                                            fields.SalesOrderLineID) _
                                                                .GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.SalesOrderLine_AssetServiceItem.Fields.ISTRANSFERREDORDISPATCHORDESTRUCTIONAPPROVED, True)

                    Else
                        .IsTransferredOrDispatchOrDestructionApproved = False

                    End If

                End With

                WFSV.IsSuppressEvents = False
                WFSV.IsSuppressEvents = True

                With fields

                    If .SalesOrderLineID IsNot Nothing Then
                        ' GetState reads HasValue on NextAssetServiceItemID, so Nothing here
                        ' disables the edit asset service item button once RefreshState runs.
                        .NextAssetServiceItemID = APSV.DataLayer.SalesOrderLine_AssetServiceItem.Get(
                                                            fields.SalesOrderLineID) _
                                                                .GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.SalesOrderLine_AssetServiceItem.Fields.NEXTASSETSERVICEITEMID, True)

                    Else
                        .NextAssetServiceItemID = Nothing

                    End If

                End With

                WFSV.IsSuppressEvents = False
                WFSV.IsSuppressEvents = True

                With fields

                    If .SalesOrderLineID IsNot Nothing Then
                        .SalesOrderID = APSV.DataLayer.SalesOrderLine_AssetServiceItem.Get(
                                                            fields.SalesOrderLineID) _
                                                                .GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.SalesOrderLine_AssetServiceItem.Fields.SALESORDERID, True)

                    Else
                        .SalesOrderID = Nothing

                    End If

                End With

                WFSV.IsSuppressEvents = False
                WFSV.IsSuppressEvents = True

                With fields

                    If .SalesOrderLineID IsNot Nothing Then
                        .SalesOrderLineText = APSV.DataLayer.SalesOrderLine_AssetServiceItem.Get(
                                                            fields.SalesOrderLineID) _
                                                                .GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.SalesOrderLine_AssetServiceItem.Fields.SALESORDERLINETEXT, True)

                    Else
                        .SalesOrderLineText = Nothing

                    End If

                End With

                WFSV.IsSuppressEvents = False
                WFSV.IsSuppressEvents = True

                With fields

                    If .SalesOrderLineID IsNot Nothing Then
                        ' StockLocationID is filled from the STOCKLAYERSTOCKLOCATIONID column, the
                        ' only block whose field name differs from its column name.
                        .StockLocationID = APSV.DataLayer.SalesOrderLine_AssetServiceItem.Get(
                                                            fields.SalesOrderLineID) _
                                                                .GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.SalesOrderLine_AssetServiceItem.Fields.STOCKLAYERSTOCKLOCATIONID, True)

                    Else
                        .StockLocationID = Nothing

                    End If

                End With

                WFSV.IsSuppressEvents = False
                ' Cached grid data belonged to the previous line. Once the screen is initialised,
                ' the filter is also marked not applied and the content is hidden until Filter is
                ' pressed.
                Grid_DATA.CacheItem = Nothing
                'Funnel for all additional logic
                If _cfg.IsInitialised Then
                    '   Force a data refresh
                    _cfg.IsFilterButtonClicked = False
                    '   Set to visible false when data changes 
                    _cfg.SetContentPanelVisibility(False)
                End If

                '   Call the custom method and evaluate returned error
                _cfg.CustomMethodResult = _cfg.CustomMethods.SalesOrderLineIDFilterSelector_TextChanged(sender, e)
                ' A custom result flagged as a screen data exception is rethrown so the Catch
                ' aborts the screen. A plain message is only shown, and RefreshState still runs.
                If _cfg.CustomMethodResult.IsScreenDataException Then
                    Throw New ScreenDataException(_cfg.CustomMethodResult)
                ElseIf _cfg.CustomMethodResult.HasMessage Then
                    MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                End If
                ' Must follow the field loads, because GetState reads SalesOrderLineID and
                ' NextAssetServiceItemID as set above.
                RefreshState()

            Catch dataEx As ScreenDataException
                _cfg.SetAbortAndClose(dataEx, dataEx.Message, dataEx.ParameterText, dataEx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                WFSV.IsSuppressEvents = False
                ' Reports an abort flagged by either Catch once event suppression has been lifted.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try


        End Sub

        ''' <summary>
        ''' Repeats the validity check and cache invalidation of the line filter handler. It runs no
        ''' custom hook and no RefreshState, since the State depends only on the two IDs, which this
        ''' filter does not change.
        ''' </summary>
        Public Sub ServiceItemTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

            Try
                Dim fields As Fields = _cfg.Fields
                If _cfg.DataBinder.Filters_IsValid() Then
                    fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                ' The chosen service item type is handed to FilterAutoPopulateHelper as soon as it
                ' changes, before Filter is pressed.
                FilterAutoPopulateHelper.ServiceItemTypeID = fields.ServiceItemTypeIDFilterComboBox.SelectedValue
                Grid_DATA.CacheItem = Nothing

                'Funnel for all additional logic
                If _cfg.IsInitialised Then
                    '   Force a data refresh
                    _cfg.IsFilterButtonClicked = False
                    '   Set to visible false when data changes 
                    _cfg.SetContentPanelVisibility(False)
                End If

            Catch dataEx As ScreenDataException
                _cfg.SetAbortAndClose(dataEx, dataEx.Message, dataEx.ParameterText, dataEx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub
        Protected Function GetState() As State

            With _cfg.Fields
                Return New State(Not .NextAssetServiceItemID.HasValue, Not .SalesOrderLineID.HasValue)
            End With

        End Function

        ''' <summary>
        ''' Resets the permissions, applies the State rules and then pushes the result to the
        ''' controls. The reset must come first, so a button disabled under an earlier State is
        ''' usable again once its IDs are set.
        ''' </summary>
        Public Sub RefreshState()

            Try
                With _cfg.Fields
                    _currentState = GetState()
                    .MainTab.ControlPermissions.ResetState()
                    .EditSalesOrderLine_StockLayerStockLocationIDButton.ControlPermissions.ResetState()
                    .EditAssetServiceItemButton.ControlPermissions.ResetState()

                    ' Without a sales order line, the stock location editor has no line to open.
                    If _currentState.HasNoSalesOrderLineIDFilter Then
                        .EditSalesOrderLine_StockLayerStockLocationIDButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If

                    If _currentState.HasNoNextAssetServiceItemID Then
                        .EditAssetServiceItemButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If

                    If _currentState.HasNoSalesOrderLineIDFilter Then
                        .EditAssetServiceItemButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If

                    ' Applies the adjusted permissions to each control. MainTab is reset and
                    ' reapplied even though no rule here changes it.
                    .EditSalesOrderLine_StockLayerStockLocationIDButton.ControlPermissions.ApplyPermissionType()
                    .EditAssetServiceItemButton.ControlPermissions.ApplyPermissionType()
                    .MainTab.ControlPermissions.ApplyPermissionType()
                End With

            Catch dataEx As ScreenDataException
                ' Same abort routing as the handlers, so a failure while recomputing state also
                ' closes the screen through ScreenCriticalError.
                _cfg.SetAbortAndClose(dataEx, dataEx.Message, dataEx.ParameterText, dataEx.UserErrorMessage)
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
