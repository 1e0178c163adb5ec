' Business logic for the sales order add/edit dialog: it turns keystrokes and field changes into
' derived field values, reloads dependent lookups, checks required fields and sets the save and
' cancel buttons' permissions. All state is reached through the shared configuration (fields, data
' binder, dialog form), plus a state snapshot rebuilt by RefreshState. Field-change handlers set
' derived flags first, then call the flag handlers, RefreshState and
' Main_RefreshControlPermissions, which reads Main_IsValid, so derived values must be in place
' before permissions are worked out. The event handlers and RefreshState turn any exception into
' an abort-and-close request and escalate it in their Finally blocks. Saving runs pre-save, save,
' totals recalculation and then an optional screen refresh.
Imports RalnoRo.WinForms.Forms
Imports GALROREN.Common
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Settings

Namespace SalesOrder_Add.Editor

    ''' <summary>
    ''' Holds no data of its own apart from the state snapshot and one flag; every field value is
    ''' read from and written to the shared configuration's Fields.
    ''' </summary>
    Public Class BusinessLogic

#Region " State "

        ''' <summary>
        ''' Shared screen configuration; every method goes through it for fields, the data binder,
        ''' the dialog form and the abort-and-close flag.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Written only by RefreshState, from GetState, so it reflects the fields as they were at
        ''' the last refresh, not as they are now.
        ''' </summary>
        Private _currentState As State
        ''' <summary>
        ''' Starts False; Main_RefreshControlPermissions always computes True, so the first call
        ''' sets this to True and later calls leave it unchanged.
        ''' </summary>
        Private _lastMainIsModalUsable As Boolean

        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

#End Region

#Region " Event Triggers "

        ' These convenience methods do not need to be implemented but provide a shortcut entry point
        ' to aid code navigation.

        Public Sub KeyDown(e As KeyEventArgs)

            ' Each shortcut branch ends with Exit Sub; the Finally block still runs on those
            ' exits, so an abort raised inside a shortcut is still escalated.
            Try

                With _cfg

                    ' F7 and F8 move focus from the active control in opposite directions,
                    ' differing only in the Boolean passed.
                    If e.KeyCode = Keys.F7 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                        Exit Sub
                    ElseIf e.KeyCode = Keys.F8 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                        Exit Sub
                    ElseIf e.KeyCode = Keys.F12 Then
                        ' F12 and F11 only highlight their buttons; the Alt shortcuts below are
                        ' the ones that act.
                        _cfg.Fields.MainSaveButton.Highlight()
                        Exit Sub
                    ElseIf e.Alt And e.KeyCode = Keys.S Then
                        ' Saving by shortcut is allowed only while the save button is editable,
                        ' the same permission Main_RefreshControlPermissions sets from
                        ' Main_IsValid.
                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Edit Then
                            .Fields.MainSaveButton.Select()
                            ' Sender and event args are passed as Nothing because the click
                            ' handler never reads them.
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub
                    ElseIf e.KeyCode = Keys.F11 Then
                        _cfg.Fields.MainCancelButton.Highlight()
                        Exit Sub
                    ElseIf e.Alt And e.KeyCode = Keys.C Then
                        ' CancelButton_Click performs no permission check of its own, so this test
                        ' is the only gate on the Alt+C path.
                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Edit Then
                            .Fields.MainCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub
                    End If

                End With

            Catch ex As Structures.ScreenDataException
                'Views cannot read data, will notify of an exception and close the view.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                'Views cannot read data, will notify of an exception and close the view.
                _cfg.SetAbortAndClose(ex)

            Finally

                ' Runs after both the normal path and the catch blocks, so a failure recorded by
                ' SetAbortAndClose is reported to the main form once, here.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        Public Sub ConsignmentClientID_TextChanged(sender As System.Object, e As System.EventArgs)

            Try

                With _cfg.Fields

                    ' The previously chosen invoice group belonged to the old client, so it is
                    ' cleared before the list is reloaded or disabled.
                    .ClientInvoiceGroupIDComboBox.SelectedValue = Nothing

                    If .ConsignmentClientID.HasValue Then
                        ' The invoice group combo can be edited only while a consignment client is
                        ' set; with no client it becomes read-only below.
                        .ClientInvoiceGroupIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Edit

                        ' The second argument is True only when SalesOrderID is empty, that is,
                        ' when the dialog is adding rather than editing; the result is cached for
                        ' the combo.
                        SCREENDATA.ClientInvoiceGroupIDComboBox_CACHEITEM = GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceGroup.Get(.ConsignmentClientID, Not .SalesOrderID.HasValue)
                        If Not SCREENDATA.ClientInvoiceGroupIDComboBox_CACHEITEM.Success Then
                            ' A failed lookup is thrown as ScreenDataException so the catch below
                            ' aborts and closes the screen with the lookup's messages.
                            Throw New Structures.ScreenDataException(SCREENDATA.ClientInvoiceGroupIDComboBox_CACHEITEM, False, False)
                        End If

                        ' Event suppression is raised just for Initialize and lowered straight
                        ' after, so only the list load itself runs suppressed.
                        WFSV.IsSuppressEvents = True
                        .ClientInvoiceGroupIDComboBox.Initialize(SCREENDATA.ClientInvoiceGroupIDComboBox_CACHEITEM.Data, Common.DAL.Silos.ClientInvoiceGroup.Fields.CLIENTINVOICEGROUPID, Common.DAL.Silos.ClientInvoiceGroup.Fields.CLIENTINVOICEGROUPNAME)
                        WFSV.IsSuppressEvents = False
                    Else
                        .ClientInvoiceGroupIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
                    End If

                    If .ConsignmentClientID.HasValue Then
                        ' The client name display is refetched on every client change and cleared
                        ' when the client is removed.
                        .ConsignmentClientNameTextBox.Value = GALROREN.Common.Helpers.APSV.DataLayer.Client.Get(.ConsignmentClientID).GetSingleValue(Of String)(Common.DAL.Silos.Client.Fields.CLIENTNAME, True)
                    Else
                        .ConsignmentClientNameTextBox.Value = Nothing
                    End If

                End With

            Catch ex As Structures.ScreenDataException
                'Views cannot read data, will notify of an exception and close the view.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                'Views cannot read data, will notify of an exception and close the view.
                _cfg.SetAbortAndClose(ex)

            Finally

                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        Public Sub SalesOrderTypeID_TextChanged(sender As System.Object, e As System.EventArgs)

            Try

                With _cfg.Fields

                    ' Each paired If covers both outcomes, so these six fields are reset on every
                    ' type change, set or cleared: for example, switching from one type to another
                    ' empties LocationID and sets IsChargeable to False.
                    If Not .SalesOrderTypeID.HasValue Then
                        .CollectionAddressID = Nothing
                    End If
                    If .SalesOrderTypeID.HasValue Then
                        .CollectionAddressID = Nothing
                    End If
                    If Not .SalesOrderTypeID.HasValue Then
                        .ExpectedPalletCount = Nothing
                    End If
                    If .SalesOrderTypeID.HasValue Then
                        .ExpectedPalletCount = Nothing
                    End If
                    If Not .SalesOrderTypeID.HasValue Then
                        .IsChargeable = False
                    End If
                    If .SalesOrderTypeID.HasValue Then
                        .IsChargeable = False
                    End If
                    If Not .SalesOrderTypeID.HasValue Then
                        .LocationID = Nothing
                    End If
                    If .SalesOrderTypeID.HasValue Then
                        .LocationID = Nothing
                    End If
                    If Not .SalesOrderTypeID.HasValue Then
                        .OriginatorClientID = Nothing
                    End If
                    If .SalesOrderTypeID.HasValue Then
                        .OriginatorClientID = Nothing
                    End If
                    If Not .SalesOrderTypeID.HasValue Then
                        .RepatriatedFromClientID = Nothing
                    End If
                    If .SalesOrderTypeID.HasValue Then
                        .RepatriatedFromClientID = Nothing
                    End If


                    ' IsIncoming comes from the chosen type's record; with no type it is False,
                    ' which lifts the location and originator requirements in Main_IsValid.
                    If .SalesOrderTypeID.HasValue Then
                        .IsIncoming = GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderType.Get(.SalesOrderTypeID, False).GetSingleValue(Of Boolean)(Common.DAL.Silos.SalesOrderType.Fields.ISINCOMING, True)
                    Else
                        .IsIncoming = False
                    End If
                    ' Called directly so that any IsIncoming reaction runs right after the flag is
                    ' set; that handler's Try body is empty, so only its abort check runs.
                    IsIncoming_TextChanged(sender, e)

                    If .SalesOrderTypeID.HasValue Then
                        ' Each derived value calls SalesOrderType.Get again for the same ID, so a
                        ' single type change makes three lookups.
                        .IsRepatriationTransfer = GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderType.Get(.SalesOrderTypeID, False).GetSingleValue(Of Boolean)(Common.DAL.Silos.SalesOrderType.Fields.ISREPATRIATIONTRANSFER, True)
                    Else
                        .IsRepatriationTransfer = False
                    End If
                    ' IsRepatriationTransfer must be set before this call; Main_IsValid uses it to
                    ' require RepatriatedFromClientID.
                    IsRepatriationTransfer_TextChanged(sender, e)

                    If .SalesOrderTypeID.HasValue Then
                        .SalesOrderTypeName = GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderType.Get(.SalesOrderTypeID, False).GetSingleValue(Of String)(Common.DAL.Silos.SalesOrderType.Fields.SALESORDERTYPENAME, True)
                    Else
                        .SalesOrderTypeName = Nothing
                    End If


                End With

            Catch ex As Structures.ScreenDataException
                'Views cannot read data, will notify of an exception and close the view.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                'Views cannot read data, will notify of an exception and close the view.
                _cfg.SetAbortAndClose(ex)

            Finally

                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        Public Sub ClientInvoiceGroupTypeIDComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)

            Try

                With _cfg.Fields

                    If .ClientInvoiceGroupTypeIDComboBox.SelectedValue.HasValue Then
                        ' IsInvoiceGroup is read from the selected invoice group type; clearing
                        ' the type sets it False.
                        .IsInvoiceGroup = GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceGroupType.Get(.ClientInvoiceGroupTypeIDComboBox.SelectedValue, False).GetSingleValue(Of Boolean)(Common.DAL.Silos.ClientInvoiceGroupType.Fields.ISINVOICEGROUP, True)
                    Else
                        .IsInvoiceGroup = False
                    End If

                    ' Applies the caption change and RefreshState before permissions are
                    ' recomputed, so the combo's read-only state matches the new flag.
                    IsInvoiceGroup_TextChanged(sender, e)

                    ' Changing the group type counts as an unsaved edit.
                    _cfg.DataBinder.IsDirty = True

                    ' Must run after IsInvoiceGroup is updated: for a type whose ISINVOICEGROUP is
                    ' True and no group selected, Main_IsValid returns False and the save button
                    ' is disabled.
                    Main_RefreshControlPermissions(Nothing)

                End With

            Catch ex As Structures.ScreenDataException
                'Views cannot read data, will notify of an exception and close the view.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                'Views cannot read data, will notify of an exception and close the view.
                _cfg.SetAbortAndClose(ex)

            Finally

                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        ''' <summary>
        ''' The Try body is empty, so calling this only repeats the abort check;
        ''' SalesOrderTypeID_TextChanged calls it after updating IsIncoming.
        ''' </summary>
        Public Sub IsIncoming_TextChanged(sender As System.Object, e As System.EventArgs)

            Try

            Catch ex As Structures.ScreenDataException
                'Views cannot read data, will notify of an exception and close the view.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                'Views cannot read data, will notify of an exception and close the view.
                _cfg.SetAbortAndClose(ex)

            Finally

                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        ''' <summary>
        ''' The caption's asterisk marks the invoice group as required, matching the conditional
        ''' rule in Main_IsValid.
        ''' </summary>
        Public Sub IsInvoiceGroup_TextChanged(sender As System.Object, e As System.EventArgs)

            ' Refresh state to ensure dependencies are correctly applied.

            Try

                With _cfg.Fields

                    If .IsInvoiceGroup Then
                        .ClientInvoiceGroupIDComboBox_Label.Caption = "Invoice Group: *"
                    Else
                        .ClientInvoiceGroupIDComboBox_Label.Caption = "Invoice Group: "
                    End If
                    RefreshState()

                End With

            Catch ex As Structures.ScreenDataException
                'Views cannot read data, will notify of an exception and close the view.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                'Views cannot read data, will notify of an exception and close the view.
                _cfg.SetAbortAndClose(ex)

            Finally

                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        ''' <summary>
        ''' Like IsIncoming_TextChanged, the Try body is empty and a call only performs the abort
        ''' check.
        ''' </summary>
        Public Sub IsRepatriationTransfer_TextChanged(sender As System.Object, e As System.EventArgs)

            Try

            Catch ex As Structures.ScreenDataException
                'Views cannot read data, will notify of an exception and close the view.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                'Views cannot read data, will notify of an exception and close the view.
                _cfg.SetAbortAndClose(ex)

            Finally

                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        ''' <summary>
        ''' Picking an invoice group marks the form dirty and can satisfy the invoice-group
        ''' requirement, so permissions are recomputed.
        ''' </summary>
        Public Sub ClientInvoiceGroupIDComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)

            Try

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(Nothing)

                End With

            Catch ex As Structures.ScreenDataException
                'Views cannot read data, will notify of an exception and close the view.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                'Views cannot read data, will notify of an exception and close the view.
                _cfg.SetAbortAndClose(ex)

            Finally

                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

        ''' <summary>
        ''' isModalUsable starts True and nothing here sets it False, so in practice the save
        ''' button's modal permission follows Main_IsValid alone and the cancel caption is always
        ''' set to "&amp;Cancel".
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)

            With _cfg.Fields

                Dim isModalUsable As Boolean = True
                Dim isModalValid As Boolean = True

                ' Validation runs on every call, so each caller gets an up-to-date save permission
                ' without checking fields itself.
                If Not Main_IsValid() Then
                    isModalValid = False
                End If


                If _lastMainIsModalUsable <> isModalUsable Then
                    _lastMainIsModalUsable = isModalUsable
                End If


                If isModalUsable AndAlso isModalValid Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Edit
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                If Not isModalUsable Then
                    .MainCancelButton.ResetCaption()
                Else
                    .MainCancelButton.Caption = "&Cancel"
                End If

                ' Cancel stays available whatever the validity, so the user can always leave the
                ' dialog.
                .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Edit

            End With

        End Sub

        ''' <summary>
        ''' Every rule is checked even after one fails; the result is False if any unconditional
        ''' field is missing or any flag-driven requirement is unmet. For example, IsIncoming True
        ''' with LocationID set but OriginatorClientID empty returns False.
        ''' </summary>
        Public Function Main_IsValid() As Boolean

            Dim isValid As Boolean = True

            With _cfg.Fields

                ' FIELDS
                If Not .ConsignmentClientID.HasValue Then isValid = False
                ' LOOKUP TBCONDITIONALREQUIRED
                If .IsIncoming AndAlso Not .LocationID.HasValue Then isValid = False
                ' LOOKUP TBCONDITIONALREQUIRED
                If .IsIncoming AndAlso Not .OriginatorClientID.HasValue Then isValid = False
                ' LOOKUP TBCONDITIONALREQUIRED
                If .IsRepatriationTransfer AndAlso Not .RepatriatedFromClientID.HasValue Then isValid = False
                ' FIELDS
                If Not .SalesOrderTypeID.HasValue Then isValid = False
                ' FIELDS
                If Not .ClientInvoiceGroupTypeIDComboBox.SelectedValue.HasValue Then isValid = False
                ' LOOKUP TBCONDITIONALREQUIRED
                If .IsInvoiceGroup AndAlso Not .ClientInvoiceGroupIDComboBox.SelectedValue.HasValue Then isValid = False

            End With

            Return isValid

        End Function

#End Region

#Region " State "

        ''' <summary>
        ''' Built fresh from current field values; IsNotInvoiceGroup compares IsInvoiceGroup against
        ''' False with GeneralHelpers.ExactMatch, and RefreshState uses it to lock the invoice group
        ''' combo.
        ''' </summary>
        Protected Function GetState() As State

            With _cfg.Fields
                ' Add and Edit are always opposites, and both depend only on whether
                ' SalesOrderID has a value.
                Return New State(Add:=Not .SalesOrderID.HasValue, Edit:=.SalesOrderID.HasValue, IsNotInvoiceGroup:=GeneralHelpers.ExactMatch(.IsInvoiceGroup, False))
            End With

        End Function


        ''' <summary>
        ''' Order matters: take a new snapshot, reset both controls' permissions, apply state rules,
        ''' then apply the combined permission to each control.
        ''' </summary>
        Public Sub RefreshState()

            Try

                With _cfg.Fields

                    'get all the dependency permissionTypes
                    _currentState = GetState()

                    ' First reset the control's permissions
                    .MainSaveButton.ControlPermissions.ResetState()
                    ' Resetting first means a ReadOnly applied while the type was not an invoice
                    ' group is removed once IsInvoiceGroup turns True.
                    .ClientInvoiceGroupIDComboBox.ControlPermissions.ResetState()

                    ' STATE PERMISSIONS
                    If _currentState.IsNotInvoiceGroup Then
                        ' When the group type is not an invoice group the group combo is locked,
                        ' and Main_IsValid does not require a group in that case.
                        .ClientInvoiceGroupIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                    End If

                    ' Now apply this change back to the control
                    .ClientInvoiceGroupIDComboBox.ControlPermissions.ApplyPermissionType()
                    ' The save button is reset and reapplied with no state rule of its own, so its
                    ' modal permission from Main_RefreshControlPermissions decides its final
                    ' state.
                    .MainSaveButton.ControlPermissions.ApplyPermissionType()

                End With

            Catch ex As Structures.ScreenDataException
                'Views cannot read data, will notify of an exception and close the view.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                'Views cannot read data, will notify of an exception and close the view.
                _cfg.SetAbortAndClose(ex)

            Finally

                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

#End Region

#Region " Custom Button Click Events "

#Region "   Save Button (Main)"

        ''' <summary>
        ''' Flow: permission gate, pre-save, save, optional dialog result, totals, then an optional
        ''' reset; any early exit leaves the form untouched.
        ''' </summary>
        Public Sub MainSaveButton_Click(sender As System.Object, e As System.EventArgs)

            ' Nothing in this method sets preActionsCompleted to False, so the later combined
            ' checks depend only on the save result.
            Dim preActionsCompleted As Boolean = True
            Dim doCalcTotals As Boolean = False

            ' Repeats the permission test so a direct call, such as from the Alt+S shortcut,
            ' cannot save while the button is not editable.
            If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Edit Then Exit Sub

            ' A False pre-save result stops the save entirely, with no totals run and no refresh.
            If Not _cfg.DataBinder.Main_PreSave() Then Exit Sub

            Dim postActionsCompleted = _cfg.DataBinder.Main_Save()

            If postActionsCompleted Then doCalcTotals = True

            If postActionsCompleted And preActionsCompleted Then
                If _cfg.IsCloseOnSave Then
                    ' With close-on-save, setting DialogResult to OK is what ends the dialog;
                    ' nothing else here closes it.
                    _cfg.DialogForm.DialogResult = DialogResult.OK
                End If
            End If

            ' Totals run only after Main_Save succeeds, and before the refresh
            ' below, because SalesOrder_CalcTotals reads SalesOrderID from the fields and returns
            ' False without it.
            If doCalcTotals Then
                ' The Boolean result is not used here; any failure has already been shown in a
                ' message box by SalesOrder_CalcTotals.
                _cfg.BusinessLogic.SalesOrder_CalcTotals()
            End If

            'Handle resetOnSave
            'No handling necessary if closeOnSave is lit and we could not save.
            If postActionsCompleted And preActionsCompleted Then
                ' The screen is reloaded when reset-on-save is set or when the dialog stays open:
                ' IsCloseOnSave False always reloads, while IsCloseOnSave True with IsResetOnSave
                ' False skips the reload and lets the dialog close.
                If _cfg.IsResetOnSave OrElse Not _cfg.IsCloseOnSave Then
                    ' Clearing IsInitialised before Refresh makes the refresh treat the screen as
                    ' a fresh load.
                    _cfg.IsInitialised = False
                    _cfg.Refresh()
                End If
            End If

        End Sub

#End Region

#Region "   Cancel Button (Main)"

        ''' <summary>
        ''' Cancel discards without any dirty check: the result is set to Cancel and the form is
        ''' closed straight away.
        ''' </summary>
        Public Sub CancelButton_Click(sender As System.Object, e As System.EventArgs)

            With _cfg.Fields
                _cfg.DialogForm.DialogResult = DialogResult.Cancel
                _cfg.DialogForm.Close()
            End With

        End Sub

#End Region


#End Region

        ''' <summary>
        ''' Returns True only when SalesOrderID is set and the totals procedure succeeds; each
        ''' failure shows a message to the user before False is returned.
        ''' </summary>
        Friend Function SalesOrder_CalcTotals() As Boolean

            With _cfg.Fields

                If Not .SalesOrderID.HasValue Then
                    ' Reached when totals are asked for before the order has an ID, for example if
                    ' a save did not produce one.
                    MessageBoxHelper.ShowOK("SalesOrderID Is Nothing", False)
                    Return False
                End If

                Dim result As GALROREN.Common.DAL.Framework.ProcResult
                Dim success As Boolean = True

                ' Only the order ID is supplied; the remaining arguments are passed as Nothing or
                ' False.
                result = GALROREN.Common.Helpers.APSV.DataLayer.SalesOrder_CalcTotals.Execute(.SalesOrderID, Nothing, Nothing, Nothing, False, Nothing)
                If Not result.Success Then
                    success = False
                    ' Validation failures are shown but not logged; other procedure failures are
                    ' also logged through the main form.
                    If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                    MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
                End If

                Return success

            End With

        End Function

    End Class

End Namespace
