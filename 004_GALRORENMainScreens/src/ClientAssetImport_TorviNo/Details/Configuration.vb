' Sets up and runs one import details screen. Initialise first checks the user's security
' permission. It then builds the helper objects, handing each this configuration so they can reach
' one another through its properties. ShowScreen clears cached data and both import grids, then
' calls Refresh. Refresh rebinds controls when needed, runs the post-initialise step while the
' screen is not yet marked initialised, reloads the selected tab's grids, and updates state and
' tab counts. Exceptions in either path become an abort-and-close request, which the Finally
' blocks report to the main form as a critical error.
#Region " Class "

Namespace ClientAssetImport_TorviNo.Details

  Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

#Region " Declarations "

    Private _view               As View
    Private _dataBinder         As DataBinder
    Private _businessLogic      As BusinessLogic
    Private _controller         As Controller
    Private _customMethods      As CustomMethods

    ''' <summary>
    ''' Stores the parameters passed to Initialise, which assigns them before any other setup step.
    ''' </summary>
    Private _SpawnParameters As SpawnParameters
    Public Property SpawnParameters As SpawnParameters
      Get
        Return _SpawnParameters
      End Get
      Set(ByVal value As SpawnParameters)
        _SpawnParameters = value
      End Set
    End Property

    ''' <summary>
    ''' Holds the result of the last PostInitialise call; Refresh reads HasMessage and IsValidation
    ''' from it to choose between showing a message and closing, or throwing a screen exception.
    ''' </summary>
    Private _CustomMethodResult As Common.Structures.ICustomMethodResult
    Friend Property CustomMethodResult As Common.Structures.ICustomMethodResult
      Get
        Return _CustomMethodResult
      End Get
      Set(ByVal value As Common.Structures.ICustomMethodResult)
        _CustomMethodResult = value
      End Set
    End Property

#End Region

#Region " Properties "

    ''' <summary>
    ''' Looks up the content panel by its constant id on every access; typed as Object, so
    ''' ActiveControl, GetNextControl and SelectNextControl are resolved at run time.
    ''' </summary>
    Friend ReadOnly Property Screen As Object
      Get
        Return Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing)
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
    ''' Shadows hides the base member and returns this screen's typed fields object, which is
    ''' Nothing until Initialise has run its setup.
    ''' </summary>
    Friend Shadows ReadOnly Property Fields As Fields
      Get
        Return _fields
      End Get
    End Property

    ''' <summary>
    ''' True only when the focused control on the content panel is named "CancelButton", so any
    ''' control carrying that name counts.
    ''' </summary>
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

#End Region

#Region " Framework Methods (Do Not Modify) "

    Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

      Me.SpawnParameters = spawnParameters
      ' Resetting the flag makes the next Refresh rebind controls and call PostInitialise again.
      Me.IsInitialised = False
      Me.ClearAbortAndClose()
      Me.ScreenName = "ClientAssetImport_TorviNo.Details"
      Me.ScreenTitle = "Import TorviNo Limited Assets"

      'SecurityPermissionCheck
      If RalnoRo.WinForms.Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("Import TorviNo Asset Owner Library", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
        ' Returns before the Try block, so no helper objects are created and the Finally check
        ' does not run.
        Me.AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Import TorviNo Asset Owner Library"), "You do not have permission to access to this screen", "Initialise")
        Return
      End If

      ' Each helper is created only when absent, so a repeated Initialise reuses existing
      ' instances and does not build a second Controller that would attach its handlers again.
      Try
        'Setup
        If _fields Is Nothing Then _fields = New Fields(Me)
        If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
        If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
        If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
        ' The Controller must come after the fields and business logic, because its constructor
        ' reads both through this configuration to attach event handlers.
        If _controller Is Nothing Then _controller = New Controller(Me)
        If _view Is Nothing Then _view = New View(Me)

        'CustomInit
        _customMethods.Initialise()

        'Initialise Screen
        Me.Fields.Tabs.SelectDefaultTab(True)
        _view.Initialise()

      Catch ex As Common.Structures.ScreenDataException

        ' A ScreenDataException passes on its own message, parameter text and user message; any
        ' other exception is reported with those left as Nothing.
        Me.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientAssetImport_TorviNo\ClientAssetImport_TorviNo.Details\Configuration.vb", "Initialise")

      Catch ex As Exception

        Me.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientAssetImport_TorviNo\ClientAssetImport_TorviNo.Details\Configuration.vb", "Initialise")

      Finally

        ' Reports an abort flagged anywhere during setup, whether or not an exception reached the
        ' catch blocks.
        If Me.IsAbortAndClose Then
          MainForm.ScreenCriticalError(Me)
        End If

      End Try

    End Sub

    Public Overrides Sub ApplyInitialPermissions()

      With Me.Fields

        ' Covers five buttons and two tabs; a new button or tab needs its own line here to have
        ' its permissions applied.
        .CommitImportButton.ControlPermissions.ApplyPermissionType()
        .CancelImportButton.ControlPermissions.ApplyPermissionType()
        .DiscardInvalidRowsButton.ControlPermissions.ApplyPermissionType()
        .ExportClientAssetImport_TorviNo_InvalidRowsButton.ControlPermissions.ApplyPermissionType()
        .EditClientButton.ControlPermissions.ApplyPermissionType()

        .ClientAssetImport_TorviNo_ValidImportTab.ControlPermissions.ApplyPermissionType()
        .ClientAssetImport_TorviNo_InvalidImportTab.ControlPermissions.ApplyPermissionType()

      End With

    End Sub

    Public Overrides Sub ShowScreen()

      'Clear ScreenDataset
      Me.Fields.Tabs.SuspendDrawing()
      ' Events are suppressed while caches and grids are cleared, so clearing does not trigger
      ' change handlers; the flag is reset before Refresh so its events run normally.
      RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
      SCREENDATA.CacheItem = Nothing
      ClientAssetImport_TorviNo_ValidImportGrid_DATA.CacheItem = Nothing
      Me.Fields.ClientAssetImport_TorviNo_ValidImportGrid.Clear()
      ClientAssetImport_TorviNo_InvalidImportGrid_DATA.CacheItem = Nothing
      Me.Fields.ClientAssetImport_TorviNo_InvalidImportGrid.Clear()
      RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False

      ' Refresh runs while IsInitialised is still False, so it rebinds controls and calls
      ' PostInitialise; the flag is set only after initial control values are applied.
      Me.Refresh()
      Me.DataBinder.SetControlInitialValues()
      Me.IsInitialised = True

    End Sub

    Public Overrides Sub Refresh()

      Try

        Me.Fields.Tabs.SuspendDrawing()

        ' Controls are rebuilt from data on first show, when the binder reports dirty, or when the
        ' cached screen data is invalid; otherwise the existing bindings stay.
        If (Not Me.IsInitialised) OrElse _dataBinder.IsDirty OrElse (Not SCREENDATA.IsValid) Then
          _dataBinder.RefreshControls()
        End If
        Me.IsContentShowing = True

        If Not Me.IsInitialised Then
          CustomMethodResult = _customMethods.PostInitialise()
          ' A validation message is shown to the user and the screen closes normally; any other
          ' message becomes a ScreenDataException, which the catch below turns into an abort.
          If CustomMethodResult.HasMessage Then
            If CustomMethodResult.IsValidation Then
              RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(CustomMethodResult.Message, False)
              Me.ValidateAndClose()
              Return
            Else
              Throw New Common.Structures.ScreenDataException(CustomMethodResult)
            End If
          End If
        End If

        ' Only the selected tab's grids are reloaded; a tab name matching neither case reloads
        ' nothing, and state and counts are still updated.
        Select Case Me.Fields.Tabs.SelectedTab
          Case "ClientAssetImport_TorviNo_ValidImport"
            If Me.IsContentShowing Then _businessLogic.RefreshGrids_ClientAssetImport_TorviNo_ValidImportTab(Nothing, Nothing)
            ' Business logic can flag an abort without throwing; returning here skips the later
            ' state updates and leaves reporting to the Finally block.
            If Me.IsAbortAndClose Then Return
          Case "ClientAssetImport_TorviNo_InvalidImport"
            If Me.IsContentShowing Then _businessLogic.RefreshGrids_ClientAssetImport_TorviNo_InvalidImportTab(Nothing, Nothing)
            If Me.IsAbortAndClose Then Return
        End Select

        _businessLogic.RefreshState()
        Me.SelectInitialControl()
        _businessLogic.ApplyTabCount()
        If Common.Helpers.APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
        Me.Fields.Tabs.ResumeDrawing()

      Catch ex As Common.Structures.ScreenDataException

       Me.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientAssetImport_TorviNo\ClientAssetImport_TorviNo.Details\Configuration.vb", "Refresh")

      Catch ex As Exception

       Me.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientAssetImport_TorviNo\ClientAssetImport_TorviNo.Details\Configuration.vb", "Refresh")

      Finally

        ' Aborts caused by validation are not treated as critical errors, so only non-validation
        ' aborts reach the main form.
        If Me.IsAbortAndClose AndAlso Me.IsNotValidation Then
          MainForm.ScreenCriticalError(Me)
        End If

      End Try

    End Sub

    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
      Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(key As KeyEventArgs)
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

#End Region

    ''' <summary>
    ''' Walks the tab order from currentControl, recursing past controls whose TabStop is False.
    ''' Each call raises currentIndex by one; with the default limit of 50, the call that would
    ''' reach 51 returns Nothing, which bounds the walk when no tab stop is found. It also returns
    ''' Nothing when the panel has no next control.
    ''' </summary>
    Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
      currentIndex += 1
      If currentIndex > limit Then Return Nothing
      Dim ctlNext As Control = Me.Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
      If ctlNext IsNot Nothing AndAlso Not ctlNext.TabStop Then
        Return GetNextControl(currentControl:=ctlNext, isForward:=isForward, currentIndex:=currentIndex, limit:=limit)
      Else
        Return ctlNext
      End If
    End Function

    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
      ' Unlike GetNextControl, this lets the panel move focus itself, stopping only on tab stops,
      ' entering child containers and wrapping past the last control.
      Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

  End Class

  ''' <summary>
  ''' Immutable set of four emptiness flags for the import data, assignable only through the
  ''' constructor in the order given.
  ''' </summary>
  Public Structure State
    Public ReadOnly Property HasNoClientAssetImport_TorviNo As Boolean
    Public ReadOnly Property HasNoClientAssetImport_TorviNo_InvalidImport As Boolean
    Public ReadOnly Property HasNoClientAssetImport_TorviNo_ValidImport As Boolean
    Public ReadOnly Property HasNoValidImportOrInvalidImport As Boolean
    Public Sub New(HasNoClientAssetImport_TorviNo As Boolean, HasNoClientAssetImport_TorviNo_InvalidImport As Boolean, HasNoClientAssetImport_TorviNo_ValidImport As Boolean, HasNoValidImportOrInvalidImport As Boolean)
      _HasNoClientAssetImport_TorviNo = HasNoClientAssetImport_TorviNo
      _HasNoClientAssetImport_TorviNo_InvalidImport = HasNoClientAssetImport_TorviNo_InvalidImport
      _HasNoClientAssetImport_TorviNo_ValidImport = HasNoClientAssetImport_TorviNo_ValidImport
      _HasNoValidImportOrInvalidImport = HasNoValidImportOrInvalidImport
    End Sub
  End Structure

  Public Class Controller

#Region " Constructors "

    ''' <summary>
    ''' Binds the tab change, the five button clicks and the invalid grid's button click and row
    ''' double click to business-logic handlers; no handler is removed here.
    ''' </summary>
    Public Sub New(config As Configuration)
      With config
        AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged
        AddHandler .Fields.CommitImportButton.Click, AddressOf .BusinessLogic.COMMITIMPORTBUTTON_Click
        AddHandler .Fields.CancelImportButton.Click, AddressOf .BusinessLogic.CANCELIMPORTBUTTON_Click
        AddHandler .Fields.DiscardInvalidRowsButton.Click, AddressOf .BusinessLogic.DiscardInvalidRowsButton_Click
        AddHandler .Fields.ExportClientAssetImport_TorviNo_InvalidRowsButton.Click, AddressOf .BusinessLogic.ExportClientAssetImport_TorviNo_InvalidRowsButton_Click
        AddHandler .Fields.EditClientButton.Click, AddressOf .BusinessLogic.EDITCLIENTBUTTON_Click
        AddHandler .Fields.ClientAssetImport_TorviNo_InvalidImportGrid.ButtonClick, AddressOf .BusinessLogic.ClientAssetImport_TorviNo_InvalidImportGrid_ButtonClick
        AddHandler .Fields.ClientAssetImport_TorviNo_InvalidImportGrid.RowDoubleClick, AddressOf .BusinessLogic.ClientAssetImport_TorviNo_InvalidImportGrid_RowDoubleClick
      End With
    End Sub

#End Region

  End Class

End Namespace
#End Region
