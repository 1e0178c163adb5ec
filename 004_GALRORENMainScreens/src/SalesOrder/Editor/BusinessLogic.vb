' Drives the sales order editor screen. It reacts to keyboard shortcuts and control value changes,
' keeps dependent lists and labels in step, works out which controls may be edited, and saves the
' record. Each value change handler marks the data binder dirty and calls
' Main_RefreshControlPermissions, which uses Main_IsValid to decide whether Save may be pressed.
' Changes to the sales order type or the invoice group flag also reach RefreshState, which builds
' a State and makes selected controls read-only. Saving runs the binder's pre-save and save steps,
' recalculates the order totals, then closes or refreshes the screen.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Telerik
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Structures
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Enums
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports Telerik.WinControls.UI

Namespace SalesOrder.Editor
''' <summary>
''' Keeps only three things of its own: the configuration, the last State and the save-allowed flag.
''' All control values are read from the configuration's Fields.
''' </summary>
Public Class BusinessLogic

#Region " Generated Code - Start: Common Methods "

    ''' <summary>
    ''' Shared screen configuration. It gives access to the controls (Fields), the data binder, the
    ''' dialog form, the custom methods and the abort flags that every method here uses.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    Public Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>The FEBehaviour for the current instance of the screen (New/Edit)</summary>
    Private _currentState As State
    ''' <summary>
    ''' Holds the State last built by RefreshState; it stays Nothing until RefreshState has run
    ''' once.
    ''' </summary>
    Friend ReadOnly Property CurrentState As State
        Get
            Return _currentState
        End Get
    End Property

    ''' <summary>
    ''' Handles common KeyboardShortcuts specific to an Editor screen. 
    ''' To be called from the KeyDown event of the Main Editor form.
    ''' </summary>
    ''' <param name="e">The <see cref="System.Windows.Forms.KeyEventArgs" /> 
    ''' as passed to the parent KeyDown method</param>
    Public Sub [KeyDown](ByVal e As System.Windows.Forms.KeyEventArgs)

        ' Every handler uses the same error pattern. A ScreenDataException passes its message,
        ' parameter text and user message to SetAbortAndClose, and any other exception passes only
        ' itself. The Finally block then calls MainForm.ScreenCriticalError whenever the abort
        ' flag is set, even if an earlier call set it.
        Try
            With _cfg

                ' F7 and F8 call SelectNextControl from the active control, passing False and True
                ' respectively. F12 and F11 only highlight the Save and Cancel buttons without
                ' pressing them.
                If e.KeyCode = Keys.F7 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                ElseIf e.KeyCode = Keys.F8 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                ElseIf e.KeyCode = Keys.F12 Then
                    _cfg.Fields.MainSaveButton.Highlight()
                ElseIf e.Alt And (e.KeyCode = Keys.S) Then
                    ' Alt+S presses Save only while the Save button reports FullUpdate. The button
                    ' is selected before the click handler is called, so focus moves off the
                    ' control being edited first.
                    If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.FullUpdate Then
                        .Fields.MainSaveButton.Select()
                        ' Nothing is passed for sender and e; MainSaveButton_Click reads neither
                        ' and repeats the permission check itself.
                        .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                    End If
                ElseIf e.KeyCode = Keys.F11 Then
                    _cfg.Fields.MainCancelButton.Highlight()
                ElseIf e.Alt And (e.KeyCode = Keys.C) Then
                    ' Alt+C cancels only while the Cancel button reports FullUpdate.
                    ' CancelButton_Click then closes the dialog with a Cancel result.
                    If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.FullUpdate Then
                        .Fields.MainCancelButton.Select()
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                End If

            End With

        Catch SDEx As ScreenDataException
            _cfg.SetAbortAndClose(SDEx, SDEx.Message, SDEx.ParameterText,
                                  SDEx.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrder\SalesOrder.Editor\BusinessLogic.vb", "KeyDown")

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrder\SalesOrder.Editor\BusinessLogic.vb", "KeyDown")
        Finally
            'Dispose if Critical Error
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub


#End Region
#Region " Generated Code - Start: Control Events "

    ''' <summary>
    ''' Rebuilds the invoice group list for the chosen consignment client and defaults the invoice
    ''' group type from that client. It then lets the screen's custom code react to the change.
    ''' </summary>
    Public Sub ConsignmentClientIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

        Try
            With _cfg.Fields

                ' The invoice group is cleared before the list is reloaded, so no value chosen for
                ' the previous client survives. With no client chosen it stays empty.
                .ClientInvoiceGroupIDComboBox.SelectedValue = Nothing

                If .ConsignmentClientIDComboBox.SelectedValue IsNot Nothing Then
                    ' DependencyPermissionType opens the invoice group combo only while a client
                    ' is chosen; the Else branch makes it read-only again.
                    .ClientInvoiceGroupIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.FullUpdate

                    ' The second argument is True only for a new record (no SalesOrderID yet). The
                    ' lookup result is kept in SCREENDATA and supplies the combo's rows.
                    SCREENDATA.ClientInvoiceGroupIDComboBox_CACHEITEM =
                        APSV.DataLayer.ClientInvoiceGroup.Get(.ConsignmentClientIDComboBox.SelectedValue,
                                                                (.SalesOrderID Is Nothing))

                    ' A failed lookup is raised as a ScreenDataException and reaches the Catch
                    ' below, which aborts and closes the screen instead of leaving an empty list.
                    If Not SCREENDATA.ClientInvoiceGroupIDComboBox_CACHEITEM.Success _
                    Then Throw New ScreenDataException(SCREENDATA.ClientInvoiceGroupIDComboBox_CACHEITEM, False, False)

                    ' Event suppression is switched on only while the combo is reinitialised with
                    ' its ID and name columns, and is switched off right after.
                    WFSV.IsSuppressEvents = True
                    .ClientInvoiceGroupIDComboBox.Initialize(SCREENDATA.ClientInvoiceGroupIDComboBox_CACHEITEM.Data, ClientInvoiceGroup.Fields.CLIENTINVOICEGROUPID, ClientInvoiceGroup.Fields.CLIENTINVOICEGROUPNAME)
                    WFSV.IsSuppressEvents = False
                Else
                    .ClientInvoiceGroupIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
                End If

                'On consignment client change default the clientinvoicegrouptype
                If .ConsignmentClientIDComboBox.SelectedValue IsNot Nothing Then
                    ' The client's default invoice group type is read as a nullable integer, so a
                    ' client with no default leaves the type combo empty. With no client chosen
                    ' the type is cleared.
                    .ClientInvoiceGroupTypeIDComboBox.SelectedValue = APSV.DataLayer.Client_SimpleList.Get(.ConsignmentClientIDComboBox.SelectedValue, False, False, False, False, False, False, False, False, Nothing).GetSingleValue(Of Nullable(Of Integer))(Client_SimpleList.Fields.DEFAULTCLIENTINVOICEGROUPTYPEID, True)
                Else
                    .ClientInvoiceGroupTypeIDComboBox.SelectedValue = Nothing
                End If

                ' IsDirty must be set before the permission refresh, because
                ' Main_RefreshControlPermissions reads it to decide whether Save is allowed.
                _cfg.DataBinder.IsDirty = True
                'Set Control Permissions for all Controls on Screen
                Main_RefreshControlPermissions(UserInteractionType.Unspecified)

                ' The custom hook runs after the built-in changes. A result flagged as a screen
                ' data exception is rethrown and aborts the screen. A result that only carries a
                ' message is shown in an OK box and the screen carries on.
                _cfg.CustomMethodResult =
                    _cfg.CustomMethods.ConsignmentClientIDComboBox_SelectedValueChanged(sender, e)
                If _cfg.CustomMethodResult.IsScreenDataException Then
                    Throw New ScreenDataException(_cfg.CustomMethodResult)
                End If
                If _cfg.CustomMethodResult.HasMessage Then
                    MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                End If

            End With

        Catch SDEx As ScreenDataException
            _cfg.SetAbortAndClose(SDEx, SDEx.Message, SDEx.ParameterText,
                                  SDEx.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrder\SalesOrder.Editor\BusinessLogic.vb", "ConsignmentClientIDComboBox_SelectedValueChanged")

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrder\SalesOrder.Editor\BusinessLogic.vb", "ConsignmentClientIDComboBox_SelectedValueChanged")
        Finally
            'Dispose if Critical Error
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Like the other simple handlers below, an edit here only marks the screen dirty and refreshes
    ''' permissions. Save becomes available once Main_IsValid also passes.
    ''' </summary>
    Public Sub ExpectedPalletCountTextBox_TextChanged(sender As Object, e As EventArgs)

        Try
            With _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                'Set Control Permissions for all Controls on Screen
                Main_RefreshControlPermissions(UserInteractionType.Unspecified)

            End With

        Catch SDEx As ScreenDataException
            _cfg.SetAbortAndClose(SDEx, SDEx.Message, SDEx.ParameterText,
                                  SDEx.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrder\SalesOrder.Editor\BusinessLogic.vb", "ExpectedPalletCountTextBox_TextChanged")

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrder\SalesOrder.Editor\BusinessLogic.vb", "ExpectedPalletCountTextBox_TextChanged")
        Finally
            'Dispose if Critical Error
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Toggling the chargeable flag counts as a change in the same way as a text edit.
    ''' </summary>
    Public Sub IsChargeableCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)

        Try
            With _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                'Set Control Permissions for all Controls on Screen
                Main_RefreshControlPermissions(UserInteractionType.Unspecified)

            End With

        Catch SDEx As ScreenDataException
            _cfg.SetAbortAndClose(SDEx, SDEx.Message, SDEx.ParameterText,
                                  SDEx.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrder\SalesOrder.Editor\BusinessLogic.vb", "IsChargeableCheckBox_ToggleStateChanged")

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrder\SalesOrder.Editor\BusinessLogic.vb", "IsChargeableCheckBox_ToggleStateChanged")
        Finally
            'Dispose if Critical Error
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' The delivery location has no dependants. A change affects dirtiness, and it decides whether
    ''' the required-field check passes when the order type is incoming.
    ''' </summary>
    Public Sub LocationIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

        Try
            With _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                'Set Control Permissions for all Controls on Screen
                Main_RefreshControlPermissions(UserInteractionType.Unspecified)

            End With

        Catch SDEx As ScreenDataException
            _cfg.SetAbortAndClose(SDEx, SDEx.Message, SDEx.ParameterText,
                                  SDEx.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrder\SalesOrder.Editor\BusinessLogic.vb", "LocationIDComboBox_SelectedValueChanged")

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrder\SalesOrder.Editor\BusinessLogic.vb", "LocationIDComboBox_SelectedValueChanged")
        Finally
            'Dispose if Critical Error
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the collection address list from the chosen originator client. It follows the
    ''' consignment client handler but has no custom hook.
    ''' </summary>
    Public Sub OriginatorClientIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

        Try
            With _cfg.Fields

                ' The previous collection address is cleared before the list is reloaded.
                .CollectionAddressIDComboBox.SelectedValue = Nothing

                If .OriginatorClientIDComboBox.SelectedValue IsNot Nothing Then
                    .CollectionAddressIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.FullUpdate

                    ' Addresses are fetched with the originator client value and Nothing as the
                    ' second argument. A failed fetch raises a ScreenDataException and aborts the
                    ' screen.
                    SCREENDATA.CollectionAddressIDComboBox_CACHEITEM =
                        APSV.DataLayer.Address_BySalesOrderID.Get(.OriginatorClientIDComboBox.SelectedValue, Nothing)

                    If Not SCREENDATA.CollectionAddressIDComboBox_CACHEITEM.Success _
                    Then Throw New ScreenDataException(SCREENDATA.CollectionAddressIDComboBox_CACHEITEM, False, False)

                    WFSV.IsSuppressEvents = True
                    .CollectionAddressIDComboBox.Initialize(SCREENDATA.CollectionAddressIDComboBox_CACHEITEM.Data, Address_BySalesOrderID.Fields.ADDRESSID, Address_BySalesOrderID.Fields.SHORTADDRESSTEXT)
                    WFSV.IsSuppressEvents = False
                Else
                    ' With no originator the address combo becomes read-only, so no address can be
                    ' picked without a client.
                    .CollectionAddressIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
                End If

                _cfg.DataBinder.IsDirty = True
                'Set Control Permissions for all Controls on Screen
                Main_RefreshControlPermissions(UserInteractionType.Unspecified)

            End With

        Catch SDEx As ScreenDataException
            _cfg.SetAbortAndClose(SDEx, SDEx.Message, SDEx.ParameterText,
                                  SDEx.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrder\SalesOrder.Editor\BusinessLogic.vb", "OriginatorClientIDComboBox_SelectedValueChanged")

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrder\SalesOrder.Editor\BusinessLogic.vb", "OriginatorClientIDComboBox_SelectedValueChanged")
        Finally
            'Dispose if Critical Error
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' The repatriated-from client matters for validation only when the order type is a
    ''' repatriation transfer.
    ''' </summary>
    Public Sub RepatriatedFromClientIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

        Try
            With _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                'Set Control Permissions for all Controls on Screen
                Main_RefreshControlPermissions(UserInteractionType.Unspecified)

            End With

        Catch SDEx As ScreenDataException
            _cfg.SetAbortAndClose(SDEx, SDEx.Message, SDEx.ParameterText,
                                  SDEx.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrder\SalesOrder.Editor\BusinessLogic.vb", "RepatriatedFromClientIDComboBox_SelectedValueChanged")

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrder\SalesOrder.Editor\BusinessLogic.vb", "RepatriatedFromClientIDComboBox_SelectedValueChanged")
        Finally
            'Dispose if Critical Error
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' A type change resets every type-dependent field and reloads the type's incoming and
    ''' repatriation flags. It then updates the required-field labels and recomputes the screen
    ''' state.
    ''' </summary>
    Public Sub SalesOrderTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

        Try
            With _cfg.Fields

                ' Both tests in each pair assign the same value. Every listed field is therefore
                ' cleared on any type change, whether a type was chosen or removed.
                If .SalesOrderTypeIDComboBox.SelectedValue Is Nothing Then
                    .CollectionAddressIDComboBox.SelectedValue = Nothing
                End If
                If .SalesOrderTypeIDComboBox.SelectedValue IsNot Nothing Then
                    .CollectionAddressIDComboBox.SelectedValue = Nothing
                End If

                If .SalesOrderTypeIDComboBox.SelectedValue Is Nothing Then
                    .ExpectedPalletCountTextBox.Value = Nothing
                End If
                If .SalesOrderTypeIDComboBox.SelectedValue IsNot Nothing Then
                    .ExpectedPalletCountTextBox.Value = Nothing
                End If

                ' The chargeable box is unchecked rather than set to Nothing, so it always returns
                ' to False.
                If .SalesOrderTypeIDComboBox.SelectedValue Is Nothing Then
                    .IsChargeableCheckBox.IsChecked = False
                End If
                If .SalesOrderTypeIDComboBox.SelectedValue IsNot Nothing Then
                    .IsChargeableCheckBox.IsChecked = False
                End If

                If .SalesOrderTypeIDComboBox.SelectedValue Is Nothing Then
                    .LocationIDComboBox.SelectedValue = Nothing
                End If
                If .SalesOrderTypeIDComboBox.SelectedValue IsNot Nothing Then
                    .LocationIDComboBox.SelectedValue = Nothing
                End If

                If .SalesOrderTypeIDComboBox.SelectedValue Is Nothing Then
                    .OriginatorClientIDComboBox.SelectedValue = Nothing
                End If
                If .SalesOrderTypeIDComboBox.SelectedValue IsNot Nothing Then
                    .OriginatorClientIDComboBox.SelectedValue = Nothing
                End If

                If .SalesOrderTypeIDComboBox.SelectedValue Is Nothing Then
                    .RepatriatedFromClientIDComboBox.SelectedValue = Nothing
                End If
                If .SalesOrderTypeIDComboBox.SelectedValue IsNot Nothing Then
                    .RepatriatedFromClientIDComboBox.SelectedValue = Nothing
                End If

                ' IsIncoming is read from the chosen type's ISINCOMING column, or set to False
                ' when no type is chosen. The label handler is called directly so the asterisks
                ' match the new value at once.
                If .SalesOrderTypeIDComboBox.SelectedValue IsNot Nothing Then
                    .IsIncoming = APSV.DataLayer.SalesOrderType.Get(.SalesOrderTypeIDComboBox.SelectedValue, False).GetSingleValue(Of Boolean)(SalesOrderType.Fields.ISINCOMING, True)
                Else
                    .IsIncoming = False
                End If
                IsIncoming_TextChanged(sender, e)

                If .SalesOrderTypeIDComboBox.SelectedValue IsNot Nothing Then
                    ' IsRepatriationTransfer is looked up the same way with a second data layer
                    ' call, and then its label is refreshed.
                    .IsRepatriationTransfer = APSV.DataLayer.SalesOrderType.Get(.SalesOrderTypeIDComboBox.SelectedValue, False).GetSingleValue(Of Boolean)(SalesOrderType.Fields.ISREPATRIATIONTRANSFER, True)
                Else
                    .IsRepatriationTransfer = False
                End If
                IsRepatriationTransfer_TextChanged(sender, e)

                ' Permissions are refreshed only after both flags are set, so Main_IsValid applies
                ' the new type's required-field rules. RefreshState then makes fields read-only
                ' for transfer types and for types that are not repatriation transfers.
                _cfg.DataBinder.IsDirty = True
                'Set Control Permissions for all Controls on Screen
                Main_RefreshControlPermissions(UserInteractionType.Unspecified)
                RefreshState()

            End With

        Catch SDEx As ScreenDataException
            _cfg.SetAbortAndClose(SDEx, SDEx.Message, SDEx.ParameterText,
                                  SDEx.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrder\SalesOrder.Editor\BusinessLogic.vb", "SalesOrderTypeIDComboBox_SelectedValueChanged")

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrder\SalesOrder.Editor\BusinessLogic.vb", "SalesOrderTypeIDComboBox_SelectedValueChanged")
        Finally
            'Dispose if Critical Error
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Adds an asterisk to the delivery location and originator labels only when IsIncoming is
    ''' True.
    ''' </summary>
    Public Sub IsIncoming_TextChanged(sender As Object, e As EventArgs)

        Try
            With _cfg.Fields

                ' IsIncoming is nullable. When it is Nothing the comparison yields Nothing, which
                ' If treats as false, so the label gets no asterisk. This matches Main_IsValid,
                ' which requires these fields only when IsIncoming is True.
                If .IsIncoming = True Then
                    .LocationIDComboBox_Label.Caption = "Delivery Location: *"
                Else
                    .LocationIDComboBox_Label.Caption = "Delivery Location: "
                End If

                If .IsIncoming = True Then
                    .OriginatorClientIDComboBox_Label.Caption = "Originator: *"
                Else
                    .OriginatorClientIDComboBox_Label.Caption = "Originator: "
                End If

            End With

        Catch SDEx As ScreenDataException
            _cfg.SetAbortAndClose(SDEx, SDEx.Message, SDEx.ParameterText,
                                  SDEx.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrder\SalesOrder.Editor\BusinessLogic.vb", "IsIncoming_TextChanged")

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrder\SalesOrder.Editor\BusinessLogic.vb", "IsIncoming_TextChanged")
        Finally
            'Dispose if Critical Error
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' The repatriated-from client label follows the same rule, driven by IsRepatriationTransfer;
    ''' Nothing or False gives the plain caption.
    ''' </summary>
    Public Sub IsRepatriationTransfer_TextChanged(sender As Object, e As EventArgs)

        Try
            With _cfg.Fields

                If .IsRepatriationTransfer = True Then
                    .RepatriatedFromClientIDComboBox_Label.Caption = "Repatriated From Client: *"
                Else
                    .RepatriatedFromClientIDComboBox_Label.Caption = "Repatriated From Client: "
                End If

            End With

        Catch SDEx As ScreenDataException
            _cfg.SetAbortAndClose(SDEx, SDEx.Message, SDEx.ParameterText,
                                  SDEx.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrder\SalesOrder.Editor\BusinessLogic.vb", "IsRepatriationTransfer_TextChanged")

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrder\SalesOrder.Editor\BusinessLogic.vb", "IsRepatriationTransfer_TextChanged")
        Finally
            'Dispose if Critical Error
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Choosing an invoice group only marks the screen dirty. The group is required only when the
    ''' chosen invoice group type says so.
    ''' </summary>
    Public Sub ClientInvoiceGroupIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

        Try
            With _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                'Set Control Permissions for all Controls on Screen
                Main_RefreshControlPermissions(UserInteractionType.Unspecified)

            End With

        Catch SDEx As ScreenDataException
            _cfg.SetAbortAndClose(SDEx, SDEx.Message, SDEx.ParameterText,
                                  SDEx.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrder\SalesOrder.Editor\BusinessLogic.vb", "ClientInvoiceGroupIDComboBox_SelectedValueChanged")

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrder\SalesOrder.Editor\BusinessLogic.vb", "ClientInvoiceGroupIDComboBox_SelectedValueChanged")
        Finally
            'Dispose if Critical Error
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Sets IsInvoiceGroup from the chosen type's ISINVOICEGROUP column, or to False when no type
    ''' is chosen. It then updates the label and state through IsInvoiceGroup_TextChanged before
    ''' refreshing permissions.
    ''' </summary>
    Public Sub ClientInvoiceGroupTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

        Try
            With _cfg.Fields

                If .ClientInvoiceGroupTypeIDComboBox.SelectedValue IsNot Nothing Then
                    .IsInvoiceGroup = APSV.DataLayer.ClientInvoiceGroupType.Get(.ClientInvoiceGroupTypeIDComboBox.SelectedValue, False).GetSingleValue(Of Boolean)(ClientInvoiceGroupType.Fields.ISINVOICEGROUP, True)
                Else
                    .IsInvoiceGroup = False
                End If
                IsInvoiceGroup_TextChanged(sender, e)

                _cfg.DataBinder.IsDirty = True
                'Set Control Permissions for all Controls on Screen
                Main_RefreshControlPermissions(UserInteractionType.Unspecified)

            End With

        Catch SDEx As ScreenDataException
            _cfg.SetAbortAndClose(SDEx, SDEx.Message, SDEx.ParameterText,
                                  SDEx.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrder\SalesOrder.Editor\BusinessLogic.vb", "ClientInvoiceGroupTypeIDComboBox_SelectedValueChanged")

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrder\SalesOrder.Editor\BusinessLogic.vb", "ClientInvoiceGroupTypeIDComboBox_SelectedValueChanged")
        Finally
            'Dispose if Critical Error
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' A collection address change only marks the screen dirty and refreshes permissions.
    ''' </summary>
    Public Sub CollectionAddressIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

        Try
            With _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                'Set Control Permissions for all Controls on Screen
                Main_RefreshControlPermissions(UserInteractionType.Unspecified)

            End With

        Catch SDEx As ScreenDataException
            _cfg.SetAbortAndClose(SDEx, SDEx.Message, SDEx.ParameterText,
                                  SDEx.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrder\SalesOrder.Editor\BusinessLogic.vb", "CollectionAddressIDComboBox_SelectedValueChanged")

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrder\SalesOrder.Editor\BusinessLogic.vb", "CollectionAddressIDComboBox_SelectedValueChanged")
        Finally
            'Dispose if Critical Error
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the other label handlers, this one also calls RefreshState, because the State's
    ''' not-invoice-group flag decides whether the invoice group combo is read-only.
    ''' </summary>
    Public Sub IsInvoiceGroup_TextChanged(sender As Object, e As EventArgs)

        Try
            With _cfg.Fields

                If .IsInvoiceGroup = True Then
                    .ClientInvoiceGroupIDComboBox_Label.Caption = "Invoice Group: *"
                Else
                    .ClientInvoiceGroupIDComboBox_Label.Caption = "Invoice Group: "
                End If

                ' Example: pick a type whose ISINVOICEGROUP is False. IsInvoiceGroup becomes
                ' False, the caption loses its asterisk, and RefreshState makes the invoice group
                ' combo read-only.
                RefreshState()

            End With

        Catch SDEx As ScreenDataException
            _cfg.SetAbortAndClose(SDEx, SDEx.Message, SDEx.ParameterText,
                                  SDEx.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrder\SalesOrder.Editor\BusinessLogic.vb", "IsInvoiceGroup_TextChanged")

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrder\SalesOrder.Editor\BusinessLogic.vb", "IsInvoiceGroup_TextChanged")
        Finally
            'Dispose if Critical Error
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

#End Region
#Region " Generated Code - Start: Control and Button Group Helpers "

    ''' <summary>
    ''' Records whether Save is allowed by dirtiness alone; each permission refresh keeps it equal
    ''' to the data binder's IsDirty.
    ''' </summary>
    Dim _IsMainSaveButtonAllowedByControlVariable As Boolean
    ''' <summary>
    ''' Refreshes the UI Control Permissions for the Main form.
    ''' Enables the Save button only when the screen has changes 
    ''' and all required information has been provided.
    ''' </summary>
    ''' <remarks></remarks>
    Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
        ' Save gets FullUpdate only when the screen is dirty and Main_IsValid passes; any other
        ' combination denies it. Cancel always gets FullUpdate, and its caption switches to
        ' &Cancel while there are unsaved changes.
        With _cfg.Fields
            Dim _mainIsDirty As Boolean = _cfg.DataBinder.IsDirty

            Dim mainIsValid As Boolean = True
            If Not Main_IsValid() Then mainIsValid = False

            ' The value is assigned only when it differs, and either way the field equals IsDirty
            ' afterwards.
            If _mainIsDirty <> _IsMainSaveButtonAllowedByControlVariable Then _IsMainSaveButtonAllowedByControlVariable = _mainIsDirty

            'Resolve Control State for: MainSaveButton
            If _mainIsDirty AndAlso mainIsValid <> False Then
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.FullUpdate
            Else
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Denied
            End If

            'Resolve Control State for: MainCancelButton
            If Not _mainIsDirty Then
                ' With no changes, ResetCaption gives the Cancel button back its default caption.
                .MainCancelButton.ResetCaption()
            Else
                .MainCancelButton.Caption = "&Cancel"
            End If

            ' Cancel is granted FullUpdate in both cases, so the user can always leave the screen.
            .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.FullUpdate

        End With
    End Sub

    ''' <summary>
    ''' Provides a boolean value to denote if all required information has been provided in the current screen
    ''' </summary>
    ''' <returns>True if no Required Controls are null</returns>
    ''' <remarks></remarks>
    Public Function Main_IsValid() As Boolean
        ' Checks the required fields in turn and returns False at the first one that is missing.
        ' The consignment client, sales order type and invoice group type are always required.
        With _cfg.Fields
            If .ConsignmentClientIDComboBox.SelectedValue Is Nothing _
            Then Return False

            ' This rule fails only when the flag is True. If IsIncoming is Nothing, the second
            ' half requires it to be not Nothing, so the rule passes; if it is False, the first
            ' half is false. So IsIncoming = True with no delivery location returns False, while
            ' False or Nothing passes.
            If (.IsIncoming.GetValueOrDefault() Or .IsIncoming Is Nothing) _
            AndAlso (.LocationIDComboBox.SelectedValue Is Nothing AndAlso .IsIncoming IsNot Nothing) _
            Then Return False

            If (.IsIncoming.GetValueOrDefault() Or .IsIncoming Is Nothing) _
            AndAlso (.OriginatorClientIDComboBox.SelectedValue Is Nothing AndAlso .IsIncoming IsNot Nothing) _
            Then Return False

            ' The repatriated-from client is required only when IsRepatriationTransfer is True, by
            ' the same pattern.
            If (.IsRepatriationTransfer.GetValueOrDefault() Or .IsRepatriationTransfer Is Nothing) _
            AndAlso (.RepatriatedFromClientIDComboBox.SelectedValue Is Nothing AndAlso .IsRepatriationTransfer IsNot Nothing) _
            Then Return False

            If .SalesOrderTypeIDComboBox.SelectedValue Is Nothing _
            Then Return False

            ' The invoice group is required only when IsInvoiceGroup is True, as set by the
            ' invoice group type handler.
            If (.IsInvoiceGroup.GetValueOrDefault() Or .IsInvoiceGroup Is Nothing) _
            AndAlso (.ClientInvoiceGroupIDComboBox.SelectedValue Is Nothing AndAlso .IsInvoiceGroup IsNot Nothing) _
            Then Return False

            If .ClientInvoiceGroupTypeIDComboBox.SelectedValue Is Nothing _
            Then Return False

            ' Reaching here means every always-required field is filled and every conditional rule
            ' that applies is met.
            Return True
        End With
    End Function

#End Region
#Region " Generated Code - Start: Business Rules "

    ''' <summary>
    ''' Resolves the state of the screen based on the current information on screen
    ''' </summary>
    ''' <remarks></remarks>
    Protected Function GetState() As State
        ' Builds the State from five booleans, in this order. First, no SalesOrderID (new record).
        ' Second, a SalesOrderID is present (edit). Third, IsInvoiceGroup compared with False
        ' through ExactMatch. Fourth, no type selected or the type's ISREPATRIATIONTRANSFER column
        ' is False. Fifth, a type selected with its ISTRANSFER column True. The last two read the
        ' type combo's selected data row, so with no type selected the fourth is True and the
        ' fifth False.
        With _cfg.Fields
            Return New State(.SalesOrderID Is Nothing,
                             .SalesOrderID IsNot Nothing,
                             GeneralHelpers.ExactMatch(.IsInvoiceGroup, False),
                             .SalesOrderTypeIDComboBox.SelectedValue Is Nothing OrElse GeneralHelpers.ExactMatch(.SalesOrderTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(SalesOrderType.Fields.ISREPATRIATIONTRANSFER), False),
                             .SalesOrderTypeIDComboBox.SelectedValue IsNot Nothing AndAlso GeneralHelpers.ExactMatch(.SalesOrderTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(SalesOrderType.Fields.ISTRANSFER), True))
        End With
    End Function
    ''' <summary>
    ''' Recomputes the State and reapplies the state-driven permissions. It is called after a type
    ''' change and after the invoice group flag changes.
    ''' </summary>
    Public Sub RefreshState()
        Try
            With _cfg.Fields

                ' The State is rebuilt first, then each affected control's state permission is
                ' reset, set from the rules, and applied. Resetting before setting keeps a
                ' read-only flag from an earlier type from lingering.
                _currentState = MyClass.GetState()

                'Reset Control States
                .MainSaveButton.ControlPermissions.ResetState()
                .ExpectedPalletCountTextBox.ControlPermissions.ResetState()
                .IsChargeableCheckBox.ControlPermissions.ResetState()
                .LocationIDComboBox.ControlPermissions.ResetState()
                .OriginatorClientIDComboBox.ControlPermissions.ResetState()
                .RepatriatedFromClientIDComboBox.ControlPermissions.ResetState()
                .ClientInvoiceGroupIDComboBox.ControlPermissions.ResetState()
                .CollectionAddressIDComboBox.ControlPermissions.ResetState()

                'Set Control States
                If _currentState.IsNotInvoiceGroup Then .ClientInvoiceGroupIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                ' A transfer type locks the collection address, pallet count, chargeable flag,
                ' delivery location and originator. All five are among the fields the type handler
                ' clears.
                If _currentState.SalesOrderTypeID_IsTransfer Then .CollectionAddressIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                If _currentState.SalesOrderTypeID_IsTransfer Then .ExpectedPalletCountTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                If _currentState.SalesOrderTypeID_IsTransfer Then .IsChargeableCheckBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                If _currentState.SalesOrderTypeID_IsTransfer Then .LocationIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                If _currentState.SalesOrderTypeID_IsTransfer Then .OriginatorClientIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                ' The repatriated-from client is locked whenever the type is not a repatriation
                ' transfer, including when no type is selected.
                If _currentState.SalesOrderTypeID_IsNotRepatriationTransfer Then .RepatriatedFromClientIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

                'Resolve Control States
                .ExpectedPalletCountTextBox.ControlPermissions.ApplyPermissionType()
                .IsChargeableCheckBox.ControlPermissions.ApplyPermissionType()
                .LocationIDComboBox.ControlPermissions.ApplyPermissionType()
                .OriginatorClientIDComboBox.ControlPermissions.ApplyPermissionType()
                .RepatriatedFromClientIDComboBox.ControlPermissions.ApplyPermissionType()
                .ClientInvoiceGroupIDComboBox.ControlPermissions.ApplyPermissionType()
                .CollectionAddressIDComboBox.ControlPermissions.ApplyPermissionType()
                ' The Save button is reset and applied like the others, though no state rule here
                ' sets its state permission.
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
            End With

        Catch SDEx As ScreenDataException
            _cfg.SetAbortAndClose(SDEx, SDEx.Message, SDEx.ParameterText, SDEx.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrder\SalesOrder.Editor\BusinessLogic.vb", "RefreshState")
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrder\SalesOrder.Editor\BusinessLogic.vb", "RefreshState")

        Finally
            'Dispose if Critical Error
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

#End Region
#Region " Generated Code - Start: Save and Close Binding Methods "

    ''' <summary>
    ''' Sends the values on this form to the Database, recalculates the Sales Order totals 
    ''' and then closes, refreshes or resets the screen.
    ''' </summary>
    ''' <param name="sender">As passed to Handles object in calling procedure</param>
    ''' <param name="e">As passed to Handles object in calling procedure</param>
    ''' <remarks></remarks>

    Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)

        'Note if Save Successful
        Dim _mainSuccess As Boolean = True

        'Note if SalesOrder_CalcTotals should be executed
        Dim _runSalesOrder_CalcTotals As Boolean = False

        'Only Save if Save Button Enabled
        If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.FullUpdate Then

            'Only Save Main if ok to do so -  Pre Save Logic calls Custom Coding and performs validation
            If _cfg.DataBinder.Main_PreSave _
            Then
                ' Saving runs only while Save has FullUpdate and Main_PreSave returns True;
                ' otherwise the screen is left untouched. The result of Main_Save then decides
                ' both the totals recalculation and what happens to the screen.
                Dim _saveResult As Boolean = _cfg.DataBinder.Main_Save()

                'Note if SalesOrder_CalcTotals should be executed
                If _saveResult Then _runSalesOrder_CalcTotals = True

                'Save Successful
                If _saveResult And _mainSuccess Then
                    ' A successful save has three outcomes. With IsCloseOnSave the dialog result
                    ' becomes OK. Otherwise, without IsResetOnSave, IsInitialised is cleared and
                    ' the screen refreshed at once. With IsResetOnSave the refresh waits until the
                    ' totals have been recalculated.
                    If _cfg.IsCloseOnSave Then
                        _cfg.DialogForm.DialogResult = DialogResult.OK
                    ElseIf Not _cfg.IsResetOnSave Then
                        _cfg.IsInitialised = False
                        _cfg.Refresh()
                    End If
                End If

                'Run SalesOrder_CalcTotals
                If _runSalesOrder_CalcTotals Then _cfg.BusinessLogic.SalesOrder_CalcTotals()

                'Reset data on Screen for new Record
                If _saveResult And _mainSuccess AndAlso _cfg.IsResetOnSave Then
                    ' The totals are recalculated above before this refresh, so the calculation
                    ' uses the fields as they stood after the save.
                    _cfg.IsInitialised = False
                    _cfg.Refresh()
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Cancels out of this screen
    ''' </summary>
    ''' <param name="sender">As passed to Handles object in calling procedure</param>
    ''' <param name="e">As passed to Handles object in calling procedure</param>
    ''' <remarks></remarks>
    Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)

        'Return Cancel as DialogResult
        'DEV NOTE: The DialogResult is checked in the RefreshForm method of some parent screens 
        'to resolve if the data on the parent form should be refreshed due to changes in this 
        'subscreen. The DialogResult property if changed is checked BEFORE the DragScreen.Closed 
        'event handler is called ie. BEFORE any custom closing code is run
        With _cfg.Fields
            CType(_cfg.DialogForm, Form).DialogResult = DialogResult.Cancel
            CType(_cfg.DialogForm, Form).Close()
        End With

    End Sub

#End Region
#Region " Generated Code - Start: Specific Screen Methods "

    ''' <summary>
    ''' Asks the database to recalculate the totals of the current sales order and reports any
    ''' failure to the user; returns True on success.
    ''' </summary>
    Friend Function SalesOrder_CalcTotals() As Boolean
        With _cfg.Fields

            ' Without a SalesOrderID there is nothing to recalculate: a message is shown and False
            ' is returned before any database call.
            If .SalesOrderID Is Nothing _
            Then MessageBoxHelper.ShowOK("SalesOrderID Is Nothing", False) : Return False

            'Declare the result of the Function
            Dim _retVal As Boolean = True

            'Set the values to be passed to the Database routine
            Dim _procResult As ProcResult =
                APSV.DataLayer.SalesOrder_CalcTotals.Execute(.SalesOrderID, Nothing, Nothing, Nothing, False, Nothing)

            'Check Success
            If Not _procResult.Success Then
                ' On failure the result becomes False. Only non-validation errors are logged, but
                ' every failure message is shown to the user.
                _retVal = False

                'Log database error if needed
                If _procResult.IsNotValidation Then MainForm.LogScreenProcResultError(_procResult, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrder\SalesOrder.Editor\BusinessLogic.vb", "SalesOrder_CalcTotals")

                'Display database error to user
                MessageBoxHelper.ShowOK(_procResult.UserErrorMessage(Nothing, Nothing), False)
            End If

            'Return Result
            Return _retVal
        End With
    End Function

#End Region

End Class
End Namespace
