' Written for SalesOrderLine_Destruction.List from its callers (BusinessLogic, CustomMethods), following the
' Configuration of the sibling list screen SalesOrderLine_MissingFileRefID.List (same shape: an Add button
' opening an editor, a grid and filters); security group "Destruction" as its Fields use.
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Base
Imports GALROREN.Common.Helpers

Namespace SalesOrderLine_Destruction.List
    ''' <summary>
    ''' Configuration for the asset destruction list screen. It creates and holds the Fields,
    ''' CustomMethods, DataBinder, BusinessLogic, Controller and View. It also runs the Initialise,
    ''' ShowScreen and Refresh steps, which decide whether the content panel shows and whether the
    ''' filter panel is collapsed or expanded.
    ''' </summary>
    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

#Region "Fields"

        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller

        Private _customMethods As CustomMethods

        ''' <summary>
        ''' Records whether the content may show; Refresh copies it into IsContentShowing when the
        ''' filters are valid. The constructor sets it to True, so the grid loads on the first valid
        ''' Refresh without the Filter button being pressed.
        ''' </summary>
        Private _IsFilterButtonClicked As Boolean

        Private _SpawnParameters As SpawnParameters
        Private _CustomMethodResult As Common.Structures.ICustomMethodResult

#End Region 'Fields

#Region "Properties"

        Public Property IsFilterButtonClicked As Boolean
            Get
                Return _IsFilterButtonClicked
            End Get
            Set(ByVal value As Boolean)
                _IsFilterButtonClicked = value
            End Set
        End Property

        Public Property SpawnParameters As SpawnParameters
            Get
                Return _SpawnParameters
            End Get
            Set(ByVal value As SpawnParameters)
                _SpawnParameters = value
            End Set
        End Property

        Friend Property CustomMethodResult As Common.Structures.ICustomMethodResult
            Get
                Return _CustomMethodResult
            End Get
            Set(ByVal value As Common.Structures.ICustomMethodResult)
                _CustomMethodResult = value
            End Set
        End Property

        ''' <summary>
        ''' Each read looks the panel up again from the screen window by the CONTENT_PANEL id. The
        ''' property has no declared type, so its callers use it late bound.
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
        ''' Matches the content panel's active control by its Name, so the check depends on the
        ''' cancel button keeping the name "CancelButton".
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

#End Region 'Properties

#Region "Constructors"

        Public Sub New()
            MyBase.New()
            IsFilterButtonClicked = True
        End Sub

#End Region 'Constructors

#Region "Methods"

        ''' <summary>
        ''' The spawn parameters are stored first because Refresh reads them. IsInitialised is set
        ''' to False so that the next Refresh rebuilds the filters and treats the call as a first
        ''' load.
        ''' </summary>
        Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
            Me.SpawnParameters = spawnParameters

            IsInitialised = False
            ClearAbortAndClose()

            ScreenName = "SalesOrderLine_Destruction.List"
            ScreenTitle = "Asset Destruction"

            ' The permission check runs before anything is built. On AccessDenied the method exits
            ' before the Try, so no helpers are created and the Finally's critical-error report
            ' does not run.
            If RalnoRo.WinForms.Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("Destruction", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
                AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Destruction"), "You do not have permission to access to this screen")
                Exit Sub
            End If

            Try

                ' Each helper is created only when its field is still Nothing, so a second
                ' Initialise reuses the existing ones. Every constructor receives this
                ' configuration, and Fields is created first.
                If (_fields Is Nothing) Then _fields = New Fields(Me)

                If (_customMethods Is Nothing) Then _customMethods = New CustomMethods(Me)

                If (_dataBinder Is Nothing) Then _dataBinder = New DataBinder(Me)
                If (_businessLogic Is Nothing) Then _businessLogic = New BusinessLogic(Me)
                If (_controller Is Nothing) Then _controller = New Controller(Me)
                If (_view Is Nothing) Then _view = New View(Me)

                ' The custom methods are initialised, the default tab is selected and the view is
                ' initialised only after every helper exists.
                _customMethods.Initialise()

                Fields.Tabs.SelectDefaultTab(True)

                _view.Initialise()

            Catch ex As Common.Structures.ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                If IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try

        End Sub

        Public Overrides Sub ApplyInitialPermissions()
            With Fields
                .AddSalesOrderLine_DestructionButton.ControlPermissions.ApplyPermissionType()

                .GridTab.ControlPermissions.ApplyPermissionType()

                .StockCageStockLocationNameFilterTextBox.ControlPermissions.ApplyPermissionType()

            End With
        End Sub

        ''' <summary>
        ''' Clears the grid's cache reference and the grid while the framework's IsSuppressEvents
        ''' flag is raised, so handlers that check the flag ignore the clear. IsInitialised becomes
        ''' True only after the Refresh call, so that Refresh still runs as a first load.
        ''' </summary>
        Public Overrides Sub ShowScreen()
            Fields.Tabs.SuspendDrawing()

            WFSV.IsSuppressEvents = True

            Grid_DATA.CacheItem = Nothing

            Fields.Grid.Clear()

            WFSV.IsSuppressEvents = False

            Refresh()

            IsInitialised = True
        End Sub

        Public Overrides Sub Refresh()
            Try
                Fields.Tabs.SuspendDrawing()

                ' Main filters are rebuilt on first load or when the binder is dirty (this screen's
                ' only filter is a text box, so there is no filter panel data to validate).
                If (Not IsInitialised OrElse _dataBinder.IsDirty) Then
                    _dataBinder.RefreshMainFilters()
                End If
                ' Invalid filters hide the content and reselect the default tab, whatever the
                ' button flag holds. On the first Refresh, valid filters combined with a spawn
                ' request for visible filters force the flag to True.
                If Not _dataBinder.Filters_IsValid() Then
                    IsContentShowing = False
                    Fields.Tabs.SelectDefaultTab(False)
                Else
                    If (Not IsInitialised AndAlso SpawnParameters.HasVisibleFilterSpawnCallValue) Then
                        IsFilterButtonClicked = True
                    End If

                    IsContentShowing = IsFilterButtonClicked
                End If

                SetContentPanelVisibility(IsContentShowing)

                ' The grid is reloaded only when the "Grid" tab is selected and content is
                ' showing.
                Select Case Fields.Tabs.SelectedTab

                    Case "Grid"

                        If IsContentShowing Then
                            _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
                        End If

                        ' An abort during the grid refresh leaves the method here. The Finally
                        ' still runs, but the steps below, including ResumeDrawing, do not.
                        If IsAbortAndClose Then Exit Sub

                End Select

                ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()

                _businessLogic.RefreshState()
                SelectInitialControl()

                If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

                ' The filter panel collapses only when content is showing and the auto-collapse
                ' setting is on. In every other case it is expanded, so hidden content always
                ' leaves the filters open.
                If IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
                    App.MainForm.CollapseFilterPanel(IsContentShowing)
                Else
                    App.MainForm.ExpandFilterPanel(IsContentShowing)
                End If

                Fields.Tabs.ResumeDrawing()

            Catch ex As Common.Structures.ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                ' An abort reaches the main form as a critical error only while IsNotValidation is
                ' also true.
                If IsAbortAndClose AndAlso IsNotValidation Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub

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

        Public Overrides Sub SelectInitialControl()
            If InitialControl IsNot Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            Else
                SelectFirstFilter()
            End If
        End Sub

        ''' <summary>
        ''' Walks the content panel's tab order and skips controls whose TabStop is off by recursing
        ''' with a counter. The first call raises the counter to 1. With the default limit of 50, if
        ''' fifty controls in a row lack a tab stop, the 51st call returns Nothing. Nothing also
        ''' comes back when the panel has no next control.
        ''' </summary>
        Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control
            currentIndex += 1

            If currentIndex > limit Then Return Nothing

            Dim ctl As Control = Screen.GetNextControl(currentControl, isForward)
            If (ctl IsNot Nothing AndAlso Not ctl.TabStop) Then Return GetNextControl(ctl, isForward, currentIndex, limit)
            Return ctl
        End Function

        Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
            ' The three True arguments select tab-stop controls only, include nested child
            ' controls, and wrap around past the last control.
            Screen.SelectNextControl(currentControl, isForward, True, True, True)
        End Sub

        Friend Sub SelectFirstFilter()
            ' Starting from the collapse button, focus moves to the first tab stop after it inside
            ' the expanded filter panel, wrapping around if none follows.
            ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
        End Sub

        Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)
            With Fields
                Dim ctl = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)

                ' If the main form has no content panel, nothing changes. While the content is
                ' hidden, the collapse button's modal permission is AccessDenied, so the filters
                ' cannot be collapsed away from an empty screen; NotSet lifts that setting again.
                If ctl IsNot Nothing Then
                    ctl.Visible = isVisible

                    If isVisible Then
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.NotSet
                    Else
                        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied
                    End If
                End If

            End With
        End Sub


#End Region 'Methods

    End Class
End Namespace
