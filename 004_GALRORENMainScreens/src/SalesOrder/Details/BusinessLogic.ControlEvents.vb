Imports RalnoRo.WinForms.Constants
Imports GALROREN.Common.BaseControlExtensions
Imports RalnoRo.WinForms.Controls.Extensions
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.UserActions
Imports GALROREN.Common.Constants
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Exceptions
Imports GALROREN.Common.Enums
Imports GALROREN.Common.Helpers
Imports GALROREN.Main.Screens.SalesOrderLoad.Selector
Imports GALROREN.Common.Structures
Imports GALROREN.Common.UI.Classes.SalesOrderDetails

Namespace SalesOrder.Details

    Partial Public Class BusinessLogic

#Region "Control Events"
        
        ''' <summary>
        ''' Method triggered by the 'Click' event for the control  
        ''' </summary>
        Public Sub SalesOrderLoadIDSelectorButton_Click(sender As Object, e As EventArgs)

            ' Unlike the other handlers, this one has no Try block. An exception raised here is
            ' not routed through SetAbortAndClose or ScreenCriticalError.
            With _cfg.Fields

                Dim ra As New GALROREN.Main.Screens.SalesOrderLoad.Selector.SpawnParameters With {.SalesOrderLoadID = Nothing, .Main_IsActive = True}

                Dim result As RalnoRo.WinForms.Layout.Screens.ScreenResult

                ' Any dialog result other than Cancel counts as a pick. result.Fields is then cast
                ' to the selector's Fields type for both the ID and the load number.
                result = MainForm.OpenDialog(GetType(GALROREN.Main.Screens.SalesOrderLoad.Selector.Configuration), ra)

                'Q. Did the user pick something?
                If result.Result <> Windows.Forms.DialogResult.Cancel Then

                    ' The ID is read before it is overwritten so the change test below can still
                    ' see the old value. In Visual Basic, <> between two Integer? values gives
                    ' Nothing when either side is Nothing, and If treats that as False. That is
                    ' why the test adds separate null-to-value and value-to-null clauses. For
                    ' example, old Nothing and new 12 fails the first clause but passes the
                    ' second. Picking the same load 12 again passes none, so the manual call is
                    ' skipped and the screen is not marked dirty.
                    Dim lastKnownSalesOrderLoadID As Integer? = .SalesOrderLoadID

                    'Suppress events. It is important to maintain the correct sequence when setting a control's value
                    'which has a DataBinder linked event that includes this screen's datamodel fields. In this example We
                    'suppress events whilst setting the .Field to prevent it firing the TextChanged or ValueChanged events 
                    'that might be hooked to this target control (so that we wont run code before we're completely finished 
                    'setting the target control value.)
                    RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True

                    'Carry the selected ID from the search results screen into the current screen
                    .SalesOrderLoadID = DirectCast(result.Fields, GALROREN.Main.Screens.SalesOrderLoad.Selector.Fields).SalesOrderLoadID

                    'Set the value of the selected load at this time.
                    .SalesOrderLoadIDSelector.Value = DirectCast(result.Fields, GALROREN.Main.Screens.SalesOrderLoad.Selector.Fields).LoadNo

                    'Restore the suppression of events
                    RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False

                    'When other methods are attached to the .Field change event via the DataBinder.AttachTo's FieldTextChangedDelegate property (or LookupTextChangedDelegate) these wont trigger automatically
                    'since events are suppressed.
                    'To overcome this, manually force any unsuppressed events which should have fired:
                    If (lastKnownSalesOrderLoadID <> .SalesOrderLoadID) OrElse (lastKnownSalesOrderLoadID Is Nothing AndAlso .SalesOrderLoadID IsNot Nothing) OrElse (lastKnownSalesOrderLoadID IsNot Nothing AndAlso .SalesOrderLoadID Is Nothing) Then

                        'Passing the 'sender' and 'e' args here allows for cases where the developer might need a handle
                        'to the class level sender and/or arguments when calling events from within other events.
                        _cfg.BusinessLogic.SalesOrderLoadIDSelector_TextChanged(sender, e)
                    End If

                End If
#Disable Warning BC42105
            End With
        End Sub
#Enable Warning BC42105

        ''' <summary>
        ''' Method triggered by the 'TextChanged' event for the control
        ''' </summary>
        Public Sub ClientID_TextChanged(sender As Object, e As EventArgs)
            Try

                With _cfg.Fields

                    'NOTE: A Lookup type Control expects the SCREENDATA to be a structure that contains
                    'a .NET System.Data.DataTable which will be used as the source of its data.
                    'The de-cached LookupDataTable is then used to refresh the screen's Lookup Control.

                    'First clear any existing lookup values. If no dependencies are selected, the affected
                    'lookup will remain empty
                    .ClientInvoiceGroupIDComboBox.SelectedValue = Nothing

                    ' The selection is cleared above in both branches. With no client, Initialize
                    ' is not called, so the combo is only disabled, not reloaded.
                    If ((.ClientID IsNot Nothing)) Then

                        'Enable the .Field's Control
                        .ClientInvoiceGroupIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enable

                        ' The second argument is True exactly while SalesOrderID is Nothing. The
                        ' query is therefore asked differently for an order without a SalesOrderID
                        ' than for one that has it.
                        SCREENDATA.ClientInvoiceGroupIDComboBox_CACHEITEM = APSV.DataLayer.ClientInvoiceGroup.Get(
                                                                    .ClientID, .SalesOrderID Is Nothing)

                        ' On failure the exception is caught below and the screen is set to abort
                        ' and close. The combo keeps the Enable permission set just above.
                        If (SCREENDATA.ClientInvoiceGroupIDComboBox_CACHEITEM.Success = False) Then
                            Throw New ScreenDataException(SCREENDATA.ClientInvoiceGroupIDComboBox_CACHEITEM, False, False)
                        Else
                            'Successful data access using the prescribed API
                            'Because the outcome of this general code is to set the control's value with external
                            'data we need to protect that action to pervent triggering TextChang events 
                            'on the calling control
                            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
                            ' IsSuppressEvents is read through the WFSV type rather than an
                            ' instance, so it is one flag for the whole application. While it is
                            ' True, events are muted on every screen, not only this one. Loading
                            ' the list therefore does not raise the combo's own change handlers,
                            ' and the flag is set back to False straight after Initialize.
                            .ClientInvoiceGroupIDComboBox.Initialize(SCREENDATA.ClientInvoiceGroupIDComboBox_CACHEITEM.Data, ClientInvoiceGroup.Fields.CLIENTINVOICEGROUPID, ClientInvoiceGroup.Fields.CLIENTINVOICEGROUPNAME)
                            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
                        End If
                    Else
                        'Disable the .Field's Control
                        .ClientInvoiceGroupIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Disable

                    End If


                End With

            Catch exScreenData As Common.Structures.ScreenDataException
                ' ScreenDataException is caught ahead of Exception so its parameter text and user
                ' message reach SetAbortAndClose. With the clauses swapped, the generic clause
                ' would take it first.
                _cfg.SetAbortAndClose(exScreenData, exScreenData.Message, exScreenData.ParameterText, exScreenData.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                'If the SetAbortAndClose method was set, then advise the user 
                If (_cfg.IsAbortAndClose = True) Then
                    ' The abort flag lives on _cfg, so it may already have been set before this
                    ' handler ran. The critical error is shown whenever the flag is True on exit,
                    ' whichever step set it.
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Method triggered by the 'TextChanged' event for the control
        ''' </summary>
        Public Sub IsTransfer_TextChanged(sender As Object, e As EventArgs)
            Try

                With _cfg.Fields

                    ' Only a True value acts, and setting IsTransfer back to False does not
                    ' re-check the box. Events are not suppressed here. Unchecking can therefore
                    ' raise IsChargeableCheckBox_ToggleStateChanged in turn, which empties the
                    ' transport cost.
                    If (.IsTransfer = True) Then

                        ' If is transfer, then make charage box manually clear
                        .IsChargeableCheckBox.IsChecked = False

                    End If

                End With

            Catch exScreenData As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(exScreenData, exScreenData.Message, exScreenData.ParameterText, exScreenData.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                'If the SetAbortAndClose method was set, then advise the user 
                If (_cfg.IsAbortAndClose = True) Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Method triggered by the 'TextChanged' event for the control
        ''' </summary>
        Public Sub OriginatorClientID_TextChanged(sender As Object, e As EventArgs)
            Try

                With _cfg.Fields

                    'NOTE: A Lookup type Control expects the SCREENDATA to be a structure that contains
                    'a .NET System.Data.DataTable which will be used as the source of its data.
                    'The de-cached LookupDataTable is then used to refresh the screen's Lookup Control.

                    'First clear any existing lookup values. If no dependencies are selected, the affected
                    'lookup will remain empty
                    .CollectionAddressIDComboBox.SelectedValue = Nothing

                    If ((.OriginatorClientID IsNot Nothing)) Then

                        'Enable the .Field's Control
                        .CollectionAddressIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enable

                        'Retrieve the uncached Data, pass the ID (SalesOrderID) pass back to Caching & WaitForm handlers if not called in a background thread (wait form can't be automatically raised if bypassing the cache
                        'since it has to call a Procedure in the DB to run the query in a background thread)
                        SCREENDATA.CollectionAddressIDComboBox_CACHEITEM = APSV.DataLayer.Address_BySalesOrderID.Get(
                                                                    .OriginatorClientID, .SalesOrderID)

                        ' On failure the exception is caught below and the screen is set to abort
                        ' and close. The address combo stays enabled with its selection cleared.
                        If (SCREENDATA.CollectionAddressIDComboBox_CACHEITEM.Success = False) Then
                            Throw New ScreenDataException(SCREENDATA.CollectionAddressIDComboBox_CACHEITEM, False, False)
                        Else
                            'Successful data access using the prescribed API
                            'Because the outcome of this general code is to set the control's value with external
                            'data we need to protect that action to pervent triggering TextChang events 
                            'on the calling control
                            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
                            ' This uses the same suppression as the invoice groups. Filling the
                            ' address list does not reach
                            ' CollectionAddressIDComboBox_SelectedValueChanged, so the load alone
                            ' does not mark the screen dirty.
                            .CollectionAddressIDComboBox.Initialize(SCREENDATA.CollectionAddressIDComboBox_CACHEITEM.Data, Address_BySalesOrderID.Fields.ADDRESSID, Address_BySalesOrderID.Fields.SHORTADDRESSTEXT)
                            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
                        End If
                    Else
                        'Disable the .Field's Control
                        .CollectionAddressIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Disable

                    End If

                End With

            Catch exScreenData As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(exScreenData, exScreenData.Message, exScreenData.ParameterText, exScreenData.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                'If the SetAbortAndClose method was set, then advise the user 
                If (_cfg.IsAbortAndClose = True) Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Method triggered by the 'TextChanged' event for the control
        ''' </summary>
        Public Sub SalesOrderID_TextChanged(sender As Object, e As EventArgs)
            Try

                With _cfg.Fields

                    'NOTE: A Lookup type Control expects the SCREENDATA to be a structure that contains
                    'a .NET System.Data.DataTable which will be used as the source of its data.
                    'The de-cached LookupDataTable is then used to refresh the screen's Lookup Control.

                    'First clear any existing lookup values. If no dependencies are selected, the affected
                    'lookup will remain empty
                    .CollectionAddressIDComboBox.SelectedValue = Nothing

                    ' This tests OriginatorClientID, not SalesOrderID. The address query takes
                    ' both keys, so a change to either one reloads the list. SalesOrderID itself
                    ' is passed on even when it is Nothing.
                    If ((.OriginatorClientID IsNot Nothing)) Then

                        'Enable the .Field's Control
                        .CollectionAddressIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enable

                        'Retrieve the uncached Data, pass the ID (SalesOrderID) pass back to Caching & WaitForm handlers if not called in a background thread (wait form can't be automatically raised if bypassing the cache
                        'since it has to call a Procedure in the DB to run the query in a background thread)
                        SCREENDATA.CollectionAddressIDComboBox_CACHEITEM = APSV.DataLayer.Address_BySalesOrderID.Get(
                                                                    .OriginatorClientID, .SalesOrderID)

                        If (SCREENDATA.CollectionAddressIDComboBox_CACHEITEM.Success = False) Then
                            Throw New ScreenDataException(SCREENDATA.CollectionAddressIDComboBox_CACHEITEM, False, False)
                        Else
                            'Successful data access using the prescribed API
                            'Because the outcome of this general code is to set the control's value with external
                            'data we need to protect that action to pervent triggering TextChang events 
                            'on the calling control
                            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
                            .CollectionAddressIDComboBox.Initialize(SCREENDATA.CollectionAddressIDComboBox_CACHEITEM.Data, Address_BySalesOrderID.Fields.ADDRESSID, Address_BySalesOrderID.Fields.SHORTADDRESSTEXT)
                            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
                        End If
                    Else
                        'Disable the .Field's Control
                        .CollectionAddressIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Disable

                    End If

                End With

            Catch exScreenData As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(exScreenData, exScreenData.Message, exScreenData.ParameterText, exScreenData.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                'If the SetAbortAndClose method was set, then advise the user 
                If (_cfg.IsAbortAndClose = True) Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Method triggered by the 'TextChanged' event for the control
        ''' </summary>
        Public Sub ExpectedPalletCountTextBox_TextChanged(sender As Object, e As EventArgs)
            Try

                With _cfg.Fields

                    ' IsDirty is set before the permission refresh so the refresh runs against the
                    ' changed state.
                    _cfg.DataBinder.IsDirty = True

                    'Run common control permission logic for all the control
                    'fields bound to this datamodel
                    Main_RefreshControlPermissions(UserInteractionType.DataEdit, Nothing)


                End With

            Catch exScreenData As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(exScreenData, exScreenData.Message, exScreenData.ParameterText, exScreenData.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                'If the SetAbortAndClose method was set, then advise the user 
                If (_cfg.IsAbortAndClose = True) Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Method triggered by the 'ToggleStateChanged' event for the control
        ''' </summary>
        Public Sub IsChargeableCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
            Try

                With _cfg.Fields

                    ' Only unchecking clears the cost, and checking again does not bring the old
                    ' value back. Setting the value can raise TransportCostTextBox_TextChanged,
                    ' which repeats the dirty flag and the permission refresh.
                    If (.IsChargeableCheckBox.IsChecked = False) Then

                        .TransportCostTextBox.Value = Nothing

                    End If

                    _cfg.DataBinder.IsDirty = True

                    'Run common control permission logic for all the control
                    'fields bound to this datamodel
                    Main_RefreshControlPermissions(UserInteractionType.DataEdit, Nothing)

                    ' RefreshState runs last, after the dirty flag and the permissions have been
                    ' updated.
                    RefreshState()


                End With

            Catch exScreenData As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(exScreenData, exScreenData.Message, exScreenData.ParameterText, exScreenData.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                'If the SetAbortAndClose method was set, then advise the user 
                If (_cfg.IsAbortAndClose = True) Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Method triggered by the 'ToggleStateChanged' event for the control
        ''' </summary>
        Public Sub IsNonConformingCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
            Try

                With _cfg.Fields

                    ' Only unchecking clears the notes, and checking again does not restore them.
                    ' Setting the value can raise NonConformanceNotesTextBox_TextChanged, which
                    ' repeats the dirty flag and the permission refresh.
                    If (.IsNonConformingCheckBox.IsChecked = False) Then

                        .NonConformanceNotesTextBox.Value = Nothing

                    End If

                    _cfg.DataBinder.IsDirty = True

                    'Run common control permission logic for all the control
                    'fields bound to this datamodel
                    Main_RefreshControlPermissions(UserInteractionType.DataEdit, Nothing)

                    ' RefreshState runs last, after the dirty flag and the permissions have been
                    ' updated.
                    RefreshState()

                End With

            Catch exScreenData As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(exScreenData, exScreenData.Message, exScreenData.ParameterText, exScreenData.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                'If the SetAbortAndClose method was set, then advise the user 
                If (_cfg.IsAbortAndClose = True) Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Method triggered by the 'TextChanged' event for the control
        ''' </summary>
        Public Sub NonConformanceNotesTextBox_TextChanged(sender As Object, e As EventArgs)
            Try

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True

                    'Run common control permission logic for all the control
                    'fields bound to this datamodel
                    Main_RefreshControlPermissions(UserInteractionType.DataEdit, Nothing)


                End With

            Catch exScreenData As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(exScreenData, exScreenData.Message, exScreenData.ParameterText, exScreenData.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                'If the SetAbortAndClose method was set, then advise the user 
                If (_cfg.IsAbortAndClose = True) Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Method triggered by the 'TextChanged' event for the control
        ''' </summary>
        Public Sub OrderNotesTextBox_TextChanged(sender As Object, e As EventArgs)
            Try

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True

                    'Run common control permission logic for all the control
                    'fields bound to this datamodel
                    Main_RefreshControlPermissions(UserInteractionType.DataEdit, Nothing)

                End With

            Catch exScreenData As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(exScreenData, exScreenData.Message, exScreenData.ParameterText, exScreenData.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                'If the SetAbortAndClose method was set, then advise the user 
                If (_cfg.IsAbortAndClose = True) Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Method triggered by the 'TextChanged' event for the control
        ''' </summary>
        Public Sub SalesOrderLoadIDSelector_TextChanged(sender As Object, e As EventArgs)
            ' This handler also runs when called directly by SalesOrderLoadIDSelectorButton_Click.
            ' That handler sets the selector value with events suppressed, so this control event
            ' does not fire on its own. Anything added here must also work when called that way.
            Try

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True

                    'Run common control permission logic for all the control
                    'fields bound to this datamodel
                    Main_RefreshControlPermissions(UserInteractionType.DataEdit, Nothing)

                    ' RefreshState follows the dirty flag and the permission refresh, in the same
                    ' order as the checkbox handlers.
                    RefreshState()

                End With

            Catch exScreenData As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(exScreenData, exScreenData.Message, exScreenData.ParameterText, exScreenData.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                'If the SetAbortAndClose method was set, then advise the user 
                If (_cfg.IsAbortAndClose = True) Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Method triggered by the 'TextChanged' event for the control
        ''' </summary>
        Public Sub TransportCostTextBox_TextChanged(sender As Object, e As EventArgs)
            Try

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True

                    'Run common control permission logic for all the control
                    'fields bound to this datamodel
                    Main_RefreshControlPermissions(UserInteractionType.DataEdit, Nothing)
                End With

            Catch exScreenData As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(exScreenData, exScreenData.Message, exScreenData.ParameterText, exScreenData.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                'If the SetAbortAndClose method was set, then advise the user 
                If (_cfg.IsAbortAndClose = True) Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Method triggered by the 'SelectedValueChanged' event for the control
        ''' </summary>
        Public Sub CollectionAddressIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try

                With _cfg.Fields

                    ' The OriginatorClientID and SalesOrderID handlers clear the selection before
                    ' events are suppressed. That clearing can reach this handler and mark the
                    ' screen dirty even though the user chose nothing.
                    _cfg.DataBinder.IsDirty = True

                    'Run common control permission logic for all the control
                    'fields bound to this datamodel
                    Main_RefreshControlPermissions(UserInteractionType.DataEdit, Nothing)

                End With

            Catch exScreenData As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(exScreenData, exScreenData.Message, exScreenData.ParameterText, exScreenData.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                'If the SetAbortAndClose method was set, then advise the user 
                If (_cfg.IsAbortAndClose = True) Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

#End Region

    End Class

End Namespace
