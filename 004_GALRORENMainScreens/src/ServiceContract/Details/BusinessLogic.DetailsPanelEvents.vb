' Reacts to edits on the service contract details panel. Each handler marks the screen's bound
' data as changed and then recomputes which controls are available. The two text box handlers call
' Main_RefreshControlPermissions, while every check box handler calls
' ServiceContract_CheckIn_RefreshControlPermissions. All handlers share the _cfg screen state and
' use the same error path: a ScreenDataException or any other exception is recorded through
' SetAbortAndClose, and the Finally block passes _cfg to MainForm.ScreenCriticalError whenever
' IsAbortAndClose is set. No handler reads sender or e, so each one behaves the same whichever
' control raised it.
Option Explicit On
Option Strict On

Imports RalnoRo.WinForms
Imports GALROREN.Common
Imports GALROREN.Common.Structures
Imports GALROREN.Main.Enums
Imports GALROREN.Main.Common

Namespace ServiceContract.Details

    Partial Public Class BusinessLogic

#Region "CONTROL EVENTS"

#Region "Panel: ServiceContract Details"

#Region "ServiceContract Details Business Logic"

        ''' <summary>
        ''' Runs on every keystroke or programmatic text change of the contract name, so the dirty
        ''' flag and the main permission refresh are repeated for each character typed, not once per
        ''' edit.
        ''' </summary>
        Public Sub ServiceContractNameTextBox_TextChanged(sender As System.Object, e As System.EventArgs)

            ' The Try wraps both the dirty marking and the refresh, so a failure in either one
            ' ends up in the abort-and-close path below rather than escaping to the form's event
            ' dispatcher.
            Try
                With _cfg
                    Dim service_contract = .Fields
                    ' The flag is set before the refresh is called, so the change is still
                    ' recorded as unsaved even if the refresh throws.
                    .DataBinder.IsDirty = True
                    ' Both arguments are Nothing, so the refresh gets no sender or event data from
                    ' this edit and works only from the shared screen state.
                    Main_RefreshControlPermissions(Nothing, Nothing)
                End With

            Catch sde As ScreenDataException
                ' ScreenDataException is caught ahead of the general Exception clause; if the
                ' order were swapped, the general clause would take it and its ParameterText and
                ' UserErrorMessage would not reach SetAbortAndClose.
                With _cfg
                    .SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
                End With

            Catch ex As Exception
                ' Every other exception type is recorded with only the exception object, so no
                ' user-facing message or parameter text is supplied on this path.
                With _cfg
                    .SetAbortAndClose(ex)
                End With

            Finally
                ' Finally runs whether or not an exception was caught, and it tests the shared
                ' IsAbortAndClose flag rather than a local result. A flag that is already set on
                ' _cfg therefore also triggers the critical-error call after a clean run.
                With _cfg
                    If .IsAbortAndClose Then
                        ' The whole _cfg is handed to the main form, so the form receives the
                        ' exception and message details that SetAbortAndClose stored on it.
                        My.Forms.MainForm.ScreenCriticalError(_cfg)
                    End If
                End With
            End Try

        End Sub

        ''' <summary>
        ''' Handles the store-after-days text box the same way as the name box, calling
        ''' Main_RefreshControlPermissions. The text is not parsed or checked here, so an empty or
        ''' non-numeric entry still marks the screen dirty.
        ''' </summary>
        Public Sub StoreAfterDaysTextBox_TextChanged(sender As System.Object, e As System.EventArgs)

            Try
                With _cfg
                    Dim service_contract = .Fields
                    .DataBinder.IsDirty = True
                    ' This is the second and last handler in the file that refreshes through
                    ' Main_RefreshControlPermissions; every handler below uses the check-in
                    ' refresh.
                    Main_RefreshControlPermissions(Nothing, Nothing)
                End With

            Catch sde As ScreenDataException
                With _cfg
                    .SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
                End With

            Catch ex As Exception
                With _cfg
                    .SetAbortAndClose(ex)
                End With

            Finally
                With _cfg
                    If .IsAbortAndClose Then
                        My.Forms.MainForm.ScreenCriticalError(_cfg)
                    End If
                End With
            End Try

        End Sub

        ''' <summary>
        ''' First of the check box handlers. Each one fires on a toggle-state change and, unlike the
        ''' text box handlers, refreshes through ServiceContract_CheckIn_RefreshControlPermissions.
        ''' </summary>
        Public Sub IsAssetModelReqCheckBox_ToggleStateChanged(sender As System.Object, e As System.EventArgs)

            Try
                With _cfg
                    Dim service_contract = .Fields
                    .DataBinder.IsDirty = True
                    ' A toggle in either direction takes this same path, because the new checked
                    ' state is never inspected here.
                    ServiceContract_CheckIn_RefreshControlPermissions(Nothing, Nothing)
                End With

            Catch sde As ScreenDataException
                ' Same exception ordering as the text box handlers: the specific screen exception
                ' must stay above the general one.
                With _cfg
                    .SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
                End With

            Catch ex As Exception
                With _cfg
                    .SetAbortAndClose(ex)
                End With

            Finally
                With _cfg
                    If .IsAbortAndClose Then
                        My.Forms.MainForm.ScreenCriticalError(_cfg)
                    End If
                End With
            End Try

        End Sub

        ''' <summary>
        ''' Marks the screen dirty for a toggle of the check-in auto-destruction approval box, then
        ''' runs the check-in refresh.
        ''' </summary>
        Public Sub IsAutoDestructionApprovedOnCheckInCheckBox_ToggleStateChanged(sender As System.Object, e As System.EventArgs)

            Try
                With _cfg
                    Dim service_contract = .Fields
                    ' Setting IsDirty is done before the refresh here as in every handler, so a
                    ' refresh failure cannot leave this toggle unrecorded.
                    .DataBinder.IsDirty = True
                    ServiceContract_CheckIn_RefreshControlPermissions(Nothing, Nothing)
                End With

            Catch sde As ScreenDataException
                With _cfg
                    .SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
                End With

            Catch ex As Exception
                With _cfg
                    .SetAbortAndClose(ex)
                End With

            Finally
                With _cfg
                    If .IsAbortAndClose Then
                        My.Forms.MainForm.ScreenCriticalError(_cfg)
                    End If
                End With
            End Try

        End Sub

        ''' <summary>
        ''' Follows the same dirty-then-refresh sequence for the auto-destruction approval box tied
        ''' to all-owner-expired repatriation.
        ''' </summary>
        Public Sub IsAutoDestructionApprovedOnRepatAllOwnerExpiredCheckBox_ToggleStateChanged(sender As System.Object, e As System.EventArgs)

            Try
                With _cfg
                    Dim service_contract = .Fields
                    .DataBinder.IsDirty = True
                    ' Uses the check-in refresh with Nothing arguments, as every handler does.
                    ServiceContract_CheckIn_RefreshControlPermissions(Nothing, Nothing)
                End With

            Catch sde As ScreenDataException
                With _cfg
                    .SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
                End With

            Catch ex As Exception
                With _cfg
                    .SetAbortAndClose(ex)
                End With

            Finally
                With _cfg
                    If .IsAbortAndClose Then
                        My.Forms.MainForm.ScreenCriticalError(_cfg)
                    End If
                End With
            End Try

        End Sub

        ''' <summary>
        ''' Handles the badge-client requirement box; the dirty marking and the check-in refresh are
        ''' the same as the other check boxes.
        ''' </summary>
        Public Sub IsBadgeClientReqCheckBox_ToggleStateChanged(sender As System.Object, e As System.EventArgs)

            Try
                With _cfg
                    Dim service_contract = .Fields
                    ' Nothing else changes on _cfg before the refresh, so the screen state the
                    ' refresh sees differs from before the toggle only in the dirty flag.
                    .DataBinder.IsDirty = True
                    ServiceContract_CheckIn_RefreshControlPermissions(Nothing, Nothing)
                End With

            Catch sde As ScreenDataException
                With _cfg
                    .SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
                End With

            Catch ex As Exception
                With _cfg
                    .SetAbortAndClose(ex)
                End With

            Finally
                With _cfg
                    If .IsAbortAndClose Then
                        My.Forms.MainForm.ScreenCriticalError(_cfg)
                    End If
                End With
            End Try

        End Sub

        ''' <summary>
        ''' Handles the cannibalise-parts box with the shared check-in sequence.
        ''' </summary>
        Public Sub IsCannibalisePartsCheckBox_ToggleStateChanged(sender As System.Object, e As System.EventArgs)

            Try
                With _cfg
                    Dim service_contract = .Fields
                    .DataBinder.IsDirty = True
                    ServiceContract_CheckIn_RefreshControlPermissions(Nothing, Nothing)
                End With

            Catch sde As ScreenDataException
                With _cfg
                    .SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
                End With

            Catch ex As Exception
                With _cfg
                    .SetAbortAndClose(ex)
                End With

            Finally
                With _cfg
                    ' This check relies on SetAbortAndClose having set IsAbortAndClose in either
                    ' catch; if it did not, the error would be recorded but never shown.
                    If .IsAbortAndClose Then
                        My.Forms.MainForm.ScreenCriticalError(_cfg)
                    End If
                End With
            End Try

        End Sub

        ''' <summary>
        ''' Handles the check-in photo requirement box with the shared check-in sequence.
        ''' </summary>
        Public Sub IsCheckInPhotoReqCheckBox_ToggleStateChanged(sender As System.Object, e As System.EventArgs)

            Try
                With _cfg
                    Dim service_contract = .Fields
                    .DataBinder.IsDirty = True
                    ServiceContract_CheckIn_RefreshControlPermissions(Nothing, Nothing)
                End With

            Catch sde As ScreenDataException
                With _cfg
                    .SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
                End With

            Catch ex As Exception
                With _cfg
                    .SetAbortAndClose(ex)
                End With

            Finally
                With _cfg
                    If .IsAbortAndClose Then
                        My.Forms.MainForm.ScreenCriticalError(_cfg)
                    End If
                End With
            End Try

        End Sub

        ''' <summary>
        ''' Handles the destruction-approval-during-processing box; the toggle only marks the screen
        ''' dirty and refreshes check-in permissions.
        ''' </summary>
        Public Sub IsDestructionApprovalDuringProcessingCheckBox_ToggleStateChanged(sender As System.Object, e As System.EventArgs)

            Try
                With _cfg
                    Dim service_contract = .Fields
                    .DataBinder.IsDirty = True
                    ServiceContract_CheckIn_RefreshControlPermissions(Nothing, Nothing)
                End With

            Catch sde As ScreenDataException
                With _cfg
                    .SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
                End With

            Catch ex As Exception
                With _cfg
                    .SetAbortAndClose(ex)
                End With

            Finally
                With _cfg
                    If .IsAbortAndClose Then
                        My.Forms.MainForm.ScreenCriticalError(_cfg)
                    End If
                End With
            End Try

        End Sub

        ''' <summary>
        ''' Handles the in-service-testing box with the shared check-in sequence.
        ''' </summary>
        Public Sub IsInServiceTestingCheckBox_ToggleStateChanged(sender As System.Object, e As System.EventArgs)

            Try
                With _cfg
                    Dim service_contract = .Fields
                    .DataBinder.IsDirty = True
                    ServiceContract_CheckIn_RefreshControlPermissions(Nothing, Nothing)
                End With

            Catch sde As ScreenDataException
                With _cfg
                    .SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
                End With

            Catch ex As Exception
                ' As in every handler, a non-screen exception is recorded with no user message
                ' before the Finally block runs.
                With _cfg
                    .SetAbortAndClose(ex)
                End With

            Finally
                With _cfg
                    If .IsAbortAndClose Then
                        My.Forms.MainForm.ScreenCriticalError(_cfg)
                    End If
                End With
            End Try

        End Sub

        ''' <summary>
        ''' Handles the label-client requirement box with the shared check-in sequence.
        ''' </summary>
        Public Sub IsLabelClientReqCheckBox_ToggleStateChanged(sender As System.Object, e As System.EventArgs)

            Try
                With _cfg
                    Dim service_contract = .Fields
                    .DataBinder.IsDirty = True
                    ServiceContract_CheckIn_RefreshControlPermissions(Nothing, Nothing)
                End With

            Catch sde As ScreenDataException
                With _cfg
                    .SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
                End With

            Catch ex As Exception
                With _cfg
                    .SetAbortAndClose(ex)
                End With

            Finally
                With _cfg
                    If .IsAbortAndClose Then
                        My.Forms.MainForm.ScreenCriticalError(_cfg)
                    End If
                End With
            End Try

        End Sub

        ''' <summary>
        ''' Handles the manufacturer requirement box with the shared check-in sequence.
        ''' </summary>
        Public Sub IsManufacturerReqCheckBox_ToggleStateChanged(sender As System.Object, e As System.EventArgs)

            Try
                With _cfg
                    Dim service_contract = .Fields
                    .DataBinder.IsDirty = True
                    ServiceContract_CheckIn_RefreshControlPermissions(Nothing, Nothing)
                End With

            Catch sde As ScreenDataException
                With _cfg
                    .SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
                End With

            Catch ex As Exception
                With _cfg
                    .SetAbortAndClose(ex)
                End With

            Finally
                With _cfg
                    If .IsAbortAndClose Then
                        My.Forms.MainForm.ScreenCriticalError(_cfg)
                    End If
                End With
            End Try

        End Sub

        ''' <summary>
        ''' Handles the manufacturer serial number requirement box with the shared check-in
        ''' sequence.
        ''' </summary>
        Public Sub IsManufacturerSerialNoReqCheckBox_ToggleStateChanged(sender As System.Object, e As System.EventArgs)

            Try
                With _cfg
                    Dim service_contract = .Fields
                    .DataBinder.IsDirty = True
                    ServiceContract_CheckIn_RefreshControlPermissions(Nothing, Nothing)
                End With

            Catch sde As ScreenDataException
                With _cfg
                    .SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
                End With

            Catch ex As Exception
                With _cfg
                    .SetAbortAndClose(ex)
                End With

            Finally
                With _cfg
                    If .IsAbortAndClose Then
                        My.Forms.MainForm.ScreenCriticalError(_cfg)
                    End If
                End With
            End Try

        End Sub

        ''' <summary>
        ''' Handles the manufacture year requirement box with the shared check-in sequence.
        ''' </summary>
        Public Sub IsManufactureYearReqCheckBox_ToggleStateChanged(sender As System.Object, e As System.EventArgs)

            Try
                With _cfg
                    Dim service_contract = .Fields
                    .DataBinder.IsDirty = True
                    ServiceContract_CheckIn_RefreshControlPermissions(Nothing, Nothing)
                End With

            Catch sde As ScreenDataException
                With _cfg
                    .SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
                End With

            Catch ex As Exception
                With _cfg
                    .SetAbortAndClose(ex)
                End With

            Finally
                With _cfg
                    If .IsAbortAndClose Then
                        My.Forms.MainForm.ScreenCriticalError(_cfg)
                    End If
                End With
            End Try

        End Sub

        ''' <summary>
        ''' Handles the module serial number requirement box with the shared check-in sequence.
        ''' </summary>
        Public Sub IsModuleSerialNoReqCheckBox_ToggleStateChanged(sender As System.Object, e As System.EventArgs)

            Try
                With _cfg
                    Dim service_contract = .Fields
                    .DataBinder.IsDirty = True
                    ServiceContract_CheckIn_RefreshControlPermissions(Nothing, Nothing)
                End With

            Catch sde As ScreenDataException
                With _cfg
                    .SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
                End With

            Catch ex As Exception
                With _cfg
                    .SetAbortAndClose(ex)
                End With

            Finally
                With _cfg
                    If .IsAbortAndClose Then
                        My.Forms.MainForm.ScreenCriticalError(_cfg)
                    End If
                End With
            End Try

        End Sub

        ''' <summary>
        ''' Last handler in the file. It marks the screen dirty for the RHD box and runs the
        ''' check-in refresh, with the same error path as the others.
        ''' </summary>
        Public Sub IsRHDCheckBox_ToggleStateChanged(sender As System.Object, e As System.EventArgs)

            Try
                With _cfg
                    Dim service_contract = .Fields
                    .DataBinder.IsDirty = True
                    ServiceContract_CheckIn_RefreshControlPermissions(Nothing, Nothing)
                End With

            Catch sde As ScreenDataException
                With _cfg
                    .SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
                End With

            Catch ex As Exception
                With _cfg
                    .SetAbortAndClose(ex)
                End With

            Finally
                With _cfg
                    If .IsAbortAndClose Then
                        ' After the critical-error call, the handler returns normally, so no
                        ' exception leaves the handler once it has been recorded on _cfg.
                        My.Forms.MainForm.ScreenCriticalError(_cfg)
                    End If
                End With
            End Try

        End Sub

#End Region

#End Region

#End Region

    End Class

End Namespace
