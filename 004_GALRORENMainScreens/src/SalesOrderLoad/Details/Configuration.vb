Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Constants.View
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports System.Windows.Forms
Imports Telerik.WinControls.UI

Namespace SalesOrderLoad.Details
''' <summary>
''' Screen configuration for one consignment load. It owns the fields, custom methods, data binder,
''' business logic, controller and view, and drives their set-up, refresh and keyboard focus.
''' </summary>
Public Class Configuration
  Inherits RalnoRo.WinForms.Base.Configuration

#Region " Code for Screen Configuration - Supplied."

#Region " Private "
  Private _view As View
  Private _dataBinder As DataBinder
  Private _businessLogic As BusinessLogic
  Private _controller As Controller
#End Region

#Region " Public Structures "

#End Region

#Region " Private Structures "


#End Region

#Region " Public Properties "

  Public Property SpawnParameters As SpawnParameters

  Friend Property CustomMethodResult As ICustomMethodResult

#End Region

#Region " Private Properties "

  Private _customMethods As CustomMethods

  Friend ReadOnly Property Screen
    Get
      ' All focus navigation below runs inside this content panel, not the whole window.
      Return Me.ScreenWindow.ScreenPanel.FindPanelById(CONTENT_PANEL)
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
      Return CType(_fields, Fields)
    End Get
  End Property

  Friend ReadOnly Property IsCancelButtonActive As Boolean
    Get
      ' True only when the focused control's name is exactly "CancelButton", so renaming that
      ' control changes the result.
      Return Screen.ActiveControl.Name = "CancelButton"
    End Get
  End Property

  Friend ReadOnly Property CustomMethods As CustomMethods
    Get
      Return _customMethods
    End Get
  End Property

#End Region

#Region " Methods "

  ' This is run one time for each time you call the screen.
  Public Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)

    Me.SpawnParameters = spawnParameters

    ' This is the current state of data on the screen. When the Data has been fully loaded and values inserted into the controls and after the Refresh method, the IsInitialised value is set to True.
    Me.IsInitialised = False

    ' This is only relevant when away screens are being used. Basically if an error has happened for this screen and the user wishes to close the screen in this was, set the flag to true.
    ClearAbortAndClose()


    ' Firstly set the screen name and screen title by changing the string.
    ScreenName = "SalesOrderLoad.Details"  ' This must match the table name.

    ScreenTitle = "Consignment Load Details"

    ' Set the permissions for the screen here. Usually at the beginning.
    Dim scrnPerm As PermissionType
    ' The permission is looked up by group name, so this string must match the security group
    ' exactly.
    scrnPerm = WFSV.CurrentUser.SecurityContext.GetPermissionType("Consignment Loads")

    ' If the user does not have permissions, then do not allow them to access this screen
    If scrnPerm = PermissionType.ACCESSDENIED Then
      AccessDenied("User has Access Denied permission for Consignment Loads Security Group", "You do not have permission to access to this screen")
      ' Returning here leaves every screen object uncreated, including Fields, which is why
      ' SelectNext and SelectPrevious check for Nothing.
      Return
    End If

    ' Creation order matters: the Controller constructor wires handlers from Fields to
    ' BusinessLogic, so both must exist before it. The Nothing checks make a repeat Initialise
    ' reuse the existing objects.
    Try
      ' Set up Screen Core Properties
      ' ================================================================================================================================================================================================================================================================================
      '     Main and one to many properties.
      If _fields Is Nothing Then
        _fields = New Fields(Me)
      End If

      If _customMethods Is Nothing Then
        _customMethods = New CustomMethods(Me)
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
      ' ================================================================================================================================================================================================================================================================================

      ' Set Up Object Properties
      ' ================================================================================================================================================================================================================================================================================

      '	Set the layout for the screen. Set the property to the tab you want shown first at runtime in design mode.
      _customMethods.Initialise()

      ' Done after the custom methods are initialised, so the default tab is picked from the
      ' finished layout.
      Fields.Tabs.SelectDefaultTab()

      ' Prepare any extra lookup objects, etc.
      _view.Initialise()

    Catch ex As GALROREN.Common.Structures.ScreenDataException
      ' This must stay above the general Exception catch, because VB uses the first matching
      ' Catch. This one passes the parameter text and the user message on.
      SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      SetAbortAndClose(ex)
    Finally
      ' Finally runs on success and on failure, but the critical error is raised only when an
      ' abort was flagged.
      If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
    End Try
  End Sub

  ' This is run first when the screen is loaded but also after a previous use of the screen.
  ' For example. : You are on a screen and load another child screen. This method will get ran again once you close the child screen.
  Public Overrides Sub ApplyInitialPermissions()
    ' Apply all the permissions to the controls.

    With Fields
      .AddedTextTextBox.ControlPermissions.ApplyPermissionType
      .AddedTextTextBox_Label.ControlPermissions.ApplyPermissionType
      .CancelledTextTextBox.ControlPermissions.ApplyPermissionType
      .CancelledTextTextBox_Label.ControlPermissions.ApplyPermissionType
      .DriverNameTextBox.ControlPermissions.ApplyPermissionType
      .DriverNameTextBox_Label.ControlPermissions.ApplyPermissionType
      .HaulierBookingRefTextBox.ControlPermissions.ApplyPermissionType
      .HaulierBookingRefTextBox_Label.ControlPermissions.ApplyPermissionType
      .LoadNoTextTextBox.ControlPermissions.ApplyPermissionType
      .LoadNoTextTextBox_Label.ControlPermissions.ApplyPermissionType
      .LoadTypeIDComboBox.ControlPermissions.ApplyPermissionType
      .LoadTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType
      .NotesTextBox.ControlPermissions.ApplyPermissionType
      .NotesTextBox_Label.ControlPermissions.ApplyPermissionType
      .OriginatorClientNameTextTextBox.ControlPermissions.ApplyPermissionType
      .OriginatorClientNameTextTextBox_Label.ControlPermissions.ApplyPermissionType
      .SalesOrderLoadStatusNameTextBox.ControlPermissions.ApplyPermissionType
      .SalesOrderLoadStatusNameTextBox_Label.ControlPermissions.ApplyPermissionType
      .ScheduledCollectionDateDatePicker.ControlPermissions.ApplyPermissionType
      .ScheduledCollectionDateDatePicker_Label.ControlPermissions.ApplyPermissionType
      .ScheduledDeliveryDateDatePicker.ControlPermissions.ApplyPermissionType
      .ScheduledDeliveryDateDatePicker_Label.ControlPermissions.ApplyPermissionType
      .VehicleRegTextBox.ControlPermissions.ApplyPermissionType
      .VehicleRegTextBox_Label.ControlPermissions.ApplyPermissionType
      .HaulierIDComboBox.ControlPermissions.ApplyPermissionType
      .HaulierIDComboBox_Label.ControlPermissions.ApplyPermissionType

      .CancelSalesOrderLoadButton.ControlPermissions.ApplyPermissionType
      .SalesOrder_AddSalesOrderButton.ControlPermissions.ApplyPermissionType
      .MainTab.ControlPermissions.ApplyPermissionType
      .MainSaveButton.ControlPermissions.ApplyPermissionType
      .SalesOrderTab.ControlPermissions.ApplyPermissionType
    End With
  End Sub

  ' Called Before the refresh method but only ran once per screen instance or spawn call.
  Public Overrides Sub ShowScreen()

    ' Cached screen data, both combo box caches and the grid are cleared while IsSuppressEvents is
    ' set. The flag is cleared before Refresh, so later changes are handled normally.
    Fields.Tabs.SuspendDrawing()

    WFSV.IsSuppressEvents = True

    SCREENDATA.CacheItem = Nothing

    SCREENDATA.LoadTypeIDComboBox_CACHEITEM = Nothing
    SCREENDATA.HaulierIDComboBox_CACHEITEM = Nothing

    SalesOrderGrid_DATA.CacheItem = Nothing
    Fields.SalesOrderGrid.Clear()

    WFSV.IsSuppressEvents = False

    ' IsInitialised is still False here, so Refresh always rebuilds the controls on first show.
    Refresh()

    ' Set up the form, select fields and grids here.
    _dataBinder.SetControlInitialValues()

    ' This notifies the screen is ready to be initially shown as it has had the Form called and any first time properties set and Has had the Refresh once so data is loaded into the controls.
    IsInitialised = True

  End Sub

  ' Called to inform the user of the current status of the screen.
  ' This method causes the data to be displayed to be refreshed on the screen.
  Public Overrides Sub Refresh()
    ' The number one purpose of this method is to refresh the screen.
    Try
      Fields.Tabs.SuspendDrawing()

      ' Controls are rebuilt from data only on first load, when there are unsaved edits, or when
      ' the screen data is not valid. Otherwise the current control values are kept.
      If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then
        _dataBinder.RefreshControls()
      End If

      IsContentShowing = True

      Select Case Fields.Tabs.SelectedTab
        Case "Main"
          _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Screen)

        Case "SalesOrder"
          If IsContentShowing Then
            _businessLogic.RefreshGrids_SalesOrderTab(Nothing, Nothing)
          End If
          ' An abort raised while loading the grids ends the refresh here, and Finally still
          ' reports it.
          If IsAbortAndClose Then Return
      End Select

      ' Change the sub title label in the header - Optional
      Fields.HeaderPanelSubTitleLabel.Caption = _dataBinder.GetScreenSubTitle()

      ' If it gets to here with no Exceptions, then set the state table to the Forms state. (Looking for valid state)
      _businessLogic.RefreshState()

      ' Focus is set only after RefreshState, so permission and state changes are already in
      ' place.
      SelectInitialControl()

      _businessLogic.ApplyTabCount()

      _businessLogic.ApplyTrafficLight()

      ' Menu counts are refreshed only when APSV.IsRefreshMenuCount is set.
      If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

    Catch ex As GALROREN.Common.Structures.ScreenDataException
      SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      SetAbortAndClose(ex)
    Finally
      Fields.Tabs.ResumeDrawing()
      ' On a non-validation abort, the dirty flag is cleared and the Main tab permissions are
      ' reapplied before the screen is reported as failed.
      If IsAbortAndClose AndAlso IsNotValidation Then
        _dataBinder.IsDirty = False
        BusinessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Screen)
        MainForm.ScreenCriticalError(Me)
      End If
    End Try

  End Sub

  ' This method returns the layout that needs to be displayed in the content pane of the ScreenWindow
  Public Overrides Function GetScreenView() As LayoutPanel
    Return _view.CreateScreen
  End Function

  Public Overrides Sub KeyDown(key As KeyEventArgs)
    _businessLogic.KeyDown(key)
  End Sub

  Public Overrides Sub SelectNext()
    ' Fields is Nothing when Initialise returned on access denied.
    If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectNext()
  End Sub

  Public Overrides Sub SelectPrevious()
    If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectPrevious()
  End Sub

  Public Overrides Sub SelectInitialControl()
    ' An explicit InitialControl wins; otherwise the first tab stop in the content panel gets
    ' focus.
    If Me.InitialControl IsNot Nothing Then
      Call InitialControl.Focus
      Call InitialControl.Select()
    Else
      SelectFirstControl()
    End If
  End Sub

  ''' <summary>
  ''' Walks to the next control, skipping those with TabStop off. Each step adds one to
  ''' currentIndex, and once it passes limit the result is Nothing. With the default limit of 50, at
  ''' most 50 controls are checked, which stops endless recursion.
  ''' </summary>
  Friend Function GetNextControl(ByVal currentControl As Control, isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control
    currentIndex = currentIndex + 1

    If currentIndex > limit Then
      Return Nothing
    End If

    ' Nothing here means there is no further control in that direction, and it is returned as is.
    Dim c As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

    If c IsNot Nothing AndAlso Not c.TabStop Then
      Return GetNextControl(currentControl:=c, isForward:=isForward, currentIndex:=currentIndex, limit:=limit)
    End If

    Return c
  End Function

  Friend Sub SelectNextControl(ByVal currentControl As Control, isForward As Boolean)
    ' Only tab stops are chosen, nested containers are searched, and selection wraps past the last
    ' control.
    Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
  End Sub

  Friend Sub SelectFirstControl()
    ' Used to clear the highlight text from the first selected control.
    Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

    If TypeOf Screen.ActiveControl Is NonMaskedTextBox Then
      DirectCast(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
    End If
  End Sub

#End Region

#End Region

End Class
End Namespace
