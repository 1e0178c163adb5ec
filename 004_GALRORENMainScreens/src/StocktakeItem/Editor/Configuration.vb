' Sets up and runs the stocktake item editor dialog. Initialise checks the Stocktake permission,
' then builds Fields, CustomMethods, DataBinder, BusinessLogic, Controller and View, passing each
' this configuration, which they share as their common hub. ShowScreen clears the cached record
' and calls Refresh, which rebinds controls only on first load, when dirty or when the screen data
' is invalid. Exceptions in the lifecycle methods go to SetAbortAndClose, and MainForm is then
' told of a critical error.
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Namespace StocktakeItem.Editor
    Public Class Configuration : Inherits RalnoRo.WinForms.Base.Configuration

        'Dynamic etc
        Private _view As View
        ''' <summary>
        ''' Like _view above, these collaborators are built at most once, because each creation in
        ''' Initialise is guarded by a Nothing check, so a later Initialise reuses the same
        ''' instances.
        ''' </summary>
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Private _customMethods As CustomMethods

        'Spawn Parameters
        Public Property SpawnParameters As SpawnParameters

        'CustomMethodResult
        Friend Property CustomMethodResult As ICustomMethodResult

        'Save Variables
        Friend Property IsCloseOnSave As Boolean = False
        Friend Property IsResetOnSave As Boolean = True

        ''' <summary>
        ''' The dialog form is returned as Object, so calls made through Screen, such as
        ''' ActiveControl, GetNextControl and SelectNextControl, are late bound.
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

        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                ' The check compares by control name only, so renaming the cancel control changes
                ' this result.
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property

        Friend ReadOnly Property CustomMethods As CustomMethods
            Get
                Return _customMethods
            End Get
        End Property

        ''' <summary>
        ''' SpawnParameters is stored first because DataBinder reads the stocktake and location
        ''' values from it on first load. Setting IsInitialised to False makes the next Refresh
        ''' rebind every control.
        ''' </summary>
        Public Overrides Sub Initialise(parameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
            SpawnParameters = parameters
            IsInitialised = False
            ClearAbortAndClose()

            DialogWidth = 570
            DialogHeight = 284

            ScreenName = "StocktakeItem.Editor"
            ScreenTitle = "Add Stock Item"


            ' The permission check runs before the Try, so an access-denied return skips the
            ' Finally block and builds no collaborators.
            If WFSV.CurrentUser.SecurityContext.GetPermissionType("Stocktake", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
                AccessDenied(String.Format("User has Access Denied permission for {0} Security Group",
                                           "Stocktake"), "You do not have permission to access to this screen")
                Return
            End If


            Try

                ' Order matters here. Controller's constructor attaches handlers from Fields
                ' controls to BusinessLogic methods, so both must exist before it.
                ' CustomMethods.Initialise runs last, once every collaborator is set.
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

                _customMethods.Initialise()


            Catch ex As ScreenDataException
                ' ScreenDataException carries its own parameter text and user message, which are
                ' passed on. Any other exception aborts with the exception alone.
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try

        End Sub

        ''' <summary>
        ''' Each bound text box and its label get their permission type applied, along with the save
        ''' button. A new field added to the screen needs its own line here to be
        ''' permission-controlled.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()
            Dim f As Fields = Fields
            f.ParentHandlingUnitStockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
            f.ParentHandlingUnitStockLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            f.StockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
            f.StockLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            f.StocktakeItemStatusNameTextBox.ControlPermissions.ApplyPermissionType()
            f.StocktakeItemStatusNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            f.StockLocationStockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
            f.StockLocationStockLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            f.MainSaveButton.ControlPermissions.ApplyPermissionType()
        End Sub


        Public Overrides Sub ShowScreen()

            ' The cache is cleared while events are suppressed, so that clearing it does not fire
            ' screen handlers.
            WFSV.IsSuppressEvents = True
            SCREENDATA.CacheItem = Nothing
            WFSV.IsSuppressEvents = False

            ' IsInitialised is still False at this point, so this Refresh runs RefreshControls in
            ' first-load mode. Only after that is IsInitialised set True at the end. AcceptButton
            ' makes Enter click the save button.
            Refresh()
            DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl

            DataBinder.SetControlInitialValues()

            ' This returns IsCloseOnSave to False on every showing, so a close-after-save choice
            ' lasts for one showing only.
            IsCloseOnSave = False

            IsInitialised = True

        End Sub

        Public Overrides Sub ScreenClosed()
            Try

                ' Any user message from the custom close logic is shown before the screen finishes
                ' closing.
                CustomMethodResult = _customMethods.ScreenClosed()
                If CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(CustomMethodResult.UserMessage)

            Catch ex As ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try
        End Sub

        Public Overrides Sub Refresh()

            Try

                ' Example: after the first show, IsInitialised is True, IsDirty is False and
                ' SCREENDATA is valid. A Refresh then keeps the current control values and only
                ' reapplies permissions, state, focus and the traffic light.
                If IsInitialised = False _
                    OrElse DataBinder.IsDirty _
                    OrElse Not SCREENDATA.IsValid Then _
                    DataBinder.RefreshControls()

                IsContentShowing = True
                ' Permissions are refreshed as a Load interaction before the state and the focus,
                ' so SelectInitialControl acts on the controls' updated availability.
                _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Load, Nothing)

                _businessLogic.RefreshState()
                SelectInitialControl()
                _businessLogic.ApplyTrafficLight()

                If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

            Catch ex As ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                ' Unlike the other handlers, this one reports a critical error only when the abort
                ' is not a validation failure. A validation abort leaves the screen open.
                If IsAbortAndClose AndAlso IsNotValidation Then MainForm.ScreenCriticalError(Me)
            End Try

        End Sub

        Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
            Return _view.CreateScreen()
        End Function


        Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
            BusinessLogic.KeyDown(key)
        End Sub

        ''' <summary>
        ''' An explicitly set InitialControl takes precedence. Otherwise focus goes to the first
        ''' tab-stop control.
        ''' </summary>
        Public Overrides Sub SelectInitialControl()
            If Not InitialControl Is Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            Else
                SelectFirstControl()
            End If
        End Sub

        ''' <summary>
        ''' The method skips controls whose TabStop is False by recursing from each skipped control.
        ''' currentIndex counts the steps: the first call makes it 1. With the default limit of 50,
        ''' a 51st consecutive step returns Nothing instead of recursing further. It also returns
        ''' Nothing when the form has no next control in that direction.
        ''' </summary>
        Friend Function GetNextControl(currentControl As Control,
                                     isForward As Boolean,
                                     Optional currentIndex As Integer = 0,
                                     Optional limit As Integer = 50) As Windows.Forms.Control

            currentIndex += 1
            If currentIndex > limit Then Return Nothing

            Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
            If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then
                Return GetNextControl(nextControl, isForward, currentIndex, limit)
            Else
                Return nextControl
            End If
        End Function

        Friend Sub SelectNextControl(currentControl As Control,
                                     isForward As Boolean)

            ' This lets WinForms move focus through tab-stop controls only, including nested
            ' containers, and wrap at the ends, so unlike GetNextControl it does not stop at the
            ' last control.
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)

        End Sub

        Friend Sub SelectFirstControl()
            ' Starting from the form itself selects its first tab-stop control. A NonMaskedTextBox
            ' that receives focus then has its selection reset.
            Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
            If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
                CType(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
            End If

        End Sub
    End Class
End Namespace
