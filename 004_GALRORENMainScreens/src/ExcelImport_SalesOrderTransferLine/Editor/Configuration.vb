' Sets up and runs the import dialog. It sizes and titles the form, checks the user's permission
' on the import security group, and builds the Fields, CustomMethods, DataBinder, BusinessLogic,
' Controller and View components, all sharing this instance. ShowScreen clears cached data, calls
' Refresh, sets the default button and captions, then marks the screen initialised. Later Refresh
' calls reload controls only when the screen is uninitialised or dirty, or its data is invalid.
' Refresh also reapplies button permissions, the subtitle and BusinessLogic's state, while the
' focus helpers walk the tab stops of the dialog form.
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Utilities
Imports GALROREN.Common.Enumerations
Imports System.Windows.Forms
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Enumerations
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Structures
Imports RalnoRo.WinForms.Utilities

Namespace ExcelImport_SalesOrderTransferLine.Editor

  Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods

    Public Sub New()
      IsCloseOnSave = True  'default to true because current behaviour has always defaulted to close.
      IsResetOnSave = False  'default to false because current behaviour has always defaulted to close.
    End Sub

    Public Property SpawnParameters As SpawnParameters

    Friend Property CustomMethodResult As GALROREN.Common.Structures.ICustomMethodResult
    Friend Property IsCloseOnSave As Boolean
    Friend Property IsResetOnSave As Boolean

#Region " Properties "

    ''' <summary>
    ''' Typed as Object, so ActiveControl, GetNextControl and SelectNextControl on it are resolved
    ''' at run time.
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
        Return _fields
      End Get
    End Property

    ''' <summary>
    ''' Matches the active control's Name against a literal, so renaming that control changes the
    ''' result.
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

#End Region

#Region   "Initialise Screen Data and Apps Metadata"

    ''' <summary>
    ''' Spawn parameters are stored first, because DataBinder later copies the sales order ID from
    ''' them.
    ''' </summary>
    Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
      Me.SpawnParameters = spawnParameters

      IsInitialised = False
      ClearAbortAndClose()

      DialogWidth = 320
      DialogHeight = 226

      ScreenName = Me.ToString()
      ScreenTitle = "Import Transfer Assets File"

      ' A deny result stops initialisation before any component is built.
      If WFSV.CurrentUser.SecurityContext.GetPermissionType("Consignment Asset Import", False) = PermissionType.AllowDenyAccess Then
        AccessDenied($"User has Access Denied permission for {"Consignment Asset Import"} Security Group", "You do not have permission to access to this screen")
        Exit Sub
      End If

      Try
        ' Order matters: Controller wires clicks from Fields to BusinessLogic, so both must exist
        ' before it. Each component is built only when missing, so a repeated Initialise reuses
        ' them instead of adding handlers twice.
        If _fields Is Nothing Then _fields = New Fields(Me)
        If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
        If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
        If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
        If _controller Is Nothing Then _controller = New Controller(Me)
        If _view Is Nothing Then _view = New View(Me)

        _customMethods.Initialise()
      Catch appDataExc As GALROREN.Common.Structures.ScreenDataException
        SetAbortAndClose(appDataExc)
      Catch exc As Exception
        SetAbortAndClose(exc)
      Finally
        ' An exception from construction or from CustomMethods.Initialise is recorded above and
        ' shown through the main form's critical error screen.
        If IsAbortAndClose Then
          My.Forms.MainForm.ScreenCriticalError(Me)
        End If
      End Try
    End Sub

#End Region

#Region   "Show Screen Control Permissions Methods"

    Public Overrides Sub ApplyInitialPermissions()
      With Fields
        .ImportProgressTextBox.ControlPermissions.ApplyPermissionType()
        .MainSaveButton.ControlPermissions.ApplyPermissionType()
      End With
    End Sub

#End Region

#Region "Show, Refresh and View Methods"

    Public Overrides Sub ShowScreen()

      WFSV.IsSuppressEvents = True

      SCREENDATA.CacheItem = Nothing  ' So Refresh will reload the Data from the DB

      WFSV.IsSuppressEvents = False

      Refresh()
      ' Making the save button the AcceptButton lets Enter start the Select File import.
      DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl

      Fields.MainSaveButton.Caption = "Select File"
      Fields.MainCancelButton.Caption = "Close"

      '  Bind() to Controls
      DataBinder.SetControlInitialValues()

      'Refresh the screen
      IsInitialised = True  ' So Refresh won't reload the Data, except ShowNew state will make this True to reload Data

    End Sub

    Public Overrides Sub Refresh()

      Try
        'Refresh the screen
        If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then
          _dataBinder.RefreshControls()
        End If

        'enable paint to show the controls
        IsContentShowing = True

        ' Only the first refresh, or one after a save clears IsInitialised, restores full button
        ' access.
        If Not IsInitialised Then
          _businessLogic.PostInitialise_Action()
        End If
        _businessLogic.Main_RefreshControlPermissions(UserInteractionType.OtherSystemEvent)

        Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle()

        _businessLogic.RefreshState()
        SelectInitialControl()

        If APSV.IsRefreshMenuCount Then
          My.Forms.MainForm.RefreshMenuItems()
        End If

      Catch appDataExc As GALROREN.Common.Structures.ScreenDataException
        SetAbortAndClose(appDataExc)
      Catch exc As Exception
        SetAbortAndClose(exc)
      Finally
        ' The critical error screen is shown only when IsNotValidation is also True.
        If IsAbortAndClose AndAlso IsNotValidation Then
          My.Forms.MainForm.ScreenCriticalError(Me)
        End If
      End Try

    End Sub

    Public Overrides Function GetScreenView() As LayoutPanel
      Return _view.CreateScreen()
    End Function

#End Region

#Region "Screens Control Methods"

    Public Overrides Sub KeyDown(key As KeyEventArgs)
      _businessLogic.KeyDown(key)
    End Sub

    ''' <summary>
    ''' Falls back to the form's first tab stop when no initial control is set.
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
    ''' Recursively skips controls whose TabStop is False, counting steps in currentIndex. The first
    ''' call makes it 1, and after 50 steps by default Nothing is returned, which bounds the walk if
    ''' no reachable control is a tab stop. A Nothing from the form ends the search at once.
    ''' </summary>
    Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
      currentIndex += 1
      If currentIndex > limit Then Return Nothing
      Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
      If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then
        Return GetNextControl(nextControl, isForward, currentIndex, limit)
      Else
        Return nextControl
      End If
    End Function

    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
      ' Wrap makes focus cycle from the last tab stop back to the first, so F7 and F8 never get
      ' stuck at either end.
      Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstControl()
      ' Starting from the form itself selects its first tab stop; a NonMaskedTextBox landing there
      ' then has its selection reset.
      Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

      If TypeOf Screen.ActiveControl Is NonMaskedTextBox Then
        DirectCast(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
      End If
    End Sub

#End Region

  End Class

End Namespace
