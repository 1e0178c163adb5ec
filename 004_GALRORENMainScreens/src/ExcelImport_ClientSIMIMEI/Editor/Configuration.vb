Option Explicit On

Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers
Imports GALROREN.Common
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Security

Namespace ExcelImport_ClientSIMIMEI.Editor
    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

#Region "Private Class Fields"
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Private _customMethods As CustomMethods

#End Region

#Region "Public Class Fields"
        ''' <summary>
        ''' So how does the Controller pass values to the Configuration class? 
        ''' Add a SpawnParameters class object and simply obtain the value/values when the object is instantiated
        ''' Because we are trying to reuce coupling in the Methods · This is important so we can run configurations outside of the Controller
        ''' The Initialise method will accept this object. If your screen requires no parameters you should not add it.
        ''' </summary>
        Public Property SpawnParameters As SpawnParameters

        ''' <summary>
        ''' These final optional fields are what enables the developer to terminate the standard screen action on save. On rare occasions you will want the standard screen closure. Generally not however.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Property CustomMethodResult As ICustomMethodResult
        Friend Property IsCloseOnSave As Boolean = True
        Friend Property IsResetOnSave As Boolean = False

#End Region

#Region "Public Convenience Properties"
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
                Return DirectCast(_fields, Fields)
            End Get
        End Property

        '''' <summary>
        '''' This does not always work depending on the success of the call stack to ActiveControl
        '''' </summary>
        '''' <returns></returns>
        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                ' Screen is typed Object, so this is late bound. It matches the Name given to
                ' MainCancelButton in Fields, and it throws if ActiveControl is Nothing.
                Return (Screen.ActiveControl.Name = "CancelButton")
            End Get
        End Property
        Friend ReadOnly Property CustomMethods() As CustomMethods
            Get
                Return _customMethods
            End Get
        End Property
#End Region

#Region "Public Convenience Methods"

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' This method finishes by raisig the IsAbortAndClose flag if a validation fails. For this reason is must be the last call before the base.Initialised flag is raised or
        ''' the developer must take account of the state of the IsAbortAndClose Boolean Class Field.
        ''' </summary>
        ''' <remarks>All screens need to have a Screen Data Cache dimensioned and initialised at the class level outside of the configuration
        ''' e.g. Screens.Generated.ClientInsuranceListing.Editor.Data</remarks>
        Public Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)

            ' DirectCast throws if the caller passes another ISpawnParameters type, and this line
            ' runs before the Try, so that failure is not turned into AbortAndClose. A Nothing
            ' argument passes the cast but fails later when RefreshControls reads ClientID.
            Me.SpawnParameters = DirectCast(spawnParameters, SpawnParameters)

            ' Refresh and RefreshControls treat IsInitialised = False as the first load: they
            ' reset the fields and run PostInitialise_Action.
            IsInitialised = False

            ClearAbortAndClose()

            'put any statements above here that are not subject to possibly raising the AbortAndClose flag
            'this stops them being triggered if the flag is raised.

            DialogWidth = 420
            DialogHeight = 226

            ScreenName = "ExcelImport_ClientSIMIMEI.Editor"
            ScreenTitle = "Import Client SIM IMEI Number File"

            Const Security_Group = "Clients"
            Dim permission_Type = WFSV.CurrentUser.SecurityContext.GetPermissionType(Security_Group, False)

            ' Access Denied leaves before the Try, so none of the screen parts below are created
            ' and the Finally block's ScreenCriticalError is not called from here.
            If permission_Type = PermissionType.AccessDenied Then
                AccessDenied($"User has Access Denied permission for {Security_Group} Security Group", "You do not have permission to access to this screen", "Initialise")
                Exit Sub
            End If

            Try

                ' The order matters. Controller's constructor wires handlers using Fields and
                ' BusinessLogic, so both must exist before it. The Is Nothing checks keep a second
                ' Initialise from adding the click handlers twice.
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

                'insert your call here
                _customMethods.Initialise()

            Catch ex As ScreenDataException

                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch AllOtherExceptions As Exception

                SetAbortAndClose(AllOtherExceptions)

            Finally

                ' This runs after either Catch, so any exception while building the parts goes to
                ' ScreenCriticalError.
                If IsAbortAndClose Then

                    MainForm.ScreenCriticalError(Me)

                End If

            End Try

        End Sub

        Public Overrides Sub ApplyInitialPermissions()

            With Fields

                .ImportProgressTextBox.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()

            End With
        End Sub

        Public Overrides Sub ShowScreen()

            ' Clearing the cache makes SCREENDATA.IsValid return False, which forces the Refresh
            ' below to reload the client from the data layer.
            WFSV.IsSuppressEvents = True

            SCREENDATA.CacheItem = Nothing

            WFSV.IsSuppressEvents = False

            ' This must run before IsInitialised is set to True further down, so the first Refresh
            ' takes the initial-load path.
            Refresh()
            ' Pressing Enter triggers the select-file button.
            DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl

            ' This replaces the "&Save" caption set in Fields. The new caption has no ampersand,
            ' so the button no longer has an access key.
            Fields.MainSaveButton.Caption = "Select File"

            Fields.MainCancelButton.Caption = "Close"

            DataBinder.SetControlInitialValues()

            IsInitialised = True

        End Sub

        ''' <summary>
        ''' I have had continuity problems with all code generators with perceived randomness. Not sure if this happens with business objects as well but probably not.
        ''' It was the abort and close refresh bug again. Not sure where the problem. Possibly DateTime.Now issue?
        ''' </summary>
        Public Overrides Sub Refresh()

            Try

                ' Controls reload on first load, after edits, or when the cached row is missing or
                ' expired.
                If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then

                    'I am seriously thinking now that a full reboot is desirable in all but instances where there is no refresh control, which will only be screens called as frames that are called via an actualContent control that does not have a submitted IsContentShowing = False property.

                    _dataBinder.RefreshControls()
                    'frames cover both contact modules screens and agency selected screens.

                End If

                IsContentShowing = True

                ' PostInitialise_Action runs only in the first Refresh, because ShowScreen raises
                ' IsInitialised only after calling Refresh.
                If Not IsInitialised Then
                    _businessLogic.PostInitialise_Action()
                End If

                _businessLogic.Main_RefreshControlPermissions(UserInteractionType.Screen)

                ' The subtitle is the client name, which stays Nothing when no ClientID was
                ' supplied.
                Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle()

                _businessLogic.RefreshState()

                SelectInitialControl()

                If APSV.IsRefreshMenuCount Then

                    MainForm.RefreshMenuItems()

                End If

            Catch ex As ScreenDataException

                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch AllOtherExceptions As Exception

                SetAbortAndClose(AllOtherExceptions)

            Finally

                If IsAbortAndClose AndAlso Me.IsNotValidation Then

                    MainForm.ScreenCriticalError(Me)

                End If

            End Try

        End Sub
        Public Overrides Function GetScreenView() As LayoutPanel
            Return _view.CreateScreen()
        End Function

        Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

        Public Overrides Sub SelectInitialControl()

            If InitialControl IsNot Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
                Exit Sub
            End If
            'May want to learn how to set the position that the focus is shifted to, as done in the inbuilt "SelectNextControl" method 
            SelectFirstControl()

        End Sub

#End Region

#Region "Friend Convenience Methods" ' only calls Public or Friend methods and Properties - Framework Methods
        ''' <summary>
        ''' Skips controls with TabStop off. The limit caps the recursion: with the defaults, the
        ''' 51st nested call returns Nothing instead of looping over a form where no control is a
        ''' tab stop.
        ''' </summary>
        Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
            currentIndex += 1
            If currentIndex > limit Then
                Return Nothing
            End If
            Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
            If nextControl IsNot Nothing AndAlso nextControl.TabStop = False Then
                Return GetNextControl(nextControl, isForward, currentIndex, limit)
            Else
                Return nextControl
            End If
        End Function
        Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub
        Friend Sub SelectFirstControl()
            'sets the focus on the first Tab Enabled control

            Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
            ' Once the first tab-stop control has focus, a NonMaskedTextBox gets its selection
            ' reset.
            If TypeOf Screen.ActiveControl Is NonMaskedTextBox Then

                DirectCast(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()

            End If
        End Sub

#End Region

    End Class

    ''' <summary>
    ''' Both values are fixed at construction. The constructor writes the backing fields because the
    ''' properties are read-only.
    ''' </summary>
    Public Structure State
        Public ReadOnly Property Add As Boolean
        Public ReadOnly Property Edit As Boolean

        Public Sub New(Add As Boolean, Edit As Boolean)
            _Add = Add
            _Edit = Edit
        End Sub
    End Structure

    Public Class Controller
        Public Sub New(config As Configuration)
            With config


                AddHandler .Fields.MainSaveButton.Click, AddressOf config.BusinessLogic.MainSaveButton_Click

                AddHandler .Fields.MainCancelButton.Click, AddressOf config.BusinessLogic.CancelButton_Click


            End With
        End Sub
    End Class

    Public Class DataBinder
        Private ReadOnly _cfg As Configuration
        Public Property IsDirty As Boolean = False
        Public Sub New(configuration As Configuration)
            _cfg = configuration
            IsDirty = False
        End Sub

        Private Sub LoadScreenData()
            With _cfg.Fields

                If .ClientID.HasValue Then
                    ' The row is loaded only for a supplied ClientID. A failed call or a result
                    ' that is not exactly one row throws ScreenDataException, which Refresh turns
                    ' into AbortAndClose.
                    Dim cacheItem As CacheItem = APSV.DataLayer.Client_ImportCount.Get(.ClientID)
                    If Not cacheItem.Success Then
                        Throw New ScreenDataException(cacheItem, False)
                    End If
                    If Not cacheItem.IsSingleRow Then
                        Throw New ScreenDataException(cacheItem, True)
                    End If
                    ' SCREENDATA is a Module, so this one cache item is shared by every open
                    ' instance of this screen in the process.
                    SCREENDATA.CacheItem = cacheItem
                Else
                    SCREENDATA.CacheItem = Nothing
                End If

            End With

        End Sub

        Public Sub RefreshControls()

            Dim ms As Fields = _cfg.Fields

            'suppresses the Synchronisation feature pushing changes to linked controls whilst they are in the process of being refreshed
            WFSV.IsSuppressEvents = True

            If Not _cfg.IsInitialised Then

                'Initialise all controls
                With ms

                    ' Fields are cleared first, so a missing ClientID leaves ClientName as Nothing
                    ' rather than a value from an earlier load.
                    .ClientID = Nothing

                    .ClientName = Nothing

                    .ImportProgressTextBox.Value = Nothing

                    'put all automatic value settings here like organisation
                    .ClientID = _cfg.SpawnParameters.ClientID

                End With

            End If

            ' can load either populated or new spawnparameter data.
            'This method sets SCREENDATA.CacheItem
            Try
                LoadScreenData()
            Catch
                WFSV.IsSuppressEvents = False
                Throw
            End Try

            ' LoadScreenData may have raised AbortAndClose. In that case no cached row can be
            ' read, so population is skipped.
            If _cfg.IsAbortAndClose Then
                WFSV.IsSuppressEvents = False
                Exit Sub
            End If

            With ms
                'populate all controls
                'should not get here if these properties contain nothing unless the Initialise method contains nothing for required spawnparameter values 
                'or when populating a result set the data does not exist or is incomplete. 
                'This could arise legitimately when using the refresh method only with or without a populated sit of spawn parameter values

                If .ClientID.HasValue Then

                    .ClientName =
                        SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Client_ImportCount.Fields.CLIENTNAME)

                End If

            End With

            'enables the Synchronisation feature (setting a control Value updates all linked controls)
            WFSV.IsSuppressEvents = False

            ' With IsDirty False, the next Refresh reloads only if the cache has become invalid.
            IsDirty = False

        End Sub

        Public Sub SetControlInitialValues()

        End Sub

        Public Function GetScreenSubTitle() As String
            Return _cfg.Fields.ClientName
        End Function
    End Class
    Public Class Fields
        Implements IFields
        Private ReadOnly _cfg As Configuration

        'this creation pattern enables the "calling context" inspection tool(s) to work correctly with Visual Studio.
        Public Sub New(configuration As Configuration)

            _cfg = configuration

            ' These first four declarations must be cleared 
            ' e.g. HeaderPanelUserInfoLabel.Caption = Nothing
            HeaderPanelTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(14, False),
                .ForeColor = System.Drawing.Color.White,
                .Caption = "Import Client SIM IMEI Number File"
            }
            HeaderPanelSubTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(12, False),
                .ForeColor = System.Drawing.Color.Yellow
            }
            MainCancelButton = New Button With {
                .Name = "CancelButton", 'note to developer: may break EF isAutomated controls 
                .Caption = "&Close",
                .Height = 29,
                .DefaultTabStop = False
            }
            MainSaveButton = New Button With {
                .IsDataAction = True,
                .Caption = "&Save",
                .Height = 29,
                .DefaultTabStop = False
            }

            ' This uses the same "Clients" group as the access check in Initialise.
            ' ApplyInitialPermissions applies it to this button and to the progress box.
            MainSaveButton.ControlPermissions.SecurityGroup = "Clients"

            ImportProgressTextBox = New NonMaskedTextBox With {
               .Name = "ImportProgressTextBox", 'this name should not change
               .Height = 23
            }
            ImportProgressTextBox.ControlPermissions.SecurityGroup = "Clients"
            ImportProgressTextBox.ControlPermissions.DesignPermissionType = PermissionType.Add
        End Sub

        Public Property AppScreenID As Integer? = 5871

        Public Property HeaderPanelTitleLabel As Label
        Public Property HeaderPanelSubTitleLabel As Label
        Public Property HeaderPanelUserInfoLabel As Label
        Public Property MainSaveButton As Button
        Public Property MainCancelButton As Button
        ''' <summary>
        ''' If these class fields are populated with a database value they initialise the controls in the Select event as well as the screen data cache
        ''' </summary>
        ''' <remarks>They are not Nullable types as the screen cache item will be Nothing if these fields are unpopulated</remarks>
        Public Property ClientID As Integer? = Nothing
        Public Property ClientName As String = Nothing

        Public Property ImportProgressTextBox As NonMaskedTextBox
    End Class
    ''' <summary>
    ''' Module members are shared, so there is one CacheItem for the whole process and not one per
    ''' form.
    ''' </summary>
    Friend Module SCREENDATA
        'Validation in this context only ensures that the object is not Nothing
        Public Property CacheItem As CacheItem

        Public Function IsValid() As Boolean

            If CacheItem Is Nothing Then

                Return False

            ElseIf Not APSV.DataLayer.Client_ImportCount.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then

                'cache is lost because it is overwritten in Initialise or if AbortAndClose 
                'returns a set of parameters. This prevents viewing of error or any screen object value.
                CacheItem = Nothing

                Return False

            Else

                Return True

            End If

        End Function

    End Module

    Public Class SpawnParameters
        Implements ISpawnParameters


        Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

        Private _ClientID As Integer? = Nothing
        Public Property ClientID As Integer?
            Get
                Return _ClientID
            End Get
            Set(value As Integer?)
                _ClientID = value
                ' HasSpawnCallValue is only ever set to True here. Assigning Nothing afterwards
                ' does not clear it.
                If value.HasValue Then
                    HasSpawnCallValue = True
                End If
            End Set
        End Property

    End Class
End Namespace
