Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Base
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Helpers
Imports GALROREN.Common

Namespace ForeignAssetActionImport.Details
  ''' <summary>
  ''' Wires one import screen together: checks access, builds the helper objects once and keeps them
  ''' for later Initialise calls, and drives refresh of the valid and invalid grids.
  ''' </summary>
  Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration


    ' Created privately in Initialise()
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods

    ''' <summary>
    ''' Gets or sets other parameters taht may be required.
    ''' </summary>
    Public Property SpawnParameters As SpawnParameters

    ''' <summary>
    ''' Result of the custom methods calls
    ''' </summary>
    Friend Property CustomMethodResult As ICustomMethodResult

    ''' <summary>
    ''' Gets the screen object
    ''' </summary>
    Friend ReadOnly Property Screen() As Object
      Get
        Return ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing)
      End Get
    End Property

    ''' <summary>
    ''' Gets the screens BusinessLogic.
    ''' </summary>
    Friend ReadOnly Property BusinessLogic() As BusinessLogic
      Get
        Return _businessLogic
      End Get
    End Property

    ''' <summary>
    ''' Gets the screens databinder.
    ''' </summary>
    Friend ReadOnly Property DataBinder() As DataBinder
      Get
        Return _dataBinder
      End Get
    End Property

    ''' <summary>
    ''' Gets thescreens Fields.
    ''' </summary>
    Friend ReadOnly Property Fields() As Fields
      Get
        Return CType(_fields, Fields)
      End Get
    End Property

    ''' <summary>
    ''' Gets a flag describing the active control is also the cancel button control
    ''' </summary>
    Friend ReadOnly Property IsCancelButtonActive() As Boolean
      Get
        Return Screen.ActiveControl.Name = "CancelButton"
      End Get
    End Property

    ''' <summary>
    ''' Gets the screens CustomMethods.
    ''' </summary>
    Friend ReadOnly Property CustomMethods() As CustomMethods
      Get
        Return _customMethods
      End Get
    End Property

    ''' <summary>
    ''' Initialises the screen
    ''' </summary>
    ''' <param name="spawnParameters">Parameters</param>
    Public Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)
      ' A spawn parameter of some other type fails this cast outside the Try, so it is not routed
      ' through SetAbortAndClose.
      Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
      ' Resetting this makes the next Refresh rebind the controls and run PostInitialise again.
      IsInitialised = False
      ClearAbortAndClose()
      ScreenName = "ForeignAssetActionImport.Details"
      ScreenTitle = "Foreign Assets Action Import"
      ' The access check runs before any helper is created. On denial the fields, binder, business
      ' logic and view all stay Nothing.
      If WFSV.CurrentUser.SecurityContext.GetPermissionType("Foreign Asset Handling") = PermissionType.AccessDenied Then
        AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Foreign Asset Handling"), "You do not have permission to access to this screen", "Initialise")
        Exit Sub
      End If

      Try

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

        ' Controller must come after Fields and BusinessLogic, because its constructor attaches
        ' handlers to both. The Nothing check also means handlers are attached only once, even if
        ' Initialise runs again.
        If _controller Is Nothing Then
          _controller = New Controller(Me)
        End If

        If _view Is Nothing Then
          _view = New View(Me)
        End If

        ' Initialise the CustomMethods
        _customMethods.Initialise()

        ' Fixes tab flicker issue.
        Fields.Tabs.SelectDefaultTab()

        ' Builds the screen.
        _view.Initialise()

      Catch ex As ScreenDataException
        SetAbortAndClose(ex)
      Catch ex As Exception
        SetAbortAndClose(ex)
      Finally
        ' Both catch paths end here, so either kind of failure is reported as a critical screen
        ' error.
        If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
      End Try

    End Sub

    ''' <summary>
    ''' Apply initial permissions and colours for screen
    ''' </summary>
    ''' <remarks>
    ''' Set properties on the screen here that is normally inaccessible from product
    ''' such as Visible, Text, Enabled and background colours
    ''' </remarks>
    Public Overrides Sub ApplyInitialPermissions()

      With Fields

        'Commit_Import Button
        .CommitImportButton.ControlPermissions.ApplyPermissionType()

        'Cancel_Import Button
        .CancelImportButton.ControlPermissions.ApplyPermissionType()

        'Discard_Invalid_Rows Button
        .DiscardInvalidRowsButton.ControlPermissions.ApplyPermissionType()

        'Export_ForeignAssetActionImport Button
        .ExportForeignAssetActionImportButton.ControlPermissions.ApplyPermissionType()

        'ForeignAssetAction_ValidImport Tab
        .ForeignAssetAction_ValidImportTab.ControlPermissions.ApplyPermissionType()

        'ForeignAssetAction_InvalidImport Tab
        .ForeignAssetAction_InvalidImportTab.ControlPermissions.ApplyPermissionType()

      End With

    End Sub

    ''' <summary>
    '''Load the screen into the 1st Screen Panel.
    ''' </summary>
    Public Overrides Sub ShowScreen()

      ' stops tab drawing happening multiple times
      Fields.Tabs.SuspendDrawing()

      ' Suppress Events so that screen contents are not set dirty by value changed events
      WFSV.IsSuppressEvents = True

      SCREENDATA.CacheItem = Nothing
      ForeignAssetAction_ValidImportGrid_DATA.CacheItem = Nothing
      Fields.ForeignAssetAction_ValidImportGrid.Clear()
      ForeignAssetAction_InvalidImportGrid_DATA.CacheItem = Nothing
      Fields.ForeignAssetAction_InvalidImportGrid.Clear()

      ' ReEnable Events for control value changes
      WFSV.IsSuppressEvents = False

      ' Refresh the screen
      Refresh()

      ' IsInitialised turns True only after the first Refresh. That Refresh therefore always
      ' rebinds and runs PostInitialise, and later calls skip PostInitialise.
      _dataBinder.SetControlInitialValues()
      IsInitialised = True

    End Sub

    ''' <summary>
    ''' Refresh the screen
    ''' </summary>
    Public Overrides Sub Refresh()

      Try

        Fields.Tabs.SuspendDrawing()

        ' Later refreshes rebind only when the binder is dirty or the screen data is not valid.
        If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then
          ' Databind the controls
          _dataBinder.RefreshControls()
        End If

        IsContentShowing = True

        If Not IsInitialised Then
          ' Post Initialise CustomMethod.
          CustomMethodResult = _customMethods.PostInitialise()

          ' A validation message is shown and the screen closes. Any other message is thrown and
          ' handled as a data failure by the catch below.
          If CustomMethodResult.HasMessage Then
            If CustomMethodResult.IsValidation Then
              RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(CustomMethodResult.Message)
              ValidateAndClose()
              Exit Sub
            Else
              Throw New ScreenDataException(CustomMethodResult)
            End If
          End If
        End If

        ' Only the grid on the selected tab is reloaded here.
        Select Case Fields.Tabs.SelectedTab
          Case "ForeignAssetAction_ValidImport"
            If IsContentShowing Then
              _businessLogic.RefreshGrids_ForeignAssetAction_ValidImportTab(Nothing, Nothing)
            End If
            ' Return inside the Try still runs the Finally, so the abort is reported there.
            If IsAbortAndClose Then Return

          Case "ForeignAssetAction_InvalidImport"
            If IsContentShowing Then
              _businessLogic.RefreshGrids_ForeignAssetAction_InvalidImportTab(Nothing, Nothing)
            End If
            If IsAbortAndClose Then Return

        End Select

        ' Set the HeaderPanel SubTitle Label Caption
        Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle()
        _businessLogic.RefreshState()

        ' set initial focus
        SelectInitialControl()

        ' apply totals
        _businessLogic.ApplyTabCount()

        If APSV.IsRefreshMenuCount Then
          MainForm.RefreshMenuItems()
        End If

        Fields.Tabs.ResumeDrawing()

      Catch ex As ScreenDataException
        SetAbortAndClose(ex)
      Catch ex As Exception
        SetAbortAndClose(ex)
      Finally
        ' Validation closes also abort, but they are not reported as critical errors.
        If IsAbortAndClose AndAlso IsNotValidation Then
          MainForm.ScreenCriticalError(Me)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Get the screens view
    ''' </summary>
    ''' <returns>The screens root panel</returns>
    Public Overrides Function GetScreenView() As LayoutPanel
      Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
      _businessLogic.KeyDown(key)
    End Sub

    ''' <summary>
    ''' Allow progression into this screen from the previous tab.
    ''' </summary>
    Public Overrides Sub SelectNext()
      ' Fields is Nothing when the screen was never initialised, for example after access was
      ' denied.
      If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectNext()
    End Sub

    ''' <summary>
    ''' Allow progression into this screen from the the tab to next.
    ''' </summary>
    Public Overrides Sub SelectPrevious()
      If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectPrevious()
    End Sub

    ''' <summary>
    ''' Set the initial Focus when a screen has made visible.
    ''' </summary>
    Public Overrides Sub SelectInitialControl()
      If InitialControl IsNot Nothing Then
        InitialControl.Focus()
        InitialControl.Select()
      End If
    End Sub

    ''' <summary>
    ''' Selects the next control.
    ''' </summary>
    ''' <param name="currentControl">The current control.</param>
    ''' <param name="isForward">if set to <c>true</c> [forward].</param>
    ''' <param name="currentIndex">Index of the current.</param>
    ''' <param name="limit">The limit.</param>
    Friend Function GetNextControl(ByVal currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control

      ' Each step adds one to the count. With the default limit of 50, a chain of more than 50
      ' controls without a tab stop returns Nothing, which ends the recursion.
      currentIndex += 1
      If currentIndex > limit Then
        Return Nothing
      End If

      Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
      ' Controls with TabStop False are skipped by recursing from them. A Nothing result stops the
      ' search at once.
      If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then
        Return GetNextControl(nextControl, isForward, currentIndex, limit)
      End If
      Return nextControl

    End Function

    ''' <summary>
    ''' Selects the next control.
    ''' </summary>
    ''' <param name="currentControl">The current control.</param>
    ''' <param name="isForward">if set to <c>true</c> [forward].</param>
    Friend Sub SelectNextControl(ByVal currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean)
      ' Only tab stops are selected, child controls are included, and the search wraps around at
      ' the end.
      Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

  End Class

  ''' <summary>
  ''' Read-only snapshot of which grids are empty. It is set only through the constructor.
  ''' </summary>
  Public Structure State
    ''' <summary>
    ''' True if  the grid is empty
    ''' </summary>
    Public ReadOnly Property HasNoForeignAssetActionImport As Boolean

    ''' <summary>
    ''' True if  the grid on the tab is empty
    ''' </summary>
    Public ReadOnly Property HasNoForeignAssetActionImport_InvalidImport As Boolean

    ''' <summary>
    ''' True if  the grid on the tab is empty
    ''' </summary>
    Public ReadOnly Property HasNoForeignAssetActionImport_ValidImport As Boolean

    ''' <summary>
    ''' True if  the total number of rows in the tabs is zero
    ''' </summary>
    Public ReadOnly Property HasNoValidImportOrInvalidImport As Boolean

    ''' <summary>
    ''' All four arguments are positional Booleans, so callers must keep this exact order.
    ''' </summary>
    Public Sub New(ByVal HasNoForeignAssetActionImport As Boolean, ByVal HasNoForeignAssetActionImport_InvalidImport As Boolean, ByVal HasNoForeignAssetActionImport_ValidImport As Boolean, ByVal HasNoValidImportOrInvalidImport As Boolean)
      Me.HasNoForeignAssetActionImport = HasNoForeignAssetActionImport
      Me.HasNoForeignAssetActionImport_InvalidImport = HasNoForeignAssetActionImport_InvalidImport
      Me.HasNoForeignAssetActionImport_ValidImport = HasNoForeignAssetActionImport_ValidImport
      Me.HasNoValidImportOrInvalidImport = HasNoValidImportOrInvalidImport
    End Sub
  End Structure

  ''' <summary>
  ''' Routes tab changes, button clicks and invalid grid row events to BusinessLogic.
  ''' </summary>
  Public Class Controller
    Public Sub New(ByVal config As Configuration)

      With config
        AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged
        AddHandler .Fields.CommitImportButton.Click, AddressOf .BusinessLogic.COMMITIMPORTBUTTON_Click
        AddHandler .Fields.CancelImportButton.Click, AddressOf .BusinessLogic.CANCELIMPORTBUTTON_Click
        AddHandler .Fields.DiscardInvalidRowsButton.Click, AddressOf .BusinessLogic.DiscardInvalidRowsButton_Click
        AddHandler .Fields.ExportForeignAssetActionImportButton.Click, AddressOf .BusinessLogic.ExportForeignAssetActionImportButton_Click
        AddHandler .Fields.ForeignAssetAction_InvalidImportGrid.ButtonClick, AddressOf .BusinessLogic.ForeignAssetAction_InvalidImportGrid_ButtonClick
        AddHandler .Fields.ForeignAssetAction_InvalidImportGrid.RowDoubleClick, AddressOf .BusinessLogic.ForeignAssetAction_InvalidImportGrid_RowDoubleClick
      End With

    End Sub
  End Class

End Namespace
