' Runs the asset pre check-in screen. Initialise checks the user's permission for the screen
' title, then creates the fields, custom methods, data binder, business logic, controller and view
' once, each built around this configuration. ShowScreen clears cached filter and grid data and
' calls Refresh. Refresh revalidates the filters, decides whether content is shown, refreshes the
' selected tab and adjusts the filter panel. A failure in Initialise or Refresh sets the abort
' flag and reports a critical screen error. The Controller routes control events to BusinessLogic
' handlers, and State carries two read-only flags.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Constants
Imports System.Reflection
Imports System.Windows.Forms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.RalnoRoToolStripMenu
Imports RalnoRo.WinForms.Interfaces
Imports GALROREN.Common.Framework
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms.Controls.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports GALROREN.Common

Namespace AssetPreCheckIn.Details

Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration


#Region " Member Variables "

Private _view As View
Private _dataBinder As DataBinder
Private _businessLogic As BusinessLogic
Private _controller As Controller
Private _customMethods As CustomMethods


#Region " Business Property Declarations "


''' <summary>
''' Starts True, so the first Refresh with valid filters shows the content. Refresh copies this flag
''' into IsContentShowing whenever the filters are valid.
''' </summary>
Private _IsFilterButtonClicked As Boolean = True

#End Region

#End Region

#Region " Properties "

#Region " Selected DCN Properties "


#Region " Business Property Definitions "

Public Property IsFilterButtonClicked() As Boolean
    Get
        Return _IsFilterButtonClicked
    End Get
    Set(ByVal value As Boolean)
        _IsFilterButtonClicked = value
    End Set
End Property

#End Region

#End Region

Public Property SpawnParameters() As SpawnParameters

Friend Property CustomMethodResult() As ICustomMethodResult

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

Friend ReadOnly Property Fields() As Fields
    Get
        Return CType(_fields, Fields)
    End Get
End Property

''' <summary>
''' Screen is typed Object, so ActiveControl and Name are resolved late, at run time.
''' </summary>
Friend ReadOnly Property IsCancelButtonActive() As Boolean
    Get
        Return Screen.ActiveControl.Name = "CancelButton"
    End Get
End Property

Friend ReadOnly Property CustomMethods() As CustomMethods
    Get
        Return _customMethods
    End Get
End Property

#End Region

#Region " Methods "


#Region " Standard Configuration Overrides "

 Public Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters) 

        Dim assetPreCheckInPermissionType As RalnoRo.WinForms.Security.PermissionType
        Dim permissionMessage As String

        ' Stored as the screen's own SpawnParameters type so Refresh can read
        ' HasVisibleFilterSpawnCallValue.
        Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

        ' Cleared so that the first Refresh, run from ShowScreen, always reloads the main filters
        ' and checks the spawn parameters. ShowScreen sets the flag again only after that Refresh.
        MyBase.IsInitialised = False

        'reset the mybase flags and screen name
        Me.ClearAbortAndClose()
        MyBase.ScreenName = "AssetPreCheckIn.Details"
        MyBase.ScreenTitle = "Asset Pre Check In"

        ' The permission is looked up by screen title, so the title must be assigned first.
        assetPreCheckInPermissionType = Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType(MyBase.ScreenTitle)

        ' Access denied leaves before any helper objects are created, so Fields, DataBinder and
        ' the rest stay Nothing.
        If assetPreCheckInPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
            permissionMessage = String.Format("User has Access Denied permission for {0} Security Group", MyBase.ScreenTitle)
            MyBase.AccessDenied(permissionMessage, "You do not have permission to access to this screen", MethodInfo.GetCurrentMethod.Name)
            Exit Sub
        End If

        Try
            ''Create Fields collection object
            If (_fields Is Nothing) Then
                _fields = New Fields(Me)
            End If
            If (_customMethods Is Nothing) Then
                _customMethods = New CustomMethods(Me)
            End If
            If (_dataBinder Is Nothing) Then
                _dataBinder = New DataBinder(Me)
            End If
            If (_businessLogic Is Nothing) Then
                _businessLogic = New BusinessLogic(Me)
            End If
            If (_controller Is Nothing) Then
                _controller = New Controller(Me)
            End If
            If (_view Is Nothing) Then
                _view = New View(Me)
            End If

            _customMethods.Initialise()

            Me.Fields.Tabs.SelectDefaultTab()
            _view.Initialise()

        Catch ex As ScreenDataException
            MyBase.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            MyBase.SetAbortAndClose(ex)
        Finally
            ' Runs after either catch has set the abort flag, and also on success, where the flag
            ' stays clear and nothing is reported.
            If Me.IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me)
            End If
        End Try

    End Sub

''' <summary>
''' Returns the content panel as Object, so callers such as GetNextControl use late-bound calls on
''' it.
''' </summary>
Friend ReadOnly Property Screen() As Object
    Get
        Return Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
    End Get
End Property


''' <summary>
''' Applies the stored permission type to the add button, the tab, the save button and the client
''' filter combo box.
''' </summary>
Public Overrides Sub ApplyInitialPermissions()
    With Me.Fields
        .AddAssetPreCheckInButton.ControlPermissions.ApplyPermissionType()
        .AssetPreCheckInTab.ControlPermissions.ApplyPermissionType()
        .AssetPreCheckInSaveButton.ControlPermissions.ApplyPermissionType()
        .ConsignmentClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
    End With
End Sub

Public Overrides Sub ShowScreen()

    Me.Fields.Tabs.SuspendDrawing()

    ' The shared suppress flag is set only around the cache reset and grid clear. It is lowered
    ' before Refresh, so Refresh's own changes are not muted.
    Settings.WFSV.IsSuppressEvents = True

    ' Emptying these cache items makes the following Refresh start without the previous filter and
    ' grid data.
    FILTER_PANEL_DATA.ConsignmentClientID_CACHEITEM = Nothing 
    AssetPreCheckInGrid_DATA.CacheItem = Nothing
    AssetPreCheckInGrid_DATA.ChildCacheItem = Nothing

    Me.Fields.AssetPreCheckInGrid.Clear()

    Settings.WFSV.IsSuppressEvents = False

    Me.Refresh()
    MyBase.IsInitialised = True

End Sub


Public Overrides Sub Refresh()


    Try

        Me.Fields.Tabs.SuspendDrawing()

        ' The main filters are reloaded only on the first refresh, when the binder is dirty, or
        ' when the filter panel data fails validation. Otherwise the current filters are kept.
        If (Not MyBase.IsInitialised) OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Me.Fields) Then
            _dataBinder.RefreshMainFilters()
        End If

        ' Invalid filters hide the content and reselect the default tab. With valid filters on
        ' first show and a visible filter value in the spawn call, IsFilterButtonClicked becomes
        ' True, so the content shows.
        If Not _dataBinder.Filters_IsValid Then
            MyBase.IsContentShowing = False
            Me.Fields.Tabs.SelectDefaultTab(False)
        Else
            If (Not MyBase.IsInitialised) AndAlso Me.SpawnParameters.HasVisibleFilterSpawnCallValue Then
                IsFilterButtonClicked = True
            End If
            'The order is important here.
            'When content is not showing tab selection must be avoided.
            MyBase.IsContentShowing = IsFilterButtonClicked
        End If

        ' Also switches the collapse button's modal permission through SetContentPanelVisibility.
        Me.SetContentPanelVisibility(MyBase.IsContentShowing)

        Select Case Me.Fields.Tabs.SelectedTab
            Case "AssetPreCheckIn"
                ' The grid reloads only while content is showing. If that reload sets the abort
                ' flag, Exit Sub skips the rest but still passes through Finally, which reports
                ' the error.
                If MyBase.IsContentShowing Then _businessLogic.RefreshGrids_AssetPreCheckInTab(Nothing, Nothing)
                If MyBase.IsAbortAndClose Then Exit Sub
                _businessLogic.AssetPreCheckIn_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Refresh)
        End Select

        MyBase.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()

        _businessLogic.RefreshState()
        Me.SelectInitialControl()

        If APSV.IsRefreshMenuCount Then
            MainForm.RefreshMenuItems()
        End If

        ' The filter panel collapses only when content is showing and auto-collapse is enabled.
        ' Every other case expands it.
        If MyBase.IsContentShowing AndAlso RalnoRo.WinForms.Settings.WFSV.IsAutoCollapseFilterPanel Then
            RalnoRo.WinForms.Base.App.MainForm.CollapseFilterPanel(MyBase.IsContentShowing)
        Else
            RalnoRo.WinForms.Base.App.MainForm.ExpandFilterPanel(MyBase.IsContentShowing)
        End If

        Me.Fields.Tabs.ResumeDrawing()

    Catch ex As ScreenDataException
        Me.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
        Me.SetAbortAndClose(ex)
    Finally

        ' Clearing IsDirty stops the next Refresh from reloading the filters for this reason.
        ' Permissions are refreshed before the critical error is reported.
        If Me.IsAbortAndClose AndAlso Me.IsNotValidation Then
            Me.DataBinder.IsDirty = False
            Me.BusinessLogic.AssetPreCheckIn_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Refresh)
            MainForm.ScreenCriticalError(Me)
        End If

    End Try


End Sub

Public Overrides Function GetScreenView() As LayoutPanel
    Return _view.CreateScreen()
End Function

Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
    _businessLogic.KeyDown(key)
End Sub
#End Region

#Region " Private Methods "

''' <summary>
''' The guard matters because an access-denied Initialise leaves the fields unset.
''' </summary>
Public Overrides Sub SelectNext()
    If Not Me.Fields Is Nothing AndAlso Not Me.Fields.Tabs Is Nothing Then
        Me.Fields.Tabs.SelectNext()
    End If
End Sub

Public Overrides Sub SelectPrevious()
    If Not Me.Fields Is Nothing AndAlso Not Me.Fields.Tabs Is Nothing Then
        Me.Fields.Tabs.SelectPrevious()
    End If
End Sub

''' <summary>
''' Falls back to the first filter control when the base class gives no initial control.
''' </summary>
Public Overrides Sub SelectInitialControl()
    If Not InitialControl Is Nothing Then
        InitialControl.Focus()
        InitialControl.Select()
    Else
        Me.SelectFirstFilter()
    End If
End Sub

''' <summary>
''' Walks the tab order from currentControl, skipping controls whose TabStop is False. Each call
''' adds one to currentIndex, so with the defaults (0 and 50) it makes at most 50 lookups; on the
''' 51st call it returns Nothing. It also returns Nothing when the container reports no next
''' control.
''' </summary>
Friend Function GetNextControl(
        ByVal currentControl As Control,
        ByVal isForward As Boolean,
        Optional ByVal currentIndex As Integer = 0,
        Optional ByVal limit As Integer = 50) As Control

    Dim result As Control
    Dim nextControl As Control

    currentIndex += 1

    If currentIndex > limit Then
        result = Nothing
    Else
        nextControl = CType(Me.Screen.GetNextControl(currentControl, isForward), Control)

        If Not nextControl Is Nothing AndAlso Not nextControl.TabStop Then
            result = GetNextControl(nextControl, isForward, currentIndex, limit)
        Else
            result = nextControl
        End If
    End If

    Return result
End Function

Friend Sub SelectNextControl(
        ByVal currentControl As Control,
        ByVal isForward As Boolean)
            ' The flags are tab-stop-only, include nested children and wrap around at the end.
            Me.Screen.SelectNextControl(currentControl, isForward, True, True, True)
End Sub

Friend Sub SelectFirstFilter()
      ' Starts from the collapse button inside the expanded filter panel, so focus goes to the
      ' next tab-stop control after it, wrapping if needed.
      Me.ScreenWindow.ScreenPanel.FindPanelById(
                RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).
                SelectNextControl(Me.Fields.FilterPanelCollapseButton, True, True, True, True)
End Sub

''' <summary>
''' The content panel is looked up in the main form's dock. If it is not found, neither the
''' visibility nor the button permission changes.
''' </summary>
Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)

    Dim screenFields As Fields = Me.Fields

    With RalnoRo.WinForms.Base.App.MainForm.ScreenDock
        Dim contentPanel As LayoutPanel = .GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)

        If Not contentPanel Is Nothing Then

            contentPanel.Visible = isVisible

            If isVisible Then
            ' The collapse button's modal permission follows content visibility: AllowUpdate while
            ' content is shown, AccessDenied while it is hidden.
            screenFields.FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.AllowUpdate
            Else
                screenFields.FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied

            End If

        End If

    End With
End Sub

#End Region

#End Region

End Class


''' <summary>
''' An immutable pair of flags that is set only through the constructor. The default value of the
''' structure has both flags False.
''' </summary>
Public Structure State

    Private _HasInvalidGrid As Boolean
    Private _HasNoConsignmentClientIDFilter As Boolean


    Public ReadOnly Property HasInvalidGrid() As Boolean
        Get
            Return _HasInvalidGrid
        End Get
    End Property

        Public ReadOnly Property HasNoConsignmentClientIDFilter() As Boolean
            Get
                Return _HasNoConsignmentClientIDFilter
            End Get
        End Property

    Public Sub New(
    ByVal HasInvalidGrid As Boolean,
        ByVal HasNoConsignmentClientIDFilter As Boolean)

        _HasInvalidGrid = HasInvalidGrid
        _HasNoConsignmentClientIDFilter = HasNoConsignmentClientIDFilter
    End Sub

End Structure


#Region " Controller "

Public Class Controller

#Region " Protected Methods "
    ''' <summary>
    ''' Handlers are attached on every construction, but Initialise creates the Controller only
    ''' once. Pressing Enter in the client filter combo box runs the same handler as the filter
    ''' button.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)
        With config

            AddHandler .Fields.AssetPreCheckInSaveButton.Click, AddressOf .BusinessLogic.AssetPreCheckInSaveButton_Click
            AddHandler .Fields.AssetPreCheckInCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            AddHandler .Fields.AddAssetPreCheckInButton.Click, AddressOf .BusinessLogic.ADDASSETPRECHECKINBUTTON_Click
            AddHandler .Fields.AssetPreCheckInGrid.ButtonClick, AddressOf .BusinessLogic.AssetPreCheckInGrid_ButtonClick
            AddHandler .Fields.AssetPreCheckInGrid.GridChanged, AddressOf .BusinessLogic.AssetPreCheckInGrid_GridChanged
            AddHandler .Fields.AssetPreCheckInGrid.Leave, AddressOf .BusinessLogic.AssetPreCheckInGrid_Leave
            AddHandler .Fields.AssetPreCheckInGrid.RowClick, AddressOf .BusinessLogic.AssetPreCheckInGrid_RowClick
            AddHandler .Fields.AssetPreCheckInGrid.RowDoubleClick, AddressOf .BusinessLogic.AssetPreCheckInGrid_RowDoubleClick
            AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
            AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
            AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click
            AddHandler .Fields.ConsignmentClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ConsignmentClientIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.ConsignmentClientIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

        End With

    End Sub
#End Region

End Class
#End Region


End Namespace
