' Runs the editor screen for a client price batch update, where a from date and an increment
' amount or percent are applied for a given asset type, client and invoice line type. Initialise
' checks the user's permission first. It then creates the shared Fields object and the
' CustomMethods, DataBinder, BusinessLogic, Controller and View helpers, and each helper receives
' this configuration so they can reach one another through it. ShowScreen clears the cached item,
' calls Refresh to load controls, apply permissions, refresh state and set focus, then records
' initial values and marks the screen initialised. Failures in Initialise or Refresh become an
' abort-and-close state that is reported to the main form.
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Settings
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Namespace ClientPriceItem.Editor

    ''' <summary>
    ''' Object that holds the configuration of a screen
    ''' </summary>
    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

#Region "Class-level Declarations"

        ''' <summary>
        ''' Helper objects are created once in Initialise and reused on later calls, and each one
        ''' receives this configuration in its constructor.
        ''' </summary>
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Private _customMethods As CustomMethods
        ''' <summary>
        ''' These are the parameters supplied when the screen was opened; DataBinder takes a new
        ''' record's asset type, client and invoice line type IDs from them.
        ''' </summary>
        Private _SpawnParameters As SpawnParameters
        Private _CustomMethodResult As ICustomMethodResult
        Private _IsCloseOnSave As Boolean
        Private _IsResetOnSave As Boolean

#End Region

        ''' <summary>
        ''' A save defaults to closing the screen rather than resetting it.
        ''' </summary>
        Public Sub New()
            IsCloseOnSave = True
            IsResetOnSave = False
        End Sub

#Region "Properties"

        Public Property SpawnParameters As SpawnParameters
            Get
                Return _SpawnParameters
            End Get
            Set(value As SpawnParameters)
                _SpawnParameters = value
            End Set
        End Property

        Friend Property CustomMethodResult As ICustomMethodResult
            Get
                Return _CustomMethodResult
            End Get
            Set(value As ICustomMethodResult)
                _CustomMethodResult = value
            End Set
        End Property

        Friend Property IsCloseOnSave As Boolean
            Get
                Return _IsCloseOnSave
            End Get
            Set(value As Boolean)
                _IsCloseOnSave = value
            End Set
        End Property

        Friend Property IsResetOnSave As Boolean
            Get
                Return _IsResetOnSave
            End Get
            Set(value As Boolean)
                _IsResetOnSave = value
            End Set
        End Property

        ''' <summary>
        ''' The screen is returned as Object, so ActiveControl, GetNextControl and SelectNextControl
        ''' are resolved late, at run time, against the dialog form.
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
        ''' Shared fields - these fields can be references using BaseScreen.Fields.{FieldName}
        ''' from within any part of the screen
        ''' </summary>
        Friend Shadows ReadOnly Property Fields As Fields
            Get
                ' _fields is assigned in Initialise the first time it runs past the permission
                ' check, so reading this property earlier yields Nothing.
                Return _fields
            End Get
        End Property

        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                ' Matches by the active control's Name against the literal text CancelButton.
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property


        ''' <summary>
        ''' Shared Property that returns the configured CustomMethods
        ''' </summary>
        Friend ReadOnly Property CustomMethods As CustomMethods
            Get
                Return _customMethods
            End Get
        End Property

#End Region

#Region "Screen Implementations"

        ''' <summary>
        ''' Initialise this screen configuration object
        ''' </summary>
        ''' <remarks></remarks>
        Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

            ' Stored before the permission check, so the parameters are kept even when that check
            ' returns early.
            Me.SpawnParameters = spawnParameters

            ' Reset so the next Refresh reloads the controls and DataBinder applies new-record
            ' defaults; ShowScreen sets it back to True once loading has finished.
            IsInitialised = False

            ' Clears any abort state left from an earlier run, so the Finally block below reacts
            ' only to failures raised in this call.
            ClearAbortAndClose()

            DialogWidth = 420
            DialogHeight = 371

            ScreenName = "ClientPriceItem.Editor"
            ScreenTitle = "Client Price Batch Update"

            'Do general security access permission check. 
            'One can also call _businessLogic.IsUserAllowedToSeeScreen
            'if that particular check is more appropriate for this screen.
            If (WFSV.CurrentUser.SecurityContext _
                .GetPermissionType("Client Price Batch Update", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied) Then

                ' AccessDenied receives a log message, a user message and this method's name.
                ' Returning here skips creating the helpers, so on a first call Fields and the
                ' rest stay Nothing.
                AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Client Price Batch Update"), "You do not have permission to access to this screen", System.Reflection.MethodBase.GetCurrentMethod.Name)
                Return

            End If

            ' Helpers are created only when missing, so calling Initialise again reuses the same
            ' instances, and the Controller's event handlers are not attached a second time.
            Try
                'Create a New Fields object if not yet created
                If _fields Is Nothing Then _fields = New Fields(Me)

                If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                ' Controller must be created after Fields and BusinessLogic, because its
                ' constructor attaches BusinessLogic handlers to controls held in Fields.
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)

                _customMethods.Initialise()

            Catch ex As GALROREN.Common.Structures.ScreenDataException
                ' A ScreenDataException passes on its parameter text and user-facing message; any
                ' other exception is recorded with the exception alone.
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
            Finally
                ' Runs whether or not an exception was caught, so an abort flag set while the
                ' helpers were being built always reaches the main form.
                If IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try

        End Sub

        ''' <summary>
        ''' Applies the permission type to each input control, its label and the save button. The
        ''' cancel button is not in this list, and the method needs Fields to exist.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()
            With Fields
                .FromDateDatePicker.ControlPermissions.ApplyPermissionType()
                .FromDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
                .IncrementAmountTextBox.ControlPermissions.ApplyPermissionType()
                .IncrementAmountTextBox_Label.ControlPermissions.ApplyPermissionType()
                .IncrementPercentTextBox.ControlPermissions.ApplyPermissionType()
                .IncrementPercentTextBox_Label.ControlPermissions.ApplyPermissionType()
                .AssetTypeNameTextBox.ControlPermissions.ApplyPermissionType()
                .AssetTypeNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ClientNameTextBox.ControlPermissions.ApplyPermissionType()
                .ClientNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .InvoiceLineTypeNameTextBox.ControlPermissions.ApplyPermissionType()
                .InvoiceLineTypeNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()

            End With
        End Sub

        Public Overrides Sub ShowScreen()

            ' The cached item is cleared while events are suppressed, so no handler reacts to the
            ' change.
            WFSV.IsSuppressEvents = True
            SCREENDATA.CacheItem = Nothing
            WFSV.IsSuppressEvents = False

            ''build the controls and assign data
            Refresh()

            ' Pressing Enter in the dialog triggers the save button.
            DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl

            ' Called after Refresh has filled the controls, so the from date's initial value is
            ' the loaded or defaulted date.
            _dataBinder.SetControlInitialValues()

            ' Set last, so the Refresh above counted as the first load and DataBinder used the
            ' spawn parameters for its defaults.
            IsInitialised = True

        End Sub

        Public Overrides Sub Refresh()

            Try
                'Load and/or refresh the screen from the database
                If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then
                    _dataBinder.RefreshControls()
                End If

                IsContentShowing = True
                'Set button access levels
                _businessLogic.Main_RefreshControlPermissions(UserInteractionType.Screen, Nothing)

                _businessLogic.RefreshState()

                SelectInitialControl()

                ' Menu counts are refreshed only when the application setting asks for it.
                If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

            Catch ex As GALROREN.Common.Structures.ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
            Finally
                ' Unlike Initialise, this reports to the main form only when IsNotValidation is
                ' also true.
                If IsAbortAndClose AndAlso IsNotValidation Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try

        End Sub

        Public Overloads Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel

            ' Builds the layout through the View created in Initialise.
            Return _view.CreateScreen()

        End Function

        Public Overrides Sub KeyDown(key As KeyEventArgs)
            ' Key handling is passed on to BusinessLogic.
            _businessLogic.KeyDown(key)
        End Sub

        Public Overrides Sub SelectInitialControl()
            ' Uses the configured InitialControl when there is one; otherwise it falls back to the
            ' first tab stop on the form.
            If InitialControl IsNot Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            Else
                SelectFirstControl()
            End If
        End Sub

#End Region

#Region "Common Functionality"

        ''' <summary>
        ''' Walks the form's control order in the chosen direction and skips any control whose
        ''' TabStop is False by recursing from it. currentIndex counts the steps and limit caps
        ''' them. With the defaults, the first call is step 1 and the walk returns Nothing at step
        ''' 51, which ends the search when no tab stop is found. It also returns Nothing when the
        ''' form reports no further control.
        ''' </summary>
        Friend Shadows Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control

            currentIndex += 1

            If currentIndex > limit Then
                Return Nothing
            Else
                Dim ctl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)

                If ctl IsNot Nothing AndAlso Not ctl.TabStop Then
                    Return GetNextControl(ctl, isForward, currentIndex, limit)
                Else
                    Return ctl
                End If

            End If

        End Function

        Friend Shadows Sub SelectNextControl(currentControl As Control, isForward As Boolean)

            ' Moves focus among tab stops only, including nested children, and wraps around at the
            ' end of the order.
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)

        End Sub

        Friend Sub SelectFirstControl()

            ' Starting from the form itself selects the first tab stop; if that control is a
            ' NonMaskedTextBox, its text selection is reset.
            Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

            If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then

                DirectCast(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()

            End If

        End Sub

#End Region

    End Class

End Namespace
