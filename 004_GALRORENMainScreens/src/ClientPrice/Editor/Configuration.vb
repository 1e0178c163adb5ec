Imports GALROREN.Common
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Settings

Namespace ClientPrice.Editor
Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

#Region "REQUIRED PROPERTIES"

    'Private variables used to retrieve the configuration class for the screen.
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods

    'The dialog form that hosts the screen
    Friend ReadOnly Property Screen As Object
        Get
            ' Returned as Object, so every member used through Screen is bound late and not
            ' checked at compile time.
            Return DialogForm
        End Get
    End Property

    Friend ReadOnly Property BusinessLogic As BusinessLogic
        Get
            ' Nothing until Initialise has run, as are DataBinder and CustomMethods.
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
            ' Nothing until Initialise has created the Fields instance.
            Return CType(_fields, Fields)
        End Get
    End Property

    'Determines if the cancel button is the active control on the screen
    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            ' Matches by control name, so renaming the cancel button control makes this always
            ' False. Screen is typed Object, so ActiveControl is resolved at run time.
            Return Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property

    Friend ReadOnly Property CustomMethods As CustomMethods
        Get
            Return _customMethods
        End Get
    End Property

#End Region

#Region "CUSTOM PROPERTIES"


    'This property stores the parameters that the screen was spawned with
    Private _SpawnParameters As SpawnParameters
    Property SpawnParameters As SpawnParameters
        Get
            Return _SpawnParameters
        End Get
        Set(value As SpawnParameters)
            _SpawnParameters = value
        End Set
    End Property

    'This property is used to store the custom method results.
    Private _CustomMethodResult As ICustomMethodResult
    Friend Property CustomMethodResult As ICustomMethodResult
        Get
            Return _CustomMethodResult
        End Get
        Set(value As ICustomMethodResult)
            _CustomMethodResult = value
        End Set
    End Property

    'This property is used to proper retrieve and set the variable that detmins if the screen is to be close after saving
    Private _IsCloseOnSave As Boolean = False
    ''' <summary>
    ''' ShowScreen sets this back to False on every show, whatever it held before.
    ''' </summary>
    Friend Property IsCloseOnSave() As Boolean
        Get
            Return _IsCloseOnSave
        End Get
        Set(value As Boolean)
            _IsCloseOnSave = value
        End Set
    End Property

    'This property is used to proper retrieve and set the variable that determins if the screen is to be reset after saving
    Private _IsResetOnSave As Boolean = True
    ''' <summary>
    ''' Defaults to True, while IsCloseOnSave defaults to False.
    ''' </summary>
    Friend Property IsResetOnSave As Boolean
        Get
            Return _IsResetOnSave
        End Get
        Set(value As Boolean)
            _IsResetOnSave = value
        End Set
    End Property

#End Region

#Region "REQUIRED METHODS"

#Region "INITIALISE"

    'Initialises the screen
    Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

        'This is a key step in the initialisation process.  The parameters
        'that are provided for the screen need to be interpreted into
        'variables that the screen can use for filtering the data that is
        'presented on the screen.
        Me.SpawnParameters = spawnParameters

        'Execute the required steps to ensure the object data is obtained.
        IsInitialised = False
        ' Clears any abort state left from an earlier run, so the check in the Finally block below
        ' reflects only this initialisation.
        ClearAbortAndClose()

        'Sets the Dialog Height and Width items
        DialogWidth = 620
        DialogHeight = 400

        'Set the ID of the screen
        ScreenName = "ClientPrice.Editor"

        'Set the title of the screen
        ScreenTitle = "Client Price Definition"

        'If the logged in user has no rights to use this screen s/he will be prvented from starting it here.
        If WFSV.CurrentUser.SecurityContext.GetPermissionType("Client Prices", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then

            ' The group name here must match the one checked above for the message to name the
            ' right group.
            AccessDenied(
                        String.Format("User has Access Denied permission for {0} Security Group", "Client Prices"),
                        "You do not have permission to access to this screen",
                        "Initialise"
                        )
            ' Leaving here skips the Try block, so no helper classes are built and the Finally
            ' check never runs for a denied user.
            Return

        End If

        'Try to execute the initialisation of the screen
        Try

            'If the Fields class has been set up to be used then, when the screen is 
            'intialised, set the fields value so they can be accessed in the 
            'application
            If _fields Is Nothing Then _fields = New Fields(Me)

            'If the Custom Methods class has been set up to be used then, when the screen is 
            'intialised, set the custom method value so they can be accessed in the 
            'application
            If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)

            'If the Data Binder class has been set up to be used then, when the screen is 
            'intialised, set the databinder value so they can be accessed in the 
            'application
            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)

            'If the Bsinesslogic class has been set up to be used then, when the screen is 
            'intialised, set the bsinesslogic value so they can be accessed in the 
            'application
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)

            'If the Controller class has been set up to be used then, when the screen is 
            'intialised, set the Controller value so they can be accessed in the 
            'application
            If _controller Is Nothing Then _controller = New Controller(Me)

            'If the View class has been set up to be used then, when the screen is 
            'intialised, set the View value so they can be accessed in the 
            'application
            If _view Is Nothing Then _view = New View(Me)

            'Custom Methods must be Initialised
            CustomMethods.Initialise()

        Catch ex As ScreenDataException
            ' This handler must stay above the general Exception handler, which would otherwise
            ' catch ScreenDataException first. Only this path passes the exception's own user
            ' message and parameter text.
            SetAbortAndClose(
                        ex,
                        ex.Message,
                        ex.ParameterText, ex.UserErrorMessage,
                        Nothing,
                        "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientPrice\ClientPrice.Editor\Configuration.vb", "Initialise")

        Catch ex As Exception
            'Halt further processing and report errors to the user.
            SetAbortAndClose(
                        ex,
                        Nothing, Nothing, Nothing,
                          Nothing,
                        "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientPrice\ClientPrice.Editor\Configuration.vb", "Initialise")

        Finally

            ' The Finally block runs on success too. The critical error routine is raised only
            ' when an abort was recorded above.
            If IsAbortAndClose() = True Then
                'Handle critical error.  This processes a commom screen errors routine which generates and error report and sends the error screen to teh user.
                'Retry, Abort and Ignore buttons are used to control if the screen continues on or handles the processing in a Main form within a DB Manager to fix the error then call this method.  Retry goes back to initialise and retries the process.  Ignore Resets the screen without applying initialisation or adhoc methods.
                MainForm.ScreenCriticalError(Me)
            End If
        End Try
    End Sub

#End Region

#Region "INITIAL PERMISSIONS"


    'Applies the initial set of permissions for the screen controls only once
    Public Overrides Sub ApplyInitialPermissions()

        'Apply Initial permission
        With Fields
            .AssetTypeIDComboBox.ControlPermissions.ApplyPermissionType()
            .AssetTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .ClientIDComboBox.ControlPermissions.ApplyPermissionType()
            .ClientIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .HazardGroupIDComboBox.ControlPermissions.ApplyPermissionType()
            .HazardGroupIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .InvoiceLineTypeIDComboBox.ControlPermissions.ApplyPermissionType()
            .InvoiceLineTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .SmartMeterGroupIDComboBox.ControlPermissions.ApplyPermissionType()
            .SmartMeterGroupIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .AssetModelIDComboBox.ControlPermissions.ApplyPermissionType()
            .AssetModelIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .MainSaveButton.ControlPermissions.ApplyPermissionType()
            .MainDeleteButton.ControlPermissions.ApplyPermissionType()
        End With

    End Sub


#End Region

#Region "SHOW SCREEN"


    'This shows the screen and is executed after the first Initialisation of the screen and clears the Cache prior to the first show.
    Public Overrides Sub ShowScreen()

        'set suppress events to true
        WFSV.IsSuppressEvents = True

        'This step is required to ensure that when the form is being re-presented the current record for the screen tyoe which in most cases is 'Current'
        'is overridden when the screen is opened again after initialisation.  This ensures that when the screen is opened multiple times but without 
        'exiting the main form.  Eg. the screen is left open and a user clicks the button to activate the screen again.  In this case the button click
        'bypasses initialisation so the standard object should not be retained at the state which it was left in.  This probably would not greatly
        'impact this screen but other screen may change the static object during use and if saved to the DB undersired results could follow. 
        SCREENDATA.CacheItem = Nothing

        'Set each of the screen's cache collections to nothing.
        SCREENDATA.AssetTypeIDComboBox_CACHEITEM = Nothing
        ' Every combo wired up in Controller has a matching cache item cleared here. Events stay
        ' suppressed until all of them are cleared.
        SCREENDATA.ClientIDComboBox_CACHEITEM = Nothing
        SCREENDATA.HazardGroupIDComboBox_CACHEITEM = Nothing
        SCREENDATA.InvoiceLineTypeIDComboBox_CACHEITEM = Nothing
        SCREENDATA.SmartMeterGroupIDComboBox_CACHEITEM = Nothing
        SCREENDATA.AssetModelIDComboBox_CACHEITEM = Nothing

        'set suppress events to false
        WFSV.IsSuppressEvents = False

        'Refresh the screen and its constituent parts
        Refresh()

        'Set button permissions
        DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
        ' Runs after Refresh so initial values are applied to controls that are already populated.
        ' The accept button set above makes Enter trigger the save button.
        DataBinder.SetControlInitialValues()

        'Ensure the form does not close on save
        IsCloseOnSave = False

        'Confirm initialisation has been executed
        IsInitialised = True

    End Sub

#End Region

#Region "REFRESH"


    ''' <summary>
    ''' ShowScreen calls this before setting IsInitialised to True, so the first show always
    ''' rebuilds the controls. Later calls rebuild them only when the binder is dirty or SCREENDATA
    ''' is not valid.
    ''' </summary>
    Public Overrides Sub Refresh()

        Try

            'Refresh the controls
            If IsInitialised = False OrElse DataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then
                'Refresh all the control contents on the screen to ensure the object is correctly captured and represented in the cache and on the screen so events can now be enabled.
                DataBinder.RefreshControls()

            End If

            'Allow portions of the screes to show ASA the controls have been populated with data
            IsContentShowing = True

            'Refresh the control permissions as per the user and other settings
            BusinessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Refresh, Nothing)

            'Refetch the requests so the screen can be redrawn to reflect the change in objects prior to saving.
            BusinessLogic.RefreshState()

            'Set the initial control
            SelectInitialControl()

            'Might not be required but is necessary for the form to clease the cache when reset during processing.  
            If GALROREN.Common.Helpers.APSV.IsRefreshMenuCount Then
                'Refresh the menu counts according to the current object
                MainForm.RefreshMenuItems()
            End If


        Catch ex As ScreenDataException
            SetAbortAndClose(
                        ex,
                        ex.Message,
                        ex.ParameterText, ex.UserErrorMessage,
                        Nothing,
                       "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientPrice\ClientPrice.Editor\Configuration.vb", "Refresh")

        Catch ex As Exception
            'Halt further processing and report errors to the user.
            SetAbortAndClose(
                        ex,
                        Nothing, Nothing, Nothing,
                        Nothing,
                       "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientPrice\ClientPrice.Editor\Configuration.vb", "Refresh")

        Finally

            ' Unlike Initialise, a recorded abort is escalated here only when IsNotValidation()
            ' also holds.
            If IsAbortAndClose() AndAlso IsNotValidation() Then
                'Handle critical error.  This processes a commom screen errors routine which generates and error report and sends the error screen to teh user.
                'Retry, Abort and Ignore buttons are used to control if the screen continues on or handles the processing in a Main form within a DB Manager to fix the error then call this method.  Retry goes back to initialise and retries the process.  Ignore Resets the screen without applying initialisation or adhoc methods.
                MainForm.ScreenCriticalError(Me)
            End If
        End Try

    End Sub


#End Region

#Region "GET SCREEN"


    Public Overrides Function GetScreenView() As RalnoRo.WinForms.Layout.Panels.LayoutPanel
        ' _view is set only in Initialise, so Initialise must have run before this is called.
        Return _view.CreateScreen()
    End Function


#End Region

#End Region

#Region "OVERRIDE EVENT METHODS"

#Region "KEYDOWN"


    'Hook for the lower level keydown event to call Businesslogic
    Public Overrides Sub KeyDown(key As KeyEventArgs)

        ' All key handling is left to BusinessLogic.
        BusinessLogic.KeyDown(key)

    End Sub


#End Region
#End Region

#Region "OTHER CONTROL METHODS"

#Region "SELECT INITIAL CONTROL"
    Public Overrides Sub SelectInitialControl()

        'Check if the Initial Control has been declared
        If InitialControl IsNot Nothing Then

            ' Used in place of the first tab stop whenever InitialControl is set.
            InitialControl.Focus()
            InitialControl.Select()

        Else

            'Get the first control on the screen.  Alternatively specify a control in Screens.Configuration.vb programatically.
            SelectFirstControl()

        End If

    End Sub
#End Region

#Region "GET NEXT CONTROL"
    'Gets the next control on the screen that is a tab stop, giving up after the limit is reached
    Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control

        ' currentIndex counts calls in this recursion. With the default limit of 50 the 51st call
        ' returns Nothing, so a screen without a reachable tab stop cannot recurse without end.
        currentIndex += 1

        If currentIndex > limit Then

            GetNextControl = Nothing

        Else

            ' Nothing when the tab order has no further control, and that Nothing is returned
            ' unchanged.
            Dim nextControl As Control = Screen.GetNextControl(currentControl, isForward)

            'Skip over the controls that are not tab stops
            If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then
                GetNextControl = GetNextControl(nextControl, isForward, currentIndex, limit)
            Else
                GetNextControl = nextControl
            End If

        End If

    End Function
#End Region

#Region "SELECT NEXT CONTROL"
    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)

        ' Skips controls that are not tab stops, enters nested containers and wraps from the last
        ' control back to the first.
        Screen.SelectNextControl(currentControl, isForward, True, True, True)

    End Sub
#End Region

#Region "SELECT FIRST CONTROL"
    Friend Sub SelectFirstControl()

        ' Starting from the form itself selects the first tab stop control in tab order.
        Screen.SelectNextControl(Screen, True, True, True, True)

        'Reset the selection of a text box so its content is not highlighted
        If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
            CType(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
        End If

    End Sub
#End Region

#End Region

End Class
End Namespace
