' Drives a details screen that imports consignment asset sales order lines and shows them split
' across a valid-import tab and an invalid-import tab. Initialise checks the user's permission and
' then builds one Fields, CustomMethods, DataBinder, BusinessLogic, Controller and View, each
' given this configuration. ShowScreen clears cached data and both grids, then calls Refresh,
' which rebinds controls when needed, reloads only the selected tab's grid and recomputes state.
' Errors in Initialise and Refresh are passed to SetAbortAndClose and then to
' MainForm.ScreenCriticalError. Controller wires the control events to BusinessLogic handlers.
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports [Shared] = RalnoRo.WinForms.Settings

Namespace SalesOrderLineImport.Details
    Partial Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

        ''' <summary>
        ''' Set by Initialise through a cast that runs before its Try, so a wrong parameter type
        ''' throws straight to the caller instead of going through SetAbortAndClose.
        ''' </summary>
        Public Property SpawnParameters As SpawnParameters

        Friend Shadows Property CustomMethodResult As Common.Structures.ICustomMethodResult

#Region " Controls "

        ''' <summary>
        ''' Looks up the content panel by id on every access. It is typed Object, so ActiveControl,
        ''' GetNextControl and SelectNextControl on it are bound at run time.
        ''' </summary>
        Friend ReadOnly Property Screen As Object
            Get
                Return ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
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
        ''' Casts the base class's _fields to this screen's Fields type, so it only works once
        ''' Initialise has stored a Fields instance there.
        ''' </summary>
        Friend Shadows ReadOnly Property Fields As Fields
            Get
                Return CType(_fields, Fields)
            End Get
        End Property
        ''' <summary>
        ''' True only when the content panel's focused control has the Name "CancelButton".
        ''' </summary>
        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                Return (Screen.ActiveControl.Name = "CancelButton")
            End Get
        End Property
        Friend ReadOnly Property CustomMethods As CustomMethods
            Get
                Return _customMethods
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Each collaborator is created once and kept, so a later Initialise reuses the existing
        ''' instances instead of building new ones.
        ''' </summary>
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Private _customMethods As CustomMethods

        Public Overrides Sub Initialise(ByVal parameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
            Me.SpawnParameters = CType(parameters, SpawnParameters)
            ' Clearing IsInitialised makes the next Refresh rebind all controls, whatever the
            ' dirty and valid flags say.
            IsInitialised = False
            ClearAbortAndClose()

            ScreenName = "SalesOrderLineImport.Details"
            ScreenTitle = "Consignment Assets Import"

            ' The permission check runs before any collaborator is built, so a denied user exits
            ' with nothing constructed.
            If [Shared].WFSV.CurrentUser.SecurityContext.GetPermissionType("Consignment Asset Import", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
                AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Consignment Asset Import"), "You do not have permission to access to this screen", "Initialise")
                Exit Sub
            End If

            Try
                ' Controller must come after Fields and BusinessLogic, because its constructor
                ' attaches handlers from one to the other.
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

                ' CustomMethods is initialised only after every collaborator exists.
                _customMethods.Initialise()

                ' The default tab is selected before the view initialises, so the view starts from
                ' a known tab.
                Fields.Tabs.SelectDefaultTab(True)
                _view.Initialise()
            Catch ex As ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch otherException As Exception
                SetAbortAndClose(otherException)
            Finally
                ' Runs on success and on both failure paths, but escalates to the main form only
                ' when a catch block has set the abort flag.
                If IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Each button and both tabs apply their own permission settings individually.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()
            With Fields
                .CommitImportButton.ControlPermissions.ApplyPermissionType()
                .CancelImportButton.ControlPermissions.ApplyPermissionType()
                .DiscardInvalidRowsButton.ControlPermissions.ApplyPermissionType()

                .ExportSalesOrderLineImportButton.ControlPermissions.ApplyPermissionType()

                .EditSalesOrderButton.ControlPermissions.ApplyPermissionType()

                .SalesOrderLine_ValidImportTab.ControlPermissions.ApplyPermissionType()

                .SalesOrderLine_InvalidImportTab.ControlPermissions.ApplyPermissionType()

            End With
        End Sub

        Public Overrides Sub ShowScreen()
            Fields.Tabs.SuspendDrawing()
            ' Suppresses events while the cache and grids are cleared, so clearing them does not
            ' trigger handlers. The flag is reset before Refresh so its reloads raise events
            ' normally.
            [Shared].WFSV.IsSuppressEvents = True

            SCREENDATA.CacheItem = Nothing
            SalesOrderLine_ValidImportGrid_DATA.CacheItem = Nothing
            Fields.SalesOrderLine_ValidImportGrid.Clear()

            SalesOrderLine_InvalidImportGrid_DATA.CacheItem = Nothing
            Fields.SalesOrderLine_InvalidImportGrid.Clear()

            [Shared].WFSV.IsSuppressEvents = False

            ' IsInitialised is still False here, so this Refresh always calls RefreshControls.
            Refresh()

            ' Initial control values are set after the refresh. Only then is IsInitialised set, so
            ' later refreshes rebind only when the data is dirty or invalid.
            DataBinder.SetControlInitialValues()

            IsInitialised = True
        End Sub

        Public Overrides Sub Refresh()
            Try
                Fields.Tabs.SuspendDrawing()
                ' For example, with IsInitialised True, IsDirty False and SCREENDATA valid, the
                ' controls keep their current bindings.
                If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then
                    _dataBinder.RefreshControls()
                End If

                IsContentShowing = True

                ' Only the selected tab's grid is reloaded. The other tab's grid is left as it is.
                Select Case Fields.Tabs.SelectedTab
                    Case "SalesOrderLine_ValidImport"
                        If IsContentShowing Then
                            _businessLogic.RefreshGrids_SalesOrderLine_ValidImportTab(Nothing, Nothing)
                        End If
                        ' Stops if the grid reload flagged an abort. The Finally block still
                        ' resumes drawing and reports the error.
                        If IsAbortAndClose Then
                            Exit Sub
                        End If

                    Case "SalesOrderLine_InvalidImport"
                        If IsContentShowing Then
                            _businessLogic.RefreshGrids_SalesOrderLine_InvalidImportTab(Nothing, Nothing)
                        End If
                        If IsAbortAndClose Then
                            Exit Sub
                        End If

                    Case Else

                End Select

                Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle()

                ' State and tab counts are recomputed after the grid reload so they reflect the
                ' newly loaded rows.
                _businessLogic.RefreshState()

                SelectInitialControl()
                _businessLogic.ApplyTabCount()
                ' The main menu is refreshed only when the application-wide flag asks for updated
                ' counts.
                If APSV.IsRefreshMenuCount Then
                    My.Forms.MainForm.RefreshMenuItems()
                End If

            Catch ex As ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch otherException As Exception
                SetAbortAndClose(otherException)
            Finally
                Fields.Tabs.ResumeDrawing()
                ' A critical error is raised only when the abort flag is set and IsNotValidation
                ' also holds.
                If IsAbortAndClose AndAlso IsNotValidation Then
                    My.Forms.MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Relies on Initialise having created _view.
        ''' </summary>
        Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
            Return _view.CreateScreen()
        End Function

        Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

        Public Overrides Sub SelectNext()
            If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
                Fields.Tabs.SelectNext()
            End If
        End Sub


        Public Overrides Sub SelectPrevious()
            If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
                Fields.Tabs.SelectPrevious()
            End If
        End Sub

        ''' <summary>
        ''' Gives the initial control focus and then selects it. When none is set, it does nothing.
        ''' </summary>
        Public Overrides Sub SelectInitialControl()
            If InitialControl IsNot Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            End If
        End Sub

        ''' <summary>
        ''' Walks forward or backward through the panel's tab order, recursing past controls whose
        ''' TabStop is False. Each call inspects one control. Starting from index 0, the 51st call
        ''' returns Nothing, so at most 50 controls are examined. It also returns Nothing when the
        ''' end of the order is reached.
        ''' </summary>
        Friend Function GetNextControl(ByVal currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As System.Windows.Forms.Control
            currentIndex += 1
            If currentIndex > limit Then Return Nothing
            Dim nextcontrol As System.Windows.Forms.Control = Screen.GetNextControl(currentControl, isForward)
            If Not nextcontrol Is Nothing Then
                If nextcontrol.TabStop = False Then
                    Return GetNextControl(nextcontrol, isForward, currentIndex, limit)
                Else
                    Return nextcontrol
                End If
            End If
            Return Nothing
        End Function

        Friend Sub SelectNextControl(ByVal currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean)
            ' The flags ask for tab-stop controls only, include nested controls and wrap around,
            ' so unlike GetNextControl it does not stop at the end of the order.
            Screen.SelectNextControl(currentControl, isForward, True, True, True)
        End Sub


    End Class

    ''' <summary>
    ''' Holds four immutable flags set only by the constructor. A default State has all four False.
    ''' </summary>
    Public Structure State
        Private _HasNoInvalidImport As Boolean
        Public ReadOnly Property HasNoInvalidImport() As Boolean
            Get
                Return _HasNoInvalidImport
            End Get
        End Property
        Private _HasNoSalesOrderLineImport As Boolean
        Public ReadOnly Property HasNoSalesOrderLineImport() As Boolean
            Get
                Return _HasNoSalesOrderLineImport
            End Get
        End Property
        Private _HasNoValidImport As Boolean
        Public ReadOnly Property HasNoValidImport() As Boolean
            Get
                Return _HasNoValidImport
            End Get
        End Property

        Private _HasNoValidImportOrInvalidImport As Boolean
        Public ReadOnly Property HasNoValidImportOrInvalidImport() As Boolean
            Get
                Return _HasNoValidImportOrInvalidImport
            End Get
        End Property

        ''' <summary>
        ''' The arguments are taken positionally in the same order as the properties, so callers
        ''' must keep that order.
        ''' </summary>
        Public Sub New(ByVal HasNoInvalidImport As Boolean, ByVal HasNoSalesOrderLineImport As Boolean, ByVal HasNoValidImport As Boolean, ByVal HasNoValidImportOrInvalidImport As Boolean)
            _HasNoInvalidImport = HasNoInvalidImport
            _HasNoSalesOrderLineImport = HasNoSalesOrderLineImport
            _HasNoValidImport = HasNoValidImport
            _HasNoValidImportOrInvalidImport = HasNoValidImportOrInvalidImport
        End Sub
    End Structure

    ''' <summary>
    ''' Only attaches handlers and keeps no references. The handlers stay bound to the Fields
    ''' controls for as long as those controls exist.
    ''' </summary>
    Public Class Controller

        Public Sub New(ByVal config As Configuration)

            With config
                AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged

                AddHandler .Fields.CommitImportButton.Click, AddressOf .BusinessLogic.COMMITIMPORTBUTTON_Click
                AddHandler .Fields.CancelImportButton.Click, AddressOf .BusinessLogic.CANCELIMPORTBUTTON_Click
                AddHandler .Fields.DiscardInvalidRowsButton.Click, AddressOf .BusinessLogic.DiscardInvalidRowsButton_Click

                AddHandler .Fields.ExportSalesOrderLineImportButton.Click, AddressOf .BusinessLogic.ExportSalesOrderLineImportButton_Click
                AddHandler .Fields.EditSalesOrderButton.Click, AddressOf .BusinessLogic.EDITSALESORDERBUTTON_Click

                ' Only the invalid-import grid gets button-click and double-click handlers. The
                ' valid grid has none here.
                AddHandler .Fields.SalesOrderLine_InvalidImportGrid.ButtonClick, AddressOf .BusinessLogic.SalesOrderLine_InvalidImportGrid_ButtonClick
                AddHandler .Fields.SalesOrderLine_InvalidImportGrid.RowDoubleClick, AddressOf .BusinessLogic.SalesOrderLine_InvalidImportGrid_RowDoubleClick

            End With

        End Sub

    End Class
End Namespace
