' Runs a dialog editor for one debit and credit line type record. Initialise checks the user's
' rights on the "Client Invoices" group, then builds Fields, DataBinder, BusinessLogic, Controller
' and View. Each part gets this configuration and reaches the others through its properties.
' ShowScreen clears the cached screen data and calls Refresh. Refresh reloads the controls when
' needed, then reapplies permissions, state and focus. Errors in Initialise or Refresh become an
' abort-and-close that is reported to the main form.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Structures
Imports GALROREN.Common
Imports GALROREN.Common.Helpers.APSV
Imports GALROREN.Common.DAL.Silos
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Layout.Panels
Imports GALROREN.Main.Screens.DebitCreditInvoiceLineType.Editor
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Constants
Imports GALROREN.Main.GALROREN.Main
Imports GALROREN.Common.DAL.Framework
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports System.Windows.Forms

Namespace DebitCreditInvoiceLineType.Editor
Public Class Configuration
  Inherits RalnoRo.WinForms.Base.Configuration

  Private _view As View
  Private _dataBinder As DataBinder
  Private _businessLogic As BusinessLogic
  Private _controller As Controller

  Public Property SpawnParameters As Editor.SpawnParameters

  Friend Property IsCloseOnSave As Boolean = True
  Friend Property IsResetOnSave As Boolean = False

  ''' <summary>
  ''' Typed as Object, so members such as ActiveControl and GetNextControl on the dialog form are
  ''' bound late, at run time.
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

  Friend Shadows ReadOnly Property Fields As Fields
    Get
      Return _fields
    End Get
  End Property

  ''' <summary>
  ''' True only while the focused control is named "CancelButton".
  ''' </summary>
  Friend ReadOnly Property IsCancelButtonActive As Boolean
    Get
      Return Screen.ActiveControl.Name = "CancelButton"
    End Get
  End Property

  Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)

    Me.SpawnParameters = spawnParameters

    ' Reset so that the next Refresh takes the full reload path, which restores spawn values and
    ' reloads both combo lists.
    IsInitialised = False
    ClearAbortAndClose()

    DialogWidth = 420
    DialogHeight = 313
    ScreenName = "DebitCreditInvoiceLineType.Editor"
    ScreenTitle = "Debit & Credit Line Type"

    ' Access is governed by the "Client Invoices" security group. A permission of Access Denied exits
    ' before any screen part is built.
    If WFSV.CurrentUser.SecurityContext.GetPermissionType("Client Invoices", False) = PermissionType.AccessDenied Then
      AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Client Invoices"), "You do not have permission to access to this screen", "Initialise")
      Exit Sub
    End If

    Try

      ' Each part is created only once, so a repeated Initialise reuses the existing parts. The
      ' order matters because the Controller constructor reads Fields and BusinessLogic.
      If _fields Is Nothing Then _fields = New Fields(Me)
      If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
      If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
      If _controller Is Nothing Then _controller = New Controller(Me)
      If _view Is Nothing Then _view = New View(Me)


    Catch ex As ScreenDataException
      SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
    Catch ex As Exception
      SetAbortAndClose(ex)
    Finally
      ' A failed Initialise is reported to the main form as a critical screen error.
      If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
    End Try
  End Sub

  Overrides Sub ApplyInitialPermissions()

    Dim f As Fields = Fields

    f.InvoiceTypeIDComboBox.ControlPermissions.ApplyPermissionType()
    f.InvoiceTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
    f.IsNCRRefReqCheckBox.ControlPermissions.ApplyPermissionType()
    f.IsNCRRefReqCheckBox_Label.ControlPermissions.ApplyPermissionType()
    f.LineTypeNameTextBox.ControlPermissions.ApplyPermissionType()
    f.LineTypeNameTextBox_Label.ControlPermissions.ApplyPermissionType()
    f.NominalCodeIDComboBox.ControlPermissions.ApplyPermissionType()
    f.NominalCodeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
    f.MainSaveButton.ControlPermissions.ApplyPermissionType()
  End Sub

  Overrides Sub ShowScreen()

    ' Events are suppressed while the cache items are cleared, so no change handlers fire during
    ' the reset.
    WFSV.IsSuppressEvents = True
    ' As we have the dropdown ComboBox controls stored in the cache items which are accessed as the datasources then we must load them first
    SCREENDATA.CacheItem = Nothing
    SCREENDATA.InvoiceTypeIDComboBox_CACHEITEM = Nothing
    SCREENDATA.NominalCodeIDComboBox_CACHEITEM = Nothing
    WFSV.IsSuppressEvents = False
    Refresh()

    'The default button on the form must be set for the field which should validated first on the screen
    DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
    ' The Save button is made the accept button before the initial values are set.
    DataBinder.SetControlInitialValues()
    ' Set only after the first Refresh. Later refreshes skip the reset to spawn values and reload
    ' only when the binder is dirty or the screen data is invalid.
    IsInitialised = True
  End Sub

  Overrides Sub Refresh()

    Try
      ' On the first showing, or with unsaved edits or invalid screen data, the controls are
      ' reloaded from the data layer. Otherwise the current values are kept.
      If IsInitialised = False OrElse _dataBinder.IsDirty OrElse SCREENDATA.IsValid() = False Then _dataBinder.RefreshControls()
      IsContentShowing = True
      _businessLogic.Main_RefreshControlPermissions(UserInteractionType.ScreenRefresh)
      _businessLogic.RefreshState()
      SelectInitialControl()
      If APSV.IsRefreshMenuCount = True Then MainForm.RefreshMenuItems()
    Catch ex As ScreenDataException
      SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
    Catch ex As Exception
      SetAbortAndClose(ex)
    Finally
      ' Only aborts that are not validation failures are reported as critical errors.
      If IsAbortAndClose AndAlso IsNotValidation Then MainForm.ScreenCriticalError(Me)
    End Try
  End Sub

  Overrides Function GetScreenView() As LayoutPanel
    Return _view.CreateScreen()
  End Function

  Overrides Sub KeyDown(key As KeyEventArgs)
    _businessLogic.KeyDown(key)
  End Sub

  Overrides Sub SelectInitialControl()
    ' A preset InitialControl takes priority. Otherwise focus goes to the first tab stop.
    If InitialControl IsNot Nothing Then
      InitialControl.Focus()
      InitialControl.Select()
    Else
      SelectFirstControl()
    End If
  End Sub

  'Checks that a lot of the control support the tabstop function .. as ReadOnly Controls don't
  Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional ByVal currentIndex As Integer = 00, Optional ByVal limit As Integer = 50) As Control
    ' currentIndex counts the steps taken. With the default limit of 50, the 51st call returns
    ' Nothing, so a chain of controls without tab stops cannot recurse forever.
    currentIndex += 1
    If currentIndex > limit Then
      Return Nothing
    End If
    Dim nextControl As Control = Screen.GetNextControl(currentControl, isForward)
		' A control with TabStop False is skipped by searching again from it. A Nothing result is
		' returned unchanged.
		If nextControl IsNot Nothing AndAlso nextControl.TabStop = False Then
			Return GetNextControl(nextControl, isForward, currentIndex, limit)
		End If
    Return nextControl
  End Function

	Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
		' The flags select only tab-stop controls, include nested children and wrap around past
		' the last control.
		Screen.SelectNextControl(currentControl, isForward, True, True, True)
	End Sub

  Friend Sub SelectFirstControl()
    ' Starting from the form itself selects its first tab-stop control. A NonMaskedTextBox that
    ' gains focus has its text selection reset.
    Screen.SelectNextControl(Screen, True, True, True, True)
    If TypeOf Screen.ActiveControl Is NonMaskedTextBox Then
      CType(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
    End If
  End Sub

End Class
End Namespace
