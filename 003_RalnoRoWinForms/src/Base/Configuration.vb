Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Screens

Namespace Base

    ''' <summary>
    ''' Base of every screen's Configuration. The main form creates it, calls Initialise with the
    ''' spawn parameters, puts GetScreenView in a tab (ScreenWindow) or a dialog (DialogForm), then
    ''' calls ApplyInitialPermissions, SelectInitialControl, ShowScreen and PostShowScreen. A
    ''' failure is recorded with SetAbortAndClose, which the main form reports and closes.
    ''' </summary>
    Public MustInherit Class Configuration
        Implements IDisposable

#Region " Screen "

        ''' <summary>The configuration type's full name, the key of the main form's screen cache.</summary>
        Public Property FullName As String
        Public Property ScreenName As String
        Public Property ScreenTitle As String
        Public Property LastOpened As Date

        Public Property IsInitialised As Boolean
        Public Property IsContentShowing As Boolean
        Public Property HasRowVersionValidation As Boolean

        Public Property DialogWidth As Integer = 800
        Public Property DialogHeight As Integer = 600

        ''' <summary>Set when the screen is shown in a tab.</summary>
        Public Property ScreenWindow As ScreenWindow
        ''' <summary>Set when the screen is shown as a dialog.</summary>
        Public Property DialogForm As DialogForm

        ''' <summary>The control selected when the screen is shown, if any.</summary>
        Public Property InitialControl As Control

        ''' <summary>Counts the tab filter events in progress.</summary>
        Public ReadOnly Property TabFilterEventTally As New EventTallyHelper

        Private _screenFields As IFields

        ''' <summary>
        ''' The screen's Fields (the class Fields beside its Configuration, built with it), made the
        ''' first time a part asks for them, so a screen may read them before it builds its parts.
        ''' </summary>
        Protected Property _fields As IFields
            Get
                If _screenFields Is Nothing Then
                    Dim fieldsType = [GetType]().Assembly.GetType([GetType]().Namespace & ".Fields")
                    If fieldsType IsNot Nothing AndAlso fieldsType.GetConstructor({[GetType]()}) IsNot Nothing Then
                        _screenFields = CType(Activator.CreateInstance(fieldsType, Me), IFields)
                    End If
                End If
                Return _screenFields
            End Get
            Set(value As IFields)
                _screenFields = value
            End Set
        End Property

        Public ReadOnly Property Fields As IFields
            Get
                Return _fields
            End Get
        End Property

#End Region

#Region " Abort "

        Public Property IsAborted As Boolean
        Public Property IsAbortAndClose As Boolean
        Public Property AbortException As Exception
        Public Property AbortErrorMessage As String
        Public Property AbortParameterText As String
        Public Property UserAbortErrorMessage As String
        Public Property AbortDebugInfo As String
        Public Property AbortFileName As String
        Public Property AbortMethodName As String
        ''' <summary>True when the abort came from a validation (a message for the user, not a fault).</summary>
        Public Property IsValidationAbort As Boolean

        Public ReadOnly Property IsNotValidation As Boolean
            Get
                Return Not IsValidationAbort
            End Get
        End Property

        ''' <summary>
        ''' Records why the screen must close. Only the first reason is kept until
        ''' ClearAbortAndClose.
        ''' </summary>
        Public Sub SetAbortAndClose(ByVal ex As Exception, Optional ByVal message As String = Nothing, Optional ByVal parameterText As String = Nothing,
                                    Optional ByVal userErrorMessage As String = Nothing, Optional ByVal debugInfo As String = Nothing,
                                    Optional ByVal fileName As String = Nothing, Optional ByVal NAME_OF_METHOD As String = Nothing)
            If IsAbortAndClose Then Exit Sub
            ' The flag is the whole program's; a screen that aborts mid-load never reaches its own reset.
            Settings.WFSV.IsSuppressEvents = False

            IsAborted = True
            IsAbortAndClose = True
            AbortException = ex
            AbortErrorMessage = If(message, ex?.Message)
            AbortParameterText = parameterText
            UserAbortErrorMessage = userErrorMessage
            AbortDebugInfo = debugInfo
            AbortFileName = fileName
            AbortMethodName = NAME_OF_METHOD
            IsValidationAbort = False
        End Sub

        Public Sub ClearAbortAndClose()
            IsAborted = False
            IsAbortAndClose = False
            AbortException = Nothing
            AbortErrorMessage = Nothing
            AbortParameterText = Nothing
            UserAbortErrorMessage = Nothing
            AbortDebugInfo = Nothing
            AbortFileName = Nothing
            AbortMethodName = Nothing
            IsValidationAbort = False
        End Sub

        ''' <summary>
        ''' The user may not open the screen: it aborts with the log message and shows the user
        ''' message.
        ''' </summary>
        Public Sub AccessDenied(ByVal logMessage As String, Optional ByVal userMessage As String = Nothing, Optional ByVal caller As String = Nothing)
            SetAbortAndClose(New UnauthorizedAccessException(logMessage), logMessage, Nothing, If(userMessage, logMessage), Nothing, Nothing, caller)
        End Sub

#End Region

#Region " Screen steps (overridden by each screen) "

        Public Overridable Sub Initialise(ByVal parameters As ISpawnParameters)
        End Sub

        Public Overridable Sub ApplyInitialPermissions()
        End Sub

        Public Overridable Sub ShowScreen()
        End Sub

        Public Overridable Sub PostShowScreen()
        End Sub

        Public Overridable Sub Refresh()
        End Sub

        Public Overridable Function GetScreenView() As LayoutPanel
            Return New LayoutPanel
        End Function

        Public Overridable Sub KeyDown(ByVal key As KeyEventArgs)
        End Sub

        Public Overridable Sub SelectInitialControl()
            If InitialControl IsNot Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            End If
        End Sub

        Public Overridable Sub SelectNext()
        End Sub

        Public Overridable Sub SelectPrevious()
        End Sub

        ''' <summary>Called when the screen's dialog has closed.</summary>
        Public Overridable Sub ScreenClosed()
        End Sub

        ''' <summary>Closes the dialog with OK, or the tab, once the screen is done.</summary>
        Public Overridable Sub ValidateAndClose()
            If DialogForm IsNot Nothing Then
                DialogForm.DialogResult = DialogResult.OK
            Else
                MainForm.CloseScreen(Me)
            End If
        End Sub

#End Region

#Region " IDisposable "

        Private _isDisposed As Boolean

        Protected Overridable Sub Dispose(disposing As Boolean)
            If _isDisposed Then Exit Sub
            If disposing Then
                ScreenWindow?.Dispose()
                DialogForm?.Dispose()
            End If
            _isDisposed = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region

    End Class

End Namespace
