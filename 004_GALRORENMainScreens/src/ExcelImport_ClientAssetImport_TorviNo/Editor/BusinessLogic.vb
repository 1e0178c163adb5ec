' Keeps the screen's configuration and a cached Add/Edit state. RefreshState rebuilds that state
' through GetState and then reapplies the save button's permissions. Any exception marks the
' configuration to abort and close, and the Finally block then raises the critical-error handler.
' The constructor must run before anything else, because every method reads _cfg.
Option Strict On
Option Explicit On

Imports RalnoRo.WinForms.Helpers
Imports Fields = GALROREN.Main.Screens.ExcelImport_ClientAssetImport_TorviNo.Editor.Fields
Namespace ExcelImport_ClientAssetImport_TorviNo.Editor
Partial Public Class BusinessLogic

#Region "State Variables"

    Private ReadOnly _cfg As Configuration
    Private _currentState As State

    Friend ReadOnly Property CurrentState As State
        Get
            Return _currentState
        End Get
    End Property

    Public Sub RefreshState()
        Try
            Dim fields = _cfg.Fields 'for more readable code

            ' GetState derives the mode from ClientID alone. For example, ClientID = Nothing gives
            ' Add=True and Edit=False, and any value gives the reverse.
            _currentState = GetState()
            fields.MainSaveButton.ControlPermissions.ResetState()
            fields.MainSaveButton.ControlPermissions.ApplyPermissionType()

        Catch ex As GALROREN.Common.Structures.ScreenDataException

            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception

            _cfg.SetAbortAndClose(ex)

        Finally

            ' This runs after either catch, and also when IsAbortAndClose was already set before
            ' this call.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

        End Try
    End Sub

#End Region

#Region "Code inserted by the Developer in this section gets to the database first."

#End Region

#Region "Code inserted by the Developer in this section gets to the database last."

#End Region

#Region "Initialisation Methods"

    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

#End Region

#Region "KeyDown Logic"

#End Region

End Class
End Namespace
