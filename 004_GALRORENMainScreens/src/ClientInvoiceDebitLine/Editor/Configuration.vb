' Sets up and drives the dialog for adding a client invoice debit line. Initialise sizes and
' titles the dialog and checks the user's permission on the Client Invoices security group. It
' then builds the Fields, DataBinder, BusinessLogic, Controller and View objects, each holding
' this configuration so they can reach one another through it. ShowScreen relies on those objects:
' it clears the SCREENDATA cache items, calls Refresh, sets the accept button and marks the screen
' initialised. Refresh reloads values through the DataBinder only when needed, then reapplies
' permissions, state and focus through BusinessLogic. Failures in either step go to
' SetAbortAndClose and, when the abort flag is set, to the main form's critical error handler.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Screen
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.ComboBoxes.Base
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common
Imports RalnoRo.Reporting.Reports
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.DateTimeTextBoxes
Imports RalnoRo.WinForms.Controls.FileSystemTextBoxes
Imports RalnoRo.WinForms.Controls.Logs
Imports RalnoRo.WinForms.Controls.Panels
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Grids
Imports RalnoRo.WinForms.Layout.TableLayoutPanels
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Enums
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Namespace ClientInvoiceDebitLine.Editor
    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

#Region " Class Level Variables "


        ''' <summary>
        ''' Each helper is created once by Initialise and is given this configuration, which is how
        ''' the helpers find each other.
        ''' </summary>
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller

        ''' <summary>
        ''' Set by DirectCast in Initialise, so an ISpawnParameters of any other type raises
        ''' InvalidCastException there; DataBinder reads the line and invoice IDs from it on its
        ''' first pass.
        ''' </summary>
        Public Property SpawnParameters As SpawnParameters






        Friend Property IsCloseOnSave As Boolean = True
        Friend Property IsResetOnSave As Boolean = False


        ''' <summary>
        ''' Typed as Object, so ActiveControl, GetNextControl and SelectNextControl reached through
        ''' it are late bound on the dialog form.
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
        ''' Casts the inherited _fields to this screen's Fields type; it returns Nothing until
        ''' Initialise has created it.
        ''' </summary>
        Friend Shadows ReadOnly Property Fields As Fields
            Get
                Return DirectCast(_fields, Fields)
            End Get
        End Property


        ''' <summary>
        ''' Compares the focused control by its name, not by reference, so only a control named
        ''' exactly "CancelButton" makes this True.
        ''' </summary>
        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property


#End Region 'Properties


#Region " Overridables "
        Public Overrides Sub Initialise(ByVal spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

            'Assign spawn parameters
            Me.SpawnParameters = DirectCast(spawnParameters, SpawnParameters)
            ' Clearing this makes the next Refresh reload the controls, and makes DataBinder reset
            ' every field and take the IDs from the spawn parameters again.
            IsInitialised = False
            ClearAbortAndClose()

            'Set screen property values   
            DialogWidth = 620
            DialogHeight = 429
            ScreenName = "ClientInvoiceDebitLine.Editor"
            ScreenTitle = "Add Debit Line"

            'Test whether there is an Access Denied permission on a security group required to display the screen...
            '...if there is then exit this sub immediately without doing anything else

            'Editor Screen Security

            If WFSV.CurrentUser.SecurityContext.GetPermissionType("Client Invoices", False) = PermissionType.AccessDenied Then
                ' On denial the method returns before the Try, so no helper objects are created
                ' and the critical-error check in Finally does not run.
                AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Client Invoices"),
                          "You do not have permission to access to this screen",
                          NameOf(Initialise))
                Return
            End If


            ' Order matters: Controller's constructor attaches handlers using config.Fields and
            ' config.BusinessLogic, so both must already exist. The Is Nothing guards stop a
            ' second Initialise from replacing objects or attaching the handlers a second time.
            Try
                'Create screen classes
                If _fields Is Nothing Then _fields = New Fields(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)

            Catch ex As ScreenDataException
                ' A ScreenDataException passes on its own parameter text and user message; any
                ' other exception is reported with only the file and method name.
                SetAbortAndClose(ex,
                                  ex.Message,
                                  ex.ParameterText,
                                  ex.UserErrorMessage,
                                  fileName:="C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientInvoiceDebitLine\ClientInvoiceDebitLine.Editor\Configuration.vb",
                                  NAME_OF_METHOD:=NameOf(Initialise))
            Catch ex As Exception
                SetAbortAndClose(ex,
                                  fileName:="C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientInvoiceDebitLine\ClientInvoiceDebitLine.Editor\Configuration.vb",
                                  NAME_OF_METHOD:=NameOf(Initialise))

            Finally
                ' Runs on success and failure alike, and reports to the main form only if the
                ' abort flag ended up set.
                If IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me)
            End Try

        End Sub

        ''' <summary>
        ''' Applies the stored permission types to each entry control and its label, plus the save
        ''' button; the cancel button is not among them.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()

            Dim f = Fields
            f.DebitCreditInvoiceLineTypeIDComboBox.ControlPermissions.ApplyPermissionType()
            f.DebitCreditInvoiceLineTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            f.DescriptionTextBox.ControlPermissions.ApplyPermissionType()
            f.DescriptionTextBox_Label.ControlPermissions.ApplyPermissionType()
            f.ItemPriceTextBox.ControlPermissions.ApplyPermissionType()
            f.ItemPriceTextBox_Label.ControlPermissions.ApplyPermissionType()
            f.ItemQtyTextBox.ControlPermissions.ApplyPermissionType()
            f.ItemQtyTextBox_Label.ControlPermissions.ApplyPermissionType()
            f.MainSaveButton.ControlPermissions.ApplyPermissionType()


        End Sub

        'Run once after the form launches, this is where you set the initial states,
        'required cache, and setting initial entry point
        Public Overrides Sub ShowScreen()

            'Initialise the state of all form level variables
            WFSV.IsSuppressEvents = True
            ' Both cache items are cleared while the event flag is raised, so nothing from an
            ' earlier showing remains before Refresh loads them again.
            SCREENDATA.CacheItem = Nothing
            SCREENDATA.DebitCreditInvoiceLineTypeIDComboBox_CACHEITEM = Nothing
            WFSV.IsSuppressEvents = False

            'Select the view
            Refresh()

            'Set the accept button after the form is loaded to avoid the save button firing during post save refresh cycle
            DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl

            'Set control initial values
            DataBinder.SetControlInitialValues()

            'End of cache population code
            IsInitialised = True

        End Sub

        Public Overrides Sub Refresh()


            Try
                ' On the first pass IsInitialised is still False, so controls are always loaded.
                ' Later calls reload only if the binder is dirty or SCREENDATA is not valid;
                ' otherwise the displayed values stay as they are.
                If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then
                    _dataBinder.RefreshControls()
                End If


                IsContentShowing = True
                ' Focus is chosen last, after permissions and state have been reapplied.
                _businessLogic.Main_RefreshControlPermissions(UserInteractionType.FormRefresh, Nothing)
                _businessLogic.RefreshState()
                SelectInitialControl()

                'Update menu count
                If APSV.IsRefreshMenuCount Then My.Forms.MainForm.RefreshMenuItems()

            Catch ex As ScreenDataException
                SetAbortAndClose(ex,
                                  ex.Message,
                                  ex.ParameterText,
                                  ex.UserErrorMessage,
                                  fileName:="C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientInvoiceDebitLine\ClientInvoiceDebitLine.Editor\Configuration.vb",
                                  NAME_OF_METHOD:=NameOf(Refresh))
            Catch ex As Exception
                SetAbortAndClose(ex,
                                  fileName:="C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientInvoiceDebitLine\ClientInvoiceDebitLine.Editor\Configuration.vb",
                                  NAME_OF_METHOD:=NameOf(Refresh))
            Finally

                ' Unlike Initialise, a critical error is reported here only when the abort did not
                ' come from a validation outcome.
                If IsAbortAndClose AndAlso IsNotValidation Then My.Forms.MainForm.ScreenCriticalError(Me)

            End Try
        End Sub


        Public Overrides Function GetScreenView() As LayoutPanel
            ' Needs _view, so it must not be called before Initialise has succeeded.
            Return _view.CreateScreen()
        End Function

        Public Overrides Sub KeyDown(key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

        Public Overrides Sub SelectInitialControl()
            ' An explicitly set InitialControl takes priority; otherwise focus goes to the first
            ' tab stop on the form.
            If InitialControl IsNot Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            Else
                SelectFirstControl()
            End If
        End Sub

        ''' <summary>
        ''' Walks the tab order, skipping controls that are not tab stops, and returns Nothing at
        ''' the end of the order. The counter bounds the recursion: the first call raises
        ''' currentIndex to 1, and with the default limit of 50 the 51st nested call returns
        ''' Nothing.
        ''' </summary>
        Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
            currentIndex += 1
            If currentIndex > limit Then Return Nothing 'Stop WinForms crashing!!
            Dim nextControl As Control = Screen.GetNextControl(ctl:=currentControl,
                                                                forward:=isForward)

            'Skip controls that are not tab stops
            If nextControl IsNot Nothing AndAlso Not nextControl.TabStop Then Return GetNextControl(nextControl, isForward, currentIndex, limit)

            Return nextControl
        End Function

        Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
            ' Unlike GetNextControl, this wraps from the last tab stop back to the first and
            ' includes controls inside nested containers.
            Screen.SelectNextControl(ctl:=currentControl,
                                      forward:=isForward,
                                      tabStopOnly:=True,
                                      nested:=True,
                                      wrap:=True)
        End Sub

        ''' <summary>
        ''' Starting the search from the form itself makes the forward step land on the first tab
        ''' stop anywhere in the control tree.
        ''' </summary>
        Friend Sub SelectFirstControl()

            'Set the currently active, empty, text box to have the focus
            'This deals with enbedded, multiple, disconnected user controls
            'that do not do this automatically
            Screen.SelectNextControl(ctl:=Screen,
                                      forward:=True,
                                      tabStopOnly:=True,
                                      nested:=True,
                                      wrap:=True)

            ' When focus lands on a text box this way, its selection is reset.
            If TypeOf Screen.ActiveControl Is NonMaskedTextBox Then
                DirectCast(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
            End If
        End Sub
#End Region

    End Class
End Namespace
