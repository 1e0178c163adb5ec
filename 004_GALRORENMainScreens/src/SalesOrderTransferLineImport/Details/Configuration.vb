' Drives a details screen that shows imported sales order transfer lines split into a valid grid
' and an invalid grid, each on its own tab. Configuration creates its collaborators once in
' Initialise, in a fixed order; ShowScreen then clears cached data and calls Refresh, which
' rebinds controls if needed, reloads only the selected tab's grid, and updates subtitle, state,
' focus and tab counts. Controller only attaches control events to BusinessLogic handlers, so it
' depends on Fields and BusinessLogic already existing. Failures in Initialise and Refresh become
' an abort-and-close reported through MainForm.ScreenCriticalError.
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Base
Imports GALROREN.Common.Constants
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Controls.Panels
Imports RalnoRo.WinForms.Settings

Namespace SalesOrderTransferLineImport.Details

#Region " STATE "
    ''' <summary>
    ''' Immutable bundle of four flags set only through the constructor; the combined flag is not
    ''' derived from the other two and holds whatever the caller passes.
    ''' </summary>
    Public Structure State
        Public ReadOnly Property HasNoInvalidTransferImport As Boolean
        Public ReadOnly Property HasNoSalesOrderTransferLineImport As Boolean
        Public ReadOnly Property HasNoValidTransferImport As Boolean
        Public ReadOnly Property HasNoValidTransferImportOrInvalidTransferImport As Boolean

        Public Sub New(
                        ByVal HasNoInvalidTransferImport As Boolean, ByVal HasNoSalesOrderTransferLineImport As Boolean, ByVal HasNoValidTransferImport As Boolean, ByVal HasNoValidTransferImportOrInvalidTransferImport As Boolean)
            Me.HasNoInvalidTransferImport = HasNoInvalidTransferImport
            Me.HasNoSalesOrderTransferLineImport = HasNoSalesOrderTransferLineImport
            Me.HasNoValidTransferImport = HasNoValidTransferImport
            Me.HasNoValidTransferImportOrInvalidTransferImport = HasNoValidTransferImportOrInvalidTransferImport
        End Sub
    End Structure
#End Region

#Region " CONFIGURATION CLASS "
    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

        ''' <summary>
        ''' Collaborators stay Nothing until Initialise creates them, so the properties below return
        ''' Nothing before then.
        ''' </summary>
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Private _customMethods As CustomMethods

#Region " PROPERTIES "

        ''' <summary>
        ''' Set in Initialise by casting the incoming parameters, and that cast sits outside the
        ''' Try, so a different ISpawnParameters type raises InvalidCastException to the caller
        ''' rather than aborting the screen.
        ''' </summary>
        Public Property SpawnParameters As SpawnParameters

        Friend Property CustomMethodResult As ICustomMethodResult

#End Region

#Region " READONLY PROPERTIES "
        ''' <summary>
        ''' Looked up on every access, and typed Object, so calls such as ActiveControl and
        ''' GetNextControl on it are resolved late-bound at run time.
        ''' </summary>
        Friend ReadOnly Property Screen As Object
            Get
                Return Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
            End Get
        End Property

        Friend ReadOnly Property BusinessLogic As BusinessLogic
            Get
                Return Me._businessLogic
            End Get
        End Property

        Friend ReadOnly Property DataBinder As DataBinder
            Get
                Return Me._dataBinder
            End Get
        End Property

        ''' <summary>
        ''' Exposes the base class's field store as this screen's own Fields type.
        ''' </summary>
        Friend ReadOnly Property Fields As Fields
            Get
                Return CType(Me._fields, Fields)
            End Get
        End Property

        ''' <summary>
        ''' Only an exact Name match with "CancelButton" counts; the check goes through the
        ''' late-bound Screen each time.
        ''' </summary>
        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                Return (Screen.ActiveControl.Name = "CancelButton")
            End Get
        End Property

        Friend ReadOnly Property CustomMethods As CustomMethods
            Get
                Return Me._customMethods
            End Get
        End Property

#End Region

#Region " INITIALISE "
        Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
            Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
            Me.IsInitialised = False
            ClearAbortAndClose()

            Me.ScreenName = "SalesOrderTransferLineImport.Details"
            Me.ScreenTitle = "Transfer Assets Import"

            'IF PERMISSIONS DENY OR RESTRICT ACCESS
            If WFSV.CurrentUser.SecurityContext.GetPermissionType("Consignment Asset Import", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
                ' Permission is checked before any collaborator is created, so on denial nothing
                ' is built and Exit Sub skips the Try, meaning ScreenCriticalError is not called
                ' on this path.
                Me.AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Consignment Asset Import"),
                                "You do not have permission to access to this screen", "Initialise")
                Exit Sub
            End If

            Try

                ' Order matters: the Controller constructor reads Fields and BusinessLogic to
                ' attach handlers, so both must exist first; the Is Nothing guards make a repeat
                ' Initialise reuse the existing objects instead of attaching handlers a second
                ' time.
                If Me._fields Is Nothing Then Me._fields = New Fields(Me)
                If Me._customMethods Is Nothing Then Me._customMethods = New CustomMethods(Me)
                If Me._dataBinder Is Nothing Then Me._dataBinder = New DataBinder(Me)
                If Me._businessLogic Is Nothing Then Me._businessLogic = New BusinessLogic(Me)
                If Me._controller Is Nothing Then Me._controller = New Controller(Me)
                If Me._view Is Nothing Then Me._view = New View(Me)

                ' CustomMethods is initialised before the default tab is chosen and before the
                ' view is built.
                Me._customMethods.Initialise()

                Me.Fields.Tabs.SelectDefaultTab(True)

                Me._view.Initialise()

            Catch sde As ScreenDataException
                ' Caught ahead of the general Exception so its message, parameter text and user
                ' message reach SetAbortAndClose.
                Me.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
            Catch ex As Exception
                Me.SetAbortAndClose(ex)
            Finally
                ' Runs after either catch, so any failure in this block is reported as a critical
                ' error.
                If Me.IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try

        End Sub
#End Region

        ''' <summary>
        ''' Applies permissions to five buttons and both tabs.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()
            With Me.Fields
                .CommitImportButton.ControlPermissions.ApplyPermissionType()
                .CancelImportButton.ControlPermissions.ApplyPermissionType()
                .DiscardInvalidRowsButton.ControlPermissions.ApplyPermissionType()
                .ExportSalesOrderTransferLine_InvalidImportButton.ControlPermissions.ApplyPermissionType()
                .EditSalesOrderButton.ControlPermissions.ApplyPermissionType()

                .SalesOrderTransferLine_ValidImportTab.ControlPermissions.ApplyPermissionType()
                .SalesOrderTransferLine_InvalidImportTab.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

#Region " SHOW SCREEN "
        Public Overrides Sub ShowScreen()
            Me.Fields.Tabs.SuspendDrawing()
            ' Events are suppressed while caches and grids are cleared, so clearing does not fire
            ' grid handlers.
            WFSV.IsSuppressEvents = True

            'CLEAR ALL DATA CACHE FOR THIS SCREEN (FORCE THAT ALL DATA IS RELOADED)

            'SCREEN CONTEXT CACHE ITEM

            SCREENDATA.CacheItem = Nothing
            'GRIDS

            SalesOrderTransferLine_ValidImportGrid_DATA.CacheItem = Nothing
            ' Dropping each cache item and clearing each grid forces both tabs to reload their
            ' data.
            Me.Fields.SalesOrderTransferLine_ValidImportGrid.Clear()
            SalesOrderTransferLine_InvalidImportGrid_DATA.CacheItem = Nothing
            Me.Fields.SalesOrderTransferLine_InvalidImportGrid.Clear()

            WFSV.IsSuppressEvents = False

            ' IsInitialised is still False here, so Refresh always takes its RefreshControls
            ' branch on first show; the flag becomes True only after initial control values are
            ' set.
            Me.Refresh()

            Me.DataBinder.SetControlInitialValues()

            Me.IsInitialised = True
        End Sub
#End Region

#Region " Refresh "
        ''' <summary>
        ''' Refresh reloads every control only before initialisation, when the data binder is dirty
        ''' or when SCREENDATA is not valid; otherwise it refreshes just the selected tab and the
        ''' surrounding state.
        ''' </summary>
        Public Overrides Sub Refresh()

            Try
                Me.Fields.Tabs.SuspendDrawing()

                'REFRESH THE WHOLE SCREEN
                If Not Me.IsInitialised OrElse Me._dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then

                    'REFRESH THE SCREEN
                    Me._dataBinder.RefreshControls()
                End If

                ' Set True before the Select Case, so the IsContentShowing checks inside it always
                ' pass here.
                Me.IsContentShowing = True

                'REFRESH THE ACTIVE OR NAMED TAB VIEW
                Select Case Me.Fields.Tabs.SelectedTab

                    ' Only the grid of the selected tab is reloaded; the other tab's grid is not
                    ' touched in this method.
                    Case "SalesOrderTransferLine_ValidImport"
                        If Me.IsContentShowing Then Me._businessLogic.RefreshGrids_SalesOrderTransferLine_ValidImportTab(Nothing, Nothing)
                        ' Returning inside Try still runs Finally, so an abort here is still
                        ' reported.
                        If Me.IsAbortAndClose Then Return

                    Case "SalesOrderTransferLine_InvalidImport"
                        If Me.IsContentShowing Then Me._businessLogic.RefreshGrids_SalesOrderTransferLine_InvalidImportTab(Nothing, Nothing)
                        If Me.IsAbortAndClose Then Return

                End Select


                'SET SCREEN SUB TITLE
                Me.Fields.HeaderPanelSubTitleLabel.Caption = Me.DataBinder.GetScreenSubTitle()

                'REFRESH STATES
                Me._businessLogic.RefreshState()

                'SET FOCUS TO INITIAL CONTROL
                Me.SelectInitialControl()

                'SET THE TAB COUNTS
                Me._businessLogic.ApplyTabCount()

                'UPDATE MenuCount
                If APSV.IsRefreshMenuCount Then
                    ' Menu items are rebuilt only when APSV.IsRefreshMenuCount is set.
                    MainForm.RefreshMenuItems()
                End If

                Me.Fields.Tabs.ResumeDrawing()


            Catch sde As ScreenDataException
                Me.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
            Catch ex As Exception
                Me.SetAbortAndClose(ex)
            Finally
                ' Unlike Initialise, a critical error is reported only when IsNotValidation is
                ' also true.
                If Me.IsAbortAndClose AndAlso Me.IsNotValidation Then MainForm.ScreenCriticalError(Me)
            End Try
        End Sub
#End Region

#Region " SCREEN VIEW "
        Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
            ' Layout comes entirely from the View created in Initialise.
            Return Me._view.CreateScreen()
        End Function
#End Region

#Region " Short Cut Keys "
        Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
            ' Key handling is forwarded unchanged to BusinessLogic.
            Me._businessLogic.KeyDown(key)
        End Sub
#End Region

#Region " SELECT TAB "
        Public Overrides Sub SelectNext()
            ' Guards cover calls made before Initialise has created Fields.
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
            ' Does nothing when no initial control is set; otherwise focuses and selects it.
            If Me.InitialControl IsNot Nothing Then
                Me.InitialControl.Focus()
                Me.InitialControl.Select()
            End If
        End Sub
#End Region

#Region " Next Control "

        ''' <summary>
        ''' Walks past controls whose TabStop is False by recursing from each one found, counting
        ''' calls against limit. Example: currentIndex starts at 0 and becomes 1; if the next
        ''' control B has TabStop False, the call repeats from B with index 2, and if C after it has
        ''' TabStop True, C is returned. After more than 50 calls, or when Screen finds no next
        ''' control, the result is Nothing.
        ''' </summary>
        Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control
            currentIndex += 1
            If currentIndex > limit Then
                Return Nothing
            Else
                Dim result As Control = Me.Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

                If result IsNot Nothing AndAlso Not result.TabStop Then
                    Return GetNextControl(result, isForward, currentIndex, limit)
                Else
                    Return result
                End If
            End If
        End Function

        Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
            ' Unlike GetNextControl, this uses the WinForms search directly: tab stops only,
            ' nested containers included, wrapping past the last control.
            Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub
#End Region

    End Class
#End Region

#Region " CONTROLLER "
    ''' <summary>
    ''' Keeps no reference to the configuration; its only job is to attach handlers once, at
    ''' construction.
    ''' </summary>
    Public Class Controller
        Public Sub New(ByVal config As Configuration)
            With config
                AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged
                AddHandler .Fields.CommitImportButton.Click, AddressOf .BusinessLogic.COMMITIMPORTBUTTON_Click
                AddHandler .Fields.CancelImportButton.Click, AddressOf .BusinessLogic.CANCELIMPORTBUTTON_Click
                AddHandler .Fields.DiscardInvalidRowsButton.Click, AddressOf .BusinessLogic.DiscardInvalidRowsButton_Click
                AddHandler .Fields.ExportSalesOrderTransferLine_InvalidImportButton.Click, AddressOf .BusinessLogic.ExportSalesOrderTransferLine_InvalidImportButton_Click
                AddHandler .Fields.EditSalesOrderButton.Click, AddressOf .BusinessLogic.EDITSALESORDERBUTTON_Click

                ' Grid button clicks and row double clicks are wired only for the invalid import
                ' grid.
                AddHandler .Fields.SalesOrderTransferLine_InvalidImportGrid.ButtonClick, AddressOf .BusinessLogic.SalesOrderTransferLine_InvalidImportGrid_ButtonClick

                AddHandler .Fields.SalesOrderTransferLine_InvalidImportGrid.RowDoubleClick, AddressOf .BusinessLogic.SalesOrderTransferLine_InvalidImportGrid_RowDoubleClick
            End With
        End Sub

    End Class
#End Region

End Namespace
