' Sets up and drives the stocktake-location completion dialog. Initialise checks the user's
' permission, builds the screen's collaborators once and runs custom initialisation. ShowScreen
' clears cached data and performs the first Refresh, and Refresh reloads controls, runs
' post-initialise checks, applies permissions and state, and focuses a control. IsInitialised
' stays False until ShowScreen finishes, which is how DataBinder and Refresh tell the first load
' from later ones. Failures in Initialise and Refresh become an abort-and-close state, which can
' then raise a critical screen error.
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers.Finders
Imports System.Diagnostics.CodeAnalysis

Namespace StocktakeStockLocation_StockCageComplete.Editor
  Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

#Region " New "

    ''' <summary>
    ''' Collaborators are created once in Initialise and each receives this configuration; they
    ''' reach one another through its properties.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods
    Private _SpawnParameters As SpawnParameters
    ''' <summary>
    ''' Set by Refresh from PostInitialise on the first load; a message there either closes the
    ''' screen when it is a validation or is thrown so the screen aborts.
    ''' </summary>
    Friend Property CustomMethodResult As Common.Structures.ICustomMethodResult
    Friend Property IsCloseOnSave As Boolean = True
    Friend Property IsResetOnSave As Boolean = False

#End Region

#Region " Initialise "

    Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
      Me.SpawnParameters = spawnParameters

      ' Reset before setup so an abort left from an earlier run does not carry over, and so the
      ' first Refresh treats the screen as not yet loaded.
      Me.IsInitialised = False
      Me.ClearAbortAndClose()

      Me.DialogWidth = 620
      Me.DialogHeight = 426

      Me.ScreenName = "StocktakeStockLocation_StockCageComplete.Editor"

      Me.ScreenTitle = "Complete Stock Item"

      ' Only an explicit AccessDenied for the Stocktake Complete group blocks the screen; any
      ' other permission type goes on to setup.
      If RalnoRo.WinForms.Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("Stocktake Complete", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
        Me.AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Stocktake Complete"), "You do not have permission to access to this screen", "Initialise")

      Else
        Try
          ' Each collaborator is created only if missing, so a repeated Initialise reuses them.
          ' The order matters: Controller's constructor attaches handlers to Fields and
          ' BusinessLogic, so both must exist before it is built.
          If _fields Is Nothing Then
            _fields = New Fields(Me)
          End If

          If _customMethods Is Nothing Then
            _customMethods = New CustomMethods(Me)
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

          _customMethods.Initialise()

        Catch ex As Common.Structures.ScreenDataException
          Me.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , , "Initialise")

        Catch ex As Exception
          Me.SetAbortAndClose(ex, , , , , , "Initialise")

        Finally
          ' Runs after either catch, so any abort recorded during setup is reported as a critical
          ' screen error.
          If Me.IsAbortAndClose Then
            MainForm.ScreenCriticalError(Me)
          End If
        End Try
      End If
    End Sub

    Public Overrides Sub ApplyInitialPermissions()
      With Me.Fields
        .WarningMessageTextBox.ControlPermissions.ApplyPermissionType()
        .WarningMessageTextBox_Label.ControlPermissions.ApplyPermissionType()
        .YNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
        .YNAnswerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
        .MainSaveButton.ControlPermissions.ApplyPermissionType()
      End With
    End Sub

#End Region

#Region " ShowScreen "

    Public Overrides Sub ShowScreen()
      ' Events are suppressed so clearing the cached rows does not fire control handlers.
      RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
      SCREENDATA.CacheItem = Nothing
      SCREENDATA.YNAnswerIDComboBox_CACHEITEM = Nothing
      RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False

      ' With IsInitialised still False, this Refresh resets the fields from the spawn parameters
      ' and runs PostInitialise; setting IsInitialised afterwards makes later Refreshes skip both.
      Me.Refresh()

      Me.DialogForm.AcceptButton = Me.Fields.MainSaveButton.ButtonControl
      Me.Fields.MainSaveButton.Caption = "Complete"
      Me.DataBinder.SetControlInitialValues()
      Me.IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()
      Try
        ' After the first load, controls are reloaded only when edits are pending or the cached
        ' screen data is no longer valid.
        If Not Me.IsInitialised OrElse
            _dataBinder.IsDirty OrElse
            Not SCREENDATA.IsValid Then

          _dataBinder.RefreshControls()
        End If

        Me.IsContentShowing = True

        If Not Me.IsInitialised Then
          Me.CustomMethodResult = _customMethods.PostInitialise()
          ' A validation message is shown and the screen closed; any other message is thrown so
          ' the catch below aborts the screen.
          If Me.CustomMethodResult.HasMessage Then
            If Me.CustomMethodResult.IsValidation Then
              RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(Me.CustomMethodResult.Message)
              Me.ValidateAndClose()
              ' Exit Sub still passes through Finally, where the critical error is raised only
              ' when the abort is not a validation.
              Exit Sub
            Else
              Throw New Common.Structures.ScreenDataException(Me.CustomMethodResult)
            End If
          End If
        End If

        _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Screen)
        Me.Fields.HeaderPanelSubTitleLabel.Caption = Me.DataBinder.GetScreenSubTitle

        _businessLogic.RefreshState()

        Me.SelectInitialControl()

        If Common.Helpers.APSV.IsRefreshMenuCount Then
          MainForm.RefreshMenuItems()
        End If

      Catch ex As Common.Structures.ScreenDataException
        Me.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , , "Refresh")

      Catch ex As Exception
        Me.SetAbortAndClose(ex, , , , , , "Refresh")

      Finally
        If Me.IsAbortAndClose AndAlso Me.IsNotValidation Then
          MainForm.ScreenCriticalError(Me)
        End If
      End Try
    End Sub

#End Region

#Region " GetScreenView "

    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
      Return _view.CreateScreen
    End Function

#End Region

#Region " Windows Form Events "

    Public Overrides Sub KeyDown(key As KeyEventArgs)
      _businessLogic.KeyDown(key)
    End Sub

#End Region

#Region " SelectInitialControl "

    Public Overrides Sub SelectInitialControl()
      If Me.InitialControl IsNot Nothing Then
        Me.InitialControl.Focus()
        Me.InitialControl.Select()
      Else
        Me.SelectFirstControl()
      End If
    End Sub

#End Region

#Region " Selection Navigation "

    ''' <summary>
    ''' Will skip controls that have TabStop as False and run recursively. uses limit to stop control loops
    ''' </summary>
    <SuppressMessage("Microsoft.Performance", "CA1822", Justification:="Used from Controller")> _
    Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control
      ' The index counts lookups across recursive calls; with the default limit of 50, the 51st
      ' call returns Nothing, so a run of non-tab-stop controls cannot recurse forever.
      currentIndex += 1
      If currentIndex > limit Then
        Return Nothing
      End If
      ' Screen is typed Object, so this and the other Screen calls bind at run time against the
      ' dialog form.
      Dim nextControl As Control = CType(Me.Screen.GetNextControl(ctl:=currentControl, forward:=isForward), Control)
      If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then
        Return GetNextControl(currentControl:=nextControl, isForward:=isForward, currentIndex:=currentIndex, limit:=limit)
      End If
      Return nextControl
    End Function

    <SuppressMessage("Microsoft.Performance", "CA1822", Justification:="Used from Controller")> _
    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
      Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstControl()
      ' Starting from the form itself with wrap on selects its first tab-stop control, nested ones
      ' included.
      Me.Screen.SelectNextControl(ctl:=Me.Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
      ' A text box selected this way also has its text selection reset.
      If TypeOf Me.Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
        DirectCast(Me.Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
      End If
    End Sub

#End Region

#Region " SpawnParameters "

    Public Property SpawnParameters As SpawnParameters
      Get
        Return _SpawnParameters
      End Get
      Set(value As SpawnParameters)
        _SpawnParameters = value
      End Set
    End Property

#End Region

    Public Sub New()

    End Sub

#Region "  Propeties "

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
        ' Shadows the base Fields member, casting the inherited _fields object to this screen's
        ' Fields type.
        Return CType(_fields, Fields)
      End Get
    End Property

#End Region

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

  End Class
End Namespace
