' Builds and drives a handling unit details screen. Configuration checks access, creates the
' screen's collaborators, and runs the refresh cycle: it rebinds controls, loads the grids for the
' selected tab, then updates the subtitle, state, focus and tab counts. Controller connects field
' events to BusinessLogic handlers, so Fields and BusinessLogic must exist before it is built.
' Errors raised during initialise or refresh go to SetAbortAndClose, after which the main form is
' told of a critical screen error. State holds three read-only flags.
Imports GALROREN.Common
Imports GALROREN.Common.Constants
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports GALROREN.Main.Screens.StockLocation_HandlingUnit.Details
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Interfaces
Imports GALROREN.Common.Enums

Namespace StockLocation_HandlingUnit.Details
    ''' <summary>
    ''' Each collaborator is handed this configuration and reaches the others through its Friend
    ''' properties, so this class is their shared hub.
    ''' </summary>
    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

        ''' <summary>
        ''' These are created on the first Initialise only. Each creation is guarded by an Is
        ''' Nothing check, so later Initialise calls reuse the same instances.
        ''' </summary>
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Private _customMethods As CustomMethods

        Public Sub New()
        End Sub

        ''' <summary>
        ''' True only while Refresh rebinds the stock cage movement tab filters. It is lowered again
        ''' before that tab's grid loads.
        ''' </summary>
        Public Property IsScreenTabFilterRefreshInProgress As Boolean = False
        ''' <summary>
        ''' Set only after the stock cage movement tab has loaded without aborting. Initialise
        ''' clears it, so the tab's filters are rebound on its next refresh.
        ''' </summary>
        Public Property StockLocationMovement_HandlingUnitStockCageTab_IsInitialised As Boolean = False

        Public Property SpawnParameters As SpawnParameters

        Friend Property CustomMethodResult As ICustomMethodResult


        ''' <summary>
        ''' The content panel is looked up on every access. The result is typed as Object, so
        ''' members such as ActiveControl and SelectNextControl are resolved at run time.
        ''' </summary>
        Friend Overloads ReadOnly Property Screen As Object
            Get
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

        Friend Overloads ReadOnly Property Fields As Fields
            Get
                Return _fields
            End Get
        End Property
        ''' <summary>
        ''' This depends on the focused control being named exactly "CancelButton".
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

        Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
            Me.SpawnParameters = spawnParameters
            IsInitialised = False
            StockLocationMovement_HandlingUnitStockCageTab_IsInitialised = False

            ' The abort state is cleared first, so the Finally below reacts only to failures in
            ' this call.
            ClearAbortAndClose()
            ScreenName = "StockLocation_HandlingUnit.Details"
            ScreenTitle = "Handling Unit Details"

            ' When access is denied, nothing is constructed and the view is never initialised.
            If WFSV.CurrentUser.SecurityContext.GetPermissionType("Handling Units", False) = PermissionType.AccessDenied Then
                AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Handling Units"), "You do not have permission to access to this screen")
            Else
                Try
                    ' The order matters here. Controller's constructor attaches handlers through
                    ' config.Fields and config.BusinessLogic, so both must be built before it.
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

                    ' Custom methods are initialised and the default tab is selected before the
                    ' view initialises.
                    _customMethods.Initialise()

                    Fields.Tabs.SelectDefaultTab(True)

                    _view.Initialise()


                Catch ex As ScreenDataException
                    ' A ScreenDataException carries its own parameter text and user message. Any
                    ' other exception is passed on with only the exception object.
                    SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
                Catch ex As Exception
                    SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
                Finally
                    If IsAbortAndClose Then
                        MainForm.ScreenCriticalError(Me)
                    End If
                End Try
            End If
        End Sub
        ''' <summary>
        ''' Only the controls and labels listed here get their stored permission type applied. A
        ''' control added to the screen must be added here as well.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()
            With Fields
                .AssetCountTextBox.ControlPermissions.ApplyPermissionType()
                .AssetCountTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ConsignmentClientNameTextBox.ControlPermissions.ApplyPermissionType()
                .ConsignmentClientNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .IsActiveCheckBox.ControlPermissions.ApplyPermissionType()
                .IsActiveCheckBox_Label.ControlPermissions.ApplyPermissionType()
                .IsInternalCheckBox.ControlPermissions.ApplyPermissionType()
                .IsInternalCheckBox_Label.ControlPermissions.ApplyPermissionType()
                .LocationNameTextBox.ControlPermissions.ApplyPermissionType()
                .LocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ParentStockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
                .ParentStockLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .StockCageCountTextBox.ControlPermissions.ApplyPermissionType()
                .StockCageCountTextBox_Label.ControlPermissions.ApplyPermissionType()
                .StockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
                .StockLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .PrintLabelButton.ControlPermissions.ApplyPermissionType()
                .Main_EditStockLocation_MoveButton.ControlPermissions.ApplyPermissionType()
                .MainTab.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
                .StockLocation_StockCageByHandlingUnitTab.ControlPermissions.ApplyPermissionType()
                .StockLocationMovement_HandlingUnitStockCageTab.ControlPermissions.ApplyPermissionType()
                .StockLocationMovement_HandlingUnitTab.ControlPermissions.ApplyPermissionType()
                .StockLocationMovement_HandlingUnitStockCage_ItemStockLocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

        ''' <summary>
        ''' ShowScreen empties every cache and grid, refreshes, and only then sets IsInitialised.
        ''' Because IsInitialised is still False during this Refresh, the first refresh always
        ''' rebinds the controls.
        ''' </summary>
        Public Overrides Sub ShowScreen()
            Fields.Tabs.SuspendDrawing()

            ' The suppression flag is raised only around the clearing steps and lowered before
            ' Refresh, so the refresh itself runs with events enabled.
            WFSV.IsSuppressEvents = True


            SCREENDATA.CacheItem = Nothing

            ' The filter's cached item and the combo value are cleared together, so the combo and
            ' its backing data start out equally empty.
            TAB_STOCKLOCATIONMOVEMENT_HANDLINGUNITSTOCKCAGE_FILTER_DATA.ItemStockLocationID_CACHEITEM = Nothing
            Fields.StockLocationMovement_HandlingUnitStockCage_ItemStockLocationIDFilterComboBox.SelectedValue = Nothing

            StockLocation_StockCageByHandlingUnitGrid_DATA.CacheItem = Nothing
            Fields.StockLocation_StockCageByHandlingUnitGrid.Clear()

            StockLocationMovement_HandlingUnitStockCageGrid_DATA.CacheItem = Nothing
            Fields.StockLocationMovement_HandlingUnitStockCageGrid.Clear()

            StockLocationMovementGrid_DATA.CacheItem = Nothing
            Fields.StockLocationMovementGrid.Clear()

            WFSV.IsSuppressEvents = False

            Refresh()

            DataBinder.SetControlInitialValues()
            IsInitialised = True
        End Sub

        Public Overrides Sub Refresh()
            Try
                Fields.Tabs.SuspendDrawing()
                ' Controls are rebound in three cases: on the first pass, when there are unsaved
                ' edits, or when the screen data is not valid. Otherwise the bound values are
                ' kept.
                If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then
                    _dataBinder.RefreshControls()
                End If

                ' This is set just before the tab switch that tests it.
                IsContentShowing = True

                ' Only the selected tab's data is loaded. A tab name not listed here loads nothing
                ' but still gets the steps that follow the switch.
                Select Case Fields.Tabs.SelectedTab
                    Case "Main"
                        _businessLogic.Main_RefreshControlPermissions(UserInteractionType.Initialise, Nothing)

                    Case "StockLocation_StockCageByHandlingUnit"
                        If IsContentShowing Then
                            _businessLogic.RefreshGrids_StockLocation_StockCageByHandlingUnitTab(Nothing, Nothing)
                        End If
                        ' An abort raised while loading exits early. That skips the subtitle,
                        ' state and ResumeDrawing steps, but the Finally still runs.
                        If IsAbortAndClose Then
                            Exit Sub
                        End If

                    Case "StockLocationMovement_HandlingUnitStockCage"
                        ' This tab's filters are rebound only on its first load since Initialise,
                        ' or when its filter data is not valid for the current fields.
                        IsScreenTabFilterRefreshInProgress = True
                        If Not StockLocationMovement_HandlingUnitStockCageTab_IsInitialised OrElse Not TAB_STOCKLOCATIONMOVEMENT_HANDLINGUNITSTOCKCAGE_FILTER_DATA.IsValid(Fields) Then
                            _dataBinder.RefreshTabFilters_StockLocationMovement_HandlingUnitStockCageTab()
                        End If
                        IsScreenTabFilterRefreshInProgress = False
                        If IsContentShowing Then
                            _businessLogic.RefreshGrids_StockLocationMovement_HandlingUnitStockCageTab(Nothing, Nothing)
                        End If
                        If IsAbortAndClose Then
                            Exit Sub
                        End If
                        ' The tab is marked initialised only after its grid has loaded without an
                        ' abort.
                        StockLocationMovement_HandlingUnitStockCageTab_IsInitialised = True

                    Case "StockLocationMovement_HandlingUnit"
                        If IsContentShowing Then
                            _businessLogic.RefreshGrids_StockLocationMovement_HandlingUnitTab(Nothing, Nothing)
                        End If
                        If IsAbortAndClose Then
                            Exit Sub
                        End If
                End Select
                ' These steps run after every tab case that did not abort: subtitle, state,
                ' initial focus, then tab counts.
                Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle()
                _businessLogic.RefreshState()
                SelectInitialControl()
                _businessLogic.ApplyTabCount()
                ' Menu item counts are redrawn only when the application-wide flag asks for it.
                If APSV.IsRefreshMenuCount Then
                    MainForm.RefreshMenuItems()
                End If
                Fields.Tabs.ResumeDrawing()

            Catch ex As ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

            Catch ex As Exception
                SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

            Finally
                ' On an abort, unless IsNotValidation is False, pending edits are discarded and
                ' the main tab permissions are reset. Then the main form is notified.
                If IsAbortAndClose AndAlso IsNotValidation Then
                    _dataBinder.IsDirty = False
                    _businessLogic.Main_RefreshControlPermissions(UserInteractionType.Initialise, Nothing)
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' This relies on _view, which Initialise creates, so it must be called after Initialise.
        ''' </summary>
        Public Overrides Function GetScreenView() As LayoutPanel
            Return _view.CreateScreen()
        End Function


        Public Overrides Sub KeyDown(key As KeyEventArgs)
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
        ''' Focus goes to InitialControl when one is set. Otherwise it falls back to the first
        ''' tab-stop control on the content panel.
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
        ''' The method walks the tab order recursively and skips controls whose TabStop is False.
        ''' The depth is counted from 1, so with the default limit of 50 at most 50 lookups run
        ''' before it returns Nothing. It also returns Nothing when the panel has no further
        ''' control.
        ''' </summary>
        Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
            currentIndex += 1
            If currentIndex > limit Then
                Return Nothing
            End If

            Dim ctl As Control = Screen.GetNextControl(currentControl, isForward)

            If ctl IsNot Nothing AndAlso ctl.TabStop = False Then
                Return GetNextControl(ctl, isForward, currentIndex, limit)
            Else
                Return ctl
            End If
        End Function

        ''' <summary>
        ''' The arguments ask the panel for tab-stop controls only, include nested children, and
        ''' wrap past the last control back to the first.
        ''' </summary>
        Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
            Screen.SelectNextControl(currentControl, isForward, True, True, True)
        End Sub

        ''' <summary>
        ''' The search starts from the panel itself, so it lands on the first tab-stop control in
        ''' forward order.
        ''' </summary>
        Friend Sub SelectFirstControl()
            Screen.SelectNextControl(Screen, True, True, True, True)

            ' Only a NonMaskedTextBox gets its selection reset. Focus on any other control type is
            ' left as it is.
            If TypeOf Screen.ActiveControl Is NonMaskedTextBox Then
                DirectCast(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
            End If

        End Sub

    End Class

    ''' <summary>
    ''' These are immutable flags. The constructor is the only place their values are set.
    ''' </summary>
    Public Structure State
        Public ReadOnly Property Add As Boolean
        Public ReadOnly Property Edit As Boolean
        Public ReadOnly Property NotPrevIsActive As Boolean

        Public Sub New(Add As Boolean, Edit As Boolean, NotPrevIsActive As Boolean)
            Me.Add = Add
            Me.Edit = Edit
            Me.NotPrevIsActive = NotPrevIsActive
        End Sub
    End Structure

    ''' <summary>
    ''' Handlers are attached once per Controller instance and never detached here. Initialise
    ''' creates at most one Controller per Configuration, so calling Initialise again does not
    ''' attach duplicate handlers.
    ''' </summary>
    Public Class Controller
        Sub New(config As Configuration)
            With config
                ' Each handler is a method on the BusinessLogic instance owned by this
                ' configuration, so Initialise must build BusinessLogic before the Controller.
                AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

                ' Button   
                AddHandler .Fields.PrintLabelButton.Click, AddressOf .BusinessLogic.PrintLabelButton_Click
                AddHandler .Fields.Main_EditStockLocation_MoveButton.Click, AddressOf .BusinessLogic.MAIN_EDITSTOCKLOCATION_MOVEBUTTON_Click

                ' Grid
                AddHandler .Fields.StockLocation_StockCageByHandlingUnitGrid.ButtonClick, AddressOf .BusinessLogic.StockLocation_StockCageByHandlingUnitGrid_ButtonClick
                AddHandler .Fields.StockLocation_StockCageByHandlingUnitGrid.RowDoubleClick, AddressOf .BusinessLogic.StockLocation_StockCageByHandlingUnitGrid_RowDoubleClick
                AddHandler .Fields.StockLocationMovementGrid.ButtonClick, AddressOf .BusinessLogic.StockLocationMovementGrid_ButtonClick
                AddHandler .Fields.StockLocationMovementGrid.RowDoubleClick, AddressOf .BusinessLogic.StockLocationMovementGrid_RowDoubleClick
                ' ShowScreen sets this combo's value to Nothing while WFSV.IsSuppressEvents is
                ' raised.
                AddHandler .Fields.StockLocationMovement_HandlingUnitStockCage_ItemStockLocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.StockLocationMovement_HandlingUnitStockCage_ItemStockLocationIDFilterComboBox_SelectedValueChanged

                ' This wires only the checkbox toggle. The other check boxes and text fields get
                ' no change handlers here.
                AddHandler .Fields.IsActiveCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsActiveCheckBox_ToggleStateChanged

            End With
        End Sub
    End Class

End Namespace
