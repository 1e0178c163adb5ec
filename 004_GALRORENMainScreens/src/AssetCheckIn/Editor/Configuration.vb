Imports System.Windows.Forms
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings

Namespace AssetCheckIn.Editor
''' <summary>
''' Owns the five layers of the check-in editor dialog, creates them in Initialise and drives
''' showing and refreshing the screen.
''' </summary>
Public Class Configuration
  Inherits RalnoRo.WinForms.Base.Configuration

#Region " Class Declarations "
#Region " Private Declarations "
  Private _view As Editor.View
  Private _dataBinder As Editor.DataBinder
  Private _businessLogic As Editor.BusinessLogic
  Private _controller As Editor.Controller
#End Region
#End Region

#Region " Properties "
#Region " Public Properties "
  Private _SpawnParameters As GALROREN.Main.Screens.AssetCheckIn.Editor.SpawnParameters
  Public Property SpawnParameters() As SpawnParameters
    Get
      Return Me._SpawnParameters
    End Get
    Set(value As SpawnParameters)
      Me._SpawnParameters = value
    End Set
  End Property

  Private _IsCloseOnSave As Boolean = True
  Friend Property IsCloseOnSave() As Boolean
    Get
      Return Me._IsCloseOnSave
    End Get
    Set(value As Boolean)
      Me._IsCloseOnSave = value
    End Set
  End Property

  Private _IsResetOnSave As Boolean = False
  Friend Property IsResetOnSave() As Boolean
    Get
      Return Me._IsResetOnSave
    End Get
    Set(value As Boolean)
      Me._IsResetOnSave = value
    End Set
  End Property

  ''' <summary>
  ''' Returned as Object, so ActiveControl, GetNextControl and SelectNextControl are resolved by
  ''' late binding at run time.
  ''' </summary>
  Friend ReadOnly Property Screen As Object
    Get
      Return Me.DialogForm
    End Get
  End Property

  '// Layer 3: Business Logic Layer (also called Control Layer)
  Friend ReadOnly Property BusinessLogic As Editor.BusinessLogic
    Get
      Return Me._businessLogic
    End Get
  End Property

  '// Layer 4: Data Binder Layer (also called from the Control Layer)
  Friend ReadOnly Property DataBinder As Editor.DataBinder
    Get
      Return Me._dataBinder
    End Get
  End Property

  '// Layer 5: Screen and Database Fields Layer
  Friend ReadOnly Property Fields As Editor.Fields
    Get
      Return CType(Me._fields, Editor.Fields)
    End Get
  End Property
#End Region


  '-------------
#Region " NOT NEEDED FOR VB VALIDATION SCREENS "
#Region " Public Properties "

  Friend ReadOnly Property IsCancelButtonActive() As Boolean
    Get
      ' Matches the Name given to MainCancelButton in Fields; renaming either one makes this
      ' always False.
      Return Me.Screen.ActiveControl.Name = "CancelButton"
    End Get
  End Property

#End Region
#End Region
  '-------------

#End Region

#Region " Initialisation "

#Region " Initialisation for Code Daily VB Validation screens (i.e., data-driven screens) "

#Region " Public "
  Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)

    ' This cast runs before the Try, so a spawn parameter of another type throws here instead of
    ' aborting the screen.
    Me.SpawnParameters = CType(spawnParameters, GALROREN.Main.Screens.AssetCheckIn.Editor.SpawnParameters)
    ' Resetting IsInitialised makes the next RefreshControls copy AssetCheckInID from the new
    ' SpawnParameters.
    Me.IsInitialised = False
    Me.ClearAbortAndClose()

    Me.DialogWidth = 620
    Me.DialogHeight = 487

    Me.ScreenName = "AssetCheckIn.Editor"
    Me.ScreenTitle = "Check In API Call Details"

    ' Must equal the SecurityGroup set on the controls in Fields, or screen access and control
    ' permissions are judged against different groups.
    Const securityGroupName As String = "API Calls"

    '// Check security group permissions, abort screen if no access
    If WFSV.CurrentUser.SecurityContext.GetPermissionType(securityGroupName, False) = PermissionType.AccessDenied Then
      Me.AccessDenied($"User has Access Denied permission for {securityGroupName} Security Group", "You do not have permission to access to this screen")
      ' Leaves before any layer is created, so no other method of this class may run after a
      ' denied Initialise.
      Return
    End If

    ' Order matters: the Controller constructor reads Fields.MainCancelButton and BusinessLogic,
    ' so both must exist first. The Nothing checks let a repeated Initialise reuse the existing
    ' layers.
    Try
      '// Layer 5: Screen and Database Fields Layer
      If Me._fields Is Nothing Then
        Me._fields = New GALROREN.Main.Screens.AssetCheckIn.Editor.Fields(Me)
      End If

      '// Layer 4: Data Binder Layer (also called from the Control Layer)
      If Me._dataBinder Is Nothing Then
        Me._dataBinder = New GALROREN.Main.Screens.AssetCheckIn.Editor.DataBinder(Me)
      End If

      '// Layer 3: Business Logic Layer (also called Control Layer)
      If Me._businessLogic Is Nothing Then
        Me._businessLogic = New GALROREN.Main.Screens.AssetCheckIn.Editor.BusinessLogic(Me)
      End If

      '// Layer 2: Control Interface Layer
      If Me._controller Is Nothing Then
        Me._controller = New GALROREN.Main.Screens.AssetCheckIn.Editor.Controller(Me)
      End If

      '// Layer 1: Screen View Layer
      If Me._view Is Nothing Then
        Me._view = New GALROREN.Main.Screens.AssetCheckIn.Editor.View(Me)
      End If

    Catch ex As Common.Structures.ScreenDataException
      Me.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Return
    Catch ex As Exception
      Me.SetAbortAndClose(ex)
      Return
    Finally
      ' Finally also runs after the Returns in the Catch blocks, so every abort is reported to the
      ' main form.
      If Me.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me)
    End Try

  End Sub
#End Region

#Region " Protected "
  Public Overrides Sub ApplyInitialPermissions()

    With Me.Fields
      .ErrorMessageTextBox.ControlPermissions.ApplyPermissionType()
      .ErrorMessageTextBox_Label.ControlPermissions.ApplyPermissionType()
      .WarningMessageTextBox.ControlPermissions.ApplyPermissionType()
      .WarningMessageTextBox_Label.ControlPermissions.ApplyPermissionType()
    End With
  End Sub

  Public Overrides Sub ShowScreen()

    '// If form needs to be regenerated (by clearing the ScreenData), either here or in the Validity Check message, be sure to set IsSupressEvents to False on exit
    WFSV.IsSuppressEvents = True
    '// Temporarily invalidate ScreenData (by clearing the ScreenData), so that the screen will reload all the data after the data is filter with the user criteria from the filter screen.
    SCREENDATA.CacheItem = Nothing
    ' Clearing CacheItem makes SCREENDATA.IsValid False, so the Refresh below reloads the record
    ' from the data layer.
    WFSV.IsSuppressEvents = False

    ' Must run before IsInitialised is set, because RefreshControls only takes the ID from
    ' SpawnParameters while IsInitialised is False.
    Me.Refresh()

    Me.DataBinder.SetControlInitialValues()

    Me.IsInitialised = True

  End Sub
#End Region

#Region " Friend "
#Region " Refresh and updating "
  Public Overrides Sub Refresh()

    Try

      ' Any one condition causes a reload: the first show, unsaved binder changes, or a cache item
      ' that is missing or has expired.
      If Not Me.IsInitialised OrElse
        Me._dataBinder.IsDirty = True OrElse
        Not SCREENDATA.IsValid Then

        '// Re-loads all data for the panel and then refresh all of the controls with this data.
        '// NOTE: Uses the data that has been filtered and cached in ScreenData.CacheItem
        '// This procedure is done by the Datalink object which traverses all of the controls
        '// in the form, and those with Links will be loaded, the rest will just be refreshed.
        '//
        '// If IsModified is True for the screen and the user selects No from the Publish shared cache
        '// message, this will set the IsSave to False for all fields on the form, ensuring no save
        '// is attempted by the datalayer when Publish Changes happens.
        Me._dataBinder.RefreshControls()
      End If

      Me.IsContentShowing = True
      Me.SelectInitialControl()

      If Common.Helpers.APSV.IsRefreshMenuCount Then My.Forms.MainForm.RefreshMenuItems()

    Catch ex As Common.Structures.ScreenDataException
      Me.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Return
    Catch ex As Exception
      Me.SetAbortAndClose(ex)
      Return
    Finally
      ' Unlike Initialise, an abort here is only reported when IsNotValidation is True.
      If Me.IsAbortAndClose AndAlso Me.IsNotValidation Then My.Forms.MainForm.ScreenCriticalError(Me)
    End Try

  End Sub
#End Region

  Public Overrides Function GetScreenView() As LayoutPanel
    Return Me._view.CreateScreen()
  End Function

#End Region

#End Region

#End Region

#Region " Shared Control Procedures "
#Region " KeyDown "
  ''' <summary>KeyDown Event.</summary>
  ''' <remarks></remarks>
  Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
    'Handle the key press
    Me._businessLogic.KeyDown(key)
  End Sub
#End Region

#Region " Select Initial Control "
Public Overrides Sub SelectInitialControl()

  'Select the appropriate control within the control
  If Me.InitialControl IsNot Nothing Then
    Me.InitialControl.Focus()
    Me.InitialControl.Select()
  End If
End Sub
#End Region

#Region " Get Next Control "
  ''' <summary>
  ''' Skips controls whose TabStop is False. Each call counts one step, and after the limit is
  ''' passed it returns Nothing, so a chain of non-tab-stop controls cannot recurse forever. With
  ''' the default limit of 50, at most 50 lookups are made.
  ''' </summary>
  Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control
    currentIndex += 1
    If currentIndex > limit Then Return Nothing

    Dim nc As Control = CType(Screen.GetNextControl(ctl:=currentControl, [forward]:=isForward), Control)
    If nc IsNot Nothing AndAlso Not nc.TabStop Then
      Return GetNextControl(currentControl:=nc, isForward:=isForward, currentIndex:=currentIndex, limit:=limit)
    End If
    Return nc
  End Function

#End Region

#Region " Select Next Control "
  Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)

    ' wrap:=True moves from the last tab stop back to the first instead of stopping.
    Me.Screen.SelectNextControl(ctl:=currentControl, [forward]:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
  End Sub
#End Region

#End Region

End Class
End Namespace
