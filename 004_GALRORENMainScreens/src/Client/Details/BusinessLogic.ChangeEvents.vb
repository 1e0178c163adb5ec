' Handles value changes on the client details screen. A change to the main address identifier
' fills six address display fields from the data layer. Every other edited field marks the data
' binder dirty and runs a permissions refresh. The main-section fields call
' Main_RefreshControlPermissions, while account manager, credit days and the invoice fields call
' InvoiceSettings_RefreshControlPermissions. All handlers share _cfg: its Fields hold the
' controls, its DataBinder holds the dirty flag, and its abort state decides whether the screen is
' handed to ScreenCriticalError in each handler's Finally block.
Imports GALROREN.Common
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants.UserInteractionType
Imports RalnoRo.WinForms.Constants.DataBindingControlTypes.CustomControls
Imports RalnoRo.WinForms.Constants.DataBindingControlTypes
Imports RalnoRo.WinForms.Constants.ValidationResult
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.DataBinding
Imports RalnoRo.WinForms
Imports GALROREN.Common.Structures
Imports System.ComponentModel
Imports GALROREN.Common.Enums
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Silos
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.Reporting
Imports System.ComponentModel.Design.ObjectSelectorEditor


Namespace Client.Details

    Partial Public Class BusinessLogic

#Region "Change Events"

        ''' <summary>
        ''' Refills the address lines whenever the main address identifier changes. Unlike every
        ''' other handler in this region, it neither sets DataBinder.IsDirty nor calls a permissions
        ''' refresh, so it only changes what the address fields display.
        ''' </summary>
        Public Sub MainAddressID_TextChanged(sender As System.Object, e As System.EventArgs)
            ' The whole body sits in one Try, so a data-layer lookup failure is recorded on _cfg
            ' instead of escaping the event handler into the caller that raised the event.
            Try
                ' Each of the six blocks below tests MainAddressID on its own and calls
                ' Address.Get again. One change therefore makes six lookups when an identifier is
                ' present and none when it is empty. The fields are filled in the order address 1,
                ' 2, 3, county, postcode, town.
                With _cfg.Fields

                    ' With no identifier, every field is set to Nothing rather than left showing
                    ' the previous address. For example, clearing the identifier blanks all six
                    ' lines, and setting it to an existing address fills all six from that one
                    ' record.
                    If .MainAddressID.HasValue Then
                        ' GetSingleValue(Of String) reads one column, named by a
                        ' Silos.Address.Fields constant, from the record returned by
                        ' APSV.DataLayer.Address.Get for the current identifier.
                        .Address1TextBox.Value = APSV.DataLayer.Address.Get(.MainAddressID).GetSingleValue(Of String)(Silos.Address.Fields.ADDRESS1, True)
                    Else
                        .Address1TextBox.Value = Nothing
                    End If
                    If .MainAddressID.HasValue Then
                        .Address2TextBox.Value = APSV.DataLayer.Address.Get(.MainAddressID).GetSingleValue(Of String)(Silos.Address.Fields.ADDRESS2, True)
                    Else
                        .Address2TextBox.Value = Nothing
                    End If
                    If .MainAddressID.HasValue Then
                        .Address3TextBox.Value = APSV.DataLayer.Address.Get(.MainAddressID).GetSingleValue(Of String)(Silos.Address.Fields.ADDRESS3, True)
                    Else
                        .Address3TextBox.Value = Nothing
                    End If
                    If .MainAddressID.HasValue Then
                        ' If this county read throws, Address1 to Address3 already hold the new
                        ' address while county, postcode and town keep their previous text, and
                        ' control jumps straight to the catch blocks below.
                        .CountyTextBox.Value = APSV.DataLayer.Address.Get(.MainAddressID).GetSingleValue(Of String)(Silos.Address.Fields.COUNTY, True)
                    Else
                        .CountyTextBox.Value = Nothing
                    End If
                    If .MainAddressID.HasValue Then
                        .PostcodeTextBox.Value = APSV.DataLayer.Address.Get(.MainAddressID).GetSingleValue(Of String)(Silos.Address.Fields.POSTCODE, True)
                    Else
                        .PostcodeTextBox.Value = Nothing
                    End If
                    If .MainAddressID.HasValue Then
                        ' Town is read last, so a failure in any of the five reads before it
                        ' leaves the town text unchanged.
                        .TownTextBox.Value = APSV.DataLayer.Address.Get(.MainAddressID).GetSingleValue(Of String)(Silos.Address.Fields.TOWN, True)
                    Else
                        .TownTextBox.Value = Nothing
                    End If

                End With

            Catch dex As ScreenDataException
                ' ScreenDataException is listed before the general Exception catch, so this
                ' handler takes it first and passes its Message, ParameterText and
                ' UserErrorMessage to SetAbortAndClose. The general catch would pass Nothing for
                ' all three. The last two arguments are a fixed location string and this method's
                ' name, which tie the failure to this handler.
                _cfg.SetAbortAndClose(dex,
                               dex.Message,
                               dex.ParameterText,
                               dex.UserErrorMessage,
                               Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", "MainAddressID_TextChanged")
            Catch ex As Exception
                ' Any other exception brings no screen-specific text, so only the exception itself
                ' and the two location strings are recorded.
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", "MainAddressID_TextChanged")

            Finally
                ' This runs whether or not a catch fired, so an abort state already set on _cfg
                ' before this handler ran also leads to ScreenCriticalError here.
                If _cfg.IsAbortAndClose Then
                    ' ScreenCriticalError is given the same _cfg that SetAbortAndClose was called
                    ' on.
                    My.Forms.MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Marks the screen as changed when the client name is edited. Like the other main-section
        ''' handlers, it does not read or validate the new text. It only sets the dirty flag and
        ''' refreshes the main-section permissions.
        ''' </summary>
        Public Sub ClientNameTextBox_TextChanged(sender As System.Object, e As System.EventArgs)
            Try
                ' The flag is set before the refresh call, so the refresh that runs straight after
                ' it works with the binder already marked dirty. Swapping the two steps would
                ' refresh permissions against the old state.
                With _cfg.Fields
                    ' User has changed data

                    'set the databinder isdirty so the save button becomes enabled
                    _cfg.DataBinder.IsDirty = True

                    'refresh the controls. db binder does not impliment IsDirty easily  
                    Main_RefreshControlPermissions(UserInteractionType.ItemSelectedValueChanged, Nothing)

                End With

            Catch dex As ScreenDataException
                ' The reporting here matches every handler in this region. Only the method-name
                ' argument differs between them, so it must name this handler when the block is
                ' copied.
                _cfg.SetAbortAndClose(dex,
                               dex.Message,
                               dex.ParameterText,
                               dex.UserErrorMessage,
                               Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", "ClientNameTextBox_TextChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", "ClientNameTextBox_TextChanged")

            Finally
                If _cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Client reference edits follow the same dirty-and-refresh path as the name field.
        ''' </summary>
        Public Sub ClientRefTextBox_TextChanged(sender As System.Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                    ' User has changed data

                    'set the databinder isdirty so the save button becomes enabled
                    _cfg.DataBinder.IsDirty = True

                    'refresh the controls. db binder does not impliment IsDirty easily  
                    Main_RefreshControlPermissions(UserInteractionType.ItemSelectedValueChanged, Nothing)
                End With

            Catch dex As ScreenDataException
                _cfg.SetAbortAndClose(dex,
                               dex.Message,
                               dex.ParameterText,
                               dex.UserErrorMessage,
                               Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", "ClientRefTextBox_TextChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", "ClientRefTextBox_TextChanged")

            Finally
                If _cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Edits to the client text field follow the same path. The call passes
        ''' ItemSelectedValueChanged even though the event is a text change, as every handler in
        ''' this region does whatever the control kind.
        ''' </summary>
        Public Sub ClientTextTextBox_TextChanged(sender As System.Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                    ' User has changed data

                    'set the databinder isdirty so the save button becomes enabled
                    _cfg.DataBinder.IsDirty = True

                    'refresh the controls. db binder does not impliment IsDirty easily  
                    Main_RefreshControlPermissions(UserInteractionType.ItemSelectedValueChanged, Nothing)
                End With

            Catch dex As ScreenDataException
                _cfg.SetAbortAndClose(dex,
                               dex.Message,
                               dex.ParameterText,
                               dex.UserErrorMessage,
                               Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", "ClientTextTextBox_TextChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", "ClientTextTextBox_TextChanged")

            Finally
                If _cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Check box toggles are treated like text edits. Each state change sets IsDirty to True
        ''' and nothing here ever resets it, so ticking the box and unticking it again still leaves
        ''' the screen dirty.
        ''' </summary>
        Public Sub IsActiveCheckBox_ToggleStateChanged(sender As System.Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                    ' User has changed data

                    'set the databinder isdirty so the save button becomes enabled
                    _cfg.DataBinder.IsDirty = True

                    'refresh the controls. db binder does not impliment IsDirty easily  
                    Main_RefreshControlPermissions(UserInteractionType.ItemSelectedValueChanged, Nothing)
                End With

            Catch dex As ScreenDataException
                _cfg.SetAbortAndClose(dex,
                               dex.Message,
                               dex.ParameterText,
                               dex.UserErrorMessage,
                               Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", "IsActiveCheckBox_ToggleStateChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", "IsActiveCheckBox_ToggleStateChanged")

            Finally
                If _cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' The handler does not read the check box's new state. It only records that something
        ''' changed and refreshes the main-section permissions.
        ''' </summary>
        Public Sub IsForeignAssetCheckInPhotoReqCheckBox_ToggleStateChanged(sender As System.Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                    ' User has changed data

                    'set the databinder isdirty so the save button becomes enabled
                    _cfg.DataBinder.IsDirty = True

                    'refresh the controls. db binder does not impliment IsDirty easily  
                    Main_RefreshControlPermissions(UserInteractionType.ItemSelectedValueChanged, Nothing)
                End With

            Catch dex As ScreenDataException
                _cfg.SetAbortAndClose(dex,
                               dex.Message,
                               dex.ParameterText,
                               dex.UserErrorMessage,
                               Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", "IsForeignAssetCheckInPhotoReqCheckBox_ToggleStateChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", "IsForeignAssetCheckInPhotoReqCheckBox_ToggleStateChanged")

            Finally
                If _cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub


        ''' <summary>
        ''' Same dirty-and-refresh path as the other main-section check boxes.
        ''' </summary>
        Public Sub IsMixedRepatStockCageCheckBox_ToggleStateChanged(sender As System.Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                    ' User has changed data

                    'set the databinder isdirty so the save button becomes enabled
                    _cfg.DataBinder.IsDirty = True

                    'refresh the controls. db binder does not impliment IsDirty easily  
                    Main_RefreshControlPermissions(UserInteractionType.ItemSelectedValueChanged, Nothing)
                End With

            Catch dex As ScreenDataException
                _cfg.SetAbortAndClose(dex,
                               dex.Message,
                               dex.ParameterText,
                               dex.UserErrorMessage,
                               Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", "IsMixedRepatStockCageCheckBox_ToggleStateChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", "IsMixedRepatStockCageCheckBox_ToggleStateChanged")

            Finally
                If _cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub


        ''' <summary>
        ''' No formatting, length or uniqueness check on the prefix happens in this handler. It only
        ''' records that data changed.
        ''' </summary>
        Public Sub TrackingCodePrefixTextBox_TextChanged(sender As System.Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                    ' User has changed data

                    'set the databinder isdirty so the save button becomes enabled
                    _cfg.DataBinder.IsDirty = True

                    'refresh the controls. db binder does not impliment IsDirty easily  
                    Main_RefreshControlPermissions(UserInteractionType.ItemSelectedValueChanged, Nothing)
                End With

            Catch dex As ScreenDataException
                _cfg.SetAbortAndClose(dex,
                               dex.Message,
                               dex.ParameterText,
                               dex.UserErrorMessage,
                               Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", "TrackingCodePrefixTextBox_TextChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", "TrackingCodePrefixTextBox_TextChanged")

            Finally
                If _cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub


        ''' <summary>
        ''' Account manager and the fields below belong to the invoice settings group, so they call
        ''' InvoiceSettings_RefreshControlPermissions instead of the main refresh. The main-section
        ''' permissions are not re-evaluated by these handlers.
        ''' </summary>
        Public Sub AccountManagerUIDComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                    ' User has changed data

                    'set the databinder isdirty so the save button becomes enabled
                    _cfg.DataBinder.IsDirty = True

                    'refresh the invoice settings controls. db binder does not impliment IsDirty easily  
                    InvoiceSettings_RefreshControlPermissions(UserInteractionType.ItemSelectedValueChanged, Nothing)

                End With

            Catch dex As ScreenDataException
                _cfg.SetAbortAndClose(dex,
                               dex.Message,
                               dex.ParameterText,
                               dex.UserErrorMessage,
                               Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", "AccountManagerUIDComboBox_SelectedValueChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", "AccountManagerUIDComboBox_SelectedValueChanged")

            Finally
                If _cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub


        ''' <summary>
        ''' This fires on each text change. Typing 30 one character at a time sets the flag and runs
        ''' the invoice-settings refresh twice, once for "3" and once for "30", with no numeric
        ''' parsing done here.
        ''' </summary>
        Public Sub CreditDaysTextBox_TextChanged(sender As System.Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                    ' User has changed data

                    'set the databinder isdirty so the save button becomes enabled
                    _cfg.DataBinder.IsDirty = True

                    'refresh the invoice settings controls. db binder does not impliment IsDirty easily  
                    InvoiceSettings_RefreshControlPermissions(UserInteractionType.ItemSelectedValueChanged, Nothing)

                End With

            Catch dex As ScreenDataException
                _cfg.SetAbortAndClose(dex,
                               dex.Message,
                               dex.ParameterText,
                               dex.UserErrorMessage,
                               Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", "CreditDaysTextBox_TextChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", "CreditDaysTextBox_TextChanged")

            Finally
                If _cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub


        ''' <summary>
        ''' The second refresh argument is Nothing here, as it is in every handler in this region.
        ''' </summary>
        Public Sub DefaultClientInvoiceGroupTypeIDComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                    ' User has changed data

                    'set the databinder isdirty so the save button becomes enabled
                    _cfg.DataBinder.IsDirty = True

                    'refresh the invoice settings controls. db binder does not impliment IsDirty easily  
                    InvoiceSettings_RefreshControlPermissions(UserInteractionType.ItemSelectedValueChanged, Nothing)

                End With

            Catch dex As ScreenDataException
                _cfg.SetAbortAndClose(dex,
                               dex.Message,
                               dex.ParameterText,
                               dex.UserErrorMessage,
                               Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", "DefaultClientInvoiceGroupTypeIDComboBox_SelectedValueChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", "DefaultClientInvoiceGroupTypeIDComboBox_SelectedValueChanged")

            Finally
                If _cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub


        ''' <summary>
        ''' Footer text edits take the same invoice-settings path, with no check on length or
        ''' content.
        ''' </summary>
        Public Sub InvoiceFooterTextTextBox_TextChanged(sender As System.Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                    ' User has changed data

                    'set the databinder isdirty so the save button becomes enabled
                    _cfg.DataBinder.IsDirty = True

                    'refresh the invoice settings controls. db binder does not impliment IsDirty easily  
                    InvoiceSettings_RefreshControlPermissions(UserInteractionType.ItemSelectedValueChanged, Nothing)

                End With

            Catch dex As ScreenDataException
                _cfg.SetAbortAndClose(dex,
                               dex.Message,
                               dex.ParameterText,
                               dex.UserErrorMessage,
                               Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", "InvoiceFooterTextTextBox_TextChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", "InvoiceFooterTextTextBox_TextChanged")

            Finally
                If _cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Choosing an invoice frequency marks the binder dirty and re-runs only the
        ''' invoice-settings refresh.
        ''' </summary>
        Public Sub InvoiceFrequencyIDComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                    ' User has changed data

                    'set the databinder isdirty so the save button becomes enabled
                    _cfg.DataBinder.IsDirty = True

                    'refresh the invoice settings controls. db binder does not impliment IsDirty easily  
                    InvoiceSettings_RefreshControlPermissions(UserInteractionType.ItemSelectedValueChanged, Nothing)

                End With

            Catch dex As ScreenDataException
                _cfg.SetAbortAndClose(dex,
                               dex.Message,
                               dex.ParameterText,
                               dex.UserErrorMessage,
                               Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", "InvoiceFrequencyIDComboBox_SelectedValueChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", "InvoiceFrequencyIDComboBox_SelectedValueChanged")

            Finally
                If _cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' As with the main-section check boxes, toggling this flag and toggling it back still
        ''' leaves IsDirty set to True.
        ''' </summary>
        Public Sub IsInvoiceByInvoiceTypeCheckBox_ToggleStateChanged(sender As System.Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                    ' User has changed data

                    'set the databinder isdirty so the save button becomes enabled
                    _cfg.DataBinder.IsDirty = True

                    'refresh the invoice settings controls. db binder does not impliment IsDirty easily  
                    InvoiceSettings_RefreshControlPermissions(UserInteractionType.ItemSelectedValueChanged, Nothing)

                End With

            Catch dex As ScreenDataException
                _cfg.SetAbortAndClose(dex,
                               dex.Message,
                               dex.ParameterText,
                               dex.UserErrorMessage,
                               Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", "IsInvoiceByInvoiceTypeCheckBox_ToggleStateChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", "IsInvoiceByInvoiceTypeCheckBox_ToggleStateChanged")

            Finally
                If _cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' The purchase-order reference flag follows the same invoice-settings path as the other
        ''' toggles above it.
        ''' </summary>
        Public Sub IsPORefReqCheckBox_ToggleStateChanged(sender As System.Object, e As System.EventArgs)
            Try
                With _cfg.Fields
                    ' User has changed data

                    'set the databinder isdirty so the save button becomes enabled
                    _cfg.DataBinder.IsDirty = True

                    'refresh the invoice settings controls. db binder does not impliment IsDirty easily  
                    InvoiceSettings_RefreshControlPermissions(UserInteractionType.ItemSelectedValueChanged, Nothing)

                End With

            Catch dex As ScreenDataException
                ' The method-name argument here must match this handler for the recorded error to
                ' point to the right place.
                _cfg.SetAbortAndClose(dex,
                               dex.Message,
                               dex.ParameterText,
                               dex.UserErrorMessage,
                               Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", "IsPORefReqCheckBox_ToggleStateChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Client\Client.Details\BusinessLogic.vb", "IsPORefReqCheckBox_ToggleStateChanged")

            Finally
                ' This is the same Finally check as in every handler: an abort state on _cfg sends
                ' the screen to ScreenCriticalError.
                If _cfg.IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

#End Region

    End Class

End Namespace
