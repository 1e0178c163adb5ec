' Sets up and runs the client invoice query editor dialog. It checks the user's Client Invoices
' permission, builds the Fields, CustomMethods, DataBinder, BusinessLogic, Controller and View
' helpers, and then passes screen events on to them. The expected order is Initialise, then
' ShowScreen, which calls Refresh and only then marks the screen initialised. While IsInitialised
' is False, Refresh makes the DataBinder reset and reload every control; afterwards it reloads
' only when the binder is dirty or SCREENDATA is not valid. Errors during setup or refresh become
' an abort-and-close state that the main form reports.
Imports System.Windows.Forms
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Settings

Imports GALROREN.Common.Structures
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Interfaces
Imports GALROREN.Common.Helpers

Namespace ClientInvoiceQuery.Editor
Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods

    Public Property SpawnParameters As SpawnParameters

    Friend Property CustomMethodResult As ICustomMethodResult
    Friend Property IsCloseOnSave As Boolean = True
    Friend Property IsResetOnSave As Boolean = False

    ''' <summary>
    ''' Typed as Object, so ActiveControl, GetNextControl and SelectNextControl used below are
    ''' resolved late, at run time, against whatever DialogForm holds.
    ''' </summary>
    Friend ReadOnly Property Screen As Object
        Get
            Return Me.DialogForm
        End Get
    End Property
    Friend ReadOnly Property BusinessLogic As BusinessLogic
        Get
            Return _businessLogic
        End Get
    End Property
    Friend ReadOnly Property DataBinder As DataBinder
        Get
            Return _dataBinder
        End Get
    End Property
    Friend ReadOnly Property Fields As Fields
        Get
            Return _fields
        End Get
    End Property
    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            Return Me.Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property
    Friend ReadOnly Property CustomMethods As CustomMethods
        Get
            Return _customMethods
        End Get
    End Property
    Public Overrides Sub Initialise(newSpawnParameters As ISpawnParameters)

        Me.SpawnParameters = newSpawnParameters

        ' Clearing IsInitialised makes the next Refresh take the full reset path in
        ' DataBinder.RefreshControls, so a reused instance starts again from the new spawn
        ' parameters.
        Me.IsInitialised = False
        ClearAbortAndClose()

        Me.DialogWidth = 620
        Me.DialogHeight = 545
        Me.ScreenName = "ClientInvoiceQuery.Editor"
        Me.ScreenTitle = "Statement Query"

        'permission time

        If WFSV.CurrentUser.SecurityContext.GetPermissionType("Client Invoices", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied
            AccessDenied(
                String.Format("User has Access Denied permission for {0} Security Group", "Client Invoices"),
                $"You do not have permission to access to this screen",
                NameOf(Initialise))
            Exit Sub
        End If

        Try

            ' Each helper is created only when missing, so calling Initialise again reuses the
            ' same objects and the Controller does not add its handlers a second time. The order
            ' matters because the Controller reads Fields and BusinessLogic, so both must exist
            ' before it is built.
            If _fields Is Nothing
                _fields = New Fields(Me)
            End If

            If _customMethods Is Nothing
                _customMethods = New CustomMethods(Me)
            End If

            If _dataBinder Is Nothing
                _dataBinder = New DataBinder(Me)
            End If

            If _businessLogic Is Nothing
                _businessLogic = New BusinessLogic(Me)
            End If

            If _controller Is Nothing
                _controller = New Controller(Me)
            End If

            If _view Is Nothing
                _view = New View(Me)
            End If

            '' Init methods
            _customMethods.Initialise()

        Catch dataEx As ScreenDataException
            SetAbortAndClose(dataEx, dataEx.Message, dataEx.ParameterText, dataEx.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(ex)
        Finally
            ' Unlike Refresh, any abort here is reported as a critical error, whether or not it
            ' came from validation.
            If Me.IsAbortAndClose
                MainForm.ScreenCriticalError(Me)
            End If
        End Try

    End Sub

    Public Overrides Sub ApplyInitialPermissions()

        With Me.Fields

            .QueryByTextTextBox.ControlPermissions.ApplyPermissionType()
            .QueryByTextTextBox_Label.ControlPermissions.ApplyPermissionType()

            .QueryClosedByUIDComboBox.ControlPermissions.ApplyPermissionType()
            .QueryClosedByUIDComboBox_Label.ControlPermissions.ApplyPermissionType()

            .QueryClosedNotesTextBox.ControlPermissions.ApplyPermissionType()
            .QueryClosedNotesTextBox_Label.ControlPermissions.ApplyPermissionType()

            .QueryNotesTextBox.ControlPermissions.ApplyPermissionType()
            .QueryNotesTextBox_Label.ControlPermissions.ApplyPermissionType()


            .MainSaveButton.ControlPermissions.ApplyPermissionType()

        End With

    End Sub

    Public Overrides Sub ShowScreen()

        ' Events are suppressed while the cached query row and user list are cleared; both are
        ' filled again when Refresh reloads the controls.
        WFSV.IsSuppressEvents = True
        SCREENDATA.CacheItem = Nothing

        SCREENDATA.QueryClosedByUIDComboBox_CACHEITEM = Nothing
        WFSV.IsSuppressEvents = False

        Me.Refresh()

        ' Pressing Enter on the dialog triggers the main save button.
        CType(Me.DialogForm, Form).AcceptButton = Me.Fields.MainSaveButton.ButtonControl

        Me.DataBinder.SetControlInitialValues()

        ' This is set only after the first Refresh has run the reset path. From here on, Refresh
        ' skips reloading unless the data is dirty or invalid.
        Me.IsInitialised = True

    End Sub

    Public Overrides Sub Refresh()

        Try

            If Not Me.IsInitialised OrElse
               _dataBinder.IsDirty OrElse
               Not SCREENDATA.IsValid
                _dataBinder.RefreshControls()
            End If

            Me.IsContentShowing = True

            _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Refresh, Nothing)

            _businessLogic.RefreshState()
            Me.SelectInitialControl()

            If APSV.IsRefreshMenuCount
                MainForm.RefreshMenuItems()
            End If

        Catch dataEx As ScreenDataException
            SetAbortAndClose(dataEx, dataEx.Message, dataEx.ParameterText, dataEx.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(ex)
        Finally
            ' An abort flagged as a validation problem closes without the critical error report.
            If Me.IsAbortAndClose AndAlso Me.IsNotValidation
                MainForm.ScreenCriticalError(Me)
            End If
        End Try

    End Sub


#Region "Layout Panels"

    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
        Return _view.CreateScreen
    End Function

#End Region


    Public Overrides Sub KeyDown(key As KeyEventArgs)

        _businessLogic.KeyDown(key)

    End Sub

    ''' <summary>
    ''' A set InitialControl takes priority; otherwise focus goes to the first tab-stop control.
    ''' </summary>
    Public Overrides Sub SelectInitialControl()

        If Me.InitialControl IsNot Nothing
            Me.InitialControl.Focus()
            Me.InitialControl.Select()
        Else
            Me.SelectFirstControl()
        End If

    End Sub

    Friend Function GetNextControl(currentControl As Control,
                                   isForward As Boolean,
                                   Optional currentIndex As Integer = 0,
                                   Optional limit As Integer = 50) As Control

        ' currentIndex counts calls and limit caps the recursion. With the default of 50, at most
        ' 50 controls are tried before Nothing is returned, which stops the search when no control
        ' has TabStop set.
        currentIndex += 1
        If currentIndex > limit Then
            Return Nothing
        End If

        Dim ctl As Control = Me.Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

        ' A control without TabStop is skipped by searching on from it. Nothing, meaning no
        ' further control, ends the search and is returned.
        If ctl IsNot Nothing AndAlso (Not ctl.TabStop) Then
            Return GetNextControl(ctl, isForward, currentIndex, limit)
        Else
            Return ctl
        End If

    End Function
    ''' <summary>
    ''' Unlike GetNextControl, this moves focus and wraps from the last control back to the first.
    ''' </summary>
    Friend Sub SelectNextControl(currentControl As Control,
                                 isForward As Boolean)
        Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub
    Friend Sub SelectFirstControl()

        ' we want to find first control in the tab order that Is actually enabled
        ' call select next control 
        Me.Screen.SelectNextControl(ctl:=Me.Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

        ' make sure cursor is in start of text for TextBox
        If TypeOf (Me.Screen.ActiveControl) Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
            CType(Me.Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
        End If
    End Sub

End Class
End Namespace
