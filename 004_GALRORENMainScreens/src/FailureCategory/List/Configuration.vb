' Runs the failure-category list screen. Initialise checks the user's permission for the screen
' title, then builds a single Fields, DataBinder, BusinessLogic, Controller and View, each handed
' this configuration so they all share its state. ShowScreen clears the cached filter and grid
' data and calls Refresh. Refresh reloads the filters when needed, decides whether the content
' panel shows, loads the grid tab, then positions focus and the filter panel. Errors in Initialise
' and Refresh go through SetAbortAndClose and are reported by MainForm.ScreenCriticalError. The
' State structure carries two read-only flags, one about grid data and one about the service item
' type filter.
Imports RalnoRo.WinForms

Namespace FailureCategory.List
    Public Class Configuration
        Inherits WinForms.Base.Configuration

#Region " Designer Variables"
        ''' <summary>
        ''' Each of these is built once in Initialise and reused when the screen is initialised
        ''' again.
        ''' </summary>
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
#End Region

#Region " Declarations "
        ''' <summary>
        ''' Refresh copies this into IsContentShowing whenever the filters are valid. Because it
        ''' starts True, the content shows on the first valid refresh.
        ''' </summary>
        Public Property IsFilterButtonClicked As Boolean = True
        ''' <summary>
        ''' Initialise stores this value. Refresh reads HasVisibleFilterSpawnCallValue from it only
        ''' on the refresh that runs before IsInitialised is set.
        ''' </summary>
        Public Property SpawnParameters As SpawnParameters
#End Region

#Region " Helper Listing "

#Region " Control Fields "
        ''' <summary>
        ''' No type is declared, so this property returns Object and calls made on it, such as
        ''' ActiveControl and GetNextControl, are late-bound. The content panel is looked up again
        ''' on every access.
        ''' </summary>
        Friend ReadOnly Property Screen
            Get
                Return MyBase.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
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
                ' _fields lives in the base class. The cast exposes it as this screen's Fields
                ' type, and the property gives Nothing until Initialise has created it.
                Return DirectCast(_fields, Fields)
            End Get
        End Property
        ''' <summary>
        ''' The check goes by control name only, so any focused control named "CancelButton" makes
        ''' this True.
        ''' </summary>
        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property

#End Region

#End Region

#Region " Overridable Helper functions "

        ''' <summary>
        ''' IsInitialised is reset here so that the next Refresh reloads the filters and clears
        ''' their selected values.
        ''' </summary>
        Public Overrides Sub Initialise(ByVal spawnParameters As Interfaces.ISpawnParameters)
            Me.SpawnParameters = spawnParameters
            IsInitialised = False
            ClearAbortAndClose()

            ScreenName = "FailureCategory.List"
            ScreenTitle = "Failure Categories"

            ' The permission check runs before anything is built. A denied user returns here
            ' without reaching the Try block, so Finally does not report a critical error.
            If Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType(ScreenTitle) = Security.PermissionType.AccessDenied Then
                AccessDenied($"User has Access Denied permission for {ScreenTitle} Security Group", "You do not have permission to access to this screen")
                Return
            End If

            Try

                ' Instantiate the _fields...ONLY ONCE
                If _fields Is Nothing Then
                    _fields = New Fields(Me)
                End If

                If _dataBinder Is Nothing Then
                    _dataBinder = New DataBinder(Me)
                End If
                If _businessLogic Is Nothing Then
                    _businessLogic = New BusinessLogic(Me)
                End If
                ' The Controller constructor reads both Fields and BusinessLogic, so it must be
                ' created after them.
                If _controller Is Nothing Then
                    _controller = New Controller(Me)
                End If
                If _view Is Nothing Then
                    _view = New View(Me)
                End If

                Fields.Tabs.SelectDefaultTab(True)
                _view.Initialise()

            Catch ex As Common.Structures.ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                ' This runs on both catch paths. ClearAbortAndClose ran at the start, so only an
                ' abort raised during this call triggers the report.
                If IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try

        End Sub

        Public Overrides Sub ApplyInitialPermissions()
            With Fields
                .AddFailureCategoryButton.ControlPermissions.ApplyPermissionType()
                .ExportReportButton.ControlPermissions.ApplyPermissionType()
                .GridTab.ControlPermissions.ApplyPermissionType()
                .ServiceItemTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .DBSearchTextFilterTextBox.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

        Public Overrides Sub ShowScreen()
            ' The caches are nulled and the grid cleared while IsSuppressEvents is on. Refresh
            ' then runs with IsInitialised still False, so the filters are reset and reloaded, and
            ' the flag becomes True only afterwards.
            Fields.Tabs.SuspendDrawing()
            Settings.WFSV.IsSuppressEvents = True
            FILTER_PANEL_DATA.ServiceItemTypeID_CACHEITEM = Nothing
            Grid_DATA.CacheItem = Nothing
            Fields.Grid.Clear()
            Settings.WFSV.IsSuppressEvents = False
            Refresh()
            IsInitialised = True
        End Sub

        Public Overrides Sub Refresh()
            Try
                Fields.Tabs.SuspendDrawing()
                ' Filters are reloaded on the first refresh, when the DataBinder is flagged dirty,
                ' or when the cached filter data fails FILTER_PANEL_DATA.IsValid.
                If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then
                    _dataBinder.RefreshMainFilters()
                End If

                ' DataBinder.Filters_IsValid returns True in every case, so the Else branch is the
                ' one taken.
                If Not _dataBinder.Filters_IsValid() Then
                    IsContentShowing = False
                    Fields.Tabs.SelectDefaultTab(False)
                Else
                    ' On the first refresh, a spawn call that carries a visible filter value
                    ' forces the content to show, as if the Filter button had been clicked.
                    If Not IsInitialised AndAlso SpawnParameters.HasVisibleFilterSpawnCallValue Then
                        IsFilterButtonClicked = True
                    End If

                    IsContentShowing = IsFilterButtonClicked
                End If
                SetContentPanelVisibility(IsContentShowing)
                ' Refresh the screen and set the content visibility appropriately
                Select Case Fields.Tabs.SelectedTab

                    ' Only the "Grid" tab loads data, and only while content is showing. If the
                    ' grid load set the abort flag, the rest of the refresh is skipped and Finally
                    ' reports it.
                    Case "Grid"
                        If IsContentShowing Then
                            _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
                        End If
                        If IsAbortAndClose Then
                            Exit Sub
                        End If
                End Select

                MyBase.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()
                _businessLogic.RefreshState()

                SelectInitialControl()
                If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

                ' Expand or collapse the filter panel
                If IsContentShowing AndAlso Settings.WFSV.IsAutoCollapseFilterPanel Then
                    Base.App.MainForm.CollapseFilterPanel(IsContentShowing)
                Else
                    Base.App.MainForm.ExpandFilterPanel(IsContentShowing)
                End If
                Fields.Tabs.ResumeDrawing()
            Catch ex As Common.Structures.ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                ' Unlike Initialise, the critical-error report here also requires IsNotValidation.
                If IsAbortAndClose AndAlso IsNotValidation Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try

        End Sub

        Public Overrides Function GetScreenView() As WinForms.Layout.Panels.LayoutPanel
            Return _view.CreateScreen()
        End Function

        Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

        Public Overrides Sub SelectNext()
            If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectNext()
        End Sub

        Public Overrides Sub SelectPrevious()
            If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectPrevious()
        End Sub

        Public Overrides Sub SelectInitialControl()
            If InitialControl IsNot Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            Else
                SelectFirstFilter()
            End If
        End Sub

#Region " Navigation Overrides "

        ''' <summary>
        ''' Walks the tab order of the content panel and skips controls that are not tab stops by
        ''' recursing. currentIndex goes from 0 to 1 on the first call, so with limit 50 at most 50
        ''' controls are examined. The 51st call returns Nothing. Nothing is also returned when the
        ''' panel has no further control.
        ''' </summary>
        Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control
            currentIndex += 1
            If currentIndex > limit Then Return Nothing

            Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

            ' Check if the control is a tabstop.
            If nextControl IsNot Nothing Then
                If Not nextControl.TabStop Then
                    nextControl = GetNextControl(nextControl, isForward, currentIndex, limit)
                End If
            End If

            Return nextControl

        End Function

        Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
            ' Selection wraps at the end of the order, includes nested children and stops only on
            ' tab stops.
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        Friend Sub SelectFirstFilter()
            ' Selection starts just after the collapse button in the expanded filter panel, with
            ' wrapping. The first tab stop that follows the button is selected.
            Dim FilterPanel As Layout.Panels.LayoutPanel = MyBase.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL)
            FilterPanel.SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
        End Sub

        ''' <summary>
        ''' When the screen has no content panel, nothing changes, including the collapse button
        ''' permission. When content is visible the collapse button becomes ReadOnly. When it is
        ''' hidden the button is AccessDenied.
        ''' </summary>
        Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)
            With Fields
                Dim contentParentPanel As Layout.Panels.LayoutPanel = Base.App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
                If contentParentPanel IsNot Nothing Then
                    contentParentPanel.Visible = isVisible
                    ' there are times when a screen doesnt contain a content panel... IsContentVisible MUST remain whatever the screen logic last set it at
                    If isVisible Then
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = Security.PermissionType.ReadOnly
                    Else
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = Security.PermissionType.AccessDenied
                    End If
                End If
            End With

        End Sub


#End Region

#End Region

    End Class

    ''' <summary>
    ''' The structure is immutable: both flags are set only through the constructor.
    ''' </summary>
    Public Structure State
        Private ReadOnly _HasNoGridData As Boolean
        Public ReadOnly Property HasNoGridData As Boolean
            Get
                Return _HasNoGridData
            End Get
        End Property

        Private ReadOnly _HasNoServiceItemTypeIDFilter As Boolean
        Public ReadOnly Property HasNoServiceItemTypeIDFilter As Boolean
            Get
                Return _HasNoServiceItemTypeIDFilter
            End Get
        End Property

        Public Sub New(ByVal HasNoGridData As Boolean, ByVal HasNoServiceItemTypeIDFilter As Boolean)
            _HasNoGridData = HasNoGridData
            _HasNoServiceItemTypeIDFilter = HasNoServiceItemTypeIDFilter
        End Sub
    End Structure

End Namespace
