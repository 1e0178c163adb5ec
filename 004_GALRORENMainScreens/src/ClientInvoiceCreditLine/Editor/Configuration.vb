' Sets up and drives the dialog for adding or editing one client invoice credit line. Initialise
' checks the user's permission for the Client Invoices group and then creates the fields, data
' binder, business logic, controller and view, each handed this object so they share its state.
' ShowScreen clears the cached data and runs Refresh. Only after that does it mark the screen
' initialised, so the first Refresh makes the data binder reset and reload every control. A
' failure while building or refreshing is recorded through SetAbortAndClose and reported to the
' main form as a critical screen error.
Option Explicit On

Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Settings

Namespace ClientInvoiceCreditLine.Editor

  Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration
    Dim _view As View
    Dim _dataBinder As DataBinder
    Dim _businessLogic As BusinessLogic
    Dim _controller As Controller
    Dim _SpawnParameters As SpawnParameters
    ''' <summary>
    ''' Defaults: the dialog closes after a save and is not reset; other parts of the screen read
    ''' and change these through the Friend properties below.
    ''' </summary>
    Dim _IsCloseOnSave As Boolean = True
    Dim _IsResetOnSave As Boolean = False

    Public Property SpawnParameters As SpawnParameters
      Get
        Return _SpawnParameters
      End Get
      Set(value As SpawnParameters)
        _SpawnParameters = value
      End Set
    End Property

    Friend Property IsCloseOnSave As Boolean
      Get
        Return _IsCloseOnSave
      End Get
      Set(value As Boolean)
        _IsCloseOnSave = value
      End Set
    End Property

    Friend Property IsResetOnSave As Boolean
      Get
        Return _IsResetOnSave
      End Get
      Set(value As Boolean)
        _IsResetOnSave = value
      End Set
    End Property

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

    ''' <summary>
    ''' Casts the base class's field holder to this screen's Fields; Initialise creates it as a
    ''' Fields instance, so the cast holds once Initialise has run.
    ''' </summary>
    Friend ReadOnly Property Fields As Fields
      Get
        Return DirectCast(_fields, Fields)
      End Get
    End Property

    ''' <summary>
    ''' True when the focused control on the dialog is named CancelButton; Screen is typed Object,
    ''' so this member access is late bound.
    ''' </summary>
    Friend ReadOnly Property IsCancelButtonActive As Boolean
      Get
        Return Screen.ActiveControl.Name = "CancelButton"
      End Get
    End Property

    Public Overrides Sub Initialise(spawnParams As ISpawnParameters)
      SpawnParameters = CType(spawnParams, SpawnParameters)
      ' Resetting IsInitialised makes the next Refresh reload every control from scratch, and
      ' clearing the abort flag means the Finally check below reflects only this call.
      IsInitialised = False
      ClearAbortAndClose()
      DialogWidth = 620
      DialogHeight = 487
      ScreenName = "ClientInvoiceCreditLine.Editor"
      ScreenTitle = "Add Credit Line"

      Dim permissionType As RalnoRo.WinForms.Security.PermissionType = Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("Client Invoices", False)
      ' Only an AccessDenied permission stops set-up here; any other permission type lets it
      ' continue, and per-control permissions are applied in ApplyInitialPermissions.
      If permissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
        AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Client Invoices"), "You do not have permission to access to this screen", "Initialise")
        Return
      End If

      Try
        ' Each part is created only if missing, so calling Initialise again on the same object
        ' keeps the existing parts.
        If _fields Is Nothing Then _fields = New Fields(Me)
        If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
        If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
        If _controller Is Nothing Then _controller = New Controller(Me)
        If _view Is Nothing Then _view = New View(Me)

      Catch exSD As GALROREN.Common.Structures.ScreenDataException
        SetAbortAndClose(exSD, exSD.Message, exSD.ParameterText, exSD.UserErrorMessage, Nothing)
        ' Return leaves the Sub, but the Finally block still runs and raises the critical error.
        Return

      Catch ex As Exception
        SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

      Finally
        ' Both catch blocks set the abort flag, so either kind of exception reaches
        ' ScreenCriticalError here.
        If IsAbortAndClose Then
          MainForm.ScreenCriticalError(Me)
        End If
      End Try

    End Sub

    Public Overrides Sub ApplyInitialPermissions()
      ' Each input control and its label get their permission type applied, followed by the save
      ' button.
      With Fields
        .DebitCreditInvoiceLineTypeIDComboBox.ControlPermissions.ApplyPermissionType()
        .DebitCreditInvoiceLineTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
        .DescriptionTextBox.ControlPermissions.ApplyPermissionType()
        .DescriptionTextBox_Label.ControlPermissions.ApplyPermissionType()
        .ItemPriceTextBox.ControlPermissions.ApplyPermissionType()
        .ItemPriceTextBox_Label.ControlPermissions.ApplyPermissionType()
        .ItemQtyTextBox.ControlPermissions.ApplyPermissionType()
        .ItemQtyTextBox_Label.ControlPermissions.ApplyPermissionType()
        .NCRRefTextBox.ControlPermissions.ApplyPermissionType()
        .NCRRefTextBox_Label.ControlPermissions.ApplyPermissionType()
        .RelatedClientInvoiceSummaryLineIDComboBox.ControlPermissions.ApplyPermissionType()
        .RelatedClientInvoiceSummaryLineIDComboBox_Label.ControlPermissions.ApplyPermissionType()
        .MainSaveButton.ControlPermissions.ApplyPermissionType()
      End With
    End Sub

    Public Overrides Sub ShowScreen()
      ' Events are suppressed while the cached rows are cleared, so no control handler reacts to
      ' the emptied data.
      WFSV.IsSuppressEvents = True
      SCREENDATA.CacheItem = Nothing
      SCREENDATA.DebitCreditInvoiceLineTypeIDComboBox_CACHEITEM = Nothing
      SCREENDATA.RelatedClientInvoiceSummaryLineIDComboBox_CACHEITEM = Nothing
      WFSV.IsSuppressEvents = False

      ' Refresh runs while IsInitialised is still False, which makes the data binder reset all
      ' fields and load from the spawn parameters.
      Refresh()

      ' Pressing Enter in the dialog triggers the save button.
      DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl

      DataBinder.SetControlInitialValues()

      ' Set last, so later Refresh calls keep the loaded values unless the data is dirty or
      ' invalid.
      IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()
      Try
        ' Controls are reloaded on the first showing, when the binder reports changes, or when the
        ' screen data no longer checks as valid; otherwise the current values stay.
        If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then
          _dataBinder.RefreshControls()
        End If

        IsContentShowing = True

        _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Screen)
        _businessLogic.RefreshState()

        SelectInitialControl()

        If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

      Catch exSD As GALROREN.Common.Structures.ScreenDataException
        SetAbortAndClose(exSD, exSD.Message, exSD.ParameterText, exSD.UserErrorMessage, Nothing)
        Return

      Catch ex As Exception
        SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

      Finally
        ' Unlike Initialise, an abort is escalated here only when it is not a validation failure.
        If IsAbortAndClose AndAlso IsNotValidation Then
          MainForm.ScreenCriticalError(Me)
        End If
      End Try
    End Sub

    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
      Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
      _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectInitialControl()
      If InitialControl IsNot Nothing Then
        InitialControl.Focus()
        InitialControl.Select()
      Else
        SelectFirstControl()
      End If
    End Sub

    ''' <summary>
    ''' Walks the tab order from currentControl, recursing past controls whose TabStop is False.
    ''' Each call adds one to currentIndex: with the defaults the first call makes it 1, and the
    ''' 51st call exceeds the limit of 50 and returns Nothing, so a form with no tab stop cannot
    ''' recurse forever. Nothing is also returned when the form has no further control, because this
    ''' walk does not wrap.
    ''' </summary>
    Friend Overloads Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control
      currentIndex += 1
      If currentIndex > limit Then
        Return Nothing
      End If

      Dim nextControl As Control = CType(Screen.GetNextControl(ctl:=currentControl, forward:=isForward), Control)

      If (nextControl IsNot Nothing) AndAlso (Not nextControl.TabStop) Then
        Return GetNextControl(nextControl, isForward, currentIndex, limit)
      Else
        Return nextControl
      End If
    End Function

    ''' <summary>
    ''' Shadows the base member and always wraps round the tab order, skipping controls that are not
    ''' tab stops and searching nested containers.
    ''' </summary>
    Friend Shadows Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
      Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    ''' <summary>
    ''' Starts from the form itself, so the first tab-stop control gets focus; a NonMaskedTextBox
    ''' then has its selection reset.
    ''' </summary>
    Friend Sub SelectFirstControl()
      Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
      If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
        CType(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
      End If
    End Sub

  End Class

End Namespace
