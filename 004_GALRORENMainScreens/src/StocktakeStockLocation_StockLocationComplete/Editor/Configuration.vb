' Builds and drives the dialog that completes a stocktake stock location. It owns the screen's
' Fields, CustomMethods, DataBinder, BusinessLogic, Controller and View, creates each one once in
' Initialise, and lets them reach one another through itself. The host calls Initialise and then
' ShowScreen. ShowScreen clears the cached record and runs Refresh before it marks the screen
' initialised. Refresh reloads data through the DataBinder when needed, runs PostInitialise on the
' first pass, applies permissions and state through BusinessLogic, and sets focus. Failures are
' recorded with SetAbortAndClose, and when the abort flag is set they are reported to the main
' form as a critical screen error.
Namespace StocktakeStockLocation_StockLocationComplete.Editor
Public Class Configuration
  Inherits RalnoRo.WinForms.Base.Configuration
#Region " Declarations "
#Region " Components "
  Private _view As GALROREN.Main.Screens.StocktakeStockLocation_StockLocationComplete.Editor.View
  Private _dataBinder As GALROREN.Main.Screens.StocktakeStockLocation_StockLocationComplete.Editor.DataBinder
  Private _businessLogic As GALROREN.Main.Screens.StocktakeStockLocation_StockLocationComplete.Editor.BusinessLogic
  Private _controller As GALROREN.Main.Screens.StocktakeStockLocation_StockLocationComplete.Editor.Controller
  Private _customMethods As GALROREN.Main.Screens.StocktakeStockLocation_StockLocationComplete.Editor.CustomMethods
#End Region

#Region " SpawnParameters "
  Public Property SpawnParameters() As GALROREN.Main.Screens.StocktakeStockLocation_StockLocationComplete.Editor.SpawnParameters
    Get
      Return _SpawnParameters
    End Get
    Set(value As GALROREN.Main.Screens.StocktakeStockLocation_StockLocationComplete.Editor.SpawnParameters)
      _SpawnParameters = value
    End Set
  End Property
  Private _SpawnParameters As GALROREN.Main.Screens.StocktakeStockLocation_StockLocationComplete.Editor.SpawnParameters
#End Region

#Region " CustomMethodsResults "
  Friend Property CustomMethodResult() As GALROREN.Common.Structures.ICustomMethodResult
    Get
      Return _CustomMethodResult
    End Get
    Set(value As GALROREN.Common.Structures.ICustomMethodResult)
      _CustomMethodResult = value
    End Set
  End Property
  Private _CustomMethodResult As GALROREN.Common.Structures.ICustomMethodResult
#End Region

#Region "Screen level settings"
  Friend Property IsCloseOnSave() As Boolean = True
  Friend Property IsResetOnSave() As Boolean = False
#End Region
#End Region

#Region "Properties "
#Region "Components"
  ''' <summary>
  ''' Returns DialogForm typed as Object, so members such as ActiveControl and SelectNextControl
  ''' used below are resolved late-bound at run time.
  ''' </summary>
  Friend ReadOnly Property Screen() As Object
    Get
      Return MyBase.DialogForm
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

  Friend ReadOnly Property IsCancelButtonActive() As Boolean
    Get
      ' Matches the Name that Fields gives MainCancelButton, so this is True while that button has
      ' focus.
      Return Screen.ActiveControl.Name = "CancelButton"
    End Get
  End Property

  Friend ReadOnly Property CustomMethods() As CustomMethods
    Get
      Return _customMethods
    End Get
  End Property

#End Region
#End Region

#Region "Methods "
#Region " Init / Load functions"
  Public Overrides Sub Initialise(spawnParams As RalnoRo.WinForms.Interfaces.ISpawnParameters)

    ' A different ISpawnParameters implementation throws InvalidCastException here, outside the
    ' Try block below.
    Me.SpawnParameters = CType(spawnParams, SpawnParameters)
    MyBase.IsInitialised = False
    ClearAbortAndClose()

    MyBase.DialogWidth = 620
    MyBase.DialogHeight = 426
    MyBase.ScreenName = "StocktakeStockLocation_StockLocationComplete.Editor"
    MyBase.ScreenTitle = String.Format("Complete {0}", GALROREN.Common.Resource.StockLocationName)

    'Check user has access to screen
    If RalnoRo.WinForms.Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("Stocktake Complete", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
      ' A denied user leaves before any component is created, and the Finally below does not run
      ' for this exit.
      AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Stocktake Complete"), "You do not have permission to access to this screen")
      Exit Sub
    End If

    ' Components are created only if they are missing, so a repeated Initialise reuses them. Order
    ' matters: the Controller constructor wires handlers from Fields and BusinessLogic, so both
    ' must exist before it runs.
    Try
      'Screen Components
      If _fields Is Nothing Then
        _fields = New Fields(Me)
      End If

      If _customMethods Is Nothing Then
        _customMethods = New CustomMethods(Me)
      End If

      'Render section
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

      ' Runs only after every component exists, so the custom code can reach any of them through
      ' this configuration.
      _customMethods.Initialise()

    Catch ex As Common.Structures.ScreenDataException
      ' Screen data errors supply their own parameter text and user message, while any other
      ' exception is recorded with defaults.
      SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      SetAbortAndClose(ex)
    Finally
      If IsAbortAndClose Then
        My.Forms.MainForm.ScreenCriticalError(Me)
      End If
    End Try

  End Sub

  Public Overrides Sub ApplyInitialPermissions()
    Dim screenFields As Fields = Me.Fields

    ' Applies permissions only to the controls that Fields places in the "Stocktake Complete"
    ' security group. The close button and the header labels have no group set.
    screenFields.WarningMessageTextBox.ControlPermissions.ApplyPermissionType()
    screenFields.WarningMessageTextBox_Label.ControlPermissions.ApplyPermissionType()
    screenFields.MainSaveButton.ControlPermissions.ApplyPermissionType()

  End Sub

  Public Overrides Sub ShowScreen()
    ' With the cache cleared, SCREENDATA.IsValid returns False, so the Refresh that follows always
    ' reloads the record.
    RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
    SCREENDATA.CacheItem = Nothing
    RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False

    Refresh()

    ' The Enter key now triggers the save button, whose caption changes from the &Save set in
    ' Fields to Complete.
    MyBase.DialogForm.AcceptButton = Me.Fields.MainSaveButton.ButtonControl
    Me.Fields.MainSaveButton.Caption = "Complete"

    'set initial values for the controls
    DataBinder.SetControlInitialValues()

    ' Set last so that IsInitialised is still False during the Refresh above. That makes
    ' RefreshControls reset the fields, and it makes Refresh run PostInitialise on this pass.
    MyBase.IsInitialised = True
  End Sub

  Public Overrides Sub Refresh()
    Try
      'collect and bind the data
      If Not MyBase.IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then
        ' Rebinds on the first pass, after edits, or when the cached record is missing or expired.
        ' For example, after ShowScreen clears the cache, IsValid is False and this step always
        ' runs.
        _dataBinder.RefreshControls() 'note: there is custom code inside this
      End If

      'Do a whole rebind of all data on screen, whether dirty or not
      MyBase.IsContentShowing = True

      If Not MyBase.IsInitialised Then
        ' A validation message is shown and the screen closes, while any other message becomes a
        ' ScreenDataException for the Catch below.
        CustomMethodResult = _customMethods.PostInitialise()
        If CustomMethodResult.HasMessage Then
          If CustomMethodResult.IsValidation Then
            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(CustomMethodResult.Message)
            ValidateAndClose()
            Exit Sub
          Else
            Throw New Common.Structures.ScreenDataException(CustomMethodResult)
          End If
        End If
      End If


      'Force Control Permissions to be checked 
      _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Screen)

      'transfer values from the DataBinder to the Screen
      Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle

      _businessLogic.RefreshState()
      SelectInitialControl()

      If Common.Helpers.APSV.IsRefreshMenuCount Then
        My.Forms.MainForm.RefreshMenuItems()
      End If

    Catch ex As Common.Structures.ScreenDataException
      SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      SetAbortAndClose(ex)
    Finally
      ' Only aborts that are not validation-related are escalated, so a validation failure just
      ' closes the screen.
      If IsAbortAndClose AndAlso IsNotValidation Then
        My.Forms.MainForm.ScreenCriticalError(Me)
      End If
    End Try
  End Sub
#End Region

#Region " Screen View functions "
  Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
    Return _view.CreateScreen
  End Function

  Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
    _businessLogic.KeyDown(key)
  End Sub

  Public Overrides Sub SelectInitialControl()
    If Not MyBase.InitialControl Is Nothing Then
      MyBase.InitialControl.Focus()
      MyBase.InitialControl.[Select]()
    Else
      SelectFirstControl()
    End If
  End Sub
#End Region

#Region " Helper functions, not overriding base class "
  'some controls youtube are very netsed, in an /down the tree branches
  'so use recursion to get to that control and check if it is visible or not
  Friend Function GetNextControl(currentControl As System.Windows.Forms.Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As System.Windows.Forms.Control
    ' Each recursive step adds one to currentIndex, and past limit (50 by default) the method
    ' returns Nothing. For example, from A, if B and C have TabStop off and D has it on, D is
    ' returned at currentIndex 3.
    currentIndex += 1
    If currentIndex > limit Then Return Nothing
    Dim nextControl As System.Windows.Forms.Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
    If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then
      Return GetNextControl(currentControl:=nextControl, isForward:=isForward, currentIndex:=currentIndex, limit:=limit)
    Else
      Return nextControl
    End If
  End Function

  Friend Sub SelectNextControl(currentControl As System.Windows.Forms.Control, isForward As Boolean)
    Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
  End Sub

  Friend Sub SelectFirstControl()
    ' Starting from the form itself focuses the first tab stop in tab order.
    Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
    If TypeOf (Screen.ActiveControl) Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox _
    Then
      CType(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
    End If
  End Sub
#End Region
#End Region
End Class
End Namespace
