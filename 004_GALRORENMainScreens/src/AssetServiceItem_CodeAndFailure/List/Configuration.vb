' Runs a list screen of asset service item codes and failures that is driven by filters.
' Initialise checks the user's permission, then builds the Fields, CustomMethods, DataBinder,
' BusinessLogic, Controller and View helpers, passing each of them this configuration. ShowScreen
' clears the filter caches and the grid, then calls Refresh, and only after that sets
' IsInitialised. Refresh decides whether the filters must reload, whether the content panel shows,
' and whether the grid loads. Any exception sets the abort-and-close state, and a Finally block
' turns that state into a ScreenCriticalError call.
Namespace AssetServiceItem_CodeAndFailure.List


    Public Class Configuration

        Inherits RalnoRo.WinForms.Base.Configuration

#Region " Fields "

        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Private _customMethods As CustomMethods

        ''' <summary>
        ''' Once the filters are valid, this flag decides whether content is shown. Nothing in this
        ''' class sets it back to False.
        ''' </summary>
        Private _IsFilterButtonClicked As Boolean = False

        Private _SpawnParameters As SpawnParameters
        Private _CustomMethodResult As Common.Structures.ICustomMethodResult

#End Region

#Region " Properties "

#Region " Spawn Parameters "

        Public Property IsFilterButtonClicked() As Boolean
            Get
                Return _IsFilterButtonClicked
            End Get
            Set(ByVal value As Boolean)
                _IsFilterButtonClicked = value
            End Set
        End Property

        Public Property SpawnParameters() As SpawnParameters
            Get
                Return _SpawnParameters
            End Get
            Set(ByVal value As SpawnParameters)
                _SpawnParameters = value
            End Set
        End Property

        Friend Property CustomMethodResult() As Common.Structures.ICustomMethodResult
            Get
                Return _CustomMethodResult
            End Get
            Set(ByVal Value As Common.Structures.ICustomMethodResult)
                _CustomMethodResult = Value
            End Set
        End Property

        ''' <summary>
        ''' The content panel is looked up again on every access. Because it is typed as Object,
        ''' members called on it, such as ActiveControl or GetNextControl, are resolved by late
        ''' binding at run time.
        ''' </summary>
        Friend ReadOnly Property Screen() As Object
            Get
                Return ScreenWindow.ScreenPanel.FindPanelById( _
                    RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
            End Get
        End Property

        Friend ReadOnly Property BusinessLogic() As BusinessLogic
            Get
                Return Me._businessLogic
            End Get
        End Property

        Friend ReadOnly Property DataBinder() As DataBinder
            Get
                Return Me._dataBinder
            End Get
        End Property

        Friend ReadOnly Property Fields() As Fields
            Get
                ' _fields is held by the base class. It is cast here to this screen's own Fields
                ' type.
                Return CType(Me._fields, Fields)
            End Get
        End Property

        Friend ReadOnly Property IsCancelButtonActive() As Boolean
            Get
                ' True only while the focused control in the content panel is named CancelButton.
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property

        Friend ReadOnly Property CustomMethods() As CustomMethods
            Get
                Return Me._customMethods
            End Get
        End Property

#End Region

#End Region

#Region " Initialise "

        Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

            ' CType throws InvalidCastException if the argument is some other ISpawnParameters
            ' implementation.
            Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

            ' Clears the initialised and abort flags before rebuilding, so state left by an
            ' earlier call does not carry into this one.
            IsInitialised = False
            ClearAbortAndClose()
            ScreenName = "AssetServiceItem_CodeAndFailure.List"

            ScreenTitle = "Asset Codes & Failures"

            '... If a forced invalid call, simply Exit Sub here without further processing.

            If RalnoRo.WinForms.Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("Asset Code and Failures") = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
                AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Asset Code and Failures"), _
                    "You do not have permission to access to this screen", _
                    "Initialise")
                ' This exit happens before the Try block, so no helpers are built and the Finally
                ' block that reports critical errors never runs.
                Exit Sub
            End If

            Try

                ' Each helper is created only while its field is Nothing, so repeated Initialise
                ' calls keep the existing instances.
                If Me._fields Is Nothing Then Me._fields = New Fields(Me)
                If Me._customMethods Is Nothing Then Me._customMethods = New CustomMethods(Me)
                If Me._dataBinder Is Nothing Then Me._dataBinder = New DataBinder(Me)
                If Me._businessLogic Is Nothing Then Me._businessLogic = New BusinessLogic(Me)
                If Me._controller Is Nothing Then Me._controller = New Controller(Me)
                If Me._view Is Nothing Then Me._view = New View(Me)

                ' CustomMethods is initialised before the default tab is selected and before the
                ' view is initialised.
                Me._customMethods.Initialise()

                Me.Fields.Tabs.SelectDefaultTab(True)
                Me._view.Initialise()

            Catch ex As Common.Structures.ScreenDataException

                ' ScreenDataException carries its parameter text and a user-facing message. Any
                ' other exception is passed on alone.
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                SetAbortAndClose(ex)

            Finally

                ' This must appear in every screen configuration as the last statement of the
                ' InitialiseScreen method.
                If IsAbortAndClose = True Then
                    ' Runs whether or not an exception occurred, but reports a critical error only
                    ' when abort-and-close was set.
                    MainForm.ScreenCriticalError(Me)
                End If

            End Try

        End Sub

#End Region

#Region " Apply Screen Permissions "

        Public Overrides Sub ApplyInitialPermissions()

            With Me.Fields
                .ExportAssetServiceItem_CodeAndFailureButton.ControlPermissions.ApplyPermissionType()
                .GridTab.ControlPermissions.ApplyPermissionType()
                .ConsignmentClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ProcessedFromDateFilterDatePicker.ControlPermissions.ApplyPermissionType()
                .ProcessedToDateFilterDatePicker.ControlPermissions.ApplyPermissionType()
                .AssetTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .AssetModelIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ServiceContractIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .ServiceItemTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .FailureCategoryIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .RepairSuccessYNAnswerIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .FilterAssetServiceItemStatusIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .AssetSerialNoFilterTextBox.ControlPermissions.ApplyPermissionType()
                .IsInStockFilterCheckBox.ControlPermissions.ApplyPermissionType()
                .IsLastFilterCheckBox.ControlPermissions.ApplyPermissionType()

            End With

        End Sub

#End Region

#Region " Show Screen "

        Public Overrides Sub ShowScreen()

            Fields.Tabs.SuspendDrawing()

            ' Events stay suppressed while the caches and grid are cleared, so their handlers do
            ' not fire. They are turned back on before Refresh so that its work raises events
            ' normally.
            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True

            ' At this point IsInitialised is still False from Initialise, so Refresh resets the
            ' super filter values and reloads the main filters.
            FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.AssetModelID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.ServiceContractID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.ServiceItemTypeID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.FailureCategoryID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.RepairSuccessYNAnswerID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.FilterAssetServiceItemStatusID_CACHEITEM = Nothing
            Grid_DATA.CacheItem = Nothing

            Fields.Grid.Clear()
            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False

            Refresh()

            ' Leave here.  Ensures that refreshing different filters are not cleared when different tabs selected.
            IsInitialised = True

        End Sub

#End Region

#Region " Refresh Screen "

        Public Overrides Sub Refresh()

            ' This must appear in every screen configuration as the first statement of the
            ' RefreshScreen method.

            Try

                Fields.Tabs.SuspendDrawing()

                ' On the first refresh the super filter values are reset before the main filters
                ' reload.
                If Not IsInitialised Then BusinessLogic.ResetSuperFilterValues()

                ' perform full filter refresh if not initialised, dirty, or cache items are invalid

                If Not IsInitialised OrElse DataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then
                    ' Reloads when the screen is not yet initialised, when the binder is dirty, or
                    ' when the cached filter data fails validation against Fields.
                    DataBinder.RefreshMainFilters()
                End If

                ' determine if filters contain required values
                If Not DataBinder.Filters_IsValid() OrElse (Not SpawnParameters.HasSpawnCallValue AndAlso Not IsInitialised) Then
                    ' Content is hidden when the filters are invalid, or on the first refresh with
                    ' no spawn call value. For example, a first show with no spawn value and valid
                    ' filters leaves IsInitialised False, so content is hidden and the default tab
                    ' is reselected.
                    IsContentShowing = False
                    Fields.Tabs.SelectDefaultTab(False)

                Else
                    ' A spawn call with a visible filter value counts as a filter button press.
                    ' With valid filters, content then shows at once.
                    If SpawnParameters.HasVisibleFilterSpawnCallValue Then IsFilterButtonClicked = True
                    IsContentShowing = IsFilterButtonClicked
                End If

                ' reset visibility of RefreshScreen content
                SetContentPanelVisibility(IsContentShowing)

                ' Only the Grid tab has refresh work here. Any other selected tab skips straight
                ' to the state refresh.
                Select Case Fields.Tabs.SelectedTab
                    Case "Grid"

                        If IsContentShowing Then
                            ' Both arguments are passed as Nothing. The grid loads only while
                            ' content is visible.
                            BusinessLogic.RefreshGrids_GridTab(Nothing, Nothing)
                        End If

                        ' If the grid refresh set abort-and-close, the scrollbar reset, state
                        ' refresh, focus and filter panel changes are all skipped. The Finally
                        ' block still runs.
                        If IsAbortAndClose = True Then Exit Sub

                End Select

                ScreenWindow.ScreenPanel.FindPanelById( _
                    RalnoRo.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()

                BusinessLogic.RefreshState()
                SelectInitialControl()

                If Common.Helpers.APSV.IsRefreshMenuCount Then
                    MainForm.RefreshMenuItems()
                End If

                ' The filter panel collapses only when content is showing and the auto-collapse
                ' setting is on. Otherwise it is expanded, and IsContentShowing is passed along.
                If IsContentShowing AndAlso RalnoRo.WinForms.Settings.WFSV.IsAutoCollapseFilterPanel Then
                    RalnoRo.WinForms.Base.App.MainForm.CollapseFilterPanel(IsContentShowing)
                Else
                    RalnoRo.WinForms.Base.App.MainForm.ExpandFilterPanel(IsContentShowing)
                End If

            Catch ex As Common.Structures.ScreenDataException

                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                SetAbortAndClose(ex)

            Finally

                ' Drawing is resumed even when an exception was caught.
                Fields.Tabs.ResumeDrawing()

                ' This must appear in every screen configuration as the last statement of the
                ' RefreshScreen method.
                If IsAbortAndClose = True AndAlso IsNotValidation = True Then
                    ' Unlike Initialise, a critical error here also requires IsNotValidation.
                    MainForm.ScreenCriticalError(Me)
                End If

            End Try

        End Sub

#End Region

#Region " GetScreenView "

        Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
            ' Layout is built by the View created in Initialise.
            Return _view.CreateScreen()
        End Function

#End Region

#Region " KeyDown "

        Public Overrides Sub KeyDown(ByVal [key] As System.Windows.Forms.KeyEventArgs)

            ' Key handling is passed to the business logic.
            _businessLogic.KeyDown([key])

        End Sub

#End Region

#Region " Tab Routines "

#Region " Select Next "

        Public Overrides Sub SelectNext()

            ' Fields stays Nothing until Initialise creates it, so tab navigation does nothing
            ' before then.
            If Not Fields Is Nothing AndAlso Not Fields.Tabs Is Nothing Then
                Fields.Tabs.SelectNext()
            End If

        End Sub

#End Region

#Region " Select Previous "

        Public Overrides Sub SelectPrevious()

            If Not Fields Is Nothing AndAlso Not Fields.Tabs Is Nothing Then
                Fields.Tabs.SelectPrevious()
            End If

        End Sub

#End Region

#End Region

#Region " Select Initial Control "

        Public Overrides Sub SelectInitialControl()

            ' An explicitly set initial control gets focus. Otherwise focus goes to the first
            ' filter after the collapse button.
            If InitialControl IsNot Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            Else
                SelectFirstFilter()
            End If

        End Sub
#End Region

#Region " Select Next Control "

        ''' <summary>
        ''' Walks through the controls recursively and skips any without TabStop. currentIndex
        ''' counts the calls: starting from 0, the first call uses 1. If every control found is not
        ''' a tab stop, the 51st call exceeds the default limit of 50 and returns Nothing. A Nothing
        ''' result from the panel fails the TypeOf test and is returned as it is.
        ''' </summary>
        Friend Function GetNextControl(ByVal currentControl As Control, _
        ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control

            currentIndex += 1

            If currentIndex > limit Then
                Return Nothing
            End If

            Dim ctl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

            If TypeOf (ctl) Is Control AndAlso Not ctl.TabStop Then
                Return GetNextControl(ctl, isForward, currentIndex, limit)
            Else
                Return ctl
            End If

        End Function

        Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)

            ' Unlike GetNextControl, this lets the panel choose the control. It uses tab-stop
            ' controls only, includes nested children, and wraps around at the end.
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)

        End Sub

        Friend Sub SelectFirstFilter()

            ' The search starts from the collapse button inside the expanded filter panel. Focus
            ' therefore lands on the first tab-stop control after it, wrapping around if needed.
            CType(ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL), Control).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)

        End Sub

#End Region

#Region " Visibility "

        Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)

            With Fields

                ' The panel is taken from the main form's dock, not from the Screen property. If
                ' it is not found, neither its visibility nor the button's permission changes.
                Dim panel As RalnoRo.WinForms.Layout.Panels.LayoutPanel = RalnoRo.WinForms.Base.App.MainForm.ScreenDock.GetLayoutPanel( _
                    RalnoRo.WinForms.Constants.View.CONTENT_PANEL)

                If panel IsNot Nothing Then

                    panel.Visible = isVisible

                    ' The collapse button is made usable (Modal) only while content is visible.
                    ' When content is hidden it is set to AccessDenied.
                    If isVisible Then
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = _
                            RalnoRo.WinForms.Security.PermissionType.Modal
                    Else
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = _
                            RalnoRo.WinForms.Security.PermissionType.AccessDenied
                    End If

                End If

            End With

        End Sub

#End Region

    End Class

End Namespace
