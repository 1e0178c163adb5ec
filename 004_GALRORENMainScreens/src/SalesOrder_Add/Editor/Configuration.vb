' Builds and drives the add editor dialog for a sales order. Initialise first checks the
' "Consignment Order Add" permission, then creates any missing Fields, CustomMethods, DataBinder,
' BusinessLogic, Controller and View, hands each one this configuration, and runs
' CustomMethods.Initialise. ShowScreen clears the cached items, calls Refresh, sets the accept
' button and the initial values, and only then sets IsInitialised. Refresh therefore sees its
' first pass as uninitialised and runs PostInitialise. Failures go to SetAbortAndClose, and
' MainForm.ScreenCriticalError then reports them.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Helpers
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Helpers
Imports GALROREN.Common

Namespace SalesOrder_Add.Editor
Public Class Configuration
 Inherits RalnoRo.WinForms.Base.Configuration


#Region "Data"

#Region "Dims and Props"

  ''' <summary>
  ''' Initialise creates these parts once and keeps them across later calls, so event handlers are
  ''' not attached twice.
  ''' </summary>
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
  ''' Screen is typed Object, so ActiveControl, GetNextControl and SelectNextControl on it are
  ''' resolved by late binding at run time.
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
      Return CType(_fields, Fields)
    End Get
  End Property

  ''' <summary>
  ''' Matches the active control by its Name string alone, not by reference.
  ''' </summary>
  Friend ReadOnly Property IsCancelButtonActive As Boolean
    Get
      Return Screen.ActiveControl.Name = "CancelButton"
    End Get
  End Property

  Friend ReadOnly Property CustomMethods As CustomMethods
    Get
      Return _customMethods
    End Get
  End Property

  Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
    Me.SpawnParameters = spawnParameters
    ' Resetting IsInitialised makes the next Refresh act as a first showing, which runs
    ' PostInitialise and forces a control refresh.
    Me.IsInitialised = False
    Me.ClearAbortAndClose()

    Me.DialogWidth = 520
    Me.DialogHeight = 313

    Me.ScreenName = "SalesOrder_Add.Editor"
    Me.ScreenTitle = "Add Transfer Order"

    ' A DENY result reaches AccessDenied and returns before the Try, so no part is built and the
    ' Finally check does not run.
    If Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("Consignment Order Add") = RalnoRo.WinForms.Security.PermissionType.DENY Then
      AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Consignment Order Add"), "You do not have permission to access to this screen", "Initialise")
      Return
    End If

    Try
      ' Each part is created only when it is missing, so a second Initialise keeps the existing
      ' instances.
      If Me.Fields Is Nothing Then
        Me._fields = New Fields(Me)
      End If

      If Me.CustomMethods Is Nothing Then _customMethods = New CustomMethods(Me)

      If Me._dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)

      If Me._businessLogic Is Nothing Then
        Me._businessLogic = New BusinessLogic(Me)
      End If

      ' The Controller constructor attaches handlers from Fields to BusinessLogic, so both must
      ' already exist when it runs.
      If Me._controller Is Nothing Then
        Me._controller = New Controller(Me)
      End If

      If Me._view Is Nothing Then
        Me._view = New View(Me)
      End If

      CustomMethods.Initialise()

    Catch ex As ScreenDataException
      Me.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage,, , "Initialise")
    Catch ex As Exception
      Me.SetAbortAndClose(ex,,,,, , "Initialise")
    Finally
      ' ClearAbortAndClose ran at the start, so the flag here reflects only failures caught in
      ' this Try.
      If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
    End Try
  End Sub

  Public Overrides Sub ApplyInitialPermissions()
    With Me.Fields
      .ClientInvoiceGroupTypeIDComboBox.ControlPermissions.ApplyPermissionType()
      .ClientInvoiceGroupTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      .InvalidAssetCountTextBox.ControlPermissions.ApplyPermissionType()
      .InvalidAssetCountTextBox_Label.ControlPermissions.ApplyPermissionType()
      .ClientInvoiceGroupIDComboBox.ControlPermissions.ApplyPermissionType()
      .ClientInvoiceGroupIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      .ConsignmentClientNameTextBox.ControlPermissions.ApplyPermissionType()
      .ConsignmentClientNameTextBox_Label.ControlPermissions.ApplyPermissionType()
      .MainSaveButton.ControlPermissions.ApplyPermissionType()
    End With
  End Sub

  Public Overrides Sub ShowScreen()
    ' The cache items are cleared while IsSuppressEvents is set, and the flag is restored before
    ' Refresh runs.
    Settings.WFSV.IsSuppressEvents = True
    SCREENDATA.CacheItem = Nothing
    SCREENDATA.ClientInvoiceGroupTypeIDComboBox_CACHEITEM = Nothing
    SCREENDATA.ClientInvoiceGroupIDComboBox_CACHEITEM = Nothing
    Settings.WFSV.IsSuppressEvents = False
    ' Refresh runs while IsInitialised is still False, so it always rebinds controls and runs
    ' PostInitialise on showing.
    Refresh()
    Me.DialogForm.AcceptButton = Me.Fields.MainSaveButton.ButtonControl
    Me.DataBinder.SetControlInitialValues()
    Me.IsInitialised = True
  End Sub

  Public Overrides Sub Refresh()
    Try
      ' After the first showing, controls are reloaded only when the binder is dirty or SCREENDATA
      ' is not valid.
      If Not IsInitialised OrElse
               _dataBinder.IsDirty OrElse
               Not SCREENDATA.IsValid Then
        _dataBinder.RefreshControls()
      End If

      IsContentShowing = True

      If Not Me.IsInitialised Then
        CustomMethodResult = CustomMethods.PostInitialise()
        ' A validation message is shown and the dialog closes through ValidateAndClose. Any other
        ' message is thrown and caught below as a ScreenDataException.
        If CustomMethodResult.HasMessage Then
          If CustomMethodResult.IsValidation Then
            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(CustomMethodResult.Message, False)
            Me.ValidateAndClose()
            Return
          Else
            Throw New ScreenDataException(CustomMethodResult)
          End If
        End If
      End If

      Me._businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.VIEW)

      Me.Fields.HeaderPanelSubTitleLabel.Caption = Me.DataBinder.GetScreenSubTitle()

      Me._businessLogic.RefreshState()
      SelectInitialControl()

      If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
    Catch ex As ScreenDataException
      SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage,, , "Refresh")
    Catch ex As Exception
      SetAbortAndClose(ex,,,,, , "Refresh")
    Finally
      ' The critical-error report is skipped when IsNotValidation() returns False.
      If IsAbortAndClose AndAlso IsNotValidation() Then MainForm.ScreenCriticalError(Me)
    End Try
  End Sub

  Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
    Return _view.CreateScreen()
  End Function

#End Region

#End Region

#Region "Methods"

  Public Overrides Sub KeyDown(key As KeyEventArgs)
    Me._businessLogic.KeyDown(key)
  End Sub

  Public Overrides Sub SelectInitialControl()
    If Not InitialControl Is Nothing Then
      InitialControl.Focus()
      InitialControl.[Select]()
    Else
      SelectFirstControl()
    End If
  End Sub

#Region "Friend Methods"

  ''' <summary>
  ''' Skips controls without TabStop by recursing, counting calls in currentIndex. With the
  ''' defaults, the first call raises currentIndex to 1, and the 51st call, which reaches 51 and
  ''' exceeds the limit of 50, returns Nothing. A Nothing from Screen.GetNextControl is returned as
  ''' is.
  ''' </summary>
  Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control
    currentIndex += 1
    If currentIndex > limit Then Return Nothing

    Dim ctl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
    If Not ctl Is Nothing AndAlso Not ctl.TabStop Then
      Return GetNextControl(ctl, isForward:=isForward, currentIndex:=currentIndex, limit:=limit)
    Else
      Return ctl
    End If
  End Function

  Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
    ' With wrap set, moving forward past the last tab stop continues from the first one.
    Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
  End Sub

  Friend Sub SelectFirstControl()
    ' Passing the form itself as the starting control selects its first tab-stop control.
    Me.Screen.SelectNextControl(ctl:=Me.Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

    ' A NonMaskedTextBox that receives focus this way also has its selection reset.
    If TypeOf Me.Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
      CType(Me.Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
    End If
  End Sub

#End Region

#End Region

End Class
End Namespace
