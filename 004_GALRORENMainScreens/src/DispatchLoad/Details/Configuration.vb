' Drives the Dispatch Load Details screen: Initialise checks the "Dispatch" permission, builds the
' helper objects that each receive this configuration, and prepares the default tab and view.
' ShowScreen clears every cached data item, filter selection and grid, then calls Refresh and
' binds initial values. Refresh rebinds controls only when needed, then updates the filters, grids
' and permissions of the selected tab. After that it updates the subtitle, state, focus, tab
' counts and traffic lights. Initialise must run before ShowScreen, Refresh or GetScreenView,
' since those use the helpers it creates. The State structure carries read-only flags describing
' the screen's condition.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Constants.ValidationMessage
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Constants
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Domain.Validators
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Interfaces

Namespace DispatchLoad.Details

    ''' <summary>
    ''' Screen configuration that owns the helper objects for this screen and overrides the base
    ''' lifecycle: Initialise, ShowScreen, Refresh, permissions and tab navigation.
    ''' </summary>
    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

        ''' <summary>
        ''' Helpers are created lazily in Initialise and kept if Initialise runs again; only
        ''' BusinessLogic, DataBinder and CustomMethods are exposed, while the view and controller
        ''' are held here only.
        ''' </summary>
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Private _customMethods As CustomMethods

#Region "Screen Properties"
        ''' <summary>
        ''' True only while Refresh repopulates the filter controls of the
        ''' StockLocation_DispatchPallet or SalesOrderLine tab, so other code can tell a filter
        ''' rebuild from a user change.
        ''' </summary>
        Public Property IsScreenTabFilterRefreshInProgress As Boolean = False
        ''' <summary>
        ''' Both tab flags are reset in Initialise and set True after that tab's grids refresh
        ''' without abort; while False, the tab's filters are rebuilt whatever their cached state.
        ''' </summary>
        Public Property StockLocation_DispatchPalletTab_IsInitialised As Boolean = False
        Public Property SalesOrderLineTab_IsInitialised As Boolean = False
        Public Property SpawnParameters As SpawnParameters
        Friend Property CustomMethodResult As ICustomMethodResult

#End Region

#Region "Properties"

        ''' <summary>
        ''' Looks the content panel up on every access; because it is typed Object, members used on
        ''' it here are resolved at run time.
        ''' </summary>
        Friend ReadOnly Property Screen() As Object
            Get
                Return ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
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

        ''' <summary>
        ''' Casts the base class's _fields, which Initialise sets to a Fields instance before
        ''' anything reads it.
        ''' </summary>
        Friend ReadOnly Property Fields() As Fields
            Get
                Return CType(_fields, Fields)
            End Get
        End Property

        ''' <summary>
        ''' True when the focused control of the content panel has the name "CancelButton".
        ''' </summary>
        Friend ReadOnly Property IsCancelButtonActive() As Boolean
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

        ''' <summary>
        ''' Resets both tab flags and IsInitialised first, so a re-initialised screen rebuilds its
        ''' bound controls and tab filters on the next Refresh.
        ''' </summary>
        Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)

            Me.SpawnParameters = spawnParameters
            IsInitialised = False
            StockLocation_DispatchPalletTab_IsInitialised = False
            SalesOrderLineTab_IsInitialised = False

            ' Clears any abort left from an earlier run, so the Finally below only reports
            ' failures from this call.
            ClearAbortAndClose()
            ScreenName = "DispatchLoad.Details"
            ScreenTitle = "Dispatch Load Details"

            ' A denied user returns here before the Try, so no helper is created and the Finally
            ' block does not run.
            If WFSV.CurrentUser.SecurityContext.GetPermissionType("Dispatch") = PermissionType.Denied Then
                AccessDenied($"User has Access Denied permission for {"Dispatch"} Security Group", "You do not have permission to access to this screen")
                Exit Sub
            End If

            Try

                ' Each helper is created only when missing, so repeated Initialise calls reuse the
                ' same instances; all of them receive this configuration.
                If _fields Is Nothing Then _fields = New Fields(Me)
                If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)

                ' Custom methods are initialised before the default tab is chosen and before the
                ' view is initialised.
                _customMethods.Initialise()

                Fields.Tabs.SelectDefaultTab(True)

                _view.Initialise()

            Catch ex As ScreenDataException
                ' A ScreenDataException passes its own message, parameter text and user message;
                ' any other exception is recorded as is.
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                ' Any abort recorded in this call reports a critical screen error to the main
                ' form.
                If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try

        End Sub

#Region "Permissions"

        ''' <summary>
        ''' Applies each control's permission type, pairing every input with its label and covering
        ''' action buttons, tabs, save buttons and tab filter combos.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()
            With Fields
                .AddedTextTextBox.ControlPermissions.ApplyPermissionType()
                .AddedTextTextBox_Label.ControlPermissions.ApplyPermissionType()
                .CancelledTextTextBox.ControlPermissions.ApplyPermissionType()
                .CancelledTextTextBox_Label.ControlPermissions.ApplyPermissionType()
                .DispatchDateDatePicker.ControlPermissions.ApplyPermissionType()
                .DispatchDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
                .DispatchedTextTextBox.ControlPermissions.ApplyPermissionType()
                .DispatchedTextTextBox_Label.ControlPermissions.ApplyPermissionType()
                .DispatchLoadNoTextTextBox.ControlPermissions.ApplyPermissionType()
                .DispatchLoadNoTextTextBox_Label.ControlPermissions.ApplyPermissionType()
                .DispatchLoadStatusNameTextBox.ControlPermissions.ApplyPermissionType()
                .DispatchLoadStatusNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .DriverNameTextBox.ControlPermissions.ApplyPermissionType()
                .DriverNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .HaulierBookingRefTextBox.ControlPermissions.ApplyPermissionType()
                .HaulierBookingRefTextBox_Label.ControlPermissions.ApplyPermissionType()
                .IsChargeableCheckBox.ControlPermissions.ApplyPermissionType()
                .IsChargeableCheckBox_Label.ControlPermissions.ApplyPermissionType()
                .LoadTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                .LoadTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .NotesTextBox.ControlPermissions.ApplyPermissionType()
                .NotesTextBox_Label.ControlPermissions.ApplyPermissionType()
                .VehicleRegTextBox.ControlPermissions.ApplyPermissionType()
                .VehicleRegTextBox_Label.ControlPermissions.ApplyPermissionType()
                .HaulierIDComboBox.ControlPermissions.ApplyPermissionType()
                .HaulierIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .EditStockLocation_AssignDispatchLoadButton.ControlPermissions.ApplyPermissionType()
                .DispatchButton.ControlPermissions.ApplyPermissionType()
                .CancelLoadButton.ControlPermissions.ApplyPermissionType()
                .StockLocation_DispatchPallet_ExportDispatchLoad_StockLocationDispatchPalletButton.ControlPermissions.ApplyPermissionType()
                .SalesOrderLine_ExportDispatchLoad_AssetButton.ControlPermissions.ApplyPermissionType()
                .MainTab.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
                .StockLocation_DispatchPalletTab.ControlPermissions.ApplyPermissionType()
                .SalesOrderLineTab.ControlPermissions.ApplyPermissionType()
                .DispatchLoadOrderTab.ControlPermissions.ApplyPermissionType()
                .DispatchLoadOrderSaveButton.ControlPermissions.ApplyPermissionType()
                .StockLocation_DispatchPallet_DispatchToClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .SalesOrderLine_AssetTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .SalesOrderLine_AssetModelIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .SalesOrderLine_DispatchToClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

#End Region

        ''' <summary>
        ''' Drawing of the tabs is suspended while caches are cleared; Refresh resumes it in its
        ''' Finally block.
        ''' </summary>
        Public Overrides Sub ShowScreen()

            Fields.Tabs.SuspendDrawing()

            ' All cache items, filter selections and grid contents are cleared while
            ' WFSV.IsSuppressEvents is True and restored to False before the refresh.
            WFSV.IsSuppressEvents = True
            SCREENDATA.CacheItem = Nothing
            TAB_STOCKLOCATION_DISPATCHPALLET_FILTER_DATA.DispatchToClientID_CACHEITEM = Nothing
            Fields.StockLocation_DispatchPallet_DispatchToClientIDFilterComboBox.SelectedValue = Nothing
            TAB_SALESORDERLINE_FILTER_DATA.AssetTypeID_CACHEITEM = Nothing
            Fields.SalesOrderLine_AssetTypeIDFilterComboBox.SelectedValue = Nothing
            TAB_SALESORDERLINE_FILTER_DATA.AssetModelID_CACHEITEM = Nothing
            Fields.SalesOrderLine_AssetModelIDFilterComboBox.SelectedValue = Nothing
            TAB_SALESORDERLINE_FILTER_DATA.DispatchToClientID_CACHEITEM = Nothing
            Fields.SalesOrderLine_DispatchToClientIDFilterComboBox.SelectedValue = Nothing
            SCREENDATA.LoadTypeIDComboBox_CACHEITEM = Nothing
            SCREENDATA.HaulierIDComboBox_CACHEITEM = Nothing
            StockLocation_DispatchPalletGrid_DATA.CacheItem = Nothing
            Fields.StockLocation_DispatchPalletGrid.Clear()
            SalesOrderLineGrid_DATA.CacheItem = Nothing
            Fields.SalesOrderLineGrid.Clear()
            DispatchLoadOrderGrid_DATA.CacheItem = Nothing
            DispatchLoadOrderGrid_DATA.DispatchOrderID_CACHEITEM = Nothing
            Fields.DispatchLoadOrderGrid.Clear()
            WFSV.IsSuppressEvents = False

            ' On a first show IsInitialised is still False from Initialise, so Refresh rebuilds
            ' the bound controls.
            Refresh()
            ' Initial values are applied after the refresh; setting IsInitialised afterwards means
            ' later Refresh calls rebind only when the binder is dirty or SCREENDATA is invalid.
            DataBinder.SetControlInitialValues()
            IsInitialised = True

        End Sub

#Region "Refresh"

        ''' <summary>
        ''' For example, the first Refresh on the SalesOrderLine tab sees
        ''' SalesOrderLineTab_IsInitialised False, rebuilds that tab's filters, refreshes its grids
        ''' and sets the flag; later calls rebuild the filters only if
        ''' TAB_SALESORDERLINE_FILTER_DATA.IsValid(Fields) returns False.
        ''' </summary>
        Public Overrides Sub Refresh()
            Try
                Fields.Tabs.SuspendDrawing()

                ' Controls are rebound when the screen is not yet initialised, has unsaved
                ' changes, or its cached screen data is no longer valid.
                If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then _dataBinder.RefreshControls()

                ' Set just before the tab branch, where it gates each grid refresh.
                IsContentShowing = True

                ' The Main tab only updates permissions; the two filtered tabs rebuild filters
                ' when needed and then grids; DispatchLoadOrder has no filters and refreshes grids
                ' before its permissions.
                Select Case Fields.Tabs.SelectedTab
                    Case "Main"
                        _businessLogic.Main_RefreshControlPermissions(USER_INTERACTION)

                    Case "StockLocation_DispatchPallet"
                        IsScreenTabFilterRefreshInProgress = True
                        If Not StockLocation_DispatchPalletTab_IsInitialised OrElse Not TAB_STOCKLOCATION_DISPATCHPALLET_FILTER_DATA.IsValid(Fields) Then _dataBinder.RefreshTabFilters_StockLocation_DispatchPalletTab()
                        IsScreenTabFilterRefreshInProgress = False

                        If IsContentShowing Then _businessLogic.RefreshGrids_StockLocation_DispatchPalletTab(Nothing, Nothing)
                        ' Leaving here still runs Finally, which reports the error and resumes
                        ' drawing; the tab flag stays False so the next visit rebuilds filters.
                        If IsAbortAndClose Then Exit Sub

                        StockLocation_DispatchPalletTab_IsInitialised = True

                    Case "SalesOrderLine"
                        IsScreenTabFilterRefreshInProgress = True
                        If Not SalesOrderLineTab_IsInitialised OrElse Not TAB_SALESORDERLINE_FILTER_DATA.IsValid(Fields) Then _dataBinder.RefreshTabFilters_SalesOrderLineTab()
                        IsScreenTabFilterRefreshInProgress = False

                        If IsContentShowing Then _businessLogic.RefreshGrids_SalesOrderLineTab(Nothing, Nothing)
                        If IsAbortAndClose Then Exit Sub

                        SalesOrderLineTab_IsInitialised = True

                    Case "DispatchLoadOrder"
                        If IsContentShowing Then _businessLogic.RefreshGrids_DispatchLoadOrderTab(Nothing, Nothing)
                        If IsAbortAndClose Then Exit Sub

                        _businessLogic.DispatchLoadOrder_RefreshControlPermissions(USER_INTERACTION)

                End Select

                '   -   Title
                Fields.HeaderPanelSubTitleLabel.Caption = _dataBinder.GetScreenSubTitle()

                '   -   State
                _businessLogic.RefreshState()

                '   -   Initial Control
                SelectInitialControl()

                '   -   Tab header counter
                _businessLogic.ApplyTabCount()

                '   - Traffic Lights
                _businessLogic.ApplyTrafficLight()

                '   -   Menu Items
                If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

            Catch ex As ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                ' On a non-validation abort the dirty flag is cleared and Main permissions are
                ' reapplied as a Screen interaction before the critical error is raised; drawing
                ' is resumed in every case.
                If IsAbortAndClose AndAlso IsNotValidation Then
                    _dataBinder.IsDirty = False
                    BusinessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Screen)
                    MainForm.ScreenCriticalError(Me)
                End If
                Fields.Tabs.ResumeDrawing()
            End Try
        End Sub

#End Region

#Region "Screen"

        ''' <summary>
        ''' Delegates to the view created in Initialise.
        ''' </summary>
        Public Overrides Function GetScreenView() As LayoutPanel
            Return _view.CreateScreen
        End Function

#End Region

#Region "KeyboardShortcut"

        ''' <summary>
        ''' Keyboard shortcuts are handled by the business logic.
        ''' </summary>
        Public Overrides Sub KeyDown(key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

#End Region

#Region "Tab Navigation"

        ''' <summary>
        ''' Does nothing when Fields or its tab control has not been set yet.
        ''' </summary>
        Public Overrides Sub SelectNext()
            If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectNext()
        End Sub

        Public Overrides Sub SelectPrevious()
            If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectPrevious()
        End Sub

        ''' <summary>
        ''' Focuses and selects the configured initial control, otherwise falls back to the first
        ''' tab-stop control in the content panel.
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
        ''' Recursively skips controls whose TabStop is False. With the default limit of 50, the
        ''' first call raises currentIndex to 1, so after 50 steps through non-tab-stop controls it
        ''' returns Nothing. If the panel has no next control, nextControl?.TabStop is Nothing, the
        ''' comparison is not True, and Nothing is returned.
        ''' </summary>
        Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control

            currentIndex += 1
            If currentIndex > limit Then Return Nothing
            Dim nextControl As Control
            nextControl = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

            If nextControl?.TabStop = False Then
                Return GetNextControl(nextControl, isForward, currentIndex, limit)
            Else
                Return nextControl
            End If

        End Function

        Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
            ' Wraps around the end of the panel, searches nested containers and only lands on
            ' tab-stop controls.
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        Friend Sub SelectFirstControl()
            ' Starting from the panel itself selects its first tab-stop control.
            Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
            ' A NonMaskedTextBox that gains focus this way has its selection reset.
            If TypeOf Screen.ActiveControl Is NonMaskedTextBox Then DirectCast(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
        End Sub

#End Region

    End Class

#Region "State"
    ''' <summary>
    ''' Immutable snapshot of eight screen flags, set only through the constructor; a default State
    ''' has all of them False. Paired flags such as DispatchPalletCount_GreaterThanZero and
    ''' ZeroDispatchPalletCount are passed separately and are not kept consistent by this structure.
    ''' </summary>
    Public Structure State
        Public ReadOnly Property Add As Boolean
        Public ReadOnly Property DispatchPalletCount_GreaterThanZero As Boolean
        Public ReadOnly Property Edit As Boolean
        Public ReadOnly Property HasNoSalesOrderLineGridData As Boolean
        Public ReadOnly Property HasNoStockLocation_DispatchPalletGridData As Boolean
        Public ReadOnly Property IsNotAllOpen As Boolean
        Public ReadOnly Property IsNotChargeable As Boolean
        Public ReadOnly Property ZeroDispatchPalletCount As Boolean

        ''' <summary>
        ''' Parameters share the property names, so each assignment uses Me to target the read-only
        ''' property's backing field.
        ''' </summary>
        Public Sub New(Add As Boolean, DispatchPalletCount_GreaterThanZero As Boolean, Edit As Boolean, HasNoSalesOrderLineGridData As Boolean, HasNoStockLocation_DispatchPalletGridData As Boolean, IsNotAllOpen As Boolean, IsNotChargeable As Boolean, ZeroDispatchPalletCount As Boolean)
            Me.Add = Add
            Me.DispatchPalletCount_GreaterThanZero = DispatchPalletCount_GreaterThanZero
            Me.Edit = Edit
            Me.HasNoSalesOrderLineGridData = HasNoSalesOrderLineGridData
            Me.HasNoStockLocation_DispatchPalletGridData = HasNoStockLocation_DispatchPalletGridData
            Me.IsNotAllOpen = IsNotAllOpen
            Me.IsNotChargeable = IsNotChargeable
            Me.ZeroDispatchPalletCount = ZeroDispatchPalletCount
        End Sub

    End Structure

#End Region

End Namespace
