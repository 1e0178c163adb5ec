' Sets up and runs the manual client invoice editor dialog. Initialise checks the user's Client
' Invoices permission, then creates the fields, data binder, business logic, controller and view;
' the controller must come after the fields and business logic because its constructor wires their
' handlers. ShowScreen clears cached screen data with events suppressed, refreshes, sets the
' accept button and initial values, and marks the screen initialised. Refresh reloads controls
' when needed, then updates permissions, state, focus and menu counts. State and Controller hold
' the add/edit mode and the event wiring.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Settings

Namespace ClientInvoice_Manual.Editor

    Public Class Configuration : Inherits Base.Configuration

        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller

        Public Property SpawnParameters As SpawnParameters

        ''' <summary>
        ''' Save closes the dialog by default; the screen reloads after a save only when reset on
        ''' save is True or close on save is False.
        ''' </summary>
        Friend Property IsCloseOnSave As Boolean = True
        Friend Property IsResetOnSave As Boolean = False

        ''' <summary>
        ''' Typed as Object, so calls made through it such as ActiveControl and GetNextControl are
        ''' late-bound at run time.
        ''' </summary>
        Friend ReadOnly Property Screen() As Object
            Get
                Return Me.DialogForm
            End Get
        End Property
        Friend ReadOnly Property BusinessLogic() As BusinessLogic
            Get
                Return _businessLogic
            End Get
        End Property
        Friend ReadOnly Property DataBinder() As DataBinder
            Get
                Return _dataBinder
            End Get
        End Property

        Friend ReadOnly Property Fields() As Fields
            Get
                Return CType(_fields, Fields)
            End Get
        End Property
        ''' <summary>
        ''' True only when the focused control's Name is exactly "CancelButton".
        ''' </summary>
        Friend ReadOnly Property IsCancelButtonActive() As Boolean
            Get
                If Screen.ActiveControl.Name = "CancelButton" Then Return True Else Return False
            End Get
        End Property

#Region "Initialise"

        Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

            Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
            Me.IsInitialised = False

            Me.ClearAbortAndClose()

            Me.DialogWidth = 420
            Me.DialogHeight = 255
            Me.ScreenName = "ClientInvoice_Manual.Editor"

            ' A missing invoice ID means a new statement, so the title reads "Add"; otherwise it
            ' reads "Edit".
            Me.ScreenTitle = If(Me.SpawnParameters.ClientInvoiceID Is Nothing, "Add Manual Statement", "Edit Manual Statement")

            ' On denial the method exits before any field, binder or logic objects are created.
            If WFSV.CurrentUser.SecurityContext.GetPermissionType("Client Invoices", False) = PermissionType.Disabled Then
                Me.AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Client Invoices"), $"You do not have permission to access to this screen", "Initialise")
                Exit Sub
            End If

            'Try ... catch ... Set Me.AbortAndClose = True
            Try

                ' The Is Nothing guards make a repeated Initialise reuse existing objects, so the
                ' controller's handlers are attached only once.
                If _fields Is Nothing Then _fields = New Fields(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)

            Catch ex As GALROREN.Common.Structures.ScreenDataException
                Me.SetAbortAndClose(ex)
            Catch ex As Exception
                Me.SetAbortAndClose(ex)
            Finally
                If Me.IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try

        End Sub
#End Region

#Region "Control Permissions - Base"
        Public Overrides Sub ApplyInitialPermissions()

            With Fields

                .ClientIDComboBox.ControlPermissions.ApplyPermissionType()
                .ClientIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .ClientPORefTextBox.ControlPermissions.ApplyPermissionType()
                .ClientPORefTextBox_Label.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()

            End With

        End Sub

#End Region

#Region " ShowScreen "

        Public Overrides Sub ShowScreen()

            'Suppress CacheItem_Changed since it cascades...
            WFSV.IsSuppressEvents = True

            ' Clearing both cache items while events are suppressed keeps their change handlers
            ' from cascading.
            SCREENDATA.CacheItem = Nothing
            SCREENDATA.ClientIDComboBox_CACHEITEM = Nothing

            WFSV.IsSuppressEvents = False

            ' IsInitialised is still False here, so this Refresh always reloads the controls.
            Refresh()

            ' Pressing Enter in the dialog clicks the Save button.
            Me.DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl

            'SET CONTROL PROPERTIES

            Me.DataBinder.SetControlInitialValues()

            ' From now on, Refresh reloads controls only when the binder is dirty or the screen
            ' data is invalid.
            Me.IsInitialised = True

        End Sub

#End Region

#Region " Refresh "

        Public Overrides Sub Refresh()

            'If the screen is not Initialised, is dirty or its data is not valid,
            'then reload the controls.

            Try

                ' Example: after initialisation, with clean and valid data, the controls are left
                ' as they are and only permissions, state and focus are refreshed.
                If Not Me.IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then
                    _dataBinder.RefreshControls()
                End If

                Me.IsContentShowing = True

                'Refresh the Screen, Grids and menus ...
                _businessLogic.Main_RefreshControlPermissions(UserInteractionType.ScreenRefresh)

                _businessLogic.RefreshState()

                Me.SelectInitialControl()

                If GALROREN.Common.Helpers.APSV.IsRefreshMenuCount Then
                    MainForm.RefreshMenuItems()
                End If

            Catch ex As GALROREN.Common.Structures.ScreenDataException
                Me.SetAbortAndClose(ex)
            Catch ex As Exception
                Me.SetAbortAndClose(ex)
            Finally
                ' Unlike the other handlers, the critical-error screen is shown only when the
                ' abort is also not a validation failure.
                If Me.IsAbortAndClose AndAlso Me.IsNotValidation Then MainForm.ScreenCriticalError(Me)
            End Try

        End Sub

#End Region

#Region " GetScreenView "

        ''' <summary>
        ''' Create the screen view
        ''' </summary>
        ''' <returns>A reference to the layoutpanel within the view</returns>
        ''' <remarks></remarks>
        Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
            Return _view.CreateScreen()
        End Function

#End Region

#Region " KeyDown "

        Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

#End Region

#Region "SelectInitialControl"
        Public Overrides Sub SelectInitialControl()

            If Me.InitialControl IsNot Nothing Then
                Me.InitialControl.Focus()
                Me.InitialControl.Select()
            Else
                SelectFirstControl()
            End If

        End Sub

        ''' <summary>
        ''' Walks the form's control order recursively, skipping controls whose TabStop is False.
        ''' Each step increments currentIndex; past the limit (default 50) it returns Nothing, so a
        ''' long run of non-tab-stop controls cannot recurse forever. Example: three skipped
        ''' controls followed by a tab stop returns the fourth control at index 4.
        ''' </summary>
        Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control

            currentIndex += 1

            If currentIndex > limit Then
                Return Nothing
            End If

            Dim nextCtl As Control = Me.Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

            If nextCtl IsNot Nothing Then

                If nextCtl.TabStop = False Then
                    Return GetNextControl(currentControl:=nextCtl, isForward:=isForward, currentIndex:=currentIndex, limit:=limit)
                End If

            End If

            Return nextCtl

        End Function

        ''' <summary>
        ''' Moves focus to the next or previous tab stop, including nested containers, wrapping at
        ''' the ends.
        ''' </summary>
        Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
            Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        ''' <summary>
        ''' Starting from the form itself selects its first tab stop; a NonMaskedTextBox then has
        ''' its text selection reset.
        ''' </summary>
        Friend Sub SelectFirstControl()
            Me.Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

            If TypeOf Me.Screen.ActiveControl Is NonMaskedTextBox Then
                CType(Me.Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
            End If

        End Sub
#End Region

    End Class

#Region "State"
    ''' <summary>
    ''' Mode of the editor; GetState always sets Add and Edit to opposite values.
    ''' </summary>
    Public Structure State

        Public ReadOnly Property Add() As Boolean
        Public ReadOnly Property Edit() As Boolean

        Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean)
            _Add = Add
            _Edit = Edit
        End Sub

    End Structure
#End Region

#Region "Controller"
    ''' <summary>
    ''' Connects the button clicks and the two field change events to the configuration's single
    ''' BusinessLogic instance, which must already exist when this runs.
    ''' </summary>
    Public Class Controller

        Public Sub New(ByVal config As Configuration)

            With config

                With .Fields

                    AddHandler .MainSaveButton.Click, AddressOf config.BusinessLogic.MainSaveButton_Click  'Save and Close - using same eventHandler.
                    AddHandler .MainCancelButton.Click, AddressOf config.BusinessLogic.CancelButton_Click

                    AddHandler .ClientIDComboBox.SelectedValueChanged, AddressOf config.BusinessLogic.ClientIDComboBox_SelectedValueChanged
                    AddHandler .ClientPORefTextBox.TextChanged, AddressOf config.BusinessLogic.ClientPORefTextBox_TextChanged

                End With
            End With

        End Sub

    End Class
#End Region

End Namespace
