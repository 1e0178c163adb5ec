' Sets up and runs the contact editor dialog. Initialise first checks the "Client Contacts"
' permission. It then creates the fields, data binder, business logic, controller and view, each
' of which is given this configuration. ShowScreen clears the cached screen data, refreshes, makes
' the save button the dialog's accept button and records the initial control values, and only then
' marks the screen initialised. Refresh reloads the controls only when needed, then reapplies
' permissions, subtitle and state, and places focus. Exceptions in Initialise are always reported
' to the main form as critical errors; in Refresh they are reported only when IsNotValidation
' holds.
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Controls.TextBoxes

Imports GALROREN.Common.Structures
Imports GALROREN.Common.Helpers
Imports GALROREN.Main.Screens.Contact.Editor.Fields

Namespace Contact.Editor
  Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

#Region " Class Level Objects "
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
#End Region

#Region " Properties"

    Public Property SpawnParameters As SpawnParameters
    Friend Property IsCloseOnSave As Boolean = True
    Friend Property IsResetOnSave As Boolean = False

    ''' <summary>
    ''' Returns DialogForm typed as Object, so calls through it, such as ActiveControl,
    ''' GetNextControl and SelectNextControl, are bound at run time.
    ''' </summary>
    Friend ReadOnly Property Screen As Object
      Get
        Return DialogForm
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
        ' _fields comes from the base class and is cast to this screen's Fields type; CType throws
        ' if it holds any other type.
        Return CType(_fields, Fields)
      End Get
    End Property

    Friend ReadOnly Property IsCancelButtonActive As Boolean
      Get
        ' True only while the dialog's focused control is named "CancelButton".
        Return Screen.ActiveControl.Name = "CancelButton"
      End Get
    End Property

#End Region

#Region " Configuration Implementation "
    Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
      Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

      ' Clears the initialised flag and any earlier abort state first, so the first Refresh after
      ' re-initialising reloads the controls and an earlier failure is not carried over.
      IsInitialised = False
      ClearAbortAndClose()

      DialogWidth = 820
      DialogHeight = 603
      ScreenName = "Contact.Editor"
      ScreenTitle = "Contact"

      ' The permission check comes before any component is created, so a denied user leaves with
      ' no fields, binder, logic, controller or view built.
      If WFSV.CurrentUser.SecurityContext.GetPermissionType("Client Contacts", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
        AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Client Contacts"), "You do not have permission to access to this screen")
        Exit Sub
      End If

      Try
        ' Each component is created only if it is still Nothing, so calling Initialise again
        ' reuses the existing instances.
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


      Catch sde As ScreenDataException
        ' A ScreenDataException passes its parameter text and user-facing message on; any other
        ' exception passes only the exception itself.
        SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)

      Catch ex As Exception
        SetAbortAndClose(ex)

      Finally
        ' Finally runs after either catch, so an abort flag set by either one triggers the
        ' critical-error handling.
        If IsAbortAndClose Then
          MainForm.ScreenCriticalError(Me)
        End If
      End Try

    End Sub

    ''' <summary>
    ''' Each editor control and its label, plus the edit-address, save and delete buttons, applies
    ''' its own ControlPermissions; a control missing from this list gets no initial permission
    ''' applied here.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()

      With Fields
        .DepartmentTextBox.ControlPermissions.ApplyPermissionType()
        .DepartmentTextBox_Label.ControlPermissions.ApplyPermissionType()

        .EmailAddressTextBox.ControlPermissions.ApplyPermissionType()
        .EmailAddressTextBox_Label.ControlPermissions.ApplyPermissionType()

        .FaxNoTextBox.ControlPermissions.ApplyPermissionType()
        .FaxNoTextBox_Label.ControlPermissions.ApplyPermissionType()

        .FirstNameTextBox.ControlPermissions.ApplyPermissionType()
        .FirstNameTextBox_Label.ControlPermissions.ApplyPermissionType()

        .IsActiveCheckBox.ControlPermissions.ApplyPermissionType()
        .IsActiveCheckBox_Label.ControlPermissions.ApplyPermissionType()

        .IsConsignmentSummaryRecipientCheckBox.ControlPermissions.ApplyPermissionType()
        .IsConsignmentSummaryRecipientCheckBox_Label.ControlPermissions.ApplyPermissionType()

        .IsForeignAssetRecipientCheckBox.ControlPermissions.ApplyPermissionType()
        .IsForeignAssetRecipientCheckBox_Label.ControlPermissions.ApplyPermissionType()

        .IsInvoiceRecipientCheckBox.ControlPermissions.ApplyPermissionType()
        .IsInvoiceRecipientCheckBox_Label.ControlPermissions.ApplyPermissionType()

        .IsKeyContactCheckBox.ControlPermissions.ApplyPermissionType()
        .IsKeyContactCheckBox_Label.ControlPermissions.ApplyPermissionType()

        .IsRepatAssetAllOwnerRecipientCheckBox.ControlPermissions.ApplyPermissionType()
        .IsRepatAssetAllOwnerRecipientCheckBox_Label.ControlPermissions.ApplyPermissionType()

        .IsRepatAssetSuggestedOwnerRecipientCheckBox.ControlPermissions.ApplyPermissionType()
        .IsRepatAssetSuggestedOwnerRecipientCheckBox_Label.ControlPermissions.ApplyPermissionType()

        .IsStatementApprovalRecipientCheckBox.ControlPermissions.ApplyPermissionType()
        .IsStatementApprovalRecipientCheckBox_Label.ControlPermissions.ApplyPermissionType()

        .IsWEEECheckBox.ControlPermissions.ApplyPermissionType()
        .IsWEEECheckBox_Label.ControlPermissions.ApplyPermissionType()

        .LastNameTextBox.ControlPermissions.ApplyPermissionType()
        .LastNameTextBox_Label.ControlPermissions.ApplyPermissionType()

        .MobilePhoneTextBox.ControlPermissions.ApplyPermissionType()
        .MobilePhoneTextBox_Label.ControlPermissions.ApplyPermissionType()

        .NotesTextBox.ControlPermissions.ApplyPermissionType()
        .NotesTextBox_Label.ControlPermissions.ApplyPermissionType()

        .OfficePhoneTextBox.ControlPermissions.ApplyPermissionType()
        .OfficePhoneTextBox_Label.ControlPermissions.ApplyPermissionType()

        .PositionTextBox.ControlPermissions.ApplyPermissionType()
        .PositionTextBox_Label.ControlPermissions.ApplyPermissionType()

        .TitleIDComboBox.ControlPermissions.ApplyPermissionType()
        .TitleIDComboBox_Label.ControlPermissions.ApplyPermissionType()

        .ShortAddressTextBox.ControlPermissions.ApplyPermissionType()
        .ShortAddressTextBox_Label.ControlPermissions.ApplyPermissionType()

        .Main_EditAddressButton.ControlPermissions.ApplyPermissionType()
        .MainSaveButton.ControlPermissions.ApplyPermissionType()
        .MainDeleteButton.ControlPermissions.ApplyPermissionType()

      End With

    End Sub

    Public Overrides Sub ShowScreen()
      ' The two cache items are cleared while WFSV.IsSuppressEvents is set, and the flag is reset
      ' before Refresh so later control changes raise events again.
      WFSV.IsSuppressEvents = True
      SCREENDATA.CacheItem = Nothing
      SCREENDATA.TitleIDComboBox_CACHEITEM = Nothing
      WFSV.IsSuppressEvents = False

      ' IsInitialised is still False at this point, so this Refresh always reloads the controls
      ' from data.
      Refresh()
      ' Pressing Enter in the dialog activates the save button.
      DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl

      ' Runs after Refresh, so the values recorded are those just loaded into the controls.
      _dataBinder.SetControlInitialValues()

      IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()
      Try
        ' Controls are reloaded if the screen is not yet initialised, the binder is dirty or the
        ' screen data is invalid. For example, a later Refresh with a clean binder and valid data
        ' keeps the current control values and only reapplies permissions, subtitle and state.
        If Not IsInitialised OrElse
         _dataBinder.IsDirty OrElse
         Not SCREENDATA.IsValid Then
          _dataBinder.RefreshControls()
        End If

        IsContentShowing = True
        _businessLogic.Main_RefreshControlPermissions(UserInteractionType.Unspecified)
        Fields.HeaderPanelSubTitleLabel.Caption = _dataBinder.GetScreenSubTitle()

        _businessLogic.RefreshState()
        SelectInitialControl()

        If APSV.IsRefreshMenuCount Then
          MainForm.RefreshMenuItems()
        End If

      Catch sde As ScreenDataException
        SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)

      Catch ex As Exception
        SetAbortAndClose(ex)

      Finally
        ' Unlike Initialise, an abort here reaches the main form only when IsNotValidation is also
        ' true.
        If IsAbortAndClose AndAlso IsNotValidation Then
          MainForm.ScreenCriticalError(Me)
        End If
      End Try
    End Sub

    Public Overrides Function GetScreenView() As LayoutPanel
      Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(key As KeyEventArgs)
      _businessLogic.KeyDown(key)
    End Sub

    ''' <summary>
    ''' Uses the configured InitialControl when set; otherwise focus goes to the dialog's first tab
    ''' stop.
    ''' </summary>
    Public Overrides Sub SelectInitialControl()
      If InitialControl IsNot Nothing Then
        InitialControl.Focus()
        InitialControl.Select()
      Else
        SelectFirstControl()
      End If
    End Sub

    ''' <summary>
    ''' Walks the tab order recursively, skipping controls whose TabStop is False. currentIndex
    ''' counts the steps: with the defaults the first call makes it 1, and the call that would make
    ''' it 51 returns Nothing, so Screen.GetNextControl is called at most 50 times. It also returns
    ''' Nothing when the form reports no next control.
    ''' </summary>
    Friend Function GetNextControl(currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
      currentIndex += 1
      If currentIndex > limit Then
        Return Nothing
      End If

      Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

      If nextControl IsNot Nothing AndAlso nextControl.TabStop = False Then
        Return GetNextControl(nextControl, isForward, currentIndex, limit)
      End If

      Return nextControl
    End Function

    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
      ' Moves among tab stops only, including nested containers, and wraps from the last control
      ' back to the first.
      Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)

    End Sub

    Friend Sub SelectFirstControl()
      ' Starting from the form itself selects its first tab stop; if that is a NonMaskedTextBox,
      ' its text selection is reset.
      Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
      If TypeOf Screen.ActiveControl Is NonMaskedTextBox Then
        DirectCast(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
      End If

    End Sub

#End Region

  End Class
End Namespace
