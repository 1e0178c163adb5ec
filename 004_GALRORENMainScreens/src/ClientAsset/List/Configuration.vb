' Runs the "ClientAsset.List" screen: a filter panel with a serial-number text box and client and
' asset-type combo boxes, above a grid of matching client assets. Configuration owns the Fields,
' DataBinder, BusinessLogic, Controller and View objects and passes itself to each, so they share
' state through it. Initialise builds them in dependency order, and ShowScreen resets the caches
' and then calls Refresh. Refresh decides whether the content panel shows and asks BusinessLogic
' to reload the grid. DataBinder fetches filter lists and grid rows, and merges any saved row
' errors back into the grid.
Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Structures

Namespace ClientAsset.List
  ''' <summary>
  ''' Screen-level coordinator; the base class supplies the abort state, ScreenWindow, IsInitialised
  ''' and IsContentShowing used throughout.
  ''' </summary>
  Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

#Region "Fields"

#Region "Private Fields"

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

    ''' <summary>
    ''' Refresh sets this only to True; the content panel is shown only while it is True.
    ''' </summary>
    Private _IsFilterButtonClicked As Boolean = False
    Private _SpawnParameters As SpawnParameters

#End Region

#End Region

    Public Property IsFilterButtonClicked() As Boolean
      Get
        Return _IsFilterButtonClicked
      End Get
      Set(value As Boolean)
        _IsFilterButtonClicked = value
      End Set
    End Property

    Public Property SpawnParameters() As SpawnParameters
      Get
        Return _SpawnParameters
      End Get
      Set(value As SpawnParameters)
        _SpawnParameters = value
      End Set
    End Property

#Region "Internal Properties"

    ''' <summary>
    ''' Declared without a type, so it returns Object and the members called on it are resolved at
    ''' run time.
    ''' </summary>
    Friend ReadOnly Property Screen
      Get
        Return ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing)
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
        Return CType(_fields, Fields)
      End Get
    End Property

    ''' <summary>
    ''' Compares the focused control's Name with the literal "CancelButton", so renaming that
    ''' control changes the result.
    ''' </summary>
    Friend ReadOnly Property IsCancelButtonActive() As Boolean
      Get
        Return Screen.ActiveControl.Name = "CancelButton"
      End Get
    End Property

#End Region

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Resets the abort state and IsInitialised on every call. Helper objects are created only the
    ''' first time, so a re-initialised screen reuses them.
    ''' </summary>
    Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
      Me.SpawnParameters = spawnParameters

      IsInitialised = False
      ClearAbortAndClose()

      ScreenName = "ClientAsset.List"
      ScreenTitle = "Asset Owner Library"

#Region "Permission Check"

      ' A user denied the "Asset Library" group is stopped here, before any helper object exists.
      If WFSV.CurrentUser.SecurityContext.GetPermissionType("Asset Library", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
        AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Asset Library"), "You do not have permission to access to this screen", "Initialise")
        Return
      End If

#End Region

      Try
        ' Order matters: Controller's constructor reads Fields and BusinessLogic to attach
        ' handlers, so both must exist before it.
        If _fields Is Nothing Then _fields = New Fields(Me)
        If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
        If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
        If _controller Is Nothing Then _controller = New Controller(Me)
        If _view Is Nothing Then _view = New View(Me)

        Fields.Tabs.SelectDefaultTab(True)
        _view.Initialise()

      Catch ex As ScreenDataException
        SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception
        SetAbortAndClose(ex)

      Finally
        ' Runs on success too, but only escalates when one of the handlers above flagged the
        ' screen for abort.
        If IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me)
      End Try
    End Sub

    Public Overrides Sub ApplyInitialPermissions()
      With Fields
        .GridTab.ControlPermissions.ApplyPermissionType()
        .AssetSerialNoFilterTextBox.ControlPermissions.ApplyPermissionType()
        .ClientIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .AssetTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
      End With
    End Sub

    ''' <summary>
    ''' Clears cached filter lists and grid data, so a shown screen always reloads from the data
    ''' layer.
    ''' </summary>
    Public Overrides Sub ShowScreen()
      Fields.Tabs.SuspendDrawing()

      ' Suppressed so clearing the grid does not fire the change handlers wired by Controller.
      WFSV.IsSuppressEvents = True

      FILTER_PANEL_DATA.ClientID_CACHEITEM = Nothing
      FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = Nothing

      Grid_DATA.CacheItem = Nothing
      Fields.Grid.Clear()

      WFSV.IsSuppressEvents = False

      ' Refresh runs while IsInitialised is still False, which forces the filter reload and the
      ' first-show visibility rule; it becomes True only afterwards.
      Refresh()
      IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()
      Try
        Fields.Tabs.SuspendDrawing()

        ' Filter lists are reloaded on first show, when the binder is marked dirty, or when the
        ' cached filter data no longer validates against Fields.
        If (Not IsInitialised) OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then
          _dataBinder.RefreshMainFilters()
        End If

        ' Content stays hidden when no filter is selected, or on first show without a spawn value.
        ' Example: opening from the menu with no filter gives IsContentShowing False and the
        ' default tab. Opening with a visible-filter spawn value sets IsFilterButtonClicked, so
        ' the grid shows immediately.
        If Not _dataBinder.Filters_IsValid() OrElse ((Not SpawnParameters.HasSpawnCallValue) AndAlso (Not IsInitialised)) Then
          IsContentShowing = False
          Fields.Tabs.SelectDefaultTab()
        Else
          If SpawnParameters.HasVisibleFilterSpawnCallValue Then
            IsFilterButtonClicked = True
          End If

          If IsFilterButtonClicked = True Then
            IsContentShowing = True
          Else
            IsContentShowing = False
          End If
        End If

        SetContentPanelVisibility(isVisible:=IsContentShowing)

        ' Only the Grid tab loads data, and only while the content panel is visible.
        Select Case Fields.Tabs.SelectedTab
          Case "Grid"
            If IsContentShowing Then _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
            ' Leaves early if the grid load flagged an abort; the Finally block still reports it.
            If IsAbortAndClose Then Return
        End Select

        ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()

        SelectInitialControl()

        If APSV.IsRefreshMenuCount Then
          MainForm.RefreshMenuItems()
        End If

        ' The filter panel collapses automatically only when results are showing and the user
        ' setting allows it.
        If IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
          App.MainForm.CollapseFilterPanel(isContentShowing:=IsContentShowing)
        Else
          App.MainForm.ExpandFilterPanel(isContentShowing:=IsContentShowing)
        End If

        Fields.Tabs.ResumeDrawing()

      Catch ex As ScreenDataException
        SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception
        SetAbortAndClose(ex)

      Finally
        ' Unlike Initialise, a critical error is raised only when IsNotValidation also holds.
        If IsAbortAndClose AndAlso IsNotValidation Then My.Forms.MainForm.ScreenCriticalError(Me)
      End Try
    End Sub

    Public Overrides Function GetScreenView() As LayoutPanel
      Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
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

    ''' <summary>
    ''' Walks the tab order from currentControl, skipping controls whose TabStop is False. Each call
    ''' adds one to currentIndex, so with limit 50 at most 50 lookups happen before Nothing is
    ''' returned. A Nothing from the screen also ends the walk.
    ''' </summary>
    Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control
      currentIndex += 1

      If currentIndex > limit Then
        Return Nothing
      Else
        Dim nextControl As Control = CType(Screen.GetNextControl(ctl:=currentControl, forward:=isForward), Control)
        If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then
          Return GetNextControl(nextControl, isForward, currentIndex, limit)
        Else
          Return nextControl
        End If
      End If
    End Function

    Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
      Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstFilter()
      ' Focuses the first tab-stop control after the collapse button in the expanded filter panel,
      ' wrapping round if needed.
      ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
    End Sub

    ''' <summary>
    ''' Keeps the collapse button tied to the content panel: it can be used only while results are
    ''' visible. Nothing happens if the dock has no content panel.
    ''' </summary>
    Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)
      With Fields
        Dim panel As LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)

        If panel IsNot Nothing Then
          panel.Visible = isVisible

          If isVisible Then
            .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Modify
          Else
            .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied
          End If
        End If
      End With
    End Sub

  End Class

#Region "Controller"

  ''' <summary>
  ''' Has no state of its own. Its constructor attaches the filter controls' events to BusinessLogic
  ''' handlers.
  ''' </summary>
  Public Class Controller

    Public Sub New(ByVal config As Configuration)
      With config
        AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf config.BusinessLogic.FilterButton_Click
        AddHandler .Fields.FilterPanelClearButton.Click, AddressOf config.BusinessLogic.ClearFilterButton_Click
        AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf config.BusinessLogic.CollapseFilterButton_Click
        AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf config.BusinessLogic.ExpandFilterButton_Click

        AddHandler .Fields.AssetSerialNoFilterTextBox.TextChanged, AddressOf config.BusinessLogic.AssetSerialNoFilterTextBox_TextChanged
        ' Pressing Enter in any of the three filters acts the same as clicking the Filter button.
        AddHandler .Fields.AssetSerialNoFilterTextBox.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click

        AddHandler .Fields.ClientIDFilterComboBox.SelectedValueChanged, AddressOf config.BusinessLogic.ClientIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.ClientIDFilterComboBox.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click

        AddHandler .Fields.AssetTypeIDFilterComboBox.SelectedValueChanged, AddressOf config.BusinessLogic.AssetTypeIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.AssetTypeIDFilterComboBox.EnterKeyPressed, AddressOf config.BusinessLogic.FilterButton_Click
      End With
    End Sub

  End Class

#End Region

#Region "DataBinder"

  ''' <summary>
  ''' Loads data for the screen. Filter lists go into FILTER_PANEL_DATA and grid rows into
  ''' Grid_DATA, with the results pushed into Fields.
  ''' </summary>
  Public Class DataBinder

    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Read by Configuration.Refresh; when True, the next refresh reloads the filter lists.
    ''' </summary>
    Public Property IsDirty() As Boolean = False

    Public Sub New(ByVal configuration As Configuration)
      _cfg = configuration
    End Sub

    Public Sub Refresh_Grid()
      With _cfg.Fields
        Try
          ' Queries with all three filter values; those left unselected pass as Nothing.
          Grid_DATA.CacheItem = APSV.DataLayer.ClientAsset.Get(
              assetSerialNo:=CStr(.AssetSerialNoFilterTextBox.Value),
              assetTypeID:=.AssetTypeIDFilterComboBox.SelectedValue,
              clientID:=.ClientIDFilterComboBox.SelectedValue)

          ' Any unsuccessful result becomes a ScreenDataException, which is handled by the Catch
          ' blocks below.
          If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem, False, False)

          .Grid.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.Modify

          Dim gridDataTable As DataTable = Grid_DATA.CacheItem.Data

          ' Adds the per-row bookkeeping columns the grid expects. Existing rows take the
          ' defaults: valid, not deleted, unchanged, no error, empty error text.
          gridDataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
          gridDataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})

          gridDataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          gridDataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          gridDataTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

          ' ErrorData holds rows from an earlier failed save. They are merged so the user sees the
          ' rejected values and their error text.
          If .Grid.ErrorData IsNot Nothing Then
            Dim errorRows As New List(Of String)
            For Each errorRow As DataRow In .Grid.ErrorData.Rows
              ' Rows with a ClientAssetID are matched to fetched rows by that ID. Rows without one
              ' were never saved and are handled in the Else branch.
              Dim errorRowID = errorRow.Field(Of Integer?)(Fields.Grid_Columns.ClientAssetID.ColumnName)
              If errorRowID.HasValue Then
                Dim row = From gridRow As DataRow In gridDataTable.Rows
                          Where gridRow.Field(Of Integer?)(Fields.Grid_Columns.ClientAssetID.ColumnName) = errorRowID
                          Select gridRow
                If Not row.Any Then
                  Dim errorText = errorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                  ' Builds a message entry from the ID and the part of the error text starting at
                  ' its first asterisk.
                  errorRows.Add(String.Format("{0}: {1}{2}{3}", Fields.Grid_Columns.ClientAssetID.ColumnName, errorRowID, vbCrLf, $"{errorText.Substring(errorText.IndexOf("*"c))}{vbCrLf}"))
                Else
                  ' Replaces the fetched values with the error row's values, which assumes both
                  ' tables share the same column order.
                  gridDataTable.Rows(gridDataTable.Rows.IndexOf(row(0))).ItemArray = errorRow.ItemArray
                End If
              Else
                ' Unsaved rows are put back at the top of the grid.
                Dim newRow = gridDataTable.NewRow()
                newRow.ItemArray = errorRow.ItemArray
                gridDataTable.Rows.InsertAt(newRow, 0)
              End If
            Next

            If errorRows.Count > 0 Then
              MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbCrLf & vbCrLf, vbCrLf & vbCrLf, String.Join(vbCrLf, errorRows.ToArray())), False)
            End If

            ' The error button column shows only if at least one error row reached the grid.
            ' Example: 3 error rows with 1 unmatched gives 3 > 1, so ReadOnly; 2 of 2 unmatched
            ' gives AccessDenied.
            If .Grid.ErrorData.Rows.Count > errorRows.Count Then
              Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
            Else
              Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied
            End If

            ' Merged error rows leave the grid dirty, since their edits are still unsaved.
            .Grid.IsDirty = True
          Else
            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied
            .Grid.IsDirty = False
          End If

          ' Cleared so the next refresh does not merge the same errors again.
          .Grid.ErrorData = Nothing
          .Grid.RefreshGrid(data:=gridDataTable)
          .Grid.ControlPermissions.ApplyPermissionType()

        Catch ex As ScreenDataException
          _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception
          _cfg.SetAbortAndClose(ex)

        Finally
          If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
      End With
    End Sub

    Public Sub RefreshMainFilters()
      With _cfg.Fields
        ' Suppressed so the value resets and combo re-initialisation below do not trigger the
        ' change handlers; the Finally restores it even if a load fails.
        WFSV.IsSuppressEvents = True
        Try

        ' Filter values are cleared only on first load; later reloads keep the user's choices.
        If Not _cfg.IsInitialised Then
          .AssetSerialNoFilterTextBox.Value = Nothing
          .ClientIDFilterComboBox.SelectedValue = Nothing
          .AssetTypeIDFilterComboBox.SelectedValue = Nothing
        End If

        FILTER_PANEL_DATA.ClientID_CACHEITEM = APSV.DataLayer.Client_OwnerList.Get(False, True, Nothing, Nothing)
        If Not FILTER_PANEL_DATA.ClientID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ClientID_CACHEITEM, False, False)
        .ClientIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ClientID_CACHEITEM.Data, DAL.Silos.Client_OwnerList.Fields.CLIENTID, DAL.Silos.Client_OwnerList.Fields.CLIENTNAME)

        FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = APSV.DataLayer.AssetType_SimpleList.Get(Nothing, Nothing)
        If Not FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM, False, False)
        .AssetTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Data, DAL.Silos.AssetType_SimpleList.Fields.ASSETTYPEID, DAL.Silos.AssetType_SimpleList.Fields.ASSETTYPENAME)

        Finally
          ' Exceptions from the loads still propagate to the caller after events are re-enabled.
          WFSV.IsSuppressEvents = False
        End Try

        ' The Filter button is enabled only when at least one filter has a value.
        If _cfg.DataBinder.Filters_IsValid() Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Modify
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.AccessDenied
        End If
      End With
    End Sub

    Public Function Filters_IsValid() As Boolean
      With _cfg.Fields
        If Not Filters_IsSelected() Then Return False

        Return True
      End With
    End Function

    ''' <summary>
    ''' Also updates the validation label as a side effect. It clears the label first, then returns
    ''' True at the first filter with a value; otherwise it sets the prompt and returns False.
    ''' </summary>
    Public Function Filters_IsSelected() As Boolean
      With _cfg.Fields
        .Filter_ValidationLabel.Caption = ""

        If .AssetSerialNoFilterTextBox.Value IsNot Nothing Then Return True
        If .ClientIDFilterComboBox.SelectedValue.HasValue Then Return True
        If .AssetTypeIDFilterComboBox.SelectedValue.HasValue Then Return True

        .Filter_ValidationLabel.Caption = "Please select at least one filter"
        Return False
      End With
    End Function

  End Class

#End Region

End Namespace
