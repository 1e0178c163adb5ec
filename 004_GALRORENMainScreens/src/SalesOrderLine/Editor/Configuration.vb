' Sets up and runs the consignment asset editor dialog. Initialise checks the user's permission,
' then builds the Fields, DataBinder, BusinessLogic, Controller and View objects and keeps them
' for the screen's life. ShowScreen clears cached combo items, runs Refresh, makes the save button
' the form's accept button and records initial control values. Refresh loads data into controls
' only when needed, then reapplies permissions, button state and focus. Exceptions in Initialise
' or Refresh set an abort-and-close state that the main form reports as a critical error. The
' other methods forward key presses and move focus through the tab order.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports GALROREN.Main.Controls
Imports GALROREN.Main.Restriction
Imports GALROREN.Main.Screens.InventorySearch.Configuration
Imports System.ComponentModel

Namespace SalesOrderLine.Editor

    Public Class Configuration : Inherits RalnoRo.WinForms.Base.Configuration
#Region "Initialisation"
        ' Procedure:
        ' - Initialise()
        ' - ApplyInitialPermissions()
        Private _view As View
        ''' <summary>
        ''' Created once in Initialise and used by Refresh, ShowScreen and the Controller, so the
        ''' other members need Initialise to have run first.
        ''' </summary>
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller

        Property SpawnParameters As SpawnParameters
        Friend Property IsCloseOnSave As Boolean = True
        Friend Property IsResetOnSave As Boolean = False

        ''' <summary>
        ''' Returns DialogForm typed as Object, so calls made through it such as ActiveControl,
        ''' GetNextControl and SelectNextControl are late-bound.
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
        Friend ReadOnly Property Fields As Fields
            Get
                Return _fields
            End Get
        End Property

        ''' <summary>
        ''' True only when the focused control's Name is exactly "CancelButton".
        ''' </summary>
        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property

        Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

            Me.SpawnParameters = spawnParameters

            ' Cleared at the start so that the first Refresh after a new Initialise always reloads
            ' the controls.
            IsInitialised = False

            ClearAbortAndClose()

            DialogWidth = 520
            DialogHeight = 429

            ScreenName = "SalesOrderLine.Editor"
            ScreenTitle = "Consignment Asset"

            ' Check security permissions for the current user
            If WFSV.CurrentUser.SecurityContext.GetPermissionType("Consignment Asset Add", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
                ' Abort Initialisation
                AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Consignment Asset Add"), "You do not have permission to access to this screen", "Initialise")
                ' Leaves before the Try block, so the Finally that reports critical errors does
                ' not run on this path.
                Exit Sub
            End If

            Try

                ' Note cannot show message boxes here

                If _fields Is Nothing Then
                    ' Each object is created only while its field is still Nothing, so a repeated
                    ' Initialise reuses the existing set and the Controller does not attach its
                    ' event handlers a second time.
                    _fields = New Fields(Me)
                End If

                If _dataBinder Is Nothing Then
                    _dataBinder = New DataBinder(Me)
                End If

                If _businessLogic Is Nothing Then
                    _businessLogic = New BusinessLogic(Me)
                End If

                If _controller Is Nothing Then
                    ' The Controller constructor reads config.Fields and config.BusinessLogic to
                    ' attach handlers, so it must come after both of them.
                    _controller = New Controller(Me)
                End If

                If _view Is Nothing Then
                    _view = New View(Me)
                End If

            Catch e As ScreenDataException
                ' ScreenDataException supplies its own parameter text and user message; any other
                ' exception is passed on as it is.
                SetAbortAndClose(e, e.Message, e.ParameterText, e.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                ' Any abort set in the Try, whatever its cause, is reported to the main form here.
                If IsAbortAndClose Then
                    My.Forms.MainForm.ScreenCriticalError(Me)
                End If
            End Try

        End Sub

        Public Overrides Sub ApplyInitialPermissions()
            ' Every editable field and its label gets its permission type applied through the
            ' BaseControl cast; the save button is the only control here without a label.
            With Fields

                CType(.AssetSerialNoTextBox, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()

                CType(.AssetSerialNoTextBox_Label, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()

                CType(.ClientPalletRefTextBox, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()

                CType(.ClientPalletRefTextBox_Label, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()

                CType(.OriginalAssetTypeIDComboBox, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()

                CType(.OriginalAssetTypeIDComboBox_Label, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()

                CType(.OriginalManufactureYearComboBox, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()

                CType(.OriginalManufactureYearComboBox_Label, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()

                CType(.SuggestedOwnerClientIDComboBox, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()

                CType(.SuggestedOwnerClientIDComboBox_Label, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()

                CType(.OriginalAssetModelIDComboBox, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()

                CType(.OriginalAssetModelIDComboBox_Label, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()

                CType(.OriginalManufacturerIDComboBox, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()

                CType(.OriginalManufacturerIDComboBox_Label, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()

                CType(.OriginalServiceContractIDComboBox, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()

                CType(.OriginalServiceContractIDComboBox_Label, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()

                CType(.MainSaveButton, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()

            End With

        End Sub

#End Region

#Region "Show"

        Public Overrides Sub ShowScreen()

            ' The suppress flag is raised only while the cached combo items are cleared and is
            ' lowered again before Refresh, so Refresh runs with events active.
            WFSV.IsSuppressEvents = True
            SCREENDATA.CacheItem = Nothing
            SCREENDATA.OriginalAssetTypeIDComboBox_CACHEITEM = Nothing
            SCREENDATA.OriginalManufactureYearComboBox_CACHEITEM = Nothing
            SCREENDATA.SuggestedOwnerClientIDComboBox_CACHEITEM = Nothing
            SCREENDATA.OriginalAssetModelIDComboBox_CACHEITEM = Nothing
            SCREENDATA.OriginalManufacturerIDComboBox_CACHEITEM = Nothing
            SCREENDATA.OriginalServiceContractIDComboBox_CACHEITEM = Nothing
            WFSV.IsSuppressEvents = False
            Refresh()
            ' Setting AcceptButton to the save button's inner control makes Enter on the form
            ' click save.
            CType(DialogForm, System.Windows.Forms.Form).AcceptButton = Fields.MainSaveButton.ButtonControl

            ' Set Form control's initial value (does not include Grids)
            DataBinder.SetControlInitialValues()

            ' Initialisation Complete
            IsInitialised = True

        End Sub

        ''' <summary>
        ''' Called first from ShowScreen while IsInitialised is still False.
        ''' </summary>
        Public Overrides Sub Refresh()
            Try
                ' Set Form control's values (does not include Grids)
                If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then
                    _dataBinder.RefreshControls()
                End If

                IsContentShowing = True

                _businessLogic.Main_RefreshControlPermissions(UserInteractionType.Load, Nothing)

                ' Enable disable Buttons
                _businessLogic.RefreshState()

                SelectInitialControl()

                If APSV.IsRefreshMenuCount Then
                    My.Forms.MainForm.RefreshMenuItems()
                End If

            Catch e As ScreenDataException
                SetAbortAndClose(e, e.Message, e.ParameterText, e.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                ' Unlike Initialise, an abort here is reported only when IsNotValidation is also
                ' True.
                If IsAbortAndClose AndAlso IsNotValidation Then
                    My.Forms.MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub

#End Region

#Region "GetScreenView"

        Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel

            ' Needs _view from Initialise; before that, _view is Nothing.
            Return _view.CreateScreen()

        End Function

#End Region

#Region "KeyDown"

        Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

#End Region

#Region "  Set First Control Focus  "

        ''' <summary>
        ''' Focus and Select are both called on InitialControl; without an InitialControl the first
        ''' tab stop on the form is used.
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

#Region "  Move Functionality  "

        ''' <summary>
        ''' Steps through the tab order and skips controls whose TabStop is False. Each call raises
        ''' currentIndex before checking it, so with the defaults at most 50 controls are looked at
        ''' before Nothing is returned. Nothing also comes back when the form has no further control
        ''' in that direction.
        ''' </summary>
        Friend Function GetNextControl(ByVal currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = 0, Optional limit As Integer = 50) As System.Windows.Forms.Control
            'Point here is to recurse throught the next control in the tab order until we get one that has a TabStop = True
            'Guard against Infinite loops when control.Enabled=False with a max limit

            currentIndex += 1
            If currentIndex > limit Then
                Return Nothing
            End If

            Dim ctl As System.Windows.Forms.Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
            If ctl IsNot Nothing AndAlso ctl.TabStop = False Then
                Return GetNextControl(ctl, isForward, currentIndex, limit)
            Else
                Return ctl
            End If

        End Function

        Friend Sub SelectNextControl(ByVal currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean)
            'http://msdn.microsoft.com/en-us/library/system.windows.forms.containercontrol.selectnextcontrol.aspx
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        Friend Sub SelectFirstControl()
            ' Passing the form itself as the starting control makes the search begin at the start
            ' of the tab order and wrap if needed.
            Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

            ' Only a NonMaskedTextBox gets ResetSelection after being focused; other control types
            ' keep their default selection.
            If TypeOf (Screen.ActiveControl) Is NonMaskedTextBox Then
                CType(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
            End If
        End Sub

#End Region

    End Class

End Namespace
