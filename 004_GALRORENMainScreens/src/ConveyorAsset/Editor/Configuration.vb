' Holds the state of the conveyor asset editor dialog and creates its Fields, DataBinder,
' BusinessLogic, Controller and View, each given this object so they reach one another through it.
' Initialise must run first: it sets size and title, refuses entry without access to the API Calls
' group, then builds the parts. ShowScreen clears the cached data, calls Refresh to rebind
' controls from the spawn parameters, and marks the screen initialised. Errors in these steps go
' through SetAbortAndClose and are reported by MainForm.
Namespace ConveyorAsset.Editor

    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

#Region "Constructor"
        Public Sub New()
            IsCloseOnSave = True
            IsResetOnSave = False
        End Sub

#End Region
#Region "Instances of the Screen Configurations Classes"

        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller

#End Region
#Region "Shared Public Properties Available to other Configs"

        Public Property SpawnParameters As SpawnParameters

        Friend Property IsCloseOnSave As Boolean

        Friend Property IsResetOnSave As Boolean

#End Region
#Region "Instances of the Screen Configurations Classes"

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
                ' The base class holds _fields under a general type. DirectCast gives this
                ' screen's Fields view of it, and returns Nothing until Initialise has created it.
                Return DirectCast(_fields, Fields)
            End Get
        End Property

        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                ' Screen is typed Object, so ActiveControl and Name are resolved at run time, and
                ' the name must match the control's Name exactly.
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property
#End Region

#Region "Override Methods"

        ' *** Customisation Required for Each Screen to Customise the Sizing
        Public Overrides Sub Initialise(ByVal screenParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

            ' This cast sits before the Try block, so a parameter object of another type raises
            ' its error to the caller instead of going through SetAbortAndClose.
            Me.SpawnParameters = CType(screenParameters, SpawnParameters)

            IsInitialised = False

            ClearAbortAndClose()

            DialogWidth = 620
            DialogHeight = 487

            ScreenName = "ConveyorAsset.Editor"
            ScreenTitle = "Re-Sort API Call Details"

            ' On Access Denied the method returns before any part is built, so on a first call
            ' Fields, DataBinder and the rest remain Nothing.
            If (RalnoRo.WinForms.Settings.WFSV.CurrentUser.SecurityContext.GetPermissionType("API Calls") = RalnoRo.WinForms.Security.PermissionType.AccessDenied) Then
                AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "API Calls"),
                             "You do not have permission to access to this screen",
                             "Initialise")
                Exit Sub
            End If


            Try
                If _fields Is Nothing Then _fields = New Fields(Me)

                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)

                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)

                ' Controller's constructor attaches the cancel button's Click to
                ' BusinessLogic.CancelButton_Click, so Fields and BusinessLogic must be created
                ' before it. The Is Nothing checks let a repeated Initialise reuse parts already
                ' built.
                If _controller Is Nothing Then _controller = New Controller(Me)

                If _view Is Nothing Then _view = New View(Me)

            Catch ex As GALROREN.Common.Structures.ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                If IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try

        End Sub

        Public Overrides Sub ApplyInitialPermissions()

            With Fields
                .ErrorMessageTextBox.ControlPermissions.ApplyPermissionType()
                .ErrorMessageTextBox_Label.ControlPermissions.ApplyPermissionType()
                .WarningMessageTextBox.ControlPermissions.ApplyPermissionType()
                .WarningMessageTextBox_Label.ControlPermissions.ApplyPermissionType()
            End With


        End Sub

        Public Overrides Sub ShowScreen()

            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True

            ' Clearing the cached data while events are suppressed keeps change handlers from
            ' reacting to the reset.
            SCREENDATA.CacheItem = Nothing

            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False

            Refresh()

            DataBinder.SetControlInitialValues()

            IsInitialised = True

        End Sub

        ' Refreshes the Screen or Just Rebinds the Data when it is not yet initialised, dirty or invalid
        ' This Method is Overridden so any Screen global objects can be refreshed correctly

        Public Overrides Sub Refresh()

            Try

                ' OrElse stops at the first true test, so while the screen is not initialised
                ' neither IsDirty nor SCREENDATA.IsValid is evaluated.
                If (Not IsInitialised) OrElse _dataBinder.IsDirty OrElse (Not SCREENDATA.IsValid()) Then
                    _dataBinder.RefreshControls()
                End If

                ' Shows the Content of the Screen
                IsContentShowing = True

                Me.SelectInitialControl()

                If GALROREN.Common.Helpers.APSV.IsRefreshMenuCount Then
                    MainForm.RefreshMenuItems()
                End If

            Catch ex As GALROREN.Common.Structures.ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally
                If IsAbortAndClose AndAlso IsNotValidation Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try

        End Sub

        Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
            Return _view.CreateScreen()
        End Function

        Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)

            _businessLogic.KeyDown(key)

        End Sub

        Public Overrides Sub SelectInitialControl()

            If InitialControl IsNot Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            End If

        End Sub
#End Region

#Region "Helper Functions"

        ''' <summary>
        ''' Walks the tab order from currentControl, recursing past controls whose TabStop is False.
        ''' The index starts at 0 and is raised before each check, so with the default limit at most
        ''' 50 lookups run before Nothing is returned. For example, if the next two controls have
        ''' TabStop False and the third is True, the calls run with index 1, 2 and 3 and return the
        ''' third. Nothing is also returned when the screen reports no next control.
        ''' </summary>
        Friend Function GetNextControl(ByVal currentControl As Control, ByVal isForward As Boolean, Optional ByVal currentIndex As Integer = Nothing, Optional ByVal limit As Integer = 50) As Control

            currentIndex += 1

            If currentIndex > limit Then
                GetNextControl = Nothing
            Else
                Dim nextCtl As Control = Screen.GetNextControl(currentControl, isForward)

                If nextCtl IsNot Nothing AndAlso nextCtl.TabStop = False Then
                    GetNextControl = GetNextControl(nextCtl, isForward, currentIndex, limit)
                Else
                    GetNextControl = nextCtl
                End If
            End If

        End Function

        Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)

            ' The three True arguments restrict the search to tab-stop controls, include nested
            ' children, and wrap around at the end of the order.
            Screen.SelectNextControl(currentControl, isForward, True, True, True)

        End Sub
#End Region

    End Class
End Namespace
