Imports GALROREN.Common
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers

Namespace ServiceContractItemImport.Details
Public Class Configuration
  Inherits RalnoRo.WinForms.Base.Configuration

#Region "Constructor & Destructor"

  Public Sub New()

  End Sub

#End Region

#Region "Dependant Classes"

  Private _view As View
  Private _dataBinder As DataBinder
  Private _businessLogic As BusinessLogic
  Private _controller As Controller
  Private _customMethods As CustomMethods

#End Region

#Region "Properties"

  Public Property SpawnParameters As SpawnParameters
  Friend Property CustomMethodResult As ICustomMethodResult
#End Region

#Region "Internal Friend References"

  Friend ReadOnly Property Screen
    Get
      Return Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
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
      ' Throws when the screen has no active control.
      Return If(Me.Screen.ActiveControl.Name = "CancelButton", True, False)
    End Get
  End Property

#End Region

  Friend ReadOnly Property CustomMethods As CustomMethods
    Get
      Return _customMethods
    End Get
  End Property

  Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

    Me.SpawnParameters = spawnParameters
    ' Cleared so the next Refresh treats the screen as new, and so an abort from an earlier run
    ' does not carry over.
    Me.IsInitialised = False
    Me.ClearAbortAndClose()

    Me.ScreenName = $"ServiceContractItemImport.Details"
    Me.ScreenTitle = $"Import Quarantine Assets"

    If RalnoRo.WinForms.Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType(GALROREN.Common.DAL.Constants.SecurityGroup.SERVICE_CONTRACTS) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
      'if current user is denied we exit the sub
      Me.AccessDenied($"User has Access Denied permission for {GALROREN.Common.DAL.Constants.SecurityGroup.SERVICE_CONTRACTS} Security Group", $"You do not have permission to access to this screen")
      ' On denial no screen objects are created and Fields stays Nothing, which is why SelectNext
      ' and SelectPrevious check it.
      Exit Sub
    End If

    ' The creation order matters: Controller wires events from Fields to handlers on
    ' BusinessLogic, so both must exist before it. Each object is created only when missing, so
    ' calling Initialise again adds no duplicate handlers.
    Try

      'Create field object
      If _fields Is Nothing Then _fields = New Fields(Me)
      'Create customMethods object
      If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
      'Create refdatabinder object
      If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
      'Create businesslogic object
      If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
      'Create controller object
      If _controller Is Nothing Then _controller = New Controller(Me)
      'Create screen object
      If _view Is Nothing Then _view = New View(Me)
      'Initialise user customisations 
      CustomMethods.Initialise()

      'The selected tab sets the focus which is annoying.
      'This forces the commandline to have picked the most
      'Relevant tab. If we select the tab then the tab focus takes over
      Me.Fields.Tabs.SelectDefaultTab()

      'Screen hook that allows advanced configuration 
      _view.Initialise()

    Catch ex As ScreenDataException
      Me.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      Me.SetAbortAndClose(ex)
    Finally
      ' Any abort during initialisation is reported as a critical error, whatever its cause.
      If Me.IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
    End Try

  End Sub

  Public Overrides Sub ApplyInitialPermissions()
    With Me.Fields
      .CommitImportButton.ControlPermissions.ApplyPermissionType()
      .CancelImportButton.ControlPermissions.ApplyPermissionType()
      .DiscardInvalidRowsButton.ControlPermissions.ApplyPermissionType()
      .ExportServiceContractItem_InvalidRowsButton.ControlPermissions.ApplyPermissionType()
      .EditServiceContractButton.ControlPermissions.ApplyPermissionType()
      .ServiceContractItem_ValidImportTab.ControlPermissions.ApplyPermissionType()
      .ServiceContractItem_InvalidImportTab.ControlPermissions.ApplyPermissionType()
    End With
  End Sub

  Public Overrides Sub ShowScreen()

    ' Drawing stays suspended until Refresh resumes it.
    Me.Fields.Tabs.SuspendDrawing()

    ' Events stay suppressed while the caches and grids are cleared so that clearing fires no
    ' handlers; they are turned back on before Refresh so the refresh raises its events normally.
    WFSV.IsSuppressEvents = True

    SCREENDATA.CacheItem = Nothing 'This will force a new distinct cacheitem
    ServiceContractItem_ValidImportGrid_DATA.CacheItem = Nothing 'This will force a new distinct cacheitem
    Me.Fields.ServiceContractItem_ValidImportGrid.Clear()
    ServiceContractItem_InvalidImportGrid_DATA.CacheItem = Nothing 'This will force a new distinct cacheitem
    Me.Fields.ServiceContractItem_InvalidImportGrid.Clear()
    WFSV.IsSuppressEvents = False

    ' Refresh runs while IsInitialised is still False, so it rebinds every control and runs
    ' PostInitialise once for this showing of the screen.
    Me.Refresh

    'Sets initial control values
    Me.DataBinder.SetControlInitialValues()

    ' Set only after Refresh, so that any Refresh call after this skips the first-time work.
    Me.IsInitialised = True

  End Sub

  Public Overrides Sub Refresh()

    Try

      Me.Fields.Tabs.SuspendDrawing()

      ' Controls are rebound only on the first refresh, when the binder is dirty, or when the
      ' screen data is invalid; otherwise the bound values are left as they are.
      If Not Me.IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then
        _dataBinder.RefreshControls()
      End If

      Me.IsContentShowing = True

      If Not Me.IsInitialised Then
        ' A validation message is shown to the user and closes the screen. Any other message is
        ' thrown and ends in the catch below as an abort.
        CustomMethodResult = _customMethods.PostInitialise()
        If CustomMethodResult.HasMessage Then
          If CustomMethodResult.IsValidation Then
            MessageBoxHelper.ShowOK(CustomMethodResult.Message)
            Me.ValidateAndClose()
            Exit Sub
          Else
            Throw New ScreenDataException(CustomMethodResult)
          End If
        End If
      End If

      ' Only the grids of the selected tab are reloaded here.
      Select Case Fields.Tabs.SelectedTab
        Case "ServiceContractItem_ValidImport"
          If Me.IsContentShowing Then
            _businessLogic.RefreshGrids_ServiceContractItem_ValidImportTab(Nothing, Nothing)
          End If
          If Me.IsAbortAndClose Then
            Exit Select
          End If

        Case "ServiceContractItem_InvalidImport"
          If Me.IsContentShowing Then
            _businessLogic.RefreshGrids_ServiceContractItem_InvalidImportTab(Nothing, Nothing)
          End If
          If Me.IsAbortAndClose Then
            Exit Select
          End If
      End Select

      Me.Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle()

      'Refreshes the old state object to identify what has changed 
      _businessLogic.RefreshState()

      ' Fires off the first LastValidateEvent that will drill into the GotFocus event and set basic permissions
      SelectInitialControl()

      'Apply counts after RefreshState is called
      _businessLogic.ApplyTabCount()
      If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

      Me.Fields.Tabs.ResumeDrawing()

    Catch ex As ScreenDataException
      Me.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      Me.SetAbortAndClose(ex)
    Finally
      ' A validation close is not reported as a critical error, unlike an abort in Initialise.
      If Me.IsAbortAndClose AndAlso Me.IsNotValidation Then MainForm.ScreenCriticalError(Me)
    End Try

  End Sub

  Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel  'used to generate the view hierachy
    Return _view.CreateScreen()
  End Function

  Public Overrides Sub KeyDown(key As KeyEventArgs)

    'Using BusinessLogic KeyPress methods
    _businessLogic.KeyDown(key)

  End Sub

  Public Overrides Sub SelectNext()
    If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then
      Me.Fields.Tabs.SelectNext()
    End If
  End Sub

  Public Overrides Sub SelectPrevious()
    If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then
      Me.Fields.Tabs.SelectPrevious()
    End If
  End Sub

  Public Overrides Sub SelectInitialControl()

    If Me.InitialControl IsNot Nothing Then
      Me.InitialControl.Focus()
      Me.InitialControl.Select()
    End If

  End Sub

#Region "Internal Methods"

  ''' <summary>
  ''' Returns Nothing once the limit is passed. Because currentIndex is incremented first, the
  ''' default limit of 50 allows 50 lookups, and the 51st call returns Nothing.
  ''' </summary>
  Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control

    currentIndex += 1
    If currentIndex > limit Then Return Nothing 'This prevents a runnaway loop - in the event the user sets tab stop incorrectly

    Dim ctl As Control = Me.Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
    ' A control that is not a tab stop is skipped by recursing from it.
    If ctl IsNot Nothing AndAlso ctl.TabStop = False Then Return GetNextControl(ctl, isForward, currentIndex, limit)
    Return ctl

  End Function

  Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
    ' With wrap set, moving past the last tab stop continues from the first.
    Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
  End Sub
#End Region

End Class

''' <summary>
''' Note that the Configuration.State object must be a value type (e.g. a structure) so that it is passed
''' by value NOT by reference. This enables the "old" state object to not be affected by what happens in the
''' "current" state object. This enables you to methods to IF OldState.Something <> NewState.Something THEN
''' </summary>
Public Structure State
  Private _HasNoInvalidImport As Boolean
  Private _HasNoServiceContractItemImport As Boolean
  Private _HasNoValidImport As Boolean
  Private _HasNoValidImportOrInvalidImport As Boolean

  Public ReadOnly Property HasNoInvalidImport As Boolean
    Get
      Return _HasNoInvalidImport
    End Get
  End Property

  Public ReadOnly Property HasNoServiceContractItemImport As Boolean
    Get
      Return _HasNoServiceContractItemImport
    End Get
  End Property

  Public ReadOnly Property HasNoValidImport As Boolean
    Get
      Return _HasNoValidImport
    End Get
  End Property

  Public ReadOnly Property HasNoValidImportOrInvalidImport As Boolean
    Get
      Return _HasNoValidImportOrInvalidImport
    End Get
  End Property

  Public Sub New(HasNoInvalidImport As Boolean, HasNoServiceContractItemImport As Boolean, HasNoValidImport As Boolean, HasNoValidImportOrInvalidImport As Boolean)
    ' A Structure's fields are zeroed before its constructor runs, so a field the constructor does not assign starts as False.
    _HasNoInvalidImport = HasNoInvalidImport
    _HasNoServiceContractItemImport = HasNoServiceContractItemImport
    _HasNoValidImport = HasNoValidImport
    _HasNoValidImportOrInvalidImport = HasNoValidImportOrInvalidImport
  End Sub

End Structure

Public Class Controller

  ''' <summary>
  ''' Each construction adds another set of handlers, so one Controller must exist per
  ''' Configuration.
  ''' </summary>
  Public Sub New(config As Configuration)

    With config

      'The screen MUST have a screenstate object defined because it class is invoked within
      '  the DataBind sub

      AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged
      AddHandler .Fields.CommitImportButton.Click, AddressOf .BusinessLogic.COMMITIMPORTBUTTON_Click
      AddHandler .Fields.CancelImportButton.Click, AddressOf .BusinessLogic.CANCELIMPORTBUTTON_Click
      AddHandler .Fields.DiscardInvalidRowsButton.Click, AddressOf .BusinessLogic.DiscardInvalidRowsButton_Click
      AddHandler .Fields.ExportServiceContractItem_InvalidRowsButton.Click, AddressOf .BusinessLogic.ExportServiceContractItem_InvalidRowsButton_Click
      AddHandler .Fields.EditServiceContractButton.Click, AddressOf .BusinessLogic.EDITSERVICECONTRACTBUTTON_Click
      AddHandler .Fields.ServiceContractItem_InvalidImportGrid.ButtonClick, AddressOf .BusinessLogic.ServiceContractItem_InvalidImportGrid_ButtonClick
      AddHandler .Fields.ServiceContractItem_InvalidImportGrid.RowDoubleClick, AddressOf .BusinessLogic.ServiceContractItem_InvalidImportGrid_RowDoubleClick
    End With
  End Sub

End Class

End Namespace
