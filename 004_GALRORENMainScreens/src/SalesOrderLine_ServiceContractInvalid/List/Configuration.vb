' Acts as the hub of the list screen: it creates the fields, custom methods, data binder, business
' logic, controller and view once, and hands itself to each of them. It also holds the shared
' flags IsFilterButtonClicked and SpawnParameters and the last custom method result. The host
' calls Initialise, then ShowScreen, which clears the caches and runs the first Refresh. Refresh
' reloads the filters when needed, decides from filter validity and the filter flag whether
' content shows, and loads the grid on the Grid tab.
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Controls.Base
Imports GALROREN.Common
Imports GALROREN.Common.Helpers

Namespace SalesOrderLine_ServiceContractInvalid.List
Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

#Region "************************* State *************************"

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods

    ''' <summary>
    ''' The filter starts out as applied, so a screen whose filters are already valid shows its
    ''' content without the user pressing Filter.
    ''' </summary>
    Public Sub New()
        Me.IsFilterButtonClicked = True
    End Sub

#End Region

#Region "************************* Properties *************************"

    Public Property IsFilterButtonClicked As Boolean
    Public Property SpawnParameters As SpawnParameters
    Friend Property CustomMethodResult As Structures.ICustomMethodResult

    ''' <summary>
    ''' Typed as Object, so members such as ActiveControl and GetNextControl used on it are bound at
    ''' run time.
    ''' </summary>
    Friend ReadOnly Property Screen As Object
        Get
            Return Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing)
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
    '
    '   Instance where Fields is declared with "Shadows"
    '
    Friend ReadOnly Shadows Property Fields As Fields
        Get
            ' Casts the base class field store to this screen's Fields type; it is Nothing until
            ' Initialise creates it.
            Return CType(_fields, Fields)
        End Get
    End Property
    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            Return Me.Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property
    Friend ReadOnly Property CustomMethods As CustomMethods
        Get
            Return _customMethods
        End Get
    End Property

#End Region

#Region "************************* Interfaces *************************"

    Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)

        Me.SpawnParameters = spawnParameters

        ' IsInitialised is reset so that the next Refresh reloads the filters and grid and honours
        ' filter values from the spawn parameters.
        Me.IsInitialised = False
        Me.ClearAbortAndClose()
        Me.ScreenName = "SalesOrderLine_ServiceContractInvalid.List"
        Me.ScreenTitle = "Invalid Transfer Req"

        '
        '   Security
        '
        If WFSV.CurrentUser.SecurityContext.GetPermissionType("Consignment Asset Transfers", False) = PermissionType.Hide Then
            ' The permission check runs before any component is created, so a denied user leaves
            ' the screen without fields or a view.
            Me.AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Consignment Asset Transfers"), "You do not have permission to access to this screen", NameOf(Initialise))
            Exit Sub
        End If

        Try

            ' Each component is created only once, so calling Initialise again reuses them. Fields
            ' is created first, and every other component takes this configuration and uses its
            ' Fields.
            If _fields Is Nothing Then _fields = New Fields(Me)
            If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            If _controller Is Nothing Then _controller = New Controller(Me)
            If _view Is Nothing Then _view = New View(Me)
            _customMethods.Initialise()
            Fields.Tabs.SelectDefaultTab(True)
            _view.Initialise()

        Catch ex As Structures.ScreenDataException
            SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_ServiceContractInvalid\SalesOrderLine_ServiceContractInvalid.List\Configuration.vb", NameOf(Initialise))
        Catch ex As Exception
            SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_ServiceContractInvalid\SalesOrderLine_ServiceContractInvalid.List\Configuration.vb", NameOf(Initialise))
        Finally
            If Me.IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me)
            End If
        End Try

    End Sub

    '
    '   Initial Permissions
    '
    Public Overrides Sub ApplyInitialPermissions()
        Dim fields = Me.Fields
        fields.CalcSuggestedServiceContractButton.ControlPermissions.ApplyPermissionType()
        fields.GridTab.ControlPermissions.ApplyPermissionType()
        fields.ConsignmentClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
    End Sub

    '
    '   Show Screen
    '
    Public Overrides Sub ShowScreen()

        Me.Fields.Tabs.SuspendDrawing()

        WFSV.IsSuppressEvents = True

        ' Clearing both cache items invalidates FILTER_PANEL_DATA and Grid_DATA before the first
        ' refresh. The events flag is raised only around this reset.
        FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM = Nothing : Grid_DATA.CacheItem = Nothing
        Me.Fields.Grid.Clear()

        WFSV.IsSuppressEvents = False

        ' Refresh runs while IsInitialised is still False, so the filters are reloaded and spawn
        ' parameter filter values can force the content to show; only afterwards is the screen
        ' marked initialised.
        Me.Refresh()

        Me.IsInitialised = True

    End Sub

    '
    '   Refresh Screen
    '
    Public Overrides Sub Refresh()

        Try

            Me.Fields.Tabs.SuspendDrawing()

            ' Filters are reloaded on the first refresh, when the data binder is dirty, or when
            ' the filter panel cache is no longer valid for the current fields.
            If Not Me.IsInitialised OrElse _dataBinder.IsDirty OrElse Not (FILTER_PANEL_DATA.IsValid(Me.Fields)) Then
                _dataBinder.RefreshMainFilters()
            End If

            ' Invalid filters hide the content and return to the default tab. With valid filters
            ' on the first refresh, a visible filter value in the spawn parameters shows the
            ' content. Otherwise the content follows IsFilterButtonClicked, which is True after
            ' construction or Filter and False after Clear or a filter change once the screen is
            ' initialised.
            If Not _dataBinder.Filters_IsValid Then
                Me.IsContentShowing = False
                Me.Fields.Tabs.SelectDefaultTab(False)
            Else
                If Not Me.IsInitialised Then
                    If Me.SpawnParameters.HasVisibleFilterSpawnCallValue Then
                        Me.IsFilterButtonClicked = True
                    End If
                End If
                Me.IsContentShowing = Me.IsFilterButtonClicked
            End If

            Me.SetContentPanelVisibility(Me.IsContentShowing)

            ' Only the Grid tab loads data, and only while content is showing; an abort raised
            ' during the grid load ends the refresh here.
            Select Case Me.Fields.Tabs.SelectedTab
                Case "Grid"
                    If Me.IsContentShowing Then
                        _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
                    End If
                    If Me.IsAbortAndClose Then
                        Exit Sub
                    End If
            End Select

            Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()
            SelectInitialControl()

            If APSV.IsRefreshMenuCount Then
                MainForm.RefreshMenuItems()
            End If

            ' The filter panel is collapsed only when content is showing and auto-collapse is
            ' enabled; in every other case it is expanded.
            If Me.IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
                App.MainForm.CollapseFilterPanel(Me.IsContentShowing)
            Else
                App.MainForm.ExpandFilterPanel(Me.IsContentShowing)
            End If

            Me.Fields.Tabs.ResumeDrawing()

        Catch ex As Structures.ScreenDataException
            SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_ServiceContractInvalid\SalesOrderLine_ServiceContractInvalid.List\Configuration.vb", NameOf(Refresh))
        Catch ex As Exception
            SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_ServiceContractInvalid\SalesOrderLine_ServiceContractInvalid.List\Configuration.vb", NameOf(Refresh))
        Finally
            ' Here the critical error is raised only when the abort is not a validation result.
            If Me.IsAbortAndClose AndAlso Me.IsNotValidation Then
                MainForm.ScreenCriticalError(Me)
            End If
        End Try

    End Sub

    Public Overrides Function GetScreenView() As LayoutPanel
        Return _view.CreateScreen
    End Function

    Public Overrides Sub KeyDown(key As KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectNext()
        If Me.Fields Is Nothing OrElse Me.Fields.Tabs Is Nothing Then Exit Sub
        Me.Fields.Tabs.SelectNext()
    End Sub

    Public Overrides Sub SelectPrevious()
        If Me.Fields Is Nothing OrElse Me.Fields.Tabs Is Nothing Then Exit Sub
        Me.Fields.Tabs.SelectPrevious()
    End Sub

    Public Overrides Sub SelectInitialControl()
        If Me.InitialControl IsNot Nothing Then
            Me.InitialControl.Focus()
            Me.InitialControl.Select()
        Else
            SelectFirstFilter()
        End If
    End Sub

    ''' <summary>
    ''' Walks forward or backward through the content panel from currentControl, skipping controls
    ''' whose TabStop is False by calling itself again. currentIndex counts steps: it becomes 1 on
    ''' the first call, and the search returns Nothing once the count passes limit. With the default
    ''' limit of 50, that means after 50 steps with no tab stop found. A Nothing from the panel also
    ''' ends the walk.
    ''' </summary>
    Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
        currentIndex += 1
        If currentIndex > limit Then Return Nothing

        Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
        If (nextControl IsNot Nothing) AndAlso (Not nextControl.TabStop) Then Return GetNextControl(nextControl, isForward, currentIndex, limit)

        Return nextControl
    End Function

    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstFilter()
        ' Selects the next tab stop after the collapse button inside the expanded filter panel,
        ' with nested controls included and wrapping enabled.
        Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing).SelectNextControl(Me.Fields.FilterPanelCollapseButton, True, True, True, True)
    End Sub

    ''' <summary>
    ''' Shows or hides the content panel and keeps the collapse button in step with it: the button
    ''' is ReadWrite only while the content is visible. Does nothing when the screen dock has no
    ''' content panel.
    ''' </summary>
    Friend Sub SetContentPanelVisibility(isVisible As Boolean)
        With Fields
            Dim cPanel As LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
            If cPanel Is Nothing Then Exit Sub
            cPanel.Visible = isVisible
            If isVisible Then
                .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.ReadWrite
            Else
                .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.Hide
            End If
        End With
    End Sub

#End Region

End Class
End Namespace
