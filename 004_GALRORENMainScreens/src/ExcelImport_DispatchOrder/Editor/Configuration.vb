' Builds and drives a small dialog for importing assets into one dispatch order. Configuration
' creates its collaborators (Fields, CustomMethods, DataBinder, BusinessLogic, Controller, View),
' each receiving the Configuration itself so it can reach the others through its properties.
' Initialise must run before ShowScreen. ShowScreen clears the cached record, calls Refresh and
' only then marks the screen initialised. Refresh reloads controls through DataBinder when needed,
' then hands permissions and state to BusinessLogic. The record itself is held in the SCREENDATA
' module and fetched by the DispatchOrderID carried in SpawnParameters.
Imports GALROREN.Common.DAL.APSV
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Enums
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.Structures
Imports GALROREN.Common.DAL.Framework

Namespace ExcelImport_DispatchOrder.Editor

Public Class Configuration

  Inherits RalnoRo.WinForms.Base.Configuration

  Private _view As View
  Private _dataBinder As DataBinder
  Private _businessLogic As BusinessLogic
  Private _controller As Controller
  Private _customMethods As CustomMethods

  Public Property SpawnParameters As SpawnParameters

  Friend Property CustomMethodResult As GALROREN.Common.Structures.ICustomMethodResult
  Friend Property IsCloseOnSave As Boolean = True
  Friend Property IsResetOnSave As Boolean = False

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

  Friend ReadOnly Property IsCancelButtonActive As Boolean
    Get
      ' Matches the Name given to MainCancelButton in Fields, so renaming either one silently
      ' turns this check false.
      Return If(Screen.ActiveControl.Name = "CancelButton", True, False)
    End Get
  End Property

  Friend ReadOnly Property CustomMethods As CustomMethods
    Get
      Return _customMethods
    End Get
  End Property

  Public Overloads Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)
    Me.SpawnParameters = spawnParameters
    ' Flags are reset before the permission check so that a reused Configuration never carries an
    ' earlier abort or initialised state into this run.
    IsInitialised = False
    ClearAbortAndClose()

    DialogWidth = 620
    DialogHeight = 226

    ScreenName = "ExcelImport_DispatchOrder.Editor"
    ScreenTitle = "Import Dispatch Order Assets"

    ' A denied user leaves before any collaborator exists; the same "Dispatch Approval" group also
    ' governs the save button and progress box.
    If Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("Dispatch Approval", False) = PermissionType.AccessDenied Then
      AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Dispatch Approval"),
                   "You do not have permission to access to this screen", "Initialise")
      Exit Sub
    End If

    Try
      ' Null checks create each collaborator once and reuse it on later Initialise calls. The
      ' order matters: Controller wires handlers through Fields and BusinessLogic, so both must
      ' already be assigned.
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

      ' Runs only after every collaborator exists, so custom setup may use any of them.
      _customMethods.Initialise()
    Catch ex As GALROREN.Common.Structures.ScreenDataException
      ' ScreenDataException carries parameter text and a user-facing message; any other exception
      ' is passed on its own.
      SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      SetAbortAndClose(ex)
    Finally
      ' Reports a critical error whenever either catch, or an earlier step, flagged an abort.
      If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
    End Try
  End Sub

  Public Overloads Overrides Sub ApplyInitialPermissions()
    With Fields
      .ImportProgressTextBox.ControlPermissions.ApplyPermissionType()
      .MainSaveButton.ControlPermissions.ApplyPermissionType()
    End With
  End Sub

  Public Overloads Overrides Sub ShowScreen()
    ' Clearing the shared cache makes SCREENDATA.IsValid return False, which forces the Refresh
    ' below to reload the record from the data layer.
    Settings.WFSV.IsSuppressEvents = True
    SCREENDATA.CacheItem = Nothing
    Settings.WFSV.IsSuppressEvents = False

    Refresh()
    ' Enter now triggers the save button, whose "&Save" caption from Fields is replaced here.
    DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
    Fields.MainSaveButton.Caption = "Select File"
    Fields.MainCancelButton.Caption = "Close"

    DataBinder.SetControlInitialValues()
    ' Set last on purpose: the Refresh above still sees a first load, so DataBinder resets the
    ' fields from SpawnParameters and PostInitialise_Action runs.
    IsInitialised = True
  End Sub

  Public Overloads Overrides Sub Refresh()
    Try
      ' On the first show IsInitialised is False, so controls reload. A later Refresh with a clean
      ' binder and an unexpired cache skips the reload and keeps the current values.
      If IsInitialised = False OrElse _dataBinder.IsDirty = True OrElse SCREENDATA.IsValid = False Then
        _dataBinder.RefreshControls()
      End If

      IsContentShowing = True

      If IsInitialised = False Then _businessLogic.PostInitialise_Action()
      _businessLogic.Main_RefreshControlPermissions(UserInteractionType.Form, Nothing)

      Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle()

      _businessLogic.RefreshState()

      SelectInitialControl()

      If GALROREN.Common.Helpers.APSV.IsRefreshMenuCount = True Then MainForm.RefreshMenuItems()

    Catch ex As GALROREN.Common.Structures.ScreenDataException
      SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      SetAbortAndClose(ex)
    Finally
      ' Unlike Initialise, a flagged abort is escalated only when IsNotValidation also holds.
      If IsAbortAndClose AndAlso IsNotValidation Then MainForm.ScreenCriticalError(Me)
    End Try
  End Sub

  Public Overloads Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
    Return _view.CreateScreen()
  End Function

  Public Overloads Overrides Sub KeyDown(ByVal key As KeyEventArgs)
    _businessLogic.KeyDown(key)
  End Sub

  Public Overloads Overrides Sub SelectInitialControl()
    If Not InitialControl Is Nothing Then
      InitialControl.Focus()
      InitialControl.Select()
    Else
      SelectFirstControl()
    End If
  End Sub

#Region "Select Name Control Methods"

  ''' <summary>
  ''' Recurses past controls whose TabStop is False, counting each step in currentIndex. With the
  ''' default limit of 50, the 51st call returns Nothing instead of looping through a ring of
  ''' skipped controls. Nothing is also returned when the form reports no next control.
  ''' </summary>
  Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control
    currentIndex += 1

    If currentIndex > limit Then
      Return Nothing
    Else
      Dim ctl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

      If Not ctl Is Nothing AndAlso ctl.TabStop = False Then
        Return GetNextControl(ctl, isForward, currentIndex, limit)
      Else
        Return ctl
      End If
    End If
  End Function

  Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
    Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
  End Sub

  ''' <summary>
  ''' Starts from the form itself, so the first tab-stop control in tab order gets focus. A
  ''' NonMaskedTextBox there has its selection reset.
  ''' </summary>
  Friend Sub SelectFirstControl()
    Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
    If TypeOf Screen.ActiveControl Is TextBoxes.NonMaskedTextBox Then
      CType(Screen.ActiveControl, TextBoxes.NonMaskedTextBox).ResetSelection()
    End If
  End Sub

#End Region

End Class

''' <summary>
''' Immutable pair of Add and Edit flags, set only through the constructor.
''' </summary>
Public Structure State

#Region "Constructors"

  Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean)
    _Add = Add
    _Edit = Edit
  End Sub

#End Region

  Private _Add As Boolean
  Public ReadOnly Property Add As Boolean
    Get
      Return _Add
    End Get
  End Property

  Private _Edit As Boolean
  Public ReadOnly Property Edit As Boolean
    Get
      Return _Edit
    End Get
  End Property

End Structure

Public Class Controller

  Public Sub New(ByVal config As Configuration)

    With config

      ' Both button clicks are routed straight to BusinessLogic; Controller keeps no other state.
      AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
      AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

    End With

  End Sub

End Class

Public Class DataBinder

  Private ReadOnly _cfg As Configuration

#Region "Constructors"

  Public Sub New(ByVal configuration As Configuration)
    _cfg = configuration
    IsDirty = False
  End Sub

#End Region

#Region "Toolbar Actions"

#End Region

  ''' <summary>
  ''' Cleared after each successful RefreshControls; while it stays False and the cache is valid,
  ''' Refresh does not reload.
  ''' </summary>
  Public Property IsDirty As Boolean = False

  ''' <summary>
  ''' Fetches the dispatch order by ID and stores it in SCREENDATA. A failed fetch throws with False
  ''' and a result that is not a single row throws with True. With no ID the cache is cleared.
  ''' </summary>
  Private Sub LoadScreenData()

    With _cfg.Fields

      If .DispatchOrderID IsNot Nothing Then
        Dim loadedItem As GALROREN.Common.DAL.Framework.CacheItem = GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder.Get(.DispatchOrderID)

        If loadedItem.Success = False Then
          Throw New ScreenDataException(loadedItem, False)
        ElseIf loadedItem.IsSingleRow = False Then
          Throw New ScreenDataException(loadedItem, True)
        End If

        SCREENDATA.CacheItem = loadedItem
      Else
        SCREENDATA.CacheItem = Nothing
      End If

    End With

  End Sub

  Public Sub RefreshControls()

    With _cfg.Fields
      ' Events are suppressed while values are written, so change handlers do not react to
      ' loading. Every exit below restores the flag: the catch before rethrowing, and the abort
      ' path before leaving.
      Settings.WFSV.IsSuppressEvents = True
      ' Only the first load resets the values and takes the ID from SpawnParameters; later
      ' refreshes keep whatever ID Fields already holds.
      If _cfg.IsInitialised = False Then
        '  Fields values 
        .DispatchOrderFullName = Nothing

        .DispatchOrderID = Nothing
        .ImportProgressTextBox.Value = Nothing
        .DispatchOrderID = _cfg.SpawnParameters.DispatchOrderID

      End If

      Try
        LoadScreenData()
      Catch
        Settings.WFSV.IsSuppressEvents = False
        Throw
      End Try
      If _cfg.IsAbortAndClose Then
        Settings.WFSV.IsSuppressEvents = False
        Exit Sub
      End If

      ' The full name read here becomes the header subtitle through GetScreenSubTitle.
      If .DispatchOrderID IsNot Nothing Then .DispatchOrderFullName = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.DispatchOrder.Fields.DISPATCHORDERFULLNAME, True)

      Settings.WFSV.IsSuppressEvents = False

      Me.IsDirty = False

    End With

  End Sub

  Public Sub SetControlInitialValues()

  End Sub

  Public Function GetScreenSubTitle() As String
    Return _cfg.Fields.DispatchOrderFullName
  End Function

End Class

Public Class Fields

  Implements IFields

  Public Sub New(ByVal configuration As Configuration)
    _cfg = configuration
    ' Title text is fixed; the subtitle label stays empty until Refresh fills it.
    HeaderPanelTitleLabel = New Controls.Labels.Label() With {.Font = Helpers.StyleHelper.GetFont(14), .ForeColor = System.Drawing.Color.White, .Caption = "Import Dispatch Order Assets"}
    HeaderPanelSubTitleLabel = New Controls.Labels.Label() With {.Font = Helpers.StyleHelper.GetFont(12), .ForeColor = System.Drawing.Color.Yellow}

    ' Name "CancelButton" is what IsCancelButtonActive tests for.
    MainCancelButton = New Controls.Buttons.Button() With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
    MainSaveButton = New Controls.Buttons.Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
    MainSaveButton.ControlPermissions.SecurityGroup = "Dispatch Approval"
    ImportProgressTextBox = New Controls.TextBoxes.NonMaskedTextBox() With {.Name = "ImportProgressTextBox", .Height = 23}
    ImportProgressTextBox.ControlPermissions.SecurityGroup = "Dispatch Approval"
    ' The progress box is read-only by design and only reports import progress.
    ImportProgressTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

  End Sub

  Private ReadOnly _cfg As Configuration

  Public Property HeaderPanelTitleLabel As Controls.Labels.Label
  Public Property HeaderPanelSubTitleLabel As Controls.Labels.Label
  Public Property HeaderPanelUserInfoLabel As Controls.Labels.Label
  Public Property AppScreenID As Integer? = 5638

  Public Property MainSaveButton As Controls.Buttons.Button
  Public Property MainCancelButton As Controls.Buttons.Button


  ''' <summary>
  ''' Filled from the loaded record, or left Nothing when there is no ID.
  ''' </summary>
  Public Property DispatchOrderFullName As String = Nothing
  Public Property DispatchOrderID As Integer? = Nothing

  Public Property ImportProgressTextBox As Controls.TextBoxes.NonMaskedTextBox


End Class

''' <summary>
''' Held in a module, so one cache item is shared by every instance of this screen in the process.
''' </summary>
Friend Module SCREENDATA

  Private _CacheItem As GALROREN.Common.DAL.Framework.CacheItem
  Public Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem
    Get
      Return _CacheItem
    End Get
    Set(ByVal value As GALROREN.Common.DAL.Framework.CacheItem)
      _CacheItem = value
    End Set
  End Property

  ''' <summary>
  ''' Returns False for no item. An item that the data layer no longer holds, or whose expiry is at
  ''' or before now, is cleared and also gives False. For example, an expiry equal to Date.Now
  ''' already counts as expired.
  ''' </summary>
  Public Function IsValid() As Boolean
    If CacheItem Is Nothing Then Return False

    If Not GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder.CacheExists(CacheItem.CacheItemID) _
    Or CacheItem.ExpiryDateTime <= Date.Now Then
      CacheItem = Nothing
      Return False
    Else
      Return True
    End If
  End Function

End Module

Public Class SpawnParameters

  Implements ISpawnParameters

  ' Criteria tht is passed in to spawn this screen. If there is more than one the base class will need to be modified one it is in place.
  Public Sub New()
    HasSpawnCallValue = False
    HasVisibleFilterSpawnCallValue = False
  End Sub
  Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue
  Public Property HasVisibleFilterSpawnCallValue As Boolean Implements ISpawnParameters.HasVisibleFilterSpawnCallValue
  Private _DispatchOrderID As Integer? = Nothing
  Public Property DispatchOrderID As Integer?
    Get
      Return _DispatchOrderID
    End Get
    Set(ByVal value As Integer?)
      _DispatchOrderID = value
      ' A non-null ID marks the parameters as carrying a spawn value. Setting Nothing later does
      ' not reset that flag.
      If value IsNot Nothing Then HasSpawnCallValue = True
    End Set
  End Property

End Class

End Namespace
