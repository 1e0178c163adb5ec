' Configures the contract assignment editor screen. Initialise sets the dialog size and titles and
' checks the user's permission for the "Service Contracts" group. It then builds the Fields,
' DataBinder, BusinessLogic, Controller and View helpers, passing each this configuration so they
' can reach one another through its properties. ShowScreen must follow Initialise: it clears
' cached combo box items, refreshes, makes Save the accept button, loads initial values, and only
' then marks the screen initialised. Exceptions in Initialise or Refresh go through
' SetAbortAndClose, after which the main form is told of a critical screen error.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports GALROREN.Main.Screens.ServiceContractAssignment.Editor
Imports RalnoRo.WinForms.Interfaces

Namespace ServiceContractAssignment.Editor
  Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

#Region " Private Constants "

#End Region

#Region " Instance Fields "

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _SpawnParameters As SpawnParameters
    Private _IsCloseOnSave As Boolean
    Private _IsResetOnSave As Boolean


#End Region

    ''' <summary>
    ''' A new configuration starts with IsCloseOnSave set and IsResetOnSave cleared, and Initialise
    ''' leaves both unchanged.
    ''' </summary>
    Public Sub New()
      IsCloseOnSave = True
      IsResetOnSave = False
    End Sub

#Region " Public Properites  "

    Public Property SpawnParameters() As SpawnParameters
      Get
        Return _SpawnParameters
      End Get
      Set(ByVal value As SpawnParameters)
        _SpawnParameters = value
      End Set
    End Property

    Friend Property IsCloseOnSave() As Boolean
      Get
        Return _IsCloseOnSave
      End Get
      Set(ByVal value As Boolean)
        _IsCloseOnSave = value
      End Set
    End Property

    Friend Property IsResetOnSave() As Boolean
      Get
        Return _IsResetOnSave
      End Get
      Set(ByVal value As Boolean)
        _IsResetOnSave = value
      End Set
    End Property

    ''' <summary>
    ''' Typed as Object, so members used on it below, such as ActiveControl, GetNextControl and
    ''' SelectNextControl, are resolved at run time against DialogForm.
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
        Return _fields
      End Get
    End Property

    ''' <summary>
    ''' True only when the focused control on the dialog has the exact name "CancelButton".
    ''' </summary>
    Friend ReadOnly Property IsCancelButtonActive() As Boolean
      Get
        Return Screen.ActiveControl.Name = "CancelButton"
      End Get
    End Property

#End Region

#Region " ISupportConfiguration Methods "

    ''' <summary>
    ''' Called to ensure a new Form object is properly configured to work within mdi form
    ''' </summary>
    ''' <remarks>This method sets window properties and creates the View/Controller objects to complete initialisation.</remarks>
    Public Overrides Sub Initialise(ByVal spawnParams As ISpawnParameters)
      ' CType throws an InvalidCastException if spawnParams is not this editor's SpawnParameters
      ' type.
      Me.SpawnParameters = CType(spawnParams, SpawnParameters)
      ' The initialised and abort flags are reset so a repeated Initialise starts clean;
      ' ShowScreen sets IsInitialised back to True.
      IsInitialised = False
      ClearAbortAndClose()

      DialogWidth = 620
      DialogHeight = 400

      ScreenName = "ServiceContractAssignment.Editor"
      ScreenTitle = "Contract Assignment"

      ' When the permission is AccessDenied, the denial is reported and the method returns before
      ' any helper is created.
      If WFSV.CurrentUser.SecurityContext.GetPermissionType("Service Contracts", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
        AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Service Contracts"), "You do not have permission to access to this screen", "Initialise")
        Exit Sub
      End If
      Try
        ' Order matters because the Controller constructor subscribes BusinessLogic handlers to
        ' Fields controls, so both must exist first. The null checks make a repeated Initialise
        ' reuse existing helpers, so events are not subscribed twice.
        If _fields Is Nothing Then _fields = New Fields(Me)
        If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
        If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
        If _controller Is Nothing Then _controller = New Controller(Me)
        If _view Is Nothing Then _view = New View(Me)

        Exit Sub
      Catch ex As GALROREN.Common.Structures.ScreenDataException
        SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Exit Sub
      Catch ex As Exception
        SetAbortAndClose(ex)
        Exit Sub
      Finally
        ' Finally also runs on the Exit Sub paths, so the critical error is raised whenever a
        ' catch has set the abort flag.
        If IsAbortAndClose Then
          MainForm.ScreenCriticalError(Me)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Applies each listed control's configured permission type; MainCancelButton is not in the
    ''' list, so its state is left unchanged.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()
      With Me.Fields
        .IsInclUnknownManufactureYearCheckBox.ControlPermissions.ApplyPermissionType()
        .IsInclUnknownManufactureYearCheckBox_Label.ControlPermissions.ApplyPermissionType()
        .ManufactureYearFromComboBox.ControlPermissions.ApplyPermissionType()
        .ManufactureYearFromComboBox_Label.ControlPermissions.ApplyPermissionType()
        .ManufactureYearToComboBox.ControlPermissions.ApplyPermissionType()
        .ManufactureYearToComboBox_Label.ControlPermissions.ApplyPermissionType()
        .AssetModelIDComboBox.ControlPermissions.ApplyPermissionType()
        .AssetModelIDComboBox_Label.ControlPermissions.ApplyPermissionType()
        .ModelGroupIDComboBox.ControlPermissions.ApplyPermissionType()
        .ModelGroupIDComboBox_Label.ControlPermissions.ApplyPermissionType()
        .ServiceContractNameTextBox.ControlPermissions.ApplyPermissionType()
        .ServiceContractNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .ManufacturerIDComboBox.ControlPermissions.ApplyPermissionType()
        .ManufacturerIDComboBox_Label.ControlPermissions.ApplyPermissionType()
        .MainSaveButton.ControlPermissions.ApplyPermissionType()
        .MainDeleteButton.ControlPermissions.ApplyPermissionType()
        Exit Sub
      End With
    End Sub

    ''' <summary>
    ''' Called once Form has been added to mdi form to display data
    ''' </summary>
    Public Overrides Sub ShowScreen()
      ' Cache items are cleared while the global suppress flag is set, and the flag is restored
      ' before Refresh so later events are handled.
      WFSV.IsSuppressEvents = True
      SCREENDATA.CacheItem = Nothing
      SCREENDATA.ManufactureYearFromComboBox_CACHEITEM = Nothing
      SCREENDATA.ManufactureYearToComboBox_CACHEITEM = Nothing
      SCREENDATA.AssetModelIDComboBox_CACHEITEM = Nothing
      SCREENDATA.ModelGroupIDComboBox_CACHEITEM = Nothing
      SCREENDATA.ManufacturerIDComboBox_CACHEITEM = Nothing
      WFSV.IsSuppressEvents = False

      ' IsInitialised is still False here, so Refresh always rebinds the controls on first
      ' display.
      Refresh()
      DialogForm.AcceptButton = fields.MainSaveButton.ButtonControl
      DataBinder.SetControlInitialValues()

      IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()
      Try
        ' After initialisation, if the binder is clean and the screen data valid, controls keep
        ' their values and only permissions, subtitle and state are refreshed.
        If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then _dataBinder.RefreshControls()
        IsContentShowing = True
        _businessLogic.Main_RefreshControlPermissions(UserInteractionType.ReadOnly, Nothing)
        Fields.HeaderPanelSubTitleLabel.CAPTION = DataBinder.GetScreenSubTitle()
        _businessLogic.RefreshState()
        SelectInitialControl()
        If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

        Exit Sub
      Catch ex As GALROREN.Common.Structures.ScreenDataException
        SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Exit Sub
      Catch ex As Exception
        SetAbortAndClose(ex)
        Exit Sub
      Finally
        ' Unlike Initialise, the critical error is raised only when IsNotValidation is also true.
        If IsAbortAndClose AndAlso IsNotValidation Then
          MainForm.ScreenCriticalError(Me)
        End If
      End Try
    End Sub

    Public Overloads Overrides Function GetScreenView() As Layout.Panels.LayoutPanel
      Return _view.CreateScreen
    End Function

    Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
      _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectInitialControl()
      ' An explicitly set InitialControl takes precedence; otherwise focus goes to the first
      ' tab-stop control.
      If InitialControl IsNot Nothing Then
        InitialControl.Focus()
        InitialControl.Select()
        Exit Sub
      End If

      ' Select first control on screen thats TAB STOP ENABLED (default to TextBoxes First)
      SelectFirstControl()
    End Sub

    ''' <summary>
    ''' Wrapper Methods for Form Methods
    ''' </summary>
    Friend Function GetNextControl(ByVal currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean,
                                   Optional ByVal currentIndex As Int32 = 0, Optional limit As Int32 = 50) As System.Windows.Forms.Control
      ' Each recursive step that skips a control with TabStop False increases currentIndex. With
      ' the default limit of 50, the 51st call returns Nothing, which bounds the search if no
      ' tab-stop control is reached. Nothing is also returned when the form has no further control
      ' in that direction, because this path does not wrap.
      currentIndex += 1
      If currentIndex > limit Then
        Return Nothing
      Else
        Dim parent As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
        If parent IsNot Nothing AndAlso parent.TabStop = False Then
          Return GetNextControl(parent, isForward, currentIndex, limit)
        Else
          Return parent
        End If
      End If
    End Function

    Friend Sub SelectNextControl(ByVal currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean)
      ' Unlike GetNextControl, this wraps at the end of the tab order and lands only on tab-stop
      ' controls, including nested ones.
      Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    ''' <summary>
    ''' Select first control on screen thats TAB STOP ENABLED (default to TextBoxes First)
    ''' </summary>
    Friend Sub SelectFirstControl()
      ' Starting from the form itself selects the first tab-stop control in tab order; if it is a
      ' NonMaskedTextBox, its text selection is reset.
      Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
      If (TypeOf Screen.ActiveControl Is TextBoxes.NonMaskedTextBox) Then CType(Screen.ActiveControl, TextBoxes.NonMaskedTextBox).ResetSelection()
    End Sub

#End Region

  End Class

End Namespace
