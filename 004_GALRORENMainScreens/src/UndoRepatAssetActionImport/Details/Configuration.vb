' Drives a screen for reviewing an undo repat asset action import. Initialise checks the
' permission, then builds the collaborators once, and ShowScreen clears cached data and grids
' before calling Refresh. Refresh rebinds data only when needed and runs PostInitialise on first
' load. It then reloads the selected tab's grid and updates the subtitle, state, focus and tab
' counts. Controller attaches BusinessLogic handlers to the tabs, buttons and invalid-import grid,
' so it must be built after Fields and BusinessLogic exist.
Option Explicit On

Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Extensions
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Forms
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Structures
Imports RalnoRo.WinForms.Settings
Imports Telerik.WinControls.UI


Namespace UndoRepatAssetActionImport.Details
''' <summary>
''' Each collaborator receives this instance in its constructor and reaches the others through its
''' Friend properties, so it owns the shared objects for one screen.
''' </summary>
Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

    ''' <summary>
    ''' These fields stay Nothing until Initialise creates them; GetScreenView, Refresh and KeyDown
    ''' dereference them, so they need a completed Initialise.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods
    Public Property SpawnParameters As SpawnParameters
    ''' <summary>
    ''' Set only by Refresh, from the result of PostInitialise on the first load.
    ''' </summary>
    Friend Property CustomMethodResult As ICustomMethodResult

#Region "Initialise"

    ''' <summary>
    ''' Expects spawnParameters to be this namespace's SpawnParameters, because DirectCast fails for
    ''' any other ISpawnParameters type.
    ''' </summary>
    Public Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)

        'Instantiate Self
        Me.SpawnParameters = DirectCast(spawnParameters, SpawnParameters)
        Me.IsInitialised = False
        Me.ClearAbortAndClose()

        'Setup ScreenKey & Tile and Check Permissions
        Me.ScreenName = "UndoRepatAssetActionImport.Details"
        Me.ScreenTitle = "Undo Repat Asset Action Import"
        ' The permission check runs before any collaborator is built, so a denied user leaves the
        ' method with IsInitialised False and no fields or view.
        If WFSV.CurrentUser.SecurityContext.GetPermissionType("Repat Asset Action Decison Undo", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
            Me.AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Repat Asset Action Decison Undo"), "You do not have permission to access to this screen", "Initialise")
            Exit Sub
        End If

        Try

            'Instantiate Field,DataBinder & Business classes
            If _fields Is Nothing Then _fields = New Fields(Me) 'avoids recreating the fields                      
            If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            If _controller Is Nothing Then _controller = New Controller(Me)

            'Assign a local reference to the View Class
            If _view Is Nothing Then _view = New View(Me) 'Creates Screen & Defines Controls 

            'Custom Initialise
            _customMethods.Initialise()

            ' The default tab is chosen before the view initialises, so Refresh later finds a
            ' SelectedTab to match.
            Me.Fields.Tabs.SelectDefaultTab(True)

            _view.Initialise()

        Catch sdex As ScreenDataException

            ' ScreenDataException carries extra parameter text and a user-facing message, which
            ' are passed on so the abort can show them.
            Me.SetAbortAndClose(sdex, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage)

        Catch ex As Exception

            Me.SetAbortAndClose(ex)

        Finally

            ' Either catch sets the abort flag, so any exception here ends in ScreenCriticalError.
            If Me.IsAbortAndClose Then MainForm.ScreenCriticalError(Me)

        End Try

    End Sub

    Public Overrides Sub ApplyInitialPermissions()

        With Me.Fields
            .CommitImportButton.ControlPermissions.ApplyPermissionType()
            .CancelImportButton.ControlPermissions.ApplyPermissionType()
            .DiscardInvalidRowsButton.ControlPermissions.ApplyPermissionType()
            .ExportUndoRepatAssetActionImportButton.ControlPermissions.ApplyPermissionType()
            .UndoRepatAssetAction_ValidImportTab.ControlPermissions.ApplyPermissionType()
            .UndoRepatAssetAction_InvalidImportTab.ControlPermissions.ApplyPermissionType()

        End With

    End Sub
#End Region

    Public Overrides Sub ShowScreen()

        Me.Fields.Tabs.SuspendDrawing()
        ' Events stay suppressed while the caches and grids are cleared, so clearing does not
        ' trigger the grid or tab handlers.
        WFSV.IsSuppressEvents = True

        'Ensure that all screen data is removed from cache when navigating to this screen from another Tile (not menu)
        SCREENDATA.CacheItem = Nothing
        UndoRepatAssetAction_ValidImportGrid_DATA.CacheItem = Nothing         'Clear Grid Caches
        Me.Fields.UndoRepatAssetAction_ValidImportGrid.Clear()        'Reset Grid
        UndoRepatAssetAction_InvalidImportGrid_DATA.CacheItem = Nothing         'Clear Grid Caches
        Me.Fields.UndoRepatAssetAction_InvalidImportGrid.Clear()        'Reset Grid

        WFSV.IsSuppressEvents = False
        Refresh()

        ' Initial values are set after Refresh, and IsInitialised becomes True only afterwards.
        ' That order lets Refresh run PostInitialise exactly on this first pass.
        Me.DataBinder.SetControlInitialValues() 'Set initial grid values

        Me.IsInitialised = True

    End Sub

    Public Overrides Sub Refresh()

        Try
            ' you might want to put this within a property so it's used to enable the refresh button in the toolstrip/toolbar.
            Me.Fields.Tabs.SuspendDrawing()
            ' Rebinding is skipped only when all three hold: the screen is initialised, the binder
            ' is not dirty and SCREENDATA is valid. A later Refresh with clean, valid data
            ' therefore reuses the bound controls.
            If Me.IsInitialised = False OrElse _dataBinder.IsDirty OrElse SCREENDATA.IsValid() = False Then

                _dataBinder.RefreshControls()

            End If

            Me.IsContentShowing = True

            If Not Me.IsInitialised Then
                ' Any custom initialization that must occur on screen load happens here. 
                'The returned CustomMethodResult tells you if there was a problem.
                Me.CustomMethodResult = _customMethods.PostInitialise()

                ' A message marked as validation is shown in an OK box, and ValidateAndClose runs
                ' before Refresh exits. Any other message is thrown as a ScreenDataException and
                ' caught below, aborting the screen.
                If Me.CustomMethodResult.HasMessage Then 'allows significant success message to be shown even though there is no error
                    If Me.CustomMethodResult.IsValidation Then
                        MessageBoxHelper.ShowOK(Me.CustomMethodResult.Message, False)
                        ValidateAndClose()
                        Exit Sub
                    Else
                        Throw New ScreenDataException(Me.CustomMethodResult)
                    End If
                End If
            End If

            ' Only the visible tab's grid is reloaded. A tab key that matches neither case reloads
            ' no grid, but the rest of the refresh still runs.
            Select Case Me.Fields.Tabs.SelectedTab
                Case "UndoRepatAssetAction_ValidImport"
                    ' IsContentShowing was set True just above, so this check passes on every
                    ' Refresh.
                    If Me.IsContentShowing Then
                        _businessLogic.RefreshGrids_UndoRepatAssetAction_ValidImportTab(Nothing, Nothing)
                    End If
                    If Me.IsAbortAndClose Then Exit Sub
                Case "UndoRepatAssetAction_InvalidImport"
                    If Me.IsContentShowing Then
                        _businessLogic.RefreshGrids_UndoRepatAssetAction_InvalidImportTab(Nothing, Nothing)
                    End If
                    If Me.IsAbortAndClose Then Exit Sub
            End Select

            ' The subtitle, state, focus and tab count are updated after the grid reload, so they
            ' reflect the newly loaded rows.
            Me.Fields.HeaderPanelSubTitleLabel.Caption = Me.DataBinder.GetScreenSubTitle() 'Screen Sub Title     

            'Handles enabling / disabling of events
            _businessLogic.RefreshState()

            Me.SelectInitialControl()
            _businessLogic.ApplyTabCount()
            If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
            Me.Fields.Tabs.ResumeDrawing()

        Catch sdex As ScreenDataException

            Me.SetAbortAndClose(sdex, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage)

        Catch ex As Exception

            Me.SetAbortAndClose(ex)

        Finally

            ' Unlike Initialise, aborts flagged as validation are not escalated to
            ' ScreenCriticalError.
            If Me.IsAbortAndClose AndAlso Me.IsNotValidation Then MainForm.ScreenCriticalError(Me)

        End Try

    End Sub

#Region "Methods"

    Public Overrides Function GetScreenView() As LayoutPanel
        ' Depends on _view, which Initialise creates.
        Return _view.CreateScreen
    End Function

    Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)

        _businessLogic.KeyDown(key)

    End Sub

    Public Overrides Sub SelectNext()
        ' Sets the focus to the next control, based on the current tab control being edited.

        If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then
            Me.Fields.Tabs.SelectNext()
        End If

    End Sub

    Public Overrides Sub SelectPrevious()
        ' Sets the focus to the previous control, based on the current tab control being edited.

        If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then
            Me.Fields.Tabs.SelectPrevious()
        End If

    End Sub

    Public Overrides Sub SelectInitialControl()
        ' Sets the focus to the first control for the current tab.
        ' the return value set this in define controls
        If Me.InitialControl IsNot Nothing Then
            Me.InitialControl.Focus()
            Me.InitialControl.Select()
        End If

    End Sub

#End Region

#Region "DefineControls"

    ''' <summary>
    ''' Walks the tab order recursively and skips controls whose TabStop is False, counting the
    ''' depth in currentIndex. With the default limit of 50, the 51st nested call returns Nothing.
    ''' It also returns Nothing when Screen reports no next control.
    ''' </summary>
    Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control

        currentIndex += 1
        If currentIndex > limit Then Return Nothing 'exit if recursing too deep to avoid infinite loop, this may happen when radio buttons are used and there is a disabled button between enabled ones

        Dim ctl As Control = Me.Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
        If ctl IsNot Nothing Then
            If Not (ctl.TabStop) Then
                Return Me.GetNextControl(ctl, isForward, currentIndex, limit)
            End If
        End If

        Return ctl

    End Function

    Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
        ' Lets WinForms pick the next tab-stop control, searching nested containers and wrapping
        ' from the last control back to the first.
        Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

#End Region

    ''' <summary>
    ''' Typed as Object, so calls made on it, such as GetNextControl and ActiveControl, are resolved
    ''' at run time against the content panel.
    ''' </summary>
    Friend Overloads ReadOnly Property Screen As Object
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

    ''' <summary>
    ''' Hides the base Fields and casts the shared _fields to this namespace's Fields type, giving
    ''' callers typed access to its buttons, grids and tabs.
    ''' </summary>
    Friend Shadows ReadOnly Property Fields As Fields
        Get
            Return DirectCast(_fields, Fields)
        End Get
    End Property


    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            ' True only when the focused control's Name is exactly "CancelButton".
            Return (Me.Screen.ActiveControl.Name = "CancelButton")
        End Get
    End Property

    Friend ReadOnly Property CustomMethods As CustomMethods
        Get
            Return _customMethods
        End Get
    End Property


End Class

''' <summary>
''' An immutable snapshot of four flags. Values are set only through the constructor, and the
''' properties have no setters.
''' </summary>
Public Structure State
    Public ReadOnly Property HasNoUndoRepatAssetActionImport As Boolean
    Public ReadOnly Property HasNoUndoRepatAssetActionImport_InvalidImport As Boolean
    Public ReadOnly Property HasNoUndoRepatAssetActionImport_ValidImport As Boolean
    Public ReadOnly Property HasNoValidImportOrInvalidImport As Boolean


    Public Sub New(HasNoUndoRepatAssetActionImport As Boolean, HasNoUndoRepatAssetActionImport_InvalidImport As Boolean, HasNoUndoRepatAssetActionImport_ValidImport As Boolean, HasNoValidImportOrInvalidImport As Boolean)
        Me.HasNoUndoRepatAssetActionImport = HasNoUndoRepatAssetActionImport
        Me.HasNoUndoRepatAssetActionImport_InvalidImport = HasNoUndoRepatAssetActionImport_InvalidImport
        Me.HasNoUndoRepatAssetActionImport_ValidImport = HasNoUndoRepatAssetActionImport_ValidImport
        Me.HasNoValidImportOrInvalidImport = HasNoValidImportOrInvalidImport
    End Sub
End Structure

Public Class Controller

#Region "Events"

    ''' <summary>
    ''' Every handler is attached once in the constructor and none is removed here, so constructing
    ''' a second Controller for the same Configuration would subscribe each handler twice.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)

        'Put in alphabetical order and set events for all controls

        With config
            ' TabStrip
            AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged

            ' Button
            AddHandler .Fields.CommitImportButton.Click, AddressOf .BusinessLogic.COMMITIMPORTBUTTON_Click

            ' Button
            AddHandler .Fields.CancelImportButton.Click, AddressOf .BusinessLogic.CANCELIMPORTBUTTON_Click

            ' Button
            AddHandler .Fields.DiscardInvalidRowsButton.Click, AddressOf .BusinessLogic.DiscardInvalidRowsButton_Click
            ' Button
            AddHandler .Fields.ExportUndoRepatAssetActionImportButton.Click, AddressOf .BusinessLogic.ExportUndoRepatAssetActionImportButton_Click

            ' Grid
            AddHandler .Fields.UndoRepatAssetAction_InvalidImportGrid.ButtonClick, AddressOf .BusinessLogic.UndoRepatAssetAction_InvalidImportGrid_ButtonClick
            ' Only the invalid-import grid gets button-click and double-click handlers; the
            ' valid-import grid has none attached here.
            AddHandler .Fields.UndoRepatAssetAction_InvalidImportGrid.RowDoubleClick, AddressOf .BusinessLogic.UndoRepatAssetAction_InvalidImportGrid_RowDoubleClick

        End With

    End Sub

#End Region

End Class

End Namespace
