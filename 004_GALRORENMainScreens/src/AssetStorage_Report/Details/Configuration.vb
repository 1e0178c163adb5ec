' Runs the asset storage report screen: it checks the user's permission, builds the screen's
' collaborators, and decides on each refresh whether the report content is shown. Initialise
' returns before creating anything if access is denied. Otherwise it creates Fields,
' CustomMethods, DataBinder, BusinessLogic, Controller and View once, each receiving this object.
' ShowScreen clears cached filter items and both grids, then calls Refresh while IsInitialised is
' still False. Refresh reloads filters when needed and sets IsContentShowing from filter validity
' and IsFilterButtonClicked. It reloads only the selected tab's grids, then updates state, focus
' and the filter panel.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Namespace AssetStorage_Report.Details

    Public Class Configuration : Inherits RalnoRo.WinForms.Base.Configuration
#Region "       Private Variables"
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Private _customMethods As CustomMethods
        ''' <summary>
        ''' Starts True, so once the filters are valid the content is shown on the first Refresh;
        ''' Refresh copies this value into IsContentShowing.
        ''' </summary>
        Private _IsFilterButtonClicked As Boolean = True
#End Region
#Region "       Configurations"
        Public Property IsFilterButtonClicked() As Boolean
            Get
                Return _IsFilterButtonClicked
            End Get
            Set(value As Boolean)
                _IsFilterButtonClicked = value
            End Set
        End Property
        Public Property SpawnParameters As SpawnParameters
        Friend Property CustomMethodResult As ICustomMethodResult
#End Region
#Region "       Properties"
        ''' <summary>
        ''' Looks up the content panel by id on every read. It is declared without a type, so calls
        ''' made through it, such as GetNextControl and ActiveControl, are resolved at run time.
        ''' </summary>
        Friend ReadOnly Property Screen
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
        Friend ReadOnly Property Fields As Fields
            Get
                Return _fields
            End Get
        End Property
        ''' <summary>
        ''' True only while the active control inside the content panel is named exactly
        ''' "CancelButton".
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
#End Region
#Region "   Screen Configuration Processes"
        ''' <summary>
        ''' Order matters here: the permission check comes first, then the collaborators are built,
        ''' then the default tab is selected, then the view is initialised.
        ''' </summary>
        Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
            Me.SpawnParameters = spawnParameters
            IsInitialised = False
            ClearAbortAndClose()

            ScreenName = "AssetStorage_Report.Details"
            ScreenTitle = "Asset Storage Report"

            ' On Access Denied the method exits before any collaborator exists, so Fields and the
            ' others stay Nothing.
            If RalnoRo.WinForms.Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("Asset Storage", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
                AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Asset Storage"), "You do not have permission to access to this screen", System.Reflection.MethodBase.GetCurrentMethod.Name)
                Exit Sub
            End If

            Try
                ' The Is Nothing guards let Initialise run again without recreating objects. As a
                ' result, Controller attaches its handlers only once per Configuration.
                If _fields Is Nothing Then _fields = New Fields(Me)
                If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)

                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                ' Controller must follow Fields and BusinessLogic, because its constructor reads
                ' both to wire events.
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)

                _customMethods.Initialise()
                Fields.Tabs.SelectDefaultTab(True)
                _view.Initialise()
            Catch e As ScreenDataException
                ' A ScreenDataException supplies its parameter text and user message. Any other
                ' exception is passed on with those values left as Nothing.
                SetAbortAndClose(e, e.Message, e.ParameterText, e.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\AssetStorage_Report\AssetStorage_Report.Details\Configuration.vb", System.Reflection.MethodBase.GetCurrentMethod.Name)
            Catch ex As Exception
                SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\AssetStorage_Report\AssetStorage_Report.Details\Configuration.vb", System.Reflection.MethodBase.GetCurrentMethod.Name)
            Finally
                ' Runs after either catch, so any abort raised during setup is reported to the
                ' main form as a critical error.
                If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try
        End Sub

        ''' <summary>
        ''' Applies the stored permission type to the two export buttons, both tabs and the five
        ''' filter controls. The filter panel's own buttons are not in this list.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()
            With Fields
                .ExportAssetStorageButton.ControlPermissions.ApplyPermissionType()
                .ExportAssetStorage_SummaryButton.ControlPermissions.ApplyPermissionType()
                .AssetStorageTab.ControlPermissions.ApplyPermissionType()
                .AssetStorage_SummaryTab.ControlPermissions.ApplyPermissionType()
                .FromDateFilterDatePicker.ControlPermissions.ApplyPermissionType()
                .ToDateFilterDatePicker.ControlPermissions.ApplyPermissionType()
                .ConsignmentClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .AssetTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .AssetModelIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

        ''' <summary>
        ''' Drawing of the tabs is suspended here and resumed in Refresh's Finally block, which this
        ''' method always reaches.
        ''' </summary>
        Public Overrides Sub ShowScreen() '   Transitions from Initial Processing to Show Processing

            Fields.Tabs.SuspendDrawing()
            ' Events are suppressed so that clearing the cached combo items and the grids does not
            ' fire the BusinessLogic handlers.
            WFSV.IsSuppressEvents = True

            FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.AssetModelID_CACHEITEM = Nothing
            AssetStorageGrid_DATA.CacheItem = Nothing
            Fields.AssetStorageGrid.Clear()
            AssetStorage_SummaryGrid_DATA.CacheItem = Nothing
            Fields.AssetStorage_SummaryGrid.Clear()

            ' Events are re-enabled before Refresh so that changes made during the refresh raise
            ' their handlers normally.
            WFSV.IsSuppressEvents = False
            Refresh()

            ' Set only after Refresh, so that first Refresh sees IsInitialised = False. It then
            ' reloads the filters and checks the spawn parameters.
            IsInitialised = True

        End Sub 'ShowScreen

        Public Overrides Sub Refresh() '   (1) When Filter Panel Buttons Clicked / (2) When Refresh Buttons Clicked / (3) ShowScreen 

            Try
                Fields.Tabs.SuspendDrawing()

                ' Filters are reloaded on the first run, when the binder reports unsaved changes,
                ' or when the filter panel data no longer validates against Fields.
                If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then
                    _dataBinder.RefreshMainFilters()
                End If

                If Not _dataBinder.Filters_IsValid() Then
                    IsContentShowing = False
                    ' With invalid filters the content is hidden and the default tab is selected
                    ' without the True flag used in Initialise.
                    Fields.Tabs.SelectDefaultTab(False)
                Else

                    If Not IsInitialised Then
                        ' On the first refresh only, a spawn call that carries a visible filter
                        ' value forces the content to show.
                        If SpawnParameters.HasVisibleFilterSpawnCallValue Then
                            IsFilterButtonClicked = True
                        End If
                    End If

                    ' Example: if the filters are valid but IsFilterButtonClicked is False, the
                    ' content is hidden, no grid is refreshed, and the filter panel is expanded
                    ' further down.
                    IsContentShowing = IsFilterButtonClicked
                End If

                SetContentPanelVisibility(IsContentShowing)

                ' Only the selected tab's grids are reloaded. The Exit Sub lines still run the
                ' Finally block, which resumes drawing and reports the abort.
                Select Case Fields.Tabs.SelectedTab
                    Case "AssetStorage"
                        If IsContentShowing Then
                            _businessLogic.RefreshGrids_AssetStorageTab(Nothing, Nothing)
                        End If
                        If IsAbortAndClose Then Exit Sub

                    Case "AssetStorage_Summary"
                        If IsContentShowing Then
                            _businessLogic.RefreshGrids_AssetStorage_SummaryTab(Nothing, Nothing)
                        End If
                        If IsAbortAndClose Then Exit Sub
                End Select

                ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()

                _businessLogic.RefreshState()
                SelectInitialControl()

                ' The main menu items are rebuilt only when the application setting asks for menu
                ' counts to be refreshed.
                If APSV.IsRefreshMenuCount Then
                    MainForm.RefreshMenuItems()
                End If

                ' Example: with content shown and auto-collapse on, the filter panel collapses. In
                ' every other case, including hidden content, it expands.
                If IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
                    App.MainForm.CollapseFilterPanel(IsContentShowing)
                Else
                    App.MainForm.ExpandFilterPanel(IsContentShowing)
                End If

            Catch se As ScreenDataException
                SetAbortAndClose(se, se.Message, se.ParameterText, se.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\AssetStorage_Report\AssetStorage_Report.Details\Configuration.vb", System.Reflection.MethodBase.GetCurrentMethod.Name)
            Catch ex As Exception
                SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\AssetStorage_Report\AssetStorage_Report.Details\Configuration.vb", System.Reflection.MethodBase.GetCurrentMethod.Name)
            Finally
                Fields.Tabs.ResumeDrawing()
                ' A critical error is raised only when aborting and IsNotValidation holds.
                If IsAbortAndClose AndAlso IsNotValidation Then MainForm.ScreenCriticalError(Me)
            End Try

        End Sub 'Refresh

        Public Overrides Function GetScreenView() As LayoutPanel
            Return _view.CreateScreen
        End Function

        Public Overrides Sub KeyDown(key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

        ''' <summary>
        ''' The Nothing checks cover the case where Initialise exited on Access Denied before Fields
        ''' was created.
        ''' </summary>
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

        Public Overrides Sub SelectInitialControl()
            If InitialControl IsNot Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            Else
                SelectFirstFilter()
            End If
        End Sub

        ''' <summary>
        ''' Walks the tab order from currentControl and recursively skips controls whose TabStop is
        ''' False. It returns the first tab-stop control, or Nothing when none is found. Each hop
        ''' increments currentIndex; with the default limit of 50, the 51st call returns Nothing.
        ''' This bounds the search when every control met lacks a tab stop.
        ''' </summary>
        Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
            currentIndex += 1
            If currentIndex > limit Then
                Return Nothing
            Else
                Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
                If nextControl IsNot Nothing AndAlso nextControl.TabStop = False Then
                    Return GetNextControl(nextControl, isForward, currentIndex, limit)
                Else
                    Return nextControl
                End If
            End If
        End Function

        Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
            ' Unlike GetNextControl, this lets the framework move focus itself, using only tab
            ' stops, including nested children and wrapping at the end.
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        Friend Sub SelectFirstFilter()
            ' Starts from the collapse button inside the expanded filter panel and moves forward
            ' with wrapping. Focus therefore lands on the first tab-stop control after that
            ' button.
            CType(ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing), System.Windows.Forms.Control).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
        End Sub

        Friend Sub SetContentPanelVisibility(isVisible As Boolean)
            With Fields
                ' If the content panel is not found, neither the visibility nor the collapse
                ' button's permission changes.
                Dim contentPanel As LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
                If contentPanel IsNot Nothing Then
                    CType(contentPanel, System.Windows.Forms.Control).Visible = isVisible

                    If isVisible Then
                        ' The collapse button is usable only while content is visible. When the
                        ' content is hidden, its modal permission is set to Access Denied.
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite
                    Else
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied
                    End If
                End If
            End With
        End Sub
#End Region
    End Class

    ''' <summary>
    ''' Immutable value that records whether a grid is invalid. It can be set only through the
    ''' constructor.
    ''' </summary>
    Public Structure State
        Public ReadOnly Property HasInvalidGrid As Boolean

        Public Sub New(ByVal HasInvalidGrid As Boolean)
            _HasInvalidGrid = HasInvalidGrid
        End Sub
    End Structure
End Namespace
