' Sets up and drives a screen that lists asset pre check-in items, filtered by an added-from and
' added-to date range. Initialise checks the user's permission and then builds the Fields,
' DataBinder, BusinessLogic, Controller and View collaborators, which all receive this
' Configuration. Refresh decides from filter validity and IsFilterButtonClicked whether the
' content panel shows, reloads the grid tab, restores focus and collapses or expands the filter
' panel. Exceptions in Initialise and Refresh go through SetAbortAndClose and may raise a critical
' screen error. Controller routes grid, button and date picker events to BusinessLogic handlers.
#Region " Option Statements "

Option Explicit On
Option Strict Off
Option Infer Off

#End Region

#Region " Imports "

Imports RalnoRo.WinForms
Imports GALROREN.Main.Screens.AssetPreCheckInItem_Summary.List.Constants
Imports GALROREN.Main.Screens.AssetPreCheckInItem_Summary.List.Fields
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Exceptions
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Settings

#End Region


Namespace AssetPreCheckInItem_Summary.List

  Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

#Region " Members "

    ''' <summary>
    ''' These collaborators stay Nothing until Initialise creates them, so Refresh, GetScreenView
    ''' and KeyDown depend on Initialise having run first.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

#End Region


#Region " Properties "

    ''' <summary>
    ''' Starts True, so once the filters are valid the content shows on the first Refresh unless
    ''' other code clears this flag.
    ''' </summary>
    Public Property IsFilterButtonClicked As Boolean = True
    Public Property [SpawnParameters] As SpawnParameters

    ''' <summary>
    ''' Typed as Object, so members such as ActiveControl and GetNextControl are resolved at run
    ''' time, which Option Strict Off allows.
    ''' </summary>
    Friend ReadOnly Property [Screen] As Object
      Get
        Return Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing)
      End Get
    End Property

    Friend ReadOnly Property BusinessLogic() As BusinessLogic
      Get
        Return Me._businessLogic
      End Get
    End Property

    Friend ReadOnly Property [DataBinder]() As DataBinder
      Get
        Return Me._dataBinder
      End Get
    End Property

    Friend ReadOnly Property [Fields]() As Fields
      Get
        Return CType((Me._fields), Fields)
      End Get
    End Property

    ''' <summary>
    ''' True only when the focused control in the content panel has the exact name "CancelButton".
    ''' </summary>
    Friend ReadOnly Property [IsCancelButtonActive]() As Boolean
      Get
        Return Me.Screen.ActiveControl.Name = "CancelButton"
      End Get
    End Property

#End Region

#Region " Methods "

    Public Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)

      Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
      ' Resetting the flag makes the next Refresh reload the main filters and honour the spawn
      ' filter call.
      Me.IsInitialised = False
      Me.ClearAbortAndClose()
      Me.ScreenName = "AssetPreCheckInItem_Summary.List"
      Me.ScreenTitle = "Pre Check In Summary"

      ' With Deny permission the screen reports access denied and leaves before any collaborator
      ' is built.
      If WFSV.CurrentUser.SecurityContext.GetPermissionType("Asset Pre Check In Summary", False) = PermissionType.Deny Then
        Me.AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Asset Pre Check In Summary"),
                        "You do not have permission to access to this screen",
                        "Initialise")
        Exit Sub
      End If

      Try
        ' Order matters: the Controller constructor reads config.Fields and config.BusinessLogic
        ' to attach handlers, so both must exist first. The null checks keep instances that
        ' already exist when Initialise runs again.
        If Me._fields Is Nothing Then Me._fields = New Fields(Me)
        If Me._dataBinder Is Nothing Then Me._dataBinder = New DataBinder(Me)
        If Me._businessLogic Is Nothing Then Me._businessLogic = New BusinessLogic(Me)
        If Me._controller Is Nothing Then Me._controller = New Controller(Me)
        If Me._view Is Nothing Then Me._view = New View(Me)
        Me.Fields.Tabs.SelectDefaultTab(True)
        Me._view.Initialise()

      Catch s As Common.Structures.ScreenDataException
        ' A ScreenDataException passes its parameter text and user message on; any other exception
        ' is recorded without them.
        Me.SetAbortAndClose(s, s.Message, s.ParameterText, s.UserErrorMessage)
      Catch ex As Exception
        Me.SetAbortAndClose(ex)
      Finally
        ' ClearAbortAndClose ran earlier, so a set flag here comes from this call's catch blocks
        ' or from code called in the try.
        If Me.IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
      End Try

    End Sub

    ''' <summary>
    ''' The date pickers are cast to BaseControl to reach ControlPermissions.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()

      With Me.Fields
        .GridTab.ControlPermissions.ApplyPermissionType()
        CType(.AddedFromDateFilterDatePicker, BaseControl).ControlPermissions.ApplyPermissionType()
        CType(.AddedToDateFilterDatePicker, BaseControl).ControlPermissions.ApplyPermissionType()
      End With

    End Sub

    Public Overrides Sub ShowScreen()

      Me.Fields.Tabs.SuspendDrawing()
      ' Events are suppressed while the grid cache and rows are cleared, so clearing does not fire
      ' grid handlers.
      WFSV.IsSuppressEvents = True

      Grid_DATA.CacheItem = Nothing
      Me.Fields.Grid.Clear()

      WFSV.IsSuppressEvents = False

      ' Refresh runs while IsInitialised is still False, so it forces the filter reload and the
      ' spawn check before the flag is set.
      Me.Refresh()
      Me.IsInitialised = True

    End Sub

    Public Overrides Sub Refresh()

      Try
        Me.Fields.Tabs.SuspendDrawing()

        ' Filters are reloaded on the first refresh, when the binder holds unsaved changes, or
        ' when the filter panel data fails validation.
        If Not Me.IsInitialised OrElse Me._dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Me.Fields) Then
          Me._dataBinder.RefreshMainFilters()
        End If

        ' Invalid filters hide the content and return to the default tab, whatever
        ' IsFilterButtonClicked holds.
        If Not Me._dataBinder.Filters_IsValid Then
          Me.IsContentShowing = False
          Me.Fields.Tabs.SelectDefaultTab(False)
        Else
          '---Perform Filter if Spawn Call is Refresh(filter button in expanded way) is clicked
          If Not Me.IsInitialised AndAlso Me.SpawnParameters.HasVisibleFilterSpawnCallValue Then
            Me.IsFilterButtonClicked = True
          End If
          ' Example: on the first refresh with a visible-filter spawn call, the flag becomes True
          ' and the content shows. On later refreshes the content follows whatever value the flag
          ' last had.
          Me.IsContentShowing = Me.IsFilterButtonClicked
        End If

        Me.SetContentPanelVisibility(Me.IsContentShowing)

        ' Only the "Grid" tab has work. The grid reloads only while content is showing, and an
        ' abort raised there returns at once, with the Finally block still running.
        Select Case Me.Fields.Tabs.SelectedTab

          Case "Grid"

            If Me.IsContentShowing Then
              Me._businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
            End If

            If Me.IsAbortAndClose Then Exit Sub

        End Select

        'Clear scroll bar Correctly
        Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()

        Me.SelectInitialControl()

        ' The menu items are rebuilt only when the shared refresh-count setting asks for it.
        If Common.Helpers.APSV.IsRefreshMenuCount Then
          MainForm.RefreshMenuItems()
        End If

        ' The filter panel collapses only when content is showing and the auto-collapse setting is
        ' on; in every other case it is expanded.
        If Me.IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
          App.MainForm.CollapseFilterPanel(Me.IsContentShowing)
        Else
          App.MainForm.ExpandFilterPanel(Me.IsContentShowing)
        End If

        Me.Fields.Tabs.ResumeDrawing()
      Catch s As Common.Structures.ScreenDataException
        Me.SetAbortAndClose(s, s.Message, s.ParameterText, s.UserErrorMessage)
      Catch ex As Exception
        Me.SetAbortAndClose(ex)
      Finally
        ' The critical error is raised only when the abort flag is set and IsNotValidation is also
        ' true.
        If Me.IsAbortAndClose AndAlso Me.IsNotValidation Then MainForm.ScreenCriticalError(Me)
      End Try

    End Sub

    Public Overrides Function GetScreenView() As LayoutPanel

      Return Me._view.CreateScreen

    End Function

    Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)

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
        ' With no initial control assigned, focus goes to the first filter instead.
        Me.SelectFirstFilter()
      End If

    End Sub

    ''' <summary>
    ''' Walks the tab order recursively, skipping controls whose TabStop is off. currentIndex counts
    ''' the steps and is raised before the check, so with the defaults (0 and 50) the 51st step
    ''' returns Nothing rather than looping forever.
    ''' </summary>
    Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control

      currentIndex += 1
      If currentIndex > limit Then Return Nothing

      Dim next_control As Control = CType(Me.Screen.GetNextControl(ctl:=currentControl, forward:=isForward), Control)
      If next_control IsNot Nothing AndAlso Not next_control.TabStop Then
        Return Me.GetNextControl(next_control, isForward, currentIndex, limit)
      Else
        Return next_control
      End If

    End Function

    Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)

      ' Unlike GetNextControl, this lets the container wrap past the last control and search
      ' nested children.
      Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)

    End Sub

    Friend Sub SelectFirstFilter()

      ' Moves focus to the first tab stop after the collapse button inside the expanded filter
      ' panel.
      CType(Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing), Control).SelectNextControl(Me.Fields.FilterPanelCollapseButton, True, True, True, True)

    End Sub

    Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)

      With Me.Fields
        ' The content panel is looked up through the main form's dock, not through ScreenWindow.
        ' If it is not found, neither visibility nor the collapse button permission changes.
        Dim content_panel As LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)

        If content_panel IsNot Nothing Then
          CType(content_panel, Control).Visible = isVisible
          If isVisible Then
            ' The collapse button is enabled only while content is visible and denied while it is
            ' hidden.
            CType(.FilterPanelCollapseButton, BaseControl).ControlPermissions.ModalPermissionType = PermissionType.[Enable]
          Else
            CType(.FilterPanelCollapseButton, BaseControl).ControlPermissions.ModalPermissionType = PermissionType.Deny
          End If
        End If
      End With

    End Sub

#End Region

  End Class

  ''' <summary>
  ''' All of its work happens in the constructor, which attaches handlers to controls from Fields.
  ''' It keeps no state of its own.
  ''' </summary>
  Public Class Controller

    Public Sub New(ByVal config As Configuration)

      With config

        AddHandler .Fields.Grid.ButtonClick, New Grid.ButtonClickEventHandler(AddressOf .BusinessLogic.Grid_ButtonClick)
        AddHandler .Fields.Grid.RowDoubleClick, New Grid.RowDoubleClickEventHandler(AddressOf .BusinessLogic.Grid_RowDoubleClick)
        AddHandler .Fields.FilterPanelFilterButton.Click, New RalnoRo.WinForms.Controls.Buttons.Button.ClickEventHandler(AddressOf .BusinessLogic.FilterButton_Click)
        AddHandler .Fields.FilterPanelClearButton.Click, New RalnoRo.WinForms.Controls.Buttons.Button.ClickEventHandler(AddressOf .BusinessLogic.ClearFilterButton_Click)
        AddHandler .Fields.FilterPanelCollapseButton.Click, New RalnoRo.WinForms.Controls.Buttons.Button.ClickEventHandler(AddressOf .BusinessLogic.CollapseFilterButton_Click)
        AddHandler .Fields.FilterPanelExpandButton.Click, New RalnoRo.WinForms.Controls.Buttons.Button.ClickEventHandler(AddressOf .BusinessLogic.ExpandFilterButton_Click)

        AddHandler .Fields.AddedFromDateFilterDatePicker.ValueChanged, New RalnoRo.WinForms.Controls.DateTimePickers.DateTimePicker.ValueChangedEventHandler(AddressOf .BusinessLogic.AddedFromDateFilterDatePicker_ValueChanged)
        AddHandler .Fields.AddedFromDateFilterDatePicker.Leave, New EventHandler(AddressOf .BusinessLogic.AddedFromDateFilterDatePicker_Leave)
        ' Pressing Enter in either date picker runs the same handler as the Filter button.
        AddHandler .Fields.AddedFromDateFilterDatePicker.EnterKeyPressed, New RalnoRo.WinForms.Controls.DateTimePickers.DateTimePicker.EnterKeyPressedEventHandler(AddressOf .BusinessLogic.FilterButton_Click)
        AddHandler .Fields.AddedToDateFilterDatePicker.ValueChanged, New RalnoRo.WinForms.Controls.DateTimePickers.DateTimePicker.ValueChangedEventHandler(AddressOf .BusinessLogic.AddedToDateFilterDatePicker_ValueChanged)
        AddHandler .Fields.AddedToDateFilterDatePicker.Leave, New EventHandler(AddressOf .BusinessLogic.AddedToDateFilterDatePicker_Leave)
        AddHandler .Fields.AddedToDateFilterDatePicker.EnterKeyPressed, New RalnoRo.WinForms.Controls.DateTimePickers.DateTimePicker.EnterKeyPressedEventHandler(AddressOf .BusinessLogic.FilterButton_Click)

      End With
    End Sub

  End Class

End Namespace
