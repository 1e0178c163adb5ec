' Sets up the Asset Query editor screen. Initialise checks the user's permission for the "Asset
' Query" group, then builds the fields, custom methods, data binder, business logic, controller
' and view, and hands each one this configuration. ShowScreen clears the cached item, calls
' Refresh, and only then sets initial control values and marks the screen initialised. Refresh
' re-binds controls when needed, runs post-initialise custom logic on first show, then updates
' state, focus and the traffic light. Failures go to SetAbortAndClose and are reported to the main
' form as critical screen errors.
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers
Imports GALROREN.Common.Helpers

Namespace Asset_Query.Editor
    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration
#Region "Properties"
        ''' <summary>
        ''' These collaborators are created only when still Nothing, so a repeated Initialise reuses
        ''' the existing instances.
        ''' </summary>
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Private _customMethods As CustomMethods
        Public Property SpawnParameters As SpawnParameters
        ''' <summary>
        ''' Holds the result of PostInitialise, which Refresh inspects for a message on the first
        ''' show.
        ''' </summary>
        Friend Property CustomMethodResult As Common.Structures.ICustomMethodResult
        Friend Property IsCloseOnSave As Boolean = True
        Friend Property IsResetOnSave As Boolean = False
#End Region

        ''' <summary>
        ''' DialogForm is returned as Object, so member calls made through Screen, such as
        ''' ActiveControl and GetNextControl, are late-bound at runtime.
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

        Friend ReadOnly Property CustomMethods As CustomMethods
            Get
                Return _customMethods
            End Get
        End Property

        Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)
            Me.SpawnParameters = spawnParameters
            ' Resetting this to False makes the next Refresh treat the screen as newly shown, so
            ' it re-binds controls and runs PostInitialise again.
            IsInitialised = False
            ' Clears any abort state from an earlier run, so the Finally check below reflects only
            ' this initialisation.
            ClearAbortAndClose()
            DialogWidth = 570
            DialogHeight = 603
            ScreenName = "Asset_Query.Editor"
            ScreenTitle = "Asset Query"
            ' A permission type of 3 for this group calls AccessDenied and exits before any
            ' collaborator is built.
            If WFSV.CurrentUser.SecurityContext.GetPermissionType("Asset Query", False) = 3 Then
                AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Asset Query"),
                             "You do not have permission to access to this screen",
                             "Initialise")
                Exit Sub
            End If

            Try
                ' Construction order matters: the Controller constructor attaches handlers through
                ' Fields and BusinessLogic, so both must exist before it runs.
                If _fields Is Nothing Then _fields = New Fields(Me)
                If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)
                ' Runs after every collaborator exists, so custom initialisation can reach any of
                ' them through this configuration.
                _customMethods.Initialise()
            Catch ex As Common.Structures.ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                ' This runs after success or failure, but a critical error is raised only when an
                ' abort was recorded.
                If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try
        End Sub

        Public Overrides Sub ApplyInitialPermissions()
            With Fields
                .SearchTextBox.ControlPermissions.ApplyPermissionType()
                .SearchTextBox_Label.ControlPermissions.ApplyPermissionType()
                .AssetMatchTypeNameTextBox.ControlPermissions.ApplyPermissionType()
                .AssetMatchTypeNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .AssetSerialNoTextBox.ControlPermissions.ApplyPermissionType()
                .AssetSerialNoTextBox_Label.ControlPermissions.ApplyPermissionType()
                .AssetStatusNameTextBox.ControlPermissions.ApplyPermissionType()
                .AssetStatusNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .CompositeOwnerClientNameTextBox.ControlPermissions.ApplyPermissionType()
                .CompositeOwnerClientNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ConsignmentClientNameTextBox.ControlPermissions.ApplyPermissionType()
                .ConsignmentClientNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .DispatchOrderNoTextBox.ControlPermissions.ApplyPermissionType()
                .DispatchOrderNoTextBox_Label.ControlPermissions.ApplyPermissionType()
                .InStockHandlingUnitStockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
                .InStockHandlingUnitStockLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .InStockStockLocationFullNameTextBox.ControlPermissions.ApplyPermissionType()
                .InStockStockLocationFullNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .InStockStockLocationStockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
                .InStockStockLocationStockLocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .LocationNameTextBox.ControlPermissions.ApplyPermissionType()
                .LocationNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ModelGroupNameTextBox.ControlPermissions.ApplyPermissionType()
                .ModelGroupNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ReturnReasonNameTextBox.ControlPermissions.ApplyPermissionType()
                .ReturnReasonNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .SalesOrderNoTextBox.ControlPermissions.ApplyPermissionType()
                .SalesOrderNoTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ServiceContractFullNameTextBox.ControlPermissions.ApplyPermissionType()
                .ServiceContractFullNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .Main_EditSalesOrderLine_StockLayerStockLocationIDButton.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

        Public Overrides Sub ShowScreen()
            ' Events are suppressed while the cached item is cleared, so the change does not fire
            ' control handlers.
            WFSV.IsSuppressEvents = True
            SCREENDATA.CacheItem = Nothing
            WFSV.IsSuppressEvents = False
            Refresh()
            DataBinder.SetControlInitialValues()
            ' Set last, so the Refresh call above still sees False and performs the first-show
            ' steps.
            IsInitialised = True
        End Sub

        Public Overrides Sub Refresh()
            Try
                ' Controls are re-bound on the first show, when the binder reports changes, or
                ' when the screen data fails validation.
                If IsInitialised = False OrElse
                    _dataBinder.IsDirty OrElse
                    SCREENDATA.IsValid() = False Then _dataBinder.RefreshControls()
                IsContentShowing = True
                ' First show only: if PostInitialise returns a validation message, the user sees
                ' it and the screen closes, skipping the state refresh. Any other message is
                ' thrown and ends up in the abort handling below.
                If IsInitialised = False Then
                    CustomMethodResult = _customMethods.PostInitialise()
                    If CustomMethodResult.HasMessage Then
                        If CustomMethodResult.IsValidation Then
                            MessageBoxHelper.ShowOK(CustomMethodResult.Message, False)
                            ValidateAndClose()
                            Exit Sub
                        Else
                            Throw New Common.Structures.ScreenDataException(CustomMethodResult)
                        End If
                    End If
                End If
                ' State is refreshed before focusing the initial control and applying the traffic
                ' light.
                _businessLogic.RefreshState()
                SelectInitialControl()
                _businessLogic.ApplyTrafficLight()
                If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
            Catch ex As Common.Structures.ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                ' Validation-driven closes are not reported as critical errors; only other aborts
                ' are.
                If IsAbortAndClose AndAlso IsNotValidation Then MainForm.ScreenCriticalError(Me)
            End Try
        End Sub

        Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
            Return _view.CreateScreen()
        End Function

        Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

        Public Overrides Sub SelectInitialControl()
            ' Calls both Focus and Select on the initial control, and does nothing when no initial
            ' control is set.
            If Not InitialControl Is Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            End If
        End Sub

        ''' <summary>
        ''' Walks the tab order from currentControl and skips controls whose TabStop is False by
        ''' calling itself again. Each call increments currentIndex, so with the default limit of 50
        ''' the 51st step returns Nothing. If the form returns Nothing, that result is passed
        ''' straight back.
        ''' </summary>
        Friend Function GetNextControl(ByVal currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean,
            Optional ByVal currentIndex As Integer = 0, Optional ByVal limit As Integer = 50) As Control

            currentIndex += 1
            If currentIndex > limit Then Return Nothing
            Dim c As System.Windows.Forms.Control = Me.Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
            If c IsNot Nothing AndAlso c.TabStop = False Then
                Return GetNextControl(currentControl:=c, isForward:=isForward, currentIndex:=currentIndex, limit:=limit)
            Else
                Return c
            End If
        End Function

        Friend Sub SelectNextControl(ByVal currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean)
            ' Moves only to tab-stop controls, includes nested child controls, and wraps from the
            ' last control back to the first.
            Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward,
                                        tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

    End Class

    ''' <summary>
    ''' An immutable pair of flags, both set only through the constructor.
    ''' </summary>
    Public Structure State
        Public ReadOnly Property HasNoSalesOrderLineID As Boolean
        Public ReadOnly Property IsNotInStock As Boolean

        Public Sub New(HasNoSalesOrderLineID As Boolean, IsNotInStock As Boolean)
            Me.HasNoSalesOrderLineID = HasNoSalesOrderLineID
            Me.IsNotInStock = IsNotInStock
        End Sub

    End Structure

    ''' <summary>
    ''' Attaches the cancel-button click, stock-location button click and search-box Validated
    ''' handlers in its constructor. It keeps no reference to the configuration; the handlers stay
    ''' attached through the control events.
    ''' </summary>
    Public Class Controller
        Public Sub New(ByVal config As Configuration)
            With config
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.Main_EditSalesOrderLine_StockLayerStockLocationIDButton.Click, AddressOf .BusinessLogic.MAIN_EDITSALESORDERLINE_STOCKLAYERSTOCKLOCATIONIDBUTTON_Click
                AddHandler .Fields.SearchTextBox.Validated, AddressOf .BusinessLogic.SearchTextBox_Validated
            End With
        End Sub
    End Class
End Namespace
