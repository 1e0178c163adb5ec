' Drives user interaction for an editor dialog that adds invoices for one client's invoice group.
' It covers shortcut keys, the two combo box change handlers, validation, save and cancel.
' Choosing a client clears and reloads the group list, marks the data dirty and recomputes which
' buttons are usable. Main_RefreshControlPermissions is the one place that enables Save, and only
' when Main_IsValid sees both selections. Saving passes the real work to CustomMethods.Main_Save,
' then closes or refreshes the screen according to the configuration's save flags. Failures in the
' handlers set the configuration's abort flag, which the Finally blocks pass on to MainForm.
Imports GALROREN.Common
Imports RalnoRo.WinForms.Constants

Namespace ClientInvoice_ClientInvoiceGroup.Editor
' ReSharper disable RedundantNameQualifier
' ReSharper disable RedundantThisQualifier
Public Class BusinessLogic

    ' Regular BusinessLogic - Overwritten each time

    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Keeps the configuration that owns this screen's fields, data binder and custom methods;
    ''' every handler below reaches the other parts through it.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub

#Region "Key Down"

    ''' <summary>
    ''' Called from Configuration.KeyDown for each key the screen receives; each shortcut acts and
    ''' returns at once, so only one shortcut is handled per key press.
    ''' </summary>
    Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)

        Try
            With Me._cfg

                ' F7 moves focus to the previous tab stop and F8 to the next, through
                ' Configuration.SelectNextControl, which wraps around at the ends.
                If e.KeyCode = Keys.F7 Then
                    _cfg.SelectNextControl(CType(_cfg.Screen.ActiveControl, System.Windows.Forms.Control), False)
                    Exit Sub
                End If

                If e.KeyCode = Keys.F8 Then
                    _cfg.SelectNextControl(CType(_cfg.Screen.ActiveControl, System.Windows.Forms.Control), True)
                    Exit Sub
                End If

                ' F12 and F11 only highlight the Save or Cancel button; they do not press it.
                If e.KeyCode = Keys.F12 Then
                    _cfg.Fields.MainSaveButton.Highlight()
                    Exit Sub
                End If

                ' Alt+S presses Save only while the button's current permission is Edit, for
                ' example after both combo boxes are set and the data is dirty; otherwise the key
                ' press is swallowed with no effect.
                If e.Alt And e.KeyCode = Keys.S Then
                    If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit Then
                        .Fields.MainSaveButton.Select()
                        .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                    End If
                    Exit Sub
                End If

                If e.KeyCode = Keys.F11 Then
                    _cfg.Fields.MainCancelButton.Highlight()
                    Exit Sub
                End If

                ' Alt+C runs the same close path as clicking Cancel, under the same Edit
                ' permission check.
                If e.Alt And e.KeyCode = Keys.C Then
                    If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit Then
                        .Fields.MainCancelButton.Select()
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                    Exit Sub
                End If

            End With

        Catch ex As Structures.ScreenDataException

            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception

            _cfg.SetAbortAndClose(ex)

        Finally
            ' Reports whenever the shared abort flag is set, whether one of the catches above set
            ' it or it was already set before this key press.
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

#End Region 'Key Down

#Region "User Selection Changes"

    ''' <summary>
    ''' Runs when the client selection changes; the group list depends on the client, so it is
    ''' always cleared and then rebuilt for the new client or locked.
    ''' </summary>
    Public Sub ClientIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

        Try
            With _cfg.Fields

                ' Nullify - Trigger change event

                .ClientInvoiceGroupIDComboBox.SelectedValue = Nothing

                ' With a client chosen, the group combo becomes editable and its rows are loaded
                ' for that client into the shared screen cache, where ShowScreen later clears
                ' them.
                If Not .ClientIDComboBox.SelectedValue Is Nothing Then
                    .ClientInvoiceGroupIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit
                    SCREENDATA.ClientInvoiceGroupIDComboBox_CACHEITEM = GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceGroup.Get(.ClientIDComboBox.SelectedValue,
                                                                                                                          False)

                    ' A failed load is raised as a ScreenDataException so the catch below can
                    ' abort the screen with the user message it carries.
                    If Not SCREENDATA.ClientInvoiceGroupIDComboBox_CACHEITEM.Success Then

                        Throw New Structures.ScreenDataException(SCREENDATA.ClientInvoiceGroupIDComboBox_CACHEITEM, False, False)

                    End If

                    ' Events are suppressed while the group combo is refilled, so loading the new
                    ' rows is not handled as a user selection.
                    RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
                    .ClientInvoiceGroupIDComboBox.Initialize(SCREENDATA.ClientInvoiceGroupIDComboBox_CACHEITEM.Data,
                                                      Common.DAL.Silos.ClientInvoiceGroup.Fields.CLIENTINVOICEGROUPID,
                                                      Common.DAL.Silos.ClientInvoiceGroup.Fields.CLIENTINVOICEGROUPNAME)
                    RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
                Else
                    ' With no client, the group combo is set to read-only, so a group cannot be
                    ' picked without a client.
                    .ClientInvoiceGroupIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Read
                End If

                ' Any client change counts as an edit, even when the client is cleared, so Save
                ' and Cancel are re-evaluated at once.
                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(UserInteractionType.UserSelection, Nothing)

            End With

        Catch ex As Structures.ScreenDataException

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
    ''' A group change only marks the data dirty and re-evaluates Save; the group value itself is
    ''' read later by Main_Save.
    ''' </summary>
    Public Sub ClientInvoiceGroupIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

        Try
            With _cfg.Fields

                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(UserInteractionType.UserSelection, Nothing)

            End With

        Catch ex As Structures.ScreenDataException

            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception

            _cfg.SetAbortAndClose(ex)

        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

#End Region 'User Selection Change

#Region "Main"

    ''' <summary>
    ''' Recomputes button states from the binder's dirty flag and Main_IsValid;
    ''' Configuration.Refresh also calls it each time the screen is shown.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(ByVal interactionType As UserInteractionType,
                                              Optional ByVal gridName As String = Nothing)

        ' Static, so the value lasts across calls on this instance for as long as it lives.
        Static _isDirtyLast As Boolean

        With _cfg.Fields

            Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
            Dim isValid As Boolean = True

            If Not Main_IsValid() Then
                isValid = False
            End If

            ' This must be before isInvalid Checks
            If Not isDirty = _isDirtyLast Then
                _isDirtyLast = isDirty
            End If

            ' SAVE BUTTON

            If isDirty AndAlso isValid Then
                ' Save is enabled only when there are edits and both selections exist. For
                ' example, client chosen but no group gives isValid False, so Save is disabled.
                .MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit
            Else
                .MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
            End If

            ' CANCEL BUTTON

            If Not isDirty Then
                ' A clean screen shows the button's default caption; once dirty it reads
                ' "&Cancel", where the ampersand makes Alt+C its access key.
                .MainCancelButton.ResetCaption()
            Else
                .MainCancelButton.Caption = "&Cancel"
            End If

            ' Cancel stays usable in every state, so the dialog can always be left.
            .MainCancelButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit

        End With

    End Sub

    ''' <summary>
    ''' Valid only when both the client and the invoice group combo boxes have a selected value; the
    ''' client is checked first.
    ''' </summary>
    Public Function Main_IsValid() As Boolean

        With _cfg.Fields

            If Not .ClientIDComboBox.SelectedValue IsNot Nothing Then
                Return False
            End If

            If Not .ClientInvoiceGroupIDComboBox.SelectedValue IsNot Nothing Then
                Return False
            End If

            Return True
        End With

    End Function

    Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim success As Boolean = True
        Dim approved As Boolean = True


        ' The permission is checked again here because Alt+S and the Controller's Click handler
        ' both reach this method.
        If Me._cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit Then

            ' DataBinder.Main_PreSave can stop the save before any data work; in that case nothing
            ' else happens.
            If Me._cfg.DataBinder.Main_PreSave() Then

                Try

                    ' The result is stored on the configuration so other parts can read the
                    ' outcome of the last save.
                    Me._cfg.CustomMethodResult = Me._cfg.CustomMethods.Main_Save()

                    If Me._cfg.CustomMethodResult.HasMessage Then
                        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(Me._cfg.CustomMethodResult.UserMessage)
                    End If

                    success = Me._cfg.CustomMethodResult.Success

                Catch ex As Exception
                    ' An exception from the save is logged and the method exits, so the dialog
                    ' stays open and is neither closed nor refreshed.
                    MainForm.LogCustomMethodException(ex)
                    Exit Sub
                End Try

                If success And approved Then

                    ' With the defaults (close True, reset False), a successful save only sets
                    ' DialogResult to OK; the refresh branch runs only when closing is turned off.
                    If Me._cfg.IsCloseOnSave Then

                        Me._cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.OK

                    ElseIf Not Me._cfg.IsResetOnSave Then

                        ' If not Reseting then force a Screen Refresh

                        Me._cfg.IsInitialised = False
                        ' Clearing IsInitialised makes Refresh reload every control instead of
                        ' only reloading when the data is dirty.
                        Me._cfg.Refresh()

                    End If

                End If

                ' The reset refresh is checked separately, so it also runs when IsCloseOnSave is
                ' True.
                If success And approved Then
                    If Me._cfg.IsResetOnSave Then
                        ' If Reseting Always force a screen refresh
                        Me._cfg.IsInitialised = False
                        Me._cfg.Refresh()
                    End If
                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Closes with Cancel at once, with no check for unsaved edits.
    ''' </summary>
    Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)

        With Me._cfg.Fields

            Me._cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.Cancel
            Me._cfg.DialogForm.Close()

        End With

    End Sub

#End Region 'Main

End Class
End Namespace
