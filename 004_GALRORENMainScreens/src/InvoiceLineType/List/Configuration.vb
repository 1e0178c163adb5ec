' Holds the state of the invoice line type list screen and connects its parts. It creates Fields,
' DataBinder, BusinessLogic, Controller and View, shows the screen, and refreshes according to the
' selected tab. ShowScreen clears the cached grid data and then calls Refresh while IsInitialised
' is still False, so the grid reloads. Exceptions in these steps set the abort state, which the
' main form reports as a critical error.
Imports RalnoRo.WinForms.Settings

Namespace InvoiceLineType.List
	Public Class Configuration
		Inherits RalnoRo.WinForms.Base.Configuration

		Private _view As View
		Private _dataBinder As DataBinder
		Private _businessLogic As BusinessLogic
		Private _controller As Controller

		Public Property SpawnParameters As SpawnParameters

		Friend ReadOnly Property Screen As Object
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

		Friend ReadOnly Property Fields() As Fields
			Get
				Return _fields
			End Get
		End Property

		Friend ReadOnly Property IsCancelButtonActive() As Boolean
			Get
				Return Screen.ActiveControl.Name = "CancelButton"
			End Get
		End Property

#Region " Initialise "
		Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
			Me.SpawnParameters = spawnParameters
			IsInitialised = False
			ClearAbortAndClose()

			ScreenName = "InvoiceLineType.List"
			ScreenTitle = "Invoice Line Types"

			' A user with Deny permission returns here before any part of the screen is created.
			If WFSV.CurrentUser.SecurityContext.GetPermissionType("Invoice Line Types") = RalnoRo.WinForms.Security.PermissionType.Deny Then
				AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Invoice Line Types"), "You do not have permission to access to this screen")
				Exit Sub
			End If

			Try
				' Each part is created only when it is missing, so a repeat Initialise reuses it.
				' Controller is created after Fields and BusinessLogic because its constructor
				' attaches BusinessLogic handlers to field events.
				If _fields Is Nothing Then _fields = New Fields(Me)
				If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
				If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
				If _controller Is Nothing Then _controller = New Controller(Me)
				If _view Is Nothing Then _view = New View(Me)

				'Select Default Tab
				Fields.Tabs.SelectDefaultTab(True)

				_view.Initialise()

			Catch sde As Common.Structures.ScreenDataException
				SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
			Catch ex As Exception
				SetAbortAndClose(ex)
			Finally
				If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
			End Try
		End Sub
#End Region

#Region "Apply Permissions"
		Public Overrides Sub ApplyInitialPermissions()
			With Fields
				.ExportToExcelButton.ControlPermissions.ApplyPermissionType()
				.GridTab.ControlPermissions.ApplyPermissionType()
			End With
		End Sub
#End Region

#Region " ShowScreen "
		Public Overrides Sub ShowScreen()
			Fields.Tabs.SuspendDrawing()

			' Events are suppressed while the cached data and grid rows are cleared. They are
			' turned back on before Refresh, so loading runs with events enabled.
			WFSV.IsSuppressEvents = True
			Grid_DATA.CacheItem = Nothing
			Fields.Grid.Clear()

			WFSV.IsSuppressEvents = False

			Refresh()

			' Set only after Refresh, because RefreshGrids_GridTab treats an uninitialised screen
			' as a reason to reload.
			IsInitialised = True

		End Sub
#End Region

#Region " Refresh "
		Public Overrides Sub Refresh()
			Try
				Fields.Tabs.SuspendDrawing()
				IsContentShowing = True

				Select Case Fields.Tabs.SelectedTab
					Case "Grid"
						If IsContentShowing Then _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
						' Stops as soon as loading has marked an abort. The Finally reports it
						' only when IsNotValidation also holds.
						If IsAbortAndClose Then Exit Sub
				End Select

				SelectInitialControl()

				If Common.Helpers.APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

				Fields.Tabs.ResumeDrawing()

			Catch sde As Common.Structures.ScreenDataException
				SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
			Catch ex As Exception
				SetAbortAndClose(ex)
			Finally
				If IsAbortAndClose AndAlso IsNotValidation Then MainForm.ScreenCriticalError(Me)
			End Try
		End Sub
#End Region

#Region " Screen View "
		Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
			Return _view.CreateScreen()
		End Function
#End Region

#Region " Shortcuts & Navigation "
		Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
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
			End If
		End Sub

		''' <summary>
		''' Follows the tab order from currentControl and skips, through recursion, any control
		''' whose TabStop is False. Each call raises currentIndex by one, so with the default limit
		''' of 50 the 51st step returns Nothing. It also returns Nothing when there is no next
		''' control.
		''' </summary>
		Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
			currentIndex += 1
			If currentIndex > limit Then
				Return Nothing
			Else
				Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
				If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then
					Return GetNextControl(nextControl, isForward, currentIndex, limit)
				Else
					Return nextControl
				End If
			End If
		End Function

		Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
			' Moves focus within the content panel, stopping only at tab stops, including nested
			' controls, and wrapping from the last control to the first.
			Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
		End Sub
#End Region

	End Class
End Namespace
