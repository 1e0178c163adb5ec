' Drives an editor dialog for one client invoice credit line by reacting to its field events,
' deriving a record state and handling save and cancel. Every method reaches the screen only
' through the configuration object passed to the constructor, which holds the fields, data binder,
' dialog and flags. Field edits mark the binder dirty and call Main_RefreshControlPermissions,
' which asks Main_IsValid whether the save button may be enabled. RefreshState turns the loaded
' field values into a State through GetState and disables inputs from it, so it has to run after
' the fields are filled. A successful save reloads or closes the screen and then runs PostSave to
' recalculate the invoice totals.
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Helpers.GeneralHelpers
Imports GALROREN.Common.Structures

Namespace ClientInvoiceCreditLine.Editor

Public Class BusinessLogic

#Region " Declarations "

    ''' <summary>
    ''' Set once in the constructor and never replaced, so each handler works on the same screen
    ''' configuration.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Written only by RefreshState, so CurrentState shows the field values as they were at the
    ''' last refresh, not their live values.
    ''' </summary>
    Private _currentState As State

    Friend ReadOnly Property CurrentState() As State
        Get
            Return _currentState
        End Get
    End Property

#End Region

#Region " Constructor and Finalize "

    Public Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub

#End Region

#Region " IMEV3 Methods "

    ''' <summary>
    ''' F7 and F8 move focus between controls in opposite directions, and F12 and F11 only highlight
    ''' the save and cancel buttons. Alt+S and Alt+C actually run the click handlers, but only while
    ''' that button's current permission is Editable, so a shortcut cannot save while the save
    ''' button is suppressed.
    ''' </summary>
    Public Sub KeyDown(ByVal e As KeyEventArgs)

        Try
            With _cfg


                ' Because the tests form one ElseIf chain, a key press triggers at most one
                ' action.
                If e.KeyCode = Keys.F7 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)

                ElseIf e.KeyCode = Keys.F8 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)

                ElseIf e.KeyCode = Keys.F12 Then
                    _cfg.Fields.MainSaveButton.Highlight()

                ElseIf e.Alt And e.KeyCode = Keys.S Then
                    If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable Then
                        _cfg.Fields.MainSaveButton.Select()
                        ' Passing Nothing for sender and e is harmless because neither click
                        ' handler reads them. Any exception from the save escapes that handler and
                        ' is caught by the Try here.
                        _cfg.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                    End If


                ElseIf e.KeyCode = Keys.F11 Then
                    _cfg.Fields.MainCancelButton.Highlight()

                ElseIf e.Alt And e.KeyCode = Keys.C Then
                    If _cfg.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable Then
                        _cfg.Fields.MainCancelButton.Select()
                        _cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If


                End If

            End With
        Catch ex As ScreenDataException
            ' Screen data failures pass their own message, parameter text and user message, while
            ' general exceptions below pass Nothing for all three.
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientInvoiceCreditLine\ClientInvoiceCreditLine.Editor\BusinessLogic.vb", "KeyDown")

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientInvoiceCreditLine\ClientInvoiceCreditLine.Editor\BusinessLogic.vb", "KeyDown")

        Finally
            ' Finally runs on every path, and escalates to the main form only when the abort flag
            ' is set, whether here or earlier.
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try

    End Sub

#End Region

#Region " Main Screen "

    ''' <summary>
    ''' Clears the related summary line selection first, so a line belonging to a previously chosen
    ''' invoice cannot stay selected. The combo's list and the IsManual flag are then reloaded from
    ''' the new invoice. This handler neither marks the binder dirty nor refreshes permissions.
    ''' </summary>
    Public Sub ClientInvoiceID_TextChanged(sender As Object, e As System.EventArgs)

        Try

            With _cfg.Fields
                .RelatedClientInvoiceSummaryLineIDComboBox.SelectedValue = Nothing
                If .ClientInvoiceID.HasValue Then
                    .RelatedClientInvoiceSummaryLineIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Editable

                    ' Loads the summary lines for this invoice, and turns an unsuccessful fetch
                    ' into a ScreenDataException so the catch below aborts the screen.
                    SCREENDATA.RelatedClientInvoiceSummaryLineIDComboBox_CACHEITEM = APSV.DataLayer.ClientInvoiceSummaryLine_SimpleList.Get(.ClientInvoiceID)
                    If Not SCREENDATA.RelatedClientInvoiceSummaryLineIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.RelatedClientInvoiceSummaryLineIDComboBox_CACHEITEM, False, False)

                    ' Events are suppressed while Initialize fills the combo, so its
                    ' SelectedValueChanged handler is kept from marking the form dirty during
                    ' loading.
                    WFSV.IsSuppressEvents = True
                    .RelatedClientInvoiceSummaryLineIDComboBox.Initialize(SCREENDATA.RelatedClientInvoiceSummaryLineIDComboBox_CACHEITEM.Data, Silos.ClientInvoiceSummaryLine_SimpleList.Fields.CLIENTINVOICESUMMARYLINEID, Silos.ClientInvoiceSummaryLine_SimpleList.Fields.CLIENTINVOICESUMMARYLINETEXT)
                    WFSV.IsSuppressEvents = False
                Else
                    ' With no invoice there is no list to choose from, so the combo is disabled
                    ' through its dependency permission.
                    .RelatedClientInvoiceSummaryLineIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Disabled
                End If

                If .ClientInvoiceID.HasValue Then
                    ' IsManual comes from the invoice record's ISMANUAL field. GetState reads this
                    ' flag, so it only affects control permissions once RefreshState runs again.
                    .IsManual = APSV.DataLayer.ClientInvoice.Get(.ClientInvoiceID).GetSingleValue(Of Boolean)(Silos.ClientInvoice.Fields.ISMANUAL, True)
                Else
                    .IsManual = False
                End If
            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientInvoiceCreditLine\ClientInvoiceCreditLine.Editor\BusinessLogic.vb", "ClientInvoiceID_TextChanged")

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientInvoiceCreditLine\ClientInvoiceCreditLine.Editor\BusinessLogic.vb", "ClientInvoiceID_TextChanged")

        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Looks up whether the chosen line type needs an NCR reference. It then updates the label,
    ''' marks the form dirty and recomputes the buttons. IsNCRRefReq has to be set before
    ''' Main_RefreshControlPermissions, because Main_IsValid reads it to decide whether
    ''' NCRRefTextBox may be empty.
    ''' </summary>
    Public Sub DebitCreditInvoiceLineTypeIDComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)

        Try
            With _cfg.Fields
                If .DebitCreditInvoiceLineTypeIDComboBox.SelectedValue.HasValue Then
                    .IsNCRRefReq = APSV.DataLayer.DebitCreditInvoiceLineType_SimpleList.Get(.DebitCreditInvoiceLineTypeIDComboBox.SelectedValue, False, False).GetSingleValue(Of Boolean)(Silos.DebitCreditInvoiceLineType_SimpleList.Fields.ISNCRREFREQ, True)
                Else
                    .IsNCRRefReq = False
                End If
                ' Called directly so the label's required marker follows the new flag at once.
                IsNCRRefReq_TextChanged(sender, e)

                _cfg.DataBinder.IsDirty = True

                Me.Main_RefreshControlPermissions(UserInteractionType.NonSpecific)
            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientInvoiceCreditLine\ClientInvoiceCreditLine.Editor\BusinessLogic.vb", "DebitCreditInvoiceLineTypeIDComboBox_SelectedValueChanged")

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientInvoiceCreditLine\ClientInvoiceCreditLine.Editor\BusinessLogic.vb", "DebitCreditInvoiceLineTypeIDComboBox_SelectedValueChanged")

        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Any edit marks the binder dirty unconditionally, even when the text is typed back to its
    ''' original value. The save and cancel buttons are then re-evaluated. The price, quantity, NCR
    ''' and related line handlers below follow the same pattern.
    ''' </summary>
    Public Sub DescriptionTextBox_TextChanged(sender As System.Object, e As System.EventArgs)

        Try
            With _cfg.Fields

                _cfg.DataBinder.IsDirty = True

                Me.Main_RefreshControlPermissions(UserInteractionType.NonSpecific)

            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientInvoiceCreditLine\ClientInvoiceCreditLine.Editor\BusinessLogic.vb", "DescriptionTextBox_TextChanged")

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientInvoiceCreditLine\ClientInvoiceCreditLine.Editor\BusinessLogic.vb", "DescriptionTextBox_TextChanged")

        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Same dirty-and-refresh step as the description handler, so clearing the price immediately
    ''' suppresses save through Main_IsValid.
    ''' </summary>
    Public Sub ItemPriceTextBox_TextChanged(sender As System.Object, e As System.EventArgs)

        Try
            With _cfg.Fields

                _cfg.DataBinder.IsDirty = True

                Me.Main_RefreshControlPermissions(UserInteractionType.NonSpecific)
            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientInvoiceCreditLine\ClientInvoiceCreditLine.Editor\BusinessLogic.vb", "ItemPriceTextBox_TextChanged")

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientInvoiceCreditLine\ClientInvoiceCreditLine.Editor\BusinessLogic.vb", "ItemPriceTextBox_TextChanged")

        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern; an empty quantity makes Main_IsValid fail and suppresses save.
    ''' </summary>
    Public Sub ItemQtyTextBox_TextChanged(sender As System.Object, e As System.EventArgs)

        Try
            With _cfg.Fields

                _cfg.DataBinder.IsDirty = True

                Me.Main_RefreshControlPermissions(UserInteractionType.NonSpecific)
            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientInvoiceCreditLine\ClientInvoiceCreditLine.Editor\BusinessLogic.vb", "ItemQtyTextBox_TextChanged")

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientInvoiceCreditLine\ClientInvoiceCreditLine.Editor\BusinessLogic.vb", "ItemQtyTextBox_TextChanged")

        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern; an empty NCR reference only blocks saving while IsNCRRefReq is True.
    ''' </summary>
    Public Sub NCRRefTextBox_TextChanged(sender As System.Object, e As System.EventArgs)

        Try
            With _cfg.Fields

                _cfg.DataBinder.IsDirty = True

                Me.Main_RefreshControlPermissions(UserInteractionType.NonSpecific)
            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientInvoiceCreditLine\ClientInvoiceCreditLine.Editor\BusinessLogic.vb", "NCRRefTextBox_TextChanged")

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientInvoiceCreditLine\ClientInvoiceCreditLine.Editor\BusinessLogic.vb", "NCRRefTextBox_TextChanged")

        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Only changes the caption, appending an asterisk when the reference is required. The
    ''' requirement itself is enforced in Main_IsValid.
    ''' </summary>
    Public Sub IsNCRRefReq_TextChanged(sender As System.Object, e As System.EventArgs)

        Try
            With _cfg.Fields
                If .IsNCRRefReq = True Then
                    .NCRRefTextBox_Label.Caption = "NCR Ref No: *"
                Else
                    .NCRRefTextBox_Label.Caption = "NCR Ref No: "
                End If
            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientInvoiceCreditLine\ClientInvoiceCreditLine.Editor\BusinessLogic.vb", "IsNCRRefReq_TextChanged")

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientInvoiceCreditLine\ClientInvoiceCreditLine.Editor\BusinessLogic.vb", "IsNCRRefReq_TextChanged")

        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' The programmatic load in ClientInvoiceID_TextChanged sets WFSV.IsSuppressEvents around
    ''' Initialize, so this dirty marking is meant for the user's own choices.
    ''' </summary>
    Public Sub RelatedClientInvoiceSummaryLineIDComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)

        Try
            With _cfg.Fields

                _cfg.DataBinder.IsDirty = True

                Me.Main_RefreshControlPermissions(UserInteractionType.NonSpecific)
            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientInvoiceCreditLine\ClientInvoiceCreditLine.Editor\BusinessLogic.vb", "RelatedClientInvoiceSummaryLineIDComboBox_SelectedValueChanged")

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientInvoiceCreditLine\ClientInvoiceCreditLine.Editor\BusinessLogic.vb", "RelatedClientInvoiceSummaryLineIDComboBox_SelectedValueChanged")

        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub


    ''' <summary>
    ''' Holds the IsDirty value seen at the last call to Main_RefreshControlPermissions.
    ''' </summary>
    Private StateHasBeenDirty As Boolean

    ''' <summary>
    ''' Save becomes Editable only when the binder is dirty and Main_IsValid passes; otherwise it is
    ''' Supressed. Cancel stays Editable, with the caption "&amp;Cancel" while dirty and its default
    ''' caption otherwise. For example, with invoice, line type, description, price and quantity
    ''' filled and no NCR needed, an edit gives dirty True and valid True, so save is Editable.
    ''' Clearing the price makes its Value Nothing, so save becomes Supressed. These are modal
    ''' permissions, kept separate from the state permissions RefreshState sets.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)

        With _cfg.Fields

            ' Determine the state
            Dim IsDirty As Boolean = _cfg.DataBinder.IsDirty
            Dim IsValid As Boolean = True

            If Not Me.Main_IsValid() Then IsValid = False

            If IsDirty <> Me.StateHasBeenDirty Then
                Me.StateHasBeenDirty = IsDirty
            End If

            ' Handle dirty save and valid save buttons.
            If IsDirty AndAlso IsValid <> False Then
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
            Else
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Supressed
            End If

            ' Handle cancel/close button
            If Not IsDirty Then
                .MainCancelButton.ResetCaption()
            Else
                .MainCancelButton.Caption = "&Cancel"
            End If
            .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Editable

        End With
    End Sub



    ''' <summary>
    ''' Checks the required fields in a fixed order and returns False at the first missing one. It
    ''' tests only for Nothing, with no range check such as a positive price or quantity.
    ''' </summary>
    Public Function Main_IsValid() As Boolean


        With _cfg.Fields

            If Not .ClientInvoiceID.HasValue Then
                Return False
            ElseIf Not .DebitCreditInvoiceLineTypeIDComboBox.SelectedValue.HasValue Then
                Return False
            ElseIf .DescriptionTextBox.Value Is Nothing Then
                Return False
            ElseIf .ItemPriceTextBox.Value Is Nothing Then
                Return False
            ElseIf .ItemQtyTextBox.Value Is Nothing Then
                Return False
            ' The NCR reference is required only when the selected line type's lookup set
            ' IsNCRRefReq to True.
            ElseIf .IsNCRRefReq = True AndAlso .NCRRefTextBox.Value Is Nothing Then
                Return False
            Else
                Return True

            End If

        End With

    End Function

    ''' <summary>
    ''' Builds four flags: new (no credit line id), existing (has one), manual invoice, and a last
    ''' flag. The last flag is true only when ExactMatch reports IsFutureVersion matching False and
    ''' IsManual matching False.
    ''' </summary>
    Protected Function GetState() As State

        With _cfg.Fields


            Return New State(
                Not .ClientInvoiceCreditLineID.HasValue,
                .ClientInvoiceCreditLineID.HasValue,
                ExactMatch(.IsManual, True),
                ExactMatch(.IsFutureVersion, False) AndAlso ExactMatch(.IsManual, False))
        End With

    End Function

    ''' <summary>
    ''' Reset comes first so a disable left from an earlier state cannot linger, and Apply comes
    ''' last so each control picks up its final state permission. For example, an existing line on
    ''' an invoice where both flags match False disables the five inputs, the related combo and
    ''' save. On a manual invoice, only the related combo is disabled by state.
    ''' </summary>
    Public Sub RefreshState()

        Try
            With _cfg.Fields

                Me._currentState = Me.GetState()

                .MainSaveButton.ControlPermissions.ResetState()
                .DebitCreditInvoiceLineTypeIDComboBox.ControlPermissions.ResetState()
                .DescriptionTextBox.ControlPermissions.ResetState()
                .ItemPriceTextBox.ControlPermissions.ResetState()
                .ItemQtyTextBox.ControlPermissions.ResetState()
                .NCRRefTextBox.ControlPermissions.ResetState()
                .RelatedClientInvoiceSummaryLineIDComboBox.ControlPermissions.ResetState()

                If (_currentState.IsNotFutureVersionAndIsNotManual) Then .DebitCreditInvoiceLineTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                If (_currentState.IsNotFutureVersionAndIsNotManual) Then .DescriptionTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                If (_currentState.IsNotFutureVersionAndIsNotManual) Then .ItemPriceTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                If (_currentState.IsNotFutureVersionAndIsNotManual) Then .ItemQtyTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled
                If (_currentState.IsNotFutureVersionAndIsNotManual) Then .NCRRefTextBox.ControlPermissions.StatePermissionType = PermissionType.Disabled

                ' The related combo is disabled both here and in the next test. It therefore stays
                ' enabled by state only when neither IsManual nor IsNotFutureVersionAndIsNotManual
                ' is set.
                If (_currentState.IsManual) Then .RelatedClientInvoiceSummaryLineIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled

                If (_currentState.IsNotFutureVersionAndIsNotManual) Then .RelatedClientInvoiceSummaryLineIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Disabled

                If (_currentState.IsNotFutureVersionAndIsNotManual) Then .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.Disabled

                ' "Apply" by resetting the PermissionType to StatePermissionType.
                .DebitCreditInvoiceLineTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                .DescriptionTextBox.ControlPermissions.ApplyPermissionType()
                .ItemPriceTextBox.ControlPermissions.ApplyPermissionType()
                .ItemQtyTextBox.ControlPermissions.ApplyPermissionType()
                .NCRRefTextBox.ControlPermissions.ApplyPermissionType()
                .RelatedClientInvoiceSummaryLineIDComboBox.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()

            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientInvoiceCreditLine\ClientInvoiceCreditLine.Editor\BusinessLogic.vb", "RefreshState")

        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientInvoiceCreditLine\ClientInvoiceCreditLine.Editor\BusinessLogic.vb", "RefreshState")

        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub


#End Region

#Region " User Action Methods "


    ''' <summary>
    ''' Does nothing unless save is currently Editable, and runs Main_Save only when Main_PreSave
    ''' agrees. After a successful save, the dialog either ends with OK or is re-initialised. There
    ''' is no Try here, so exceptions go to the caller.
    ''' </summary>
    Public Sub MainSaveButton_Click(sender As System.Object, e As System.EventArgs)

        ' AllowListeners is never changed from True, so the conditions below depend only on
        ' SaveResult.
        Dim AllowListeners As Boolean = True
        Dim WasControlUpdated As Boolean = False
        With _cfg.Fields

            If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable Then

                If _cfg.DataBinder.Main_PreSave Then
                    Dim SaveResult As Boolean = _cfg.DataBinder.Main_Save()

                    If SaveResult Then WasControlUpdated = True

                    If SaveResult And AllowListeners Then
                        If _cfg.IsCloseOnSave Then
                            _cfg.DialogForm.DialogResult = DialogResult.OK
                        ElseIf Not _cfg.IsResetOnSave Then
                            _cfg.IsInitialised = False
                            ' Copies the current ClientInvoiceCreditLineID into the spawn
                            ' parameters before Refresh, so the reload targets that record rather
                            ' than opening a blank one.
                            _cfg.SpawnParameters.ClientInvoiceCreditLineID = .ClientInvoiceCreditLineID
                            _cfg.Refresh()
                        End If
                    End If

                    ' Runs after the close or reload branch whenever the save succeeded. Its
                    ' result is ignored, so a totals failure only shows a message and does not
                    ' undo the save.
                    If WasControlUpdated Then _cfg.BusinessLogic.PostSave()

                    ' Reset-on-save re-initialises without copying the ID back into the spawn
                    ' parameters.
                    If SaveResult And AllowListeners AndAlso _cfg.IsResetOnSave Then
                        _cfg.IsInitialised = False
                        _cfg.Refresh()
                    End If
                End If
            End If
        End With
    End Sub


    ''' <summary>
    ''' Closes with Cancel without looking at the dirty flag, so unsaved edits are dropped with no
    ''' prompt.
    ''' </summary>
    Public Sub CancelButton_Click(sender As System.Object, e As System.EventArgs)
        With _cfg.Fields

            _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.Cancel
            _cfg.DialogForm.Close()

        End With
    End Sub

#End Region

#Region " PostSave methods "

    ''' <summary>
    ''' Recalculates the totals of the invoice this line belongs to. It returns False when that
    ''' procedure reports failure and True otherwise.
    ''' </summary>
    Friend Function PostSave() As Boolean

        With _cfg.Fields

            Dim ProcResult As Framework.ProcResult
            Dim success As Boolean = True

            ProcResult = APSV.DataLayer.ClientInvoice_CalcTotals.Execute(.ClientInvoiceID, False, False, Nothing, Nothing, Nothing)

            If Not ProcResult.Success Then
                success = False

                ' Validation failures are shown to the user but not logged, while other failures
                ' are logged and also shown.
                If ProcResult.IsNotValidation Then _
                MainForm.LogScreenProcResultError(ProcResult, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientInvoiceCreditLine\ClientInvoiceCreditLine.Editor\BusinessLogic.vb", "PostSave")

                MessageBoxHelper.ShowOK(ProcResult.UserErrorMessage(Nothing, Nothing), False)
            End If


            Return success
        End With
    End Function

#End Region

End Class

End Namespace
