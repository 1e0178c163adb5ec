' Builds and runs the user-options dialog screen. Initialise checks the universal access
' permission, then creates Fields, DataBinder, BusinessLogic, Controller and View once each.
' Controller comes after BusinessLogic because its constructor binds event handlers to that
' instance. ShowScreen clears cached screen data, refreshes, and then marks the screen
' initialised. Refresh reloads controls only when needed, then recomputes button permissions and
' state and sets focus. State records add versus edit mode.
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Settings

Namespace DBUser_Options.Editor

    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Private _SpawnParameters As SpawnParameters

        Public Property SpawnParameters() As SpawnParameters
            Get
                Return _SpawnParameters
            End Get
            Set(ByVal value As SpawnParameters)
                _SpawnParameters = value
            End Set
        End Property

        ''' <summary>
        ''' Default True: a successful save closes the dialog with OK unless this is changed before
        ''' saving.
        ''' </summary>
        Friend Property IsCloseOnSave() As Boolean = True
        Friend Property IsResetOnSave() As Boolean = False
        ''' <summary>
        ''' Typed as Object, so calls made through Screen are late-bound and resolved at run time
        ''' against the dialog form.
        ''' </summary>
        Friend ReadOnly Property Screen() As Object
            Get
                Return DialogForm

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
                ' The base class stores the fields untyped; this casts them to this screen's
                ' Fields type.
                Return CType(_fields, Fields)
            End Get
        End Property
        Friend ReadOnly Property IsCancelButtonActive() As Boolean
            Get
                ' This compares the active control's Name with the literal "CancelButton".
                Return _
                    Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property
        Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

			Me.SpawnParameters = spawnParameters

			IsInitialised = False

			ClearAbortAndClose()


            DialogWidth = 520
            DialogHeight = 284
			ScreenName = "DBUser_Options.Editor"
			ScreenTitle = "User Options"

			' On denial the method returns before any parts are built, so no fields, binder or
			' handlers exist.
			If WFSV.CurrentUser.SecurityContext.GetPermissionType("Universal Full Access") = RalnoRo.WinForms.Security.PermissionType.Disabled Then
				AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Universal Full Access"), "You do not have permission to access to this screen")
				Return
			End If

			Try

				' Each part is created only when missing, so calling Initialise again reuses the
				' existing instances and does not subscribe the handlers a second time.
				If _fields Is Nothing Then
					_fields = New Fields(Me)
				End If

				If _dataBinder Is Nothing Then
					_dataBinder = New DataBinder(Me)
				End If

                If _businessLogic Is Nothing Then
                    _businessLogic = New BusinessLogic(Me)
                End If


                If _controller Is Nothing Then
                    _controller = New Controller(Me)

                End If

                If _view Is Nothing Then
                    _view = New View(Me)

                End If


			Catch ex As GALROREN.Common.Structures.ScreenDataException
				SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception

				SetAbortAndClose(ex)

			Finally

				If IsAbortAndClose Then
					MainForm.ScreenCriticalError(Me)
				End If
			End Try

		End Sub

		Public Overrides Sub ApplyInitialPermissions()

			With Fields
				.DefaultLocationIDComboBox.ControlPermissions.ApplyPermissionType()
				.DefaultLocationIDComboBox_Label.ControlPermissions.ApplyPermissionType()
				.IsAutoCollapseFilterPanelCheckBox.ControlPermissions.ApplyPermissionType()
				.IsAutoCollapseFilterPanelCheckBox_Label.ControlPermissions.ApplyPermissionType()
				.IsAutoCollapseLeftMenuCheckBox.ControlPermissions.ApplyPermissionType()
				.IsAutoCollapseLeftMenuCheckBox_Label.ControlPermissions.ApplyPermissionType()
				.MainSaveButton.ControlPermissions.ApplyPermissionType()
			End With

		End Sub
		Public Overrides Sub ShowScreen()

			' Events are suppressed only while the cached items are cleared, and are re-enabled
			' before Refresh runs.
			WFSV.IsSuppressEvents = True

			SCREENDATA.CacheItem = Nothing
			SCREENDATA.DefaultLocationIDComboBox_CACHEITEM = Nothing

			WFSV.IsSuppressEvents = False

			' IsInitialised is still False from Initialise, so this refresh always reloads the
			' controls.
			Refresh()
			DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
			DataBinder.SetControlInitialValues()
            IsInitialised = True

        End Sub
		Public Overrides Sub Refresh()
			Try

				' Controls are reloaded on the first show, with unsaved edits, or when screen data
				' is invalid. Otherwise the existing values stay.
				If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then
					_dataBinder.RefreshControls()

				End If

				IsContentShowing = True
                ' Order matters: permissions are decided first, then RefreshState applies them to
                ' the save button.
                _businessLogic.Main_RefreshControlPermissions(UserInteractionType.RefreshComplete)
                _businessLogic.RefreshState()
                SelectInitialControl()

				If Common.Helpers.APSV.IsRefreshMenuCount Then
					MainForm.RefreshMenuItems()

				End If


			Catch ex As GALROREN.Common.Structures.ScreenDataException
				SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception

				SetAbortAndClose(ex)

			Finally
				' Errors are reported as critical only when IsNotValidation is set as well as the
				' abort flag.
				If IsAbortAndClose AndAlso IsNotValidation Then
					MainForm.ScreenCriticalError(Me)
				End If
			End Try

		End Sub

        Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel

            Return _view.CreateScreen()

        End Function

		Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)

			_businessLogic.KeyDown(key)

		End Sub
        Public Overrides Sub SelectInitialControl()	  'Make sure Initial Control is Visible, Enabled and Tabstop set True
            If InitialControl IsNot Nothing Then

                InitialControl.Focus()
                InitialControl.Select()

            Else
                SelectFirstControl()
            End If
        End Sub
        ''' <summary>
        ''' Skips controls that are not tab stops by recursing. Once a skipped control is found, the
        ''' search continues in the direction given by isForward. With the default limit of 50, the
        ''' 51st call returns Nothing.
        ''' </summary>
        Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control

			currentIndex += 1

			If currentIndex > limit Then
				Return Nothing


			End If
			' Screen is late-bound, so this calls the form's own GetNextControl, which walks the
			' tab order.
			Dim ctl As Control = CType(Screen.GetNextControl(ctl:=currentControl, forward:=isForward), Control)

			If ctl IsNot Nothing AndAlso Not ctl.TabStop Then
				Return GetNextControl(ctl, isForward, currentIndex, limit)
			Else
				Return ctl
			End If

		End Function
		Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)

			' Because wrap is True, F8 on the last tab stop moves to the first and F7 on the first
			' moves to the last.
			Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)

        End Sub
		Friend Sub SelectFirstControl()
            ' Starting from the form itself selects its first tab stop, including controls nested
            ' in containers.
            Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

            If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
                DirectCast(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
            End If

        End Sub

    End Class

    ''' <summary>
    ''' Snapshot of the editor mode built by BusinessLogic.GetState, immutable after construction.
    ''' </summary>
    Public Structure State

        Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean)

            _Add = Add
            _Edit = Edit

        End Sub
        Public ReadOnly Property Add() As Boolean
            Get
                Return _Add
            End Get
        End Property
        Public ReadOnly Property Edit() As Boolean
            Get
                Return _Edit
            End Get
        End Property

        Private _Add As Boolean
        Private _Edit As Boolean


    End Structure

	''' <summary>
	''' Binds the dialog's controls to the BusinessLogic handlers. The handlers are bound to the
	''' BusinessLogic instance that exists at construction, so Initialise creates that first.
	''' </summary>
	Public Class Controller
		Public Sub New(ByVal config As Configuration)


			With config
				Dim temp = .Fields
				AddHandler temp.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
				AddHandler temp.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler temp.DefaultLocationIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.DefaultLocationIDComboBox_SelectedValueChanged
                AddHandler temp.IsAutoCollapseFilterPanelCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsAutoCollapseFilterPanelCheckBox_ToggleStateChanged
                AddHandler temp.IsAutoCollapseLeftMenuCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsAutoCollapseLeftMenuCheckBox_ToggleStateChanged

            End With

		End Sub

	End Class

End Namespace
