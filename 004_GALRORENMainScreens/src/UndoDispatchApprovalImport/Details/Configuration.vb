' Drives a screen for undoing a dispatch approval import: it checks a security permission, builds
' the screen's collaborators once and shows two grids of valid and invalid import rows on separate
' tabs. Configuration is the shared hub: each collaborator is given this instance and reaches the
' others through its Friend properties. Initialise must run first. ShowScreen then clears the
' cached data and grids and calls Refresh, which rebinds the controls, runs the first-time
' post-initialise step and reloads only the selected tab's grid. Controller routes control events
' to BusinessLogic, and State carries four immutable flags.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports SVGlobals.ConvertHelper

Namespace UndoDispatchApprovalImport.Details

    ''' <summary>
    ''' Central configuration object; every collaborator receives Me and reaches the others only
    ''' through the properties below.
    ''' </summary>
    Public Class Configuration
        Inherits Base.Configuration

#Region "Fields - Known by all"

        ''' <summary>
        ''' These collaborators stay Nothing until Initialise creates them, so nothing that reads
        ''' them should run before it.
        ''' </summary>
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Private _customMethods As CustomMethods

        ''' <summary>
        ''' Set by Initialise from the spawn parameters passed in, cast to this screen's own type.
        ''' </summary>
        Private _SpawnParameters As SpawnParameters

        Public Property SpawnParameters() As SpawnParameters
            Get
                Return _SpawnParameters
            End Get
            Set(ByVal value As SpawnParameters)
                _SpawnParameters = value
            End Set
        End Property

        ''' <summary>
        ''' Holds the last result from CustomMethods.PostInitialise so Refresh can inspect its
        ''' message and validation flag.
        ''' </summary>
        Friend Property CustomMethodResult As ICustomMethodResult

#End Region

#Region "Fields - Known by Parts of this Partial Class"

        ''' <summary>
        ''' Declared without a type, so it returns Object and members used through it, such as
        ''' ActiveControl and GetNextControl, are resolved at run time.
        ''' </summary>
        Friend ReadOnly Property Screen()
            Get
                'Note that ther is no implementing PanelControl for this screen 
                Return ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing)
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
        ''' Casts the base class's field container to this screen's Fields type; it is Nothing until
        ''' Initialise has run.
        ''' </summary>
        Friend ReadOnly Property Fields As Fields
            Get
                Return CType(_fields, Fields)
            End Get
        End Property

        ''' <summary>
        ''' Compares the name of the screen's focused control with "CancelButton".
        ''' </summary>
        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                Return (Me.Screen.ActiveControl.Name = "CancelButton")
            End Get
        End Property

        Friend ReadOnly Property CustomMethods As CustomMethods
            Get
                Return _customMethods
            End Get
        End Property

#End Region

#Region "Methods"

        Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
            ' A spawn parameter of another type makes this CType throw, and it runs before the Try
            ' block below.
            Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

            'reset the current initialise flag in the parent
            Me.IsInitialised = False

            'setup the parameters for the screen window that will hold this screen
            Me.ClearAbortAndClose()

            Me.ScreenName = "UndoDispatchApprovalImport.Details"
            Me.ScreenTitle = "Undo Dispatch Approval Import"

            'Check for Access Denied Permission 
            If RalnoRo.WinForms.Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("Dispatch Approval Import Undo", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
                ' Passes one message for the log and one for the user, then leaves before any
                ' collaborator is built; the Try and Finally below are never reached.
                Me.AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Dispatch Approval Import Undo"), "You do not have permission to access to this screen")
                Exit Sub
            End If

            Try
                ' Each collaborator is built only if missing, so a second Initialise reuses the
                ' same objects and Controller does not hook its handlers twice.
                If _fields Is Nothing Then _fields = New Fields(configuration:=Me)
                If _customMethods Is Nothing Then _customMethods = New CustomMethods(config:=Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(configuration:=Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(config:=Me)
                ' Controller comes after Fields and BusinessLogic because its constructor hooks
                ' Fields events to BusinessLogic handlers.
                If _controller Is Nothing Then _controller = New Controller(config:=Me)
                If _view Is Nothing Then _view = New View(config:=Me)

                _customMethods.Initialise()

                ' The default tab is chosen before the view initialises, so Refresh later knows
                ' which grid to load.
                Me.Fields.Tabs.SelectDefaultTab(True)

                _view.Initialise()

            Catch screenCacheException As ScreenDataException
                ' ScreenDataException carries parameter text and a user message, which are passed
                ' through; any other exception is recorded on its own.
                Me.SetAbortAndClose(screenCacheException, screenCacheException.Message, screenCacheException.ParameterText, screenCacheException.UserErrorMessage)

            Catch exception As Exception
                Me.SetAbortAndClose(exception)

            Finally
                ' The Finally block reports an abort set by either catch, or one already set by
                ' the calls in the Try block.
                If Me.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub

        Public Overrides Sub ApplyInitialPermissions()
            With Me.Fields
                ' Each button is cast to BaseControl to reach its ControlPermissions.
                DirectCast(.CommitImportButton, BaseControl).ControlPermissions.ApplyPermissionType()
                DirectCast(.CancelImportButton, BaseControl).ControlPermissions.ApplyPermissionType()
                DirectCast(.DiscardInvalidRowsButton, BaseControl).ControlPermissions.ApplyPermissionType()
                DirectCast(.ExportUndoDispatchApprovalImportButton, BaseControl).ControlPermissions.ApplyPermissionType()

                .UndoDispatchApproval_ValidImportTab.ControlPermissions.ApplyPermissionType()

                .UndoDispatchApproval_InvalidImportTab.ControlPermissions.ApplyPermissionType()
            End With

        End Sub

        ''' <summary>
        ''' Resets the screen for a fresh display: it clears the cached screen data and both grids,
        ''' then rebuilds everything through Refresh.
        ''' </summary>
        Public Overrides Sub ShowScreen()
            Me.Fields.Tabs.SuspendDrawing()

            'This stops the events of the controls being raised
            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True

            'Clear SCREENDATA CACHEITEM to remove the old POG
            SCREENDATA.CacheItem = Nothing

            'Clear out the Grid
            UndoDispatchApproval_ValidImportGrid_DATA.CacheItem = Nothing
            Me.Fields.UndoDispatchApproval_ValidImportGrid.Clear()

            'Clear out the Grid
            UndoDispatchApproval_InvalidImportGrid_DATA.CacheItem = Nothing
            Me.Fields.UndoDispatchApproval_InvalidImportGrid.Clear()

            ' Events are restored before Refresh, so changes made by the refresh raise their
            ' handlers normally.
            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False

            Me.Refresh()

            ' Initial control values are set only after Refresh has bound the controls.
            Me.DataBinder.SetControlInitialValues()

            ' The flag is set last, so the Refresh call above ran the first-time path, including
            ' PostInitialise.
            Me.IsInitialised = True

        End Sub

        Public Overrides Sub Refresh()
            Try
                Me.Fields.Tabs.SuspendDrawing()

                ' Controls are rebound on the first pass, when the binder holds unsaved changes,
                ' or when the cached screen data is not valid; otherwise the existing bindings are
                ' kept.
                If Not Me.IsInitialised OrElse Me._dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then
                    Me.DataBinder.RefreshControls()

                End If
                Me.IsContentShowing = True

                If Not Me.IsInitialised Then
                    Me.CustomMethodResult = Me.CustomMethods.PostInitialise()

                    ' A validation message is shown and the screen closes; Finally still resumes
                    ' drawing and skips the critical error. Any other message becomes a
                    ' ScreenDataException, which the catch below turns into an abort.
                    If Me.CustomMethodResult.HasMessage Then
                        If Me.CustomMethodResult.IsValidation Then
                            RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(Me.CustomMethodResult.Message, False)
                            Me.ValidateAndClose()
                            Exit Sub
                        Else
                            Throw New ScreenDataException(Me.CustomMethodResult)
                        End If
                    End If
                End If

                ' Only the selected tab's grid is reloaded here; the other grid is not touched by
                ' this call.
                Select Case Me.Fields.Tabs.SelectedTab
                    Case "UndoDispatchApproval_ValidImport"
                        If Me.IsContentShowing Then
                            Me.BusinessLogic.RefreshGrids_UndoDispatchApproval_ValidImportTab(Nothing, Nothing)
                        End If
                        ' A grid refresh can set the abort flag; leaving here skips the subtitle,
                        ' state and focus updates, and Finally reports the error.
                        If Me.IsAbortAndClose Then
                            Exit Sub
                        End If
                    Case "UndoDispatchApproval_InvalidImport"
                        If Me.IsContentShowing Then
                            Me.BusinessLogic.RefreshGrids_UndoDispatchApproval_InvalidImportTab(Nothing, Nothing)
                        End If
                        If Me.IsAbortAndClose Then
                            Exit Sub
                        End If
                End Select

                Me.Fields.HeaderPanelSubTitleLabel.Caption = Me.DataBinder.GetScreenSubTitle()

                ' Runs after the grid reload, so the refreshed state reflects the rows just
                ' loaded.
                Me.BusinessLogic.RefreshState()

                Me.SelectInitialControl()

                Me.BusinessLogic.ApplyTabCount()
                ' Menu counts are refreshed only when the global flag asks for it.
                If APSV.IsRefreshMenuCount Then
                    MainForm.RefreshMenuItems()
                End If

            Catch screenCacheException As ScreenDataException
                Me.SetAbortAndClose(screenCacheException, screenCacheException.Message, screenCacheException.ParameterText, screenCacheException.UserErrorMessage)

            Catch exception As Exception
                Me.SetAbortAndClose(exception)

            Finally
                Me.Fields.Tabs.ResumeDrawing()

                ' Drawing always resumes, but a critical error is raised only for an abort that is
                ' not a validation close.
                If Me.IsAbortAndClose AndAlso Me.IsNotValidation Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub

        Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
            ' Depends on Initialise having created the view.
            Return _view.CreateScreen
        End Function

        Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
            Me.BusinessLogic.KeyDown(key)
        End Sub

        Public Overrides Sub SelectNext()
            ' Guards calls made before Initialise has created Fields and its tabs.
            If Me.Fields Is Nothing OrElse Me.Fields.Tabs Is Nothing Then
                Exit Sub
            End If

            Me.Fields.Tabs.SelectNext()
        End Sub

        Public Overrides Sub SelectPrevious()
            If Me.Fields Is Nothing OrElse Me.Fields.Tabs Is Nothing Then
                Exit Sub
            End If

            Me.Fields.Tabs.SelectPrevious()
        End Sub

        Public Overrides Sub SelectInitialControl()
            If Me.InitialControl Is Nothing Then
                Exit Sub
            End If

            ' Focus is given first and the control is then selected.
            Me.InitialControl.Focus()
            Me.InitialControl.Select()
        End Sub

        ''' <summary>
        ''' Walks the screen's tab order and skips controls whose TabStop is False. Each call raises
        ''' currentIndex, so the first call uses 1 and the call with index 51 returns Nothing, which
        ''' stops endless looping. It also returns Nothing when the screen has no next control.
        ''' </summary>
        Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control
            currentIndex += 1
            If currentIndex > limit Then Return Nothing
            Dim returnControl As Control = Me.Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

            If returnControl IsNot Nothing AndAlso Not returnControl.TabStop Then
                Return GetNextControl(currentControl:=returnControl, isForward:=isForward, currentIndex:=currentIndex, limit:=limit)
            End If

            Return returnControl
        End Function

        Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
            ' Only tab-stop controls are chosen; nested containers are searched, and the search
            ' wraps from the last control back to the first.
            Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

#End Region

    End Class

    ''' <summary>
    ''' An immutable snapshot of four flags; the read-only auto-properties can be assigned only in
    ''' this constructor.
    ''' </summary>
    Public Structure State

        Public ReadOnly Property HasNoUndoDispatchApprovalImport As Boolean
        Public ReadOnly Property HasNoUndoDispatchApprovalImport_InvalidImport As Boolean
        Public ReadOnly Property HasNoUndoDispatchApprovalImport_ValidImport As Boolean
        Public ReadOnly Property HasNoValidImportOrInvalidImport As Boolean

        Public Sub New(ByVal HasNoUndoDispatchApprovalImport As Boolean, ByVal HasNoUndoDispatchApprovalImport_InvalidImport As Boolean, ByVal HasNoUndoDispatchApprovalImport_ValidImport As Boolean, ByVal HasNoValidImportOrInvalidImport As Boolean)
            Me.HasNoUndoDispatchApprovalImport = HasNoUndoDispatchApprovalImport
            Me.HasNoUndoDispatchApprovalImport_InvalidImport = HasNoUndoDispatchApprovalImport_InvalidImport
            Me.HasNoUndoDispatchApprovalImport_ValidImport = HasNoUndoDispatchApprovalImport_ValidImport
            Me.HasNoValidImportOrInvalidImport = HasNoValidImportOrInvalidImport
        End Sub

    End Structure

#Region "Controller Class"

    ''' <summary>
    ''' Has no state: its constructor only hooks events, so Fields and BusinessLogic on the given
    ''' configuration must already exist.
    ''' </summary>
    Public Class Controller

        Public Sub New(ByVal config As Configuration)

            With config
                ' -- hook All Events Here - Events are hooked to the BusinessLogic Class --
                AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged

                ' -- Add Button Click Event Handlers Here
                AddHandler .Fields.CommitImportButton.Click, AddressOf .BusinessLogic.COMMITIMPORTBUTTON_Click
                AddHandler .Fields.CancelImportButton.Click, AddressOf .BusinessLogic.CANCELIMPORTBUTTON_Click
                AddHandler .Fields.DiscardInvalidRowsButton.Click, AddressOf .BusinessLogic.DiscardInvalidRowsButton_Click
                AddHandler .Fields.ExportUndoDispatchApprovalImportButton.Click, AddressOf .BusinessLogic.ExportUndoDispatchApprovalImportButton_Click

                ' -- Custom Grid Events Here
                AddHandler .Fields.UndoDispatchApproval_InvalidImportGrid.ButtonClick, AddressOf .BusinessLogic.UndoDispatchApproval_InvalidImportGrid_ButtonClick
                ' Only the invalid-import grid gets button-click and double-click handlers; the
                ' valid-import grid gets none.
                AddHandler .Fields.UndoDispatchApproval_InvalidImportGrid.RowDoubleClick, AddressOf .BusinessLogic.UndoDispatchApproval_InvalidImportGrid_RowDoubleClick

            End With
        End Sub

    End Class

#End Region

End Namespace
