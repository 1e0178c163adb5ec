' Sets up and runs the VAT Rates list screen. Initialise checks the user's "Vat Rates" permission
' and then builds the Fields, DataBinder, BusinessLogic, Controller and View parts, each given
' this instance so that they share it as their hub. ShowScreen clears the cached filter and grid
' data and the grid itself, calls Refresh, and only then marks the screen initialised. Refresh
' reloads filters when needed, decides whether the content panel shows, refreshes the grid tab and
' sets the filter panel state. Errors in Initialise or Refresh become an abort-and-close that is
' reported as a critical error.
Imports RalnoRo.WinForms.Extensions
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common
Namespace VatRate.List
Public Class Configuration
	Inherits RalnoRo.WinForms.Base.Configuration
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _IsFilterButtonClicked As Boolean
    Private _SpawnParameters As SpawnParameters

    Public Sub New()
        ' Starting True means the first Refresh with valid filters shows content straight away,
        ' because IsContentShowing is copied from this flag.
        IsFilterButtonClicked = True
    End Sub

    ''' <summary>
    ''' Typed as Object, so ActiveControl, GetNextControl and SelectNextControl on it are resolved
    ''' at run time.
    ''' </summary>
    Friend ReadOnly Property Screen() As Object
        Get
            Return Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)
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


	Friend Overloads ReadOnly Property Fields() As Fields
		Get
			Return _fields
        End Get
    End Property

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

    Friend ReadOnly Property IsCancelButtonActive() As Boolean
        Get
            ' True only when the focused control's Name is exactly "CancelButton".
            Return Me.Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property

    Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
        Me.SpawnParameters = spawnParameters

        ' Reset here so that the Refresh called from ShowScreen treats the screen as a first load.
        Me.IsInitialised = False
        Me.ClearAbortAndClose()
        Me.ScreenName = "VatRate.List"
        Me.ScreenTitle = "VAT Rates"

		'Check [AllowAccess]

		If WFSV.CurrentUser.SecurityContext.GetPermissionType("Vat Rates") = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
            Me.AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Vat Rates"), "You do not have permission to access to this screen")
            Exit Sub
        End If
        Try

            ' Each part is built once and reused on later Initialise calls. Controller must come
            ' after Fields and BusinessLogic because its constructor attaches handlers from both,
            ' and View comes after it.
            If _fields Is Nothing Then
                _fields = New Fields(Me)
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

            Me.Fields.Tabs.SelectDefaultTab()

            _view.Initialise()

        Catch ex As GALROREN.Common.Structures.ScreenDataException
            Me.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception
            Me.SetAbortAndClose(ex)

        Finally
            ' Runs after either catch as well as on success. The flag stays False on success
            ' because ClearAbortAndClose ran earlier.
            If Me.IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me)
            End If

        End Try
    End Sub

	Public Overrides Sub ApplyInitialPermissions()
		Dim thisFields As Fields = Fields

		' Applies permission types to the grid tab, the grid save button and the VAT type filter
		' combo.
		thisFields.GridTab.ControlPermissions.ApplyPermissionType()
		thisFields.GridSaveButton.ControlPermissions.ApplyPermissionType()
		thisFields.VatTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()

	End Sub

	Public Overrides Sub ShowScreen()
        Me.Fields.Tabs.SuspendDrawing()

		' The cache resets and the grid clear run with events suppressed, and suppression is
		' lifted before Refresh so that Refresh's work is not suppressed.
		WFSV.IsSuppressEvents = True

        FILTER_PANEL_DATA.VatTypeID_CACHEITEM = Nothing

		Grid_DATA.CacheItem = Nothing
        Grid_DATA.VATTypeID_CACHEITEM = Nothing

		Me.Fields.Grid.Clear()

		WFSV.IsSuppressEvents = False

        ' IsInitialised is still False here, which forces RefreshMainFilters and lets spawn filter
        ' values switch content on.
        Me.Refresh()

        Me.IsInitialised = True

    End Sub

    Public Overrides Sub Refresh()

        Try
            ' Do all data extraction and important breakpoints for correct content to be shown in grid and/or cards

            'Stop redrawing of tabs and their controls
            Me.Fields.Tabs.SuspendDrawing()


            ' Filters are reloaded on first load, when the binder has unsaved changes, or when the
            ' filter panel data fails validation.
            If Not Me.IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Me.Fields) Then
                _dataBinder.RefreshMainFilters()
            End If

			If Not _dataBinder.Filters_IsValid Then
				' With invalid filters the content is hidden and the default tab is reselected,
				' whatever the filter button flag says.
				Me.IsContentShowing = False
				Fields.Tabs.SelectDefaultTab(False)
            Else
                ' Only on first load, a spawn call carrying a visible filter value forces the
                ' content to show as if Filter had been clicked.
                If Not Me.IsInitialised AndAlso Me.SpawnParameters.HasVisibleFilterSpawnCallValue Then
                    Me.IsFilterButtonClicked = True
                End If

                Me.IsContentShowing = Me.IsFilterButtonClicked
			End If

            ' Show the content panel if it's hidden
			SetContentPanelVisibility(Me.IsContentShowing)

            ' Refresh everything in the grid
            Select Case Me.Fields.Tabs.SelectedTab
                Case "Grid"

                    ' Grid data loads only while content shows, but the grid's control permissions
                    ' are refreshed in both cases.
                    If Me.IsContentShowing Then
                        Me._businessLogic.RefreshGrids_GridTab()
                    End If

                    ' Returning inside Try still runs Finally, which resumes drawing and reports
                    ' the critical error.
                    If Me.IsAbortAndClose Then Return

                    Me._businessLogic.Grid_RefreshControlPermissions()

            End Select
            ' Refresh the panel content

            Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()

            ' Set initial focus to first control
            Me.SelectInitialControl()

            ' Some BusinessLogic processing can change the refresh of menu items count
            If Common.Helpers.APSV.IsRefreshMenuCount Then
                MainForm.RefreshMenuItems()
            End If

            ' With auto-collapse on, showing content collapses the filter panel; otherwise the
            ' panel is expanded.
            If Me.IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
                RalnoRo.WinForms.Base.App.MainForm.CollapseFilterPanel(Me.IsContentShowing)
            Else
                RalnoRo.WinForms.Base.App.MainForm.ExpandFilterPanel(Me.IsContentShowing)
            End If

        Catch ex As GALROREN.Common.Structures.ScreenDataException

            Me.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception
            Me.SetAbortAndClose(ex)

        Finally
            ' Pairs with the SuspendDrawing at the start of Try, so drawing resumes even after an
            ' error or early return.
            Me.Fields.Tabs.ResumeDrawing()

            If Me.IsAbortAndClose AndAlso Me.IsNotValidation Then
                ' The dirty flag is cleared and permissions are refreshed before the error is
                ' reported.
                Me.DataBinder.IsDirty = False
                Me.BusinessLogic.Grid_RefreshControlPermissions()
                MainForm.ScreenCriticalError(Me)
            End If

        End Try
    End Sub

    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel

        Return _view.CreateScreen()

    End Function

    Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)

        Me._businessLogic.KeyDown(key)

    End Sub

    Public Overrides Sub SelectNext()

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

        If Me.InitialControl IsNot Nothing Then
            Me.InitialControl.Focus()
            Me.InitialControl.Select()
        Else
            Me.SelectFirstFilter()
        End If

    End Sub


    ''' <summary>
    ''' Skips controls whose TabStop is False by recursing, with currentIndex counting the steps.
    ''' From the default of 0, the first call makes it 1, so after 50 consecutive skipped controls
    ''' the 51st call returns Nothing. Nothing is also returned when Screen finds no next control.
    ''' </summary>
    Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control

        currentIndex += 1

        If currentIndex > limit Then
            Return Nothing
        End If

        Dim ctl As Control = Me.Screen.GetNextControl(currentControl, isForward)

        If ctl IsNot Nothing AndAlso Not ctl.TabStop Then
            Return GetNextControl(ctl, isForward, currentIndex, limit)
        Else
            Return ctl
        End If


    End Function


    Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
        ' The arguments mean tab-stop controls only, nested containers included, with wrap-around
        ' at the end.
        Me.Screen.SelectNextControl(currentControl, isForward, True, True, True)
    End Sub

    Friend Sub SelectFirstFilter()
        ' Searching forward from the collapse button inside the expanded filter panel puts focus
        ' on the first tab-stop control after it.
        Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).SelectNextControl(Me.Fields.FilterPanelCollapseButton, True, True, True, True)
    End Sub

	Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)
		With Me.Fields
			Dim pnlContent As RalnoRo.WinForms.Layout.Panels.LayoutPanel = RalnoRo.WinForms.Base.App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)

			' If the content panel is not found, neither visibility nor the collapse button's
			' permission changes.
			If pnlContent IsNot Nothing Then
				pnlContent.Visible = isVisible

				If isVisible Then
					' The collapse button is usable only while content is visible, and is denied
					' when content is hidden.
					.FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Full
				Else
					.FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied
				End If
			End If
		End With
	End Sub

End Class
End Namespace
