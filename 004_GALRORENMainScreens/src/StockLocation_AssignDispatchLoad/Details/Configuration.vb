' Sets up and drives the screen that adds dispatch pallets to a dispatch load. It builds the
' Fields, CustomMethods, DataBinder, BusinessLogic, Controller and View helpers once, hands each
' of them this object, and exposes them to one another through its Friend properties. Initialise
' checks the user's permission for the "Dispatch Pallets" group, creates the helpers and sets up
' the view. ShowScreen clears cached screen, filter and grid data, calls Refresh, then applies
' initial control values. Refresh decides from the filters and the filter-button flag whether
' content shows, reloads the Main tab grid when it does, and sends any failure to the
' abort-and-close path.
Option Explicit On 
Option Infer Off

Imports System.ComponentModel
Imports Base = RalnoRo.WinForms.Base
Imports C = GALROREN.Common.Constants
Imports CWC = RalnoRo.WinForms.Controls
Imports GALROREN.Common.Classes
Imports GALROREN.Common.Enums
Imports GALROREN.Common.Structures
Imports CF = GALROREN.Common.LookupCache.APCache
Imports GALROREN.Common.Structures.Enums
Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Extensions
Imports GALROREN.Common
Namespace StockLocation_AssignDispatchLoad.Details
Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods
    ''' <summary>
    ''' Defaults to True, so content shows as soon as the filters are valid unless this flag has
    ''' been cleared; Refresh copies it into IsContentShowing.
    ''' </summary>
    Private _IsFilterButtonClicked As Boolean = True
    Public Property IsFilterButtonClicked() As Boolean
        Get
            IsFilterButtonClicked = Me._IsFilterButtonClicked
        End Get
        Set(ByVal Value As Boolean)
            Me._IsFilterButtonClicked = Value
        End Set
    End Property

    ''' <summary>
    ''' Assigned at the start of Initialise, and Refresh reads HasVisibleFilterSpawnCallValue from
    ''' it while IsInitialised is False, so it must be set before the first Refresh.
    ''' </summary>
    Private _SpawnParameters As SpawnParameters
    Public Property SpawnParameters() As SpawnParameters
        Get
            SpawnParameters = Me._SpawnParameters
        End Get
        Set(ByVal Value As SpawnParameters)
            Me._SpawnParameters = Value
        End Set
    End Property

    Private _CustomMethodResult As ICustomMethodResult
    Friend Property CustomMethodResult() As ICustomMethodResult
        Get
            CustomMethodResult = Me._CustomMethodResult
        End Get
        Set(ByVal Value As ICustomMethodResult)
            Me._CustomMethodResult = Value
        End Set
    End Property


#Region "Properties"
    ''' <summary>
    ''' Looks up the content panel by id on every call; it has no declared type, so GetNextControl,
    ''' SelectNextControl and IsCancelButtonActive use the result late-bound.
    ''' </summary>
    Friend ReadOnly Property Screen()
        Get
            Return Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing)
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
    ''' _fields comes from the base Configuration and is created in Initialise; the cast narrows it
    ''' to this screen's Fields type.
    ''' </summary>
    Friend ReadOnly Property Fields() As Fields
        Get
            Return CType(_fields, Fields)
        End Get
    End Property

    ''' <summary>
    ''' Compares the name of the focused control in the content panel with "CancelButton", not the
    ''' object itself.
    ''' </summary>
    Friend ReadOnly Property IsCancelButtonActive() As Boolean
        Get
            Return (Me.Screen.ActiveControl.Name = "CancelButton")
        End Get
    End Property

    Friend ReadOnly Property CustomMethods() As CustomMethods
        Get
            Return _customMethods
        End Get
    End Property
#End Region

    Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)


        ' Stored before the permission check so that Refresh can read it later; the cast expects
        ' the caller to pass this screen's SpawnParameters type.
        Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
        ' Cleared so that the first Refresh after initialising rebinds controls and filters
        ' whatever the dirty state.
        Me.IsInitialised = False
        Me.ClearAbortAndClose()
        Me.ScreenName = "StockLocation_AssignDispatchLoad.Details"
        Me.ScreenTitle = "Add Dispatch Pallets to Dispatch Load"
        Const METHOD_NAME As String = "Initialise"
        ' The permission check runs before any helper is created; on AccessDenied the method
        ' returns at once, so Fields, DataBinder and the others stay Nothing unless an earlier
        ' call made them.
        If Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("Dispatch Pallets") = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
            Me.AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Dispatch Pallets"), "You do not have permission to access to this screen")
            Return
        End If
        Try

            ' Each helper is created only when missing, so calling Initialise again reuses the
            ' existing instances. The order matters: Controller's constructor wires Fields events
            ' to BusinessLogic methods, so both must exist before it.
            If Me._fields Is Nothing Then Me._fields = New Fields(Me)
            If Me._customMethods Is Nothing Then Me._customMethods = New CustomMethods(Me)
            If _dataBinder Is Nothing Then Me._dataBinder = New DataBinder(Me)
            If Me._businessLogic Is Nothing Then Me._businessLogic = New BusinessLogic(Me)
            If _controller Is Nothing Then Me._controller = New Controller(Me)
            If _view Is Nothing Then Me._view = New View(Me)

            ' Custom methods are initialised before the default tab is selected and the view is
            ' set up.
            Me._customMethods.Initialise()

            Me.Fields.Tabs.SelectDefaultTab()
            _view.Initialise()

        Catch ex As ScreenDataException
            ' ScreenDataException supplies its own parameter text and user message; any other
            ' exception is passed without them. Either way the screen is marked for abort, and the
            ' Finally block reports it as a critical error.
            Me.SetAbortAndClose(ex, ex.Message.ToString(), ex.ParameterText, ex.UserErrorMessage, , , METHOD_NAME)
        Catch ex As Exception
            Me.SetAbortAndClose(ex,
                                , ,
                                ,
                                ,
                                , METHOD_NAME)
        Finally
            If Me.IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me)
            End If

        End Try
    End Sub

    ''' <summary>
    ''' Applies the stored permission type to each listed button, the Main tab, the save button and
    ''' the four filter controls.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()
        With Me.Fields

            .EditDispatchLoadButton.ControlPermissions.ApplyPermissionType()
            .Main_AssignAllButton.ControlPermissions.ApplyPermissionType()
            .MainTab.ControlPermissions.ApplyPermissionType()

            .MainSaveButton.ControlPermissions.ApplyPermissionType()

            .DispatchOrderIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .LocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .StockLocationStockLocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .DispatchPalletStockLocationNameFilterTextBox.ControlPermissions.ApplyPermissionType()

        End With
    End Sub


    Public Overrides Sub ShowScreen()
        Me.Fields.Tabs.SuspendDrawing()

        ' Events are suppressed while the cached screen, filter and grid data are cleared and the
        ' grid is emptied, so handlers that check this flag ignore these resets.
        Settings.WFSV.IsSuppressEvents = True
        SCREENDATA.CacheItem = Nothing

        FILTER_PANEL_DATA.DispatchOrderID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.LocationID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.StockLocationStockLocationID_CACHEITEM = Nothing

        Grid_DATA.CacheItem = Nothing

        Me.Fields.Grid.Clear()
        Settings.WFSV.IsSuppressEvents = False


        ' Refresh runs while IsInitialised is still False, so it rebinds all controls and filters;
        ' only afterwards are the Assign caption and the initial values applied and the screen
        ' marked initialised.
        Me.Refresh()
        Me.Fields.MainSaveButton.Caption = "Assign"
        Me.DataBinder.SetControlInitialValues()
        Me.IsInitialised = True

    End Sub


    Public Overrides Sub Refresh()
        Const METHOD_NAME As String = "Refresh"
        Try
            Me.Fields.Tabs.SuspendDrawing()

            ' Controls are rebound when the screen is new, the binder is dirty, or the screen data
            ' is invalid; the filters use the same test against the filter data. On the first pass
            ' after ShowScreen, both rebind because IsInitialised is False.
            If Not Me.IsInitialised OrElse Me._dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then Me._dataBinder.RefreshControls()
            If Not Me.IsInitialised OrElse Me._dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Me.Fields) Then Me._dataBinder.RefreshMainFilters()

            ' With invalid filters, content is hidden and the default tab is reselected without
            ' further action; with valid filters, content shows only when IsFilterButtonClicked is
            ' True.
            If Not Me._dataBinder.Filters_IsValid() Then
                Me.IsContentShowing = False
                Me.Fields.Tabs.SelectDefaultTab(False)
            Else
                'bit of a hack - ultimately can't find a better way to do this, but when we Spawn a new screen (from a grid),
                'at the point of Initialisation, the filter button has not yet been clicked (at the point of spawning the screen);
                'we are checking that we have just been initialised and if this is the first filtered search - and is verified by the
                'spawnParameters .HasVisibleFilterSpawnCallValue, we are force the Content to become visible and thus the Records to
                'be automatically obtained
                'it is made more complex given if we do this too early, e.g. from the Initialisation, the call to the SPROC when populating
                'the grids fails due to a classic Concurrent Database issue for this and the above call unless a delay is added before the call
                'is made
                If Not Me.IsInitialised AndAlso Me.SpawnParameters.HasVisibleFilterSpawnCallValue Then
                    Me.IsFilterButtonClicked = True
                End If
                Me.IsContentShowing = Me.IsFilterButtonClicked

            End If

            Me.SetContentPanelVisibility(Me.IsContentShowing)

            ' Only the Main tab has refresh work; any other tab goes straight on to the subtitle,
            ' scrollbars and state updates.
            Select Case Me.Fields.Tabs.SelectedTab

                Case "Main"


                    If Me.IsContentShowing Then Me._businessLogic.RefreshGrids_MainTab(Nothing, Nothing)

                    ' Stops if the grid reload flagged abort-and-close; Exit Sub still runs the
                    ' Finally block, which resumes drawing and reports the error.
                    If Me.IsAbortAndClose Then Exit Sub
                    Me._businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Screen)

            End Select

            Me.Fields.HeaderPanelSubTitleLabel.Caption = Me.DataBinder.GetScreenSubTitle()

            Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()
            Me._businessLogic.RefreshState()
            Me.SelectInitialControl()

            If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
            ' The filter panel collapses only when content is showing and the user's auto-collapse
            ' setting is on; otherwise it is expanded. IsContentShowing is passed in both cases.
            If Me.IsContentShowing AndAlso Settings.WFSV.IsAutoCollapseFilterPanel Then
                Base.App.MainForm.CollapseFilterPanel(Me.IsContentShowing)
            Else
                Base.App.MainForm.ExpandFilterPanel(Me.IsContentShowing)
            End If
        Catch ex As ScreenDataException
            Me.SetAbortAndClose(ex, ex.Message.ToString(), ex.ParameterText, ex.UserErrorMessage, , , METHOD_NAME)
        Catch ex As Exception
            Me.SetAbortAndClose(ex,
                           , ,
                           ,
                           ,
                           , METHOD_NAME)
        Finally
            ' Drawing resumes on every exit, including the early Exit Sub, to pair with
            ' SuspendDrawing at the top of the Try.
            Me.Fields.Tabs.ResumeDrawing()
            ' When aborting outside validation, the dirty flag is cleared and the Main tab
            ' permissions are refreshed before the critical-error report.
            If Me.IsAbortAndClose AndAlso Me.IsNotValidation Then
                Me.DataBinder.IsDirty = False
                Me.BusinessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Screen)
                MainForm.ScreenCriticalError(Me)
            End If
        End Try

    End Sub


    ''' <summary>
    ''' Builds the layout from View, which is created only in Initialise.
    ''' </summary>
    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel

        Return _view.CreateScreen()

    End Function

    ''' <summary>
    ''' All key handling is passed to BusinessLogic.
    ''' </summary>
    Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)

        _businessLogic.KeyDown(key)
    End Sub


    Public Overrides Sub SelectNext()
        ' Guards against Fields or Tabs being Nothing, for example when Initialise returned early
        ' on access denied.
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

        ' Falls back to the first filter control when no initial control is set.
        If Me.InitialControl IsNot Nothing Then
            Me.InitialControl.Focus()
            Me.InitialControl.Select()
        Else
            Me.SelectFirstFilter

        End If

    End Sub
    ''' <summary>
    ''' Walks the content panel's tab order from currentControl and recurses past controls whose
    ''' TabStop is False; currentIndex counts the steps. With the default limit of 50, the 51st call
    ''' returns Nothing, which ends the search when no control in the cycle is a tab stop. Nothing
    ''' is also returned when the panel has no next control.
    ''' </summary>
    Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control
        currentIndex += 1
        If currentIndex > limit Then Return Nothing

        Dim ctlTransObj As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
        If ctlTransObj IsNot Nothing AndAlso ctlTransObj.TabStop = False Then
            ' page down through transaction objects until control found.
            Return Me.GetNextControl(ctlTransObj, isForward, currentIndex, limit)
        End If


        Return ctlTransObj
    End Function
    Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
        ' Unlike GetNextControl, this moves focus itself, stopping only on tab-stop controls,
        ' entering nested containers and wrapping at the ends.
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstFilter()
        ' Starts the search from the collapse button, so focus lands on the next tab-stop control
        ' after it in the expanded filter panel, wrapping if needed.
        CType(Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing), Control).SelectNextControl(Me.Fields.FilterPanelCollapseButton, True, True, True, True)
    End Sub

    Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)
        With Me.Fields
            Dim _contentPanel As RalnoRo.WinForms.Layout.Panels.LayoutPanel

            ' The panel is fetched from the main form's dock; if it is not found, neither its
            ' visibility nor the collapse button's permission changes.
            _contentPanel = Base.App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
            If _contentPanel IsNot Nothing Then
                _contentPanel.Visible = isVisible
                'If tab control not visible, don't give this button focus otherwise it disables tab function as well
                If isVisible Then
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = Security.PermissionType.FullAccess
                Else
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = Security.PermissionType.AccessDenied
                End If
            End If
        End With
    End Sub

End Class
End Namespace
