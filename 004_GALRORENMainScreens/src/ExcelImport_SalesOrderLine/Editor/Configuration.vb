' Configures and drives the sales-order import dialog on top of the RalnoRo.WinForms base
' Configuration. Initialise stores the spawn parameters, refuses entry when the user's permission
' for the security group is AccessDenied, then creates Fields, CustomMethods, DataBinder,
' BusinessLogic, Controller and View in that order; Controller has to follow Fields and
' BusinessLogic because its constructor hooks their buttons. ShowScreen then calls Refresh, which
' reloads data through DataBinder, applies the BusinessLogic permissions and state and sets focus,
' and only afterwards marks IsInitialised True. IsInitialised, the abort flag and SpawnParameters
' are shared with BusinessLogic and DataBinder, which read and change them during save and reload.
Option Explicit On
Imports GALROREN.Common
Imports GALROREN.Common.Interfaces
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports GALROREN.Main.Screens.Core
Imports GALROREN.Main.Screens.Core.Screen.Layout.Panels
Imports System.Windows.Forms
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Enums
Imports RalnoRo.WinForms.Layout.Grids
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.PropertyPanels
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Helpers

Namespace ExcelImport_SalesOrderLine.Editor

  #Region "CLASS: Configuration"

  Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration
    ' THIS CLASS MUST BE PUBLIC

    #Region "SCREEN OBJECT: VARIABLES, PROPERTIES"

    ''' <summary>
    ''' Each screen object is created only if it is still Nothing, so a repeated Initialise reuses
    ''' the existing ones; each receives this Configuration and reaches the others through it.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

    Private _customMethods As CustomMethods

    ''' <summary>
    ''' Cast from the ISpawnParameters passed to Initialise; DataBinder copies its SalesOrderID into
    ''' Fields on each full reload, and a save that keeps the screen open writes the current ID back
    ''' into it.
    ''' </summary>
    Public Property SpawnParameters As SpawnParameters

    Friend Property CustomMethodResult As ICustomMethodResult

    ''' <summary>
    ''' With the default True a successful import closes the dialog with OK; when False the screen
    ''' reloads instead, and IsResetOnSave decides whether the current SalesOrderID or the spawned
    ''' one is reloaded.
    ''' </summary>
    Friend Property IsCloseOnSave As Boolean = True
    Friend Property IsResetOnSave As Boolean = False

    ''' <summary>
    ''' Declared as Object, so members used on it here, such as ActiveControl, GetNextControl and
    ''' SelectNextControl, are resolved at run time against the dialog form.
    ''' </summary>
    Friend ReadOnly Property Screen As Object
      Get
        Return DialogForm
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

    ''' <summary>
    ''' _fields is declared on the base class and filled by Initialise; the cast expects this
    ''' screen's Fields type and yields Nothing before Initialise has created it.
    ''' </summary>
    Friend ReadOnly Property [Fields] As Fields
      Get
        Return CType(_fields, Fields)
      End Get
    End Property

    ''' <summary>
    ''' Identifies the cancel button purely by matching the active control's name string.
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

    #End Region

    #Region "SCREEN OBJECT: Initialise"

    ' ALL ONE TIME INITIALISATION AND SETTING OF PROPERTIES SHOULD OCCUR IN THIS METHOD. IF POSSIBLE TRY
    ' TO SET BUSINESS LOGIC RELATED SETTINGS OUTSIDE OF THIS METHOD SO THEY CAN BE MANIPULATED IN THE FUTURE IF REQUIRED.
    Public Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)

      ' IMPORT SPAWN PARAMETERS 
      Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

      ' CLEAR OUT MEMORY INSTANCES OF MAIN SCREEN OBJECTS THAT NOT ENTIRELY REQUIRED AFTER CLOSE - THEY ARE SET TO
      ' NOTHING HERE AND MUST BE INSTANCED AGAIN BEFORE USED AFTER AN INITIALISE
      '---------------------------------------------------------------------------------------------------------------------------------------------------------
      IsInitialised = False
      ' The abort flag is cleared first so the Finally below reacts only to failures from this
      ' run, not to one left over from an earlier session.
      ClearAbortAndClose()
      '---------------------------------------------------------------------------------------------------------------------------------------------------------

      ' SET DIALOG SIZE IN PIXELS
      '---------------------------------------------------------------------------------------------------------------------------------------------------------
      DialogWidth = 320
      ' The dialog is fixed at 320 by 226 pixels.
      DialogHeight = 226

      ' SCREEN IDENTIFICATION
      '---------------------------------------------------------------------------------------------------------------------------------------------------------
      ScreenName = "ExcelImport_SalesOrderLine.Editor" ' - CLASS NAME
      ScreenTitle = "Import Assets File"                  ' - SUB-SCREEN TITLE AS PER MENU OPTION

      ' APPLY SCREEN SECURITY GROUP NAME
      '---------------------------------------------------------------------------------------------------------------------------------------------------------
      Const securityGroupName As String = "Consignment Asset Import"
      ' The permission is looked up per security group for the current user; only AccessDenied
      ' stops the screen here, and every other permission type carries on.
      Dim permissionName As PermissionType = RalnoRo.WinForms.Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType(securityGroupName, False)
      '---------------------------------------------------------------------------------------------------------------------------------------------------------

      ' APPLY SCREEN SECURITY SETTINGS AND SHORT-CIRCUIT OUT IF USER HAS NO ACCESS
      '---------------------------------------------------------------------------------------------------------------------------------------------------------
      If permissionName = PermissionType.AccessDenied Then
        AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", securityGroupName), "You do not have permission to access to this screen")
        ' Leaves before the Try, so no screen objects are created and the Finally's critical-error
        ' check does not run; reporting the refusal is left to AccessDenied.
        Exit Sub
      End If
      '---------------------------------------------------------------------------------------------------------------------------------------------------------

      Try

        ' CREATE CONTROL CLASS INSTANCES
        '-------------------------------------------------------------------------------------------------------------------------------------------------------
        If _fields Is Nothing Then _fields = New Fields(Me)
        '-------------------------------------------------------------------------------------
        If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
        '-------------------------------------------------------------------------------------
        If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
        '-------------------------------------------------------------------------------------
        If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
        '-------------------------------------------------------------------------------------
        If _controller Is Nothing Then _controller = New Controller(Me)
        '-------------------------------------------------------------------------------------
        If _view Is Nothing Then _view = New View(Me)
        '-------------------------------------------------------------------------------------------------------------------------------------------------------
        _customMethods.Initialise()

      Catch ex As ScreenDataException
        ' A failure while building the objects or in CustomMethods.Initialise is recorded as an
        ' abort, and the Finally then passes the screen to MainForm.ScreenCriticalError.
        SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception
        SetAbortAndClose(ex)

      Finally
        If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
      End Try

    End Sub

    ''' <summary>
    ''' Applies initial rights to the progress text box and the save button only; the cancel button
    ''' gets its permission values through BusinessLogic during Refresh.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()

      With [Fields]

        ' SET INITIAL ACCESS RIGHTS FOR SCREEN OBJECTS 
        '-------------------------------------------------------------------------------------------------------------------------------------------------------
        .ImportProgressTextBox.ControlPermissions.ApplyPermissionType()

        .MainSaveButton.ControlPermissions.ApplyPermissionType()

        '-------------------------------------------------------------------------------------------------------------------------------------------------------

      End With

    End Sub

    ''' <summary>
    ''' Order matters: Refresh runs while IsInitialised is still False, so it does the full
    ''' DataBinder reload and calls PostInitialise_Action, and only afterwards are the default
    ''' button, captions, initial values and IsInitialised=True set.
    ''' </summary>
    Public Overrides Sub ShowScreen()

      ' Events are suppressed while the cached record is cleared so the change is not handled as a
      ' user edit.
      WFSV.IsSuppressEvents = True                         ' - FLAG TO AVOID TRAPPING VALUE CHANGES AS OCCUR DURING DATA LOAD

      ' BIND ALL SCREEN DATA TO CONTROLS
      '-------------------------------------------------------------------------------------------------------------------------------------------------------
      SCREENDATA.CacheItem = Nothing
      '-------------------------------------------------------------------------------------------------------------------------------------------------------

      WFSV.IsSuppressEvents = False                        ' - FLAG TO AVOID TRAPPING VALUE CHANGES AS OCCUR DURING DATA LOAD

      ' APPLY / REAPPLY VARIOUS SCREEN SETTINGS SO THEY CAN CHANGE WITH SCREEN RELOADS
      '-------------------------------------------------------------------------------------------------------------------------------------------------------
      Refresh()
      ' Making the save button the AcceptButton means pressing Enter starts the import just like
      ' clicking it.
      DialogForm.AcceptButton = [Fields].MainSaveButton.ButtonControl
      ' The save button is relabelled because its action is the file import, not a record save.
      [Fields].MainSaveButton.Caption = "Select File"
      [Fields].MainCancelButton.Caption = "Close"
      '-------------------------------------------------------------------------------------------------------------------------------------------------------

      ' CONTROL VALUES AND SUBFORM REFRESH INDICATORS INITIALISED
      '-------------------------------------------------------------------------------------------------------------------------------------------------------
      DataBinder.SetControlInitialValues()
      '-------------------------------------------------------------------------------------------------------------------------------------------------------

      ' FLAG INITIALISATION COMPLETE
      '-------------------------------------------------------------------------------------------------------------------------------------------------------
      IsInitialised = True
      '-------------------------------------------------------------------------------------------------------------------------------------------------------

    End Sub

    ''' <summary>
    ''' Called by ShowScreen and by BusinessLogic after a successful import. Its order is: reload
    ''' data if needed, first-pass action, modal permissions, subtitle, state and save-button
    ''' permissions, focus, then the menu refresh.
    ''' </summary>
    Public Overrides Sub Refresh()

      Try

        ' LOAD AND POPULATE SCREEN INTO UI
        '-------------------------------------------------------------------------------------------------------------------------------------------------------
        If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then
          ' Reloads when the screen is not yet initialised, DataBinder is dirty, or SCREENDATA is
          ' not valid; for example, after a save clears IsInitialised this always reloads from
          ' SpawnParameters.
          _dataBinder.RefreshControls()
        End If
        '-------------------------------------------------------------------------------------------------------------------------------------------------------

        IsContentShowing = True

        ' IF THIS IS THE FIRST REFRESH AFTER INITIALISE() RUNS THEN CALL A BUSINESS LOGIC METHOD
        '-------------------------------------------------------------------------------------------------------------------------------------------------------
        If Not IsInitialised Then
          ' Runs only while IsInitialised is False, to clear the runtime lock on both buttons.
          _businessLogic.PostInitialise_Action()
        End If
        '-------------------------------------------------------------------------------------------------------------------------------------------------------

        ' APPLY PERMISSIONS BASED ON CONTROL CHANGED
        '-------------------------------------------------------------------------------------------------------------------------------------------------------
        _businessLogic.[Main_RefreshControlPermissions](RalnoRo.WinForms.Constants.UserInteractionType.None)
        '-------------------------------------------------------------------------------------------------------------------------------------------------------
        [Fields].HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle()

        ' REFRESH THE DIALOG STATUS
        '-------------------------------------------------------------------------------------------------------------------------------------------------------
        _businessLogic.RefreshState()
        '-------------------------------------------------------------------------------------------------------------------------------------------------------

        ' SET THE DEFAULT CONTROL TO FOCUS ON SCREEN LOAD AND ENSURE TAB ORDER IS CORRECT.
        '-------------------------------------------------------------------------------------------------------------------------------------------------------
        SelectInitialControl()
        '-------------------------------------------------------------------------------------------------------------------------------------------------------
        Dim isRefreshMenuCount As Boolean = APSV.IsRefreshMenuCount

        ' IF DATA HAS CHANGED THEN LET SOMETHING KNOW
        '-------------------------------------------------------------------------------------------------------------------------------------------------------
        If isRefreshMenuCount Then
          ' The main form's menu items are refreshed only when the shared APSV flag asks for it.
          MainForm.RefreshMenuItems()
        End If
        '-------------------------------------------------------------------------------------------------------------------------------------------------------

      Catch ex As ScreenDataException
        SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

      Catch ex As Exception
        SetAbortAndClose(ex)

      Finally
        ' Unlike the other handlers, the critical-error path here also requires IsNotValidation,
        ' so a recorded abort reaches ScreenCriticalError only when that base flag is True.
        If IsAbortAndClose AndAlso IsNotValidation Then MainForm.ScreenCriticalError(Me)
      End Try

    End Sub

    #End Region

    #Region "SCREEN OBJECT: GetScreenView, KeyDown"

    ''' <summary>
    ''' Needs the View that Initialise creates; after the AccessDenied early exit _view is still
    ''' Nothing.
    ''' </summary>
    Public Overrides Function GetScreenView() As LayoutPanel
      Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
      ' All key handling lives in BusinessLogic.KeyDown.
      _businessLogic.KeyDown(key)
    End Sub

    #End Region

    #Region "SCREEN OBJECT: SelectInitialControl"

    ''' <summary>
    ''' Uses the base InitialControl when one is set; otherwise it falls back to the first tab stop
    ''' in the dialog.
    ''' </summary>
    Public Overrides Sub SelectInitialControl()
      If InitialControl IsNot Nothing Then
        InitialControl.Focus()
        InitialControl.Select()
      Else
        SelectFirstControl()
      End If
    End Sub

    #End Region

    #Region "SCREEN OBJECT: SelectNextControl"

    ''' <summary>
    ''' Walks the tab order one control at a time, recursing past controls whose TabStop is False;
    ''' currentIndex counts the steps, so with the default limit of 50 the 51st call returns
    ''' Nothing. It also returns Nothing when the form's GetNextControl reaches the end of the
    ''' order, because that call does not wrap.
    ''' </summary>
    Friend Overloads Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
      currentIndex = currentIndex + 1
      If currentIndex > limit Then
        Return Nothing
      Else
        Dim candidateControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
        If candidateControl IsNot Nothing AndAlso candidateControl.TabStop = False Then
          Return GetNextControl(candidateControl, isForward, currentIndex, limit)
        Else
          Return candidateControl
        End If
      End If
    End Function

    Friend Overloads Sub SelectNextControl(currentControl As Control, isForward As Boolean)
      ' Unlike GetNextControl, this uses the WinForms SelectNextControl with wrap, so F7 and F8 in
      ' BusinessLogic.KeyDown cycle round the dialog and land only on tab stops, including those
      ' inside nested containers.
      Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    #End Region

    #Region "SCREEN OBJECT: SelectFirstControl"

    Friend Overloads Sub SelectFirstControl()

      ' Passing the form itself as the starting control selects the first tab stop in the whole
      ' dialog.
      Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
      ' If that first control is a NonMaskedTextBox, its text selection is reset.
      If TypeOf Screen.ActiveControl Is NonMaskedTextBox Then CType(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()

    End Sub

    #End Region

  End Class

  #End Region

End Namespace
