' Drives a tabbed settings screen for report, email and invoice texts that only users without
' Access Denied on the Data Admin group may open. Initialise builds the Fields, DataBinder,
' BusinessLogic, Controller and View helpers, each given this configuration as their shared owner,
' then picks the default tab and initialises the view. ShowScreen clears the cached item, calls
' Refresh, and only then sets initial control values and marks the screen initialised. Refresh
' reloads controls only when needed, applies the selected tab's permissions and state, and
' restores focus. Errors in Initialise and Refresh go through SetAbortAndClose and end in a
' critical error on the main form.
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Constants
Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Interfaces

Namespace Config_ReportText.Details

    ''' <summary>
    ''' Ties the screen's helper objects to the base configuration lifecycle: Initialise,
    ''' ApplyInitialPermissions, ShowScreen and Refresh, plus keyboard and focus navigation over the
    ''' content panel.
    ''' </summary>
    Public Class Configuration
        Inherits RalnoRo.WinForms.Base.Configuration

        ''' <summary>
        ''' The helper fields stay Nothing until Initialise passes the access check, and are then
        ''' reused on every later Initialise.
        ''' </summary>
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller

#Region "Properties"
        ''' <summary>
        ''' Set in Initialise by casting the base interface value, so it must really be this
        ''' screen's SpawnParameters type.
        ''' </summary>
        Public Property SpawnParameters As SpawnParameters
        ''' <summary>
        ''' Looks the content panel up on every read rather than caching it; because it is typed
        ''' Object, calls such as ActiveControl, GetNextControl and SelectNextControl on it are
        ''' late-bound.
        ''' </summary>
        Friend ReadOnly Property Screen As Object
            Get
                Return ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing)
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
        ''' Casts the base class's _fields to this screen's Fields type; it is Nothing until
        ''' Initialise has created it.
        ''' </summary>
        Friend ReadOnly Property Fields As Fields
            Get
                Return CType(_fields, Fields)
            End Get
        End Property

        ''' <summary>
        ''' True only when the focused control in the content panel has the name CancelButton; it
        ''' needs an active control to exist when read.
        ''' </summary>
        Friend ReadOnly Property IsCancelButtonActive() As Boolean
            Get
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property
#End Region

        Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
            Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
            ' Clearing this before anything else makes the first Refresh after initialising reload
            ' every control from the data.
            IsInitialised = False
            ' Resets any earlier abort so the Finally block below only reacts to failures from
            ' this run.
            ClearAbortAndClose()
            ScreenName = "Config_ReportText.Details"
            ScreenTitle = "Client Report Text"
            'Check Access Denied
            If WFSV.CurrentUser.SecurityContext.GetPermissionType("Data Admin", False) = PermissionType.AccessDenied Then
                AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Data Admin"), "You do not have permission to access to this screen", "Initialise")
                Exit Sub
            End If
            Try
                ' Each helper is only created when missing, so calling Initialise again keeps the
                ' same instances and whatever state they hold.
                If _fields Is Nothing Then _fields = New Fields(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)

                ' The default tab is selected before the view is initialised, so the view starts
                ' from that tab.
                Me.Fields.Tabs.SelectDefaultTab(True)

                _view.Initialise()
            Catch ex As ScreenDataException
                ' ScreenDataException carries extra parameter and user-facing text for the abort
                ' report; any other exception is reported with the exception alone.
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally

                ' Runs whether Initialise succeeded or failed, but only raises the critical error
                ' when an abort was recorded.
                If IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Applies the configured permission type to every text box and its label, then to each tab
        ''' and its save button; a new field or tab needs its own line here or it keeps its default
        ''' permissions.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()
            With Fields
                .ClientReportCCEmailAddressTextBox.ControlPermissions.ApplyPermissionType()
                .ClientReportCCEmailAddressTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ReportAddressTextTextBox.ControlPermissions.ApplyPermissionType()
                .ReportAddressTextTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ReportContactTextTextBox.ControlPermissions.ApplyPermissionType()
                .ReportContactTextTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ReportNonConformanceTextTextBox.ControlPermissions.ApplyPermissionType()
                .ReportNonConformanceTextTextBox_Label.ControlPermissions.ApplyPermissionType()
                .Disposal_SummaryEmailTextTextBox.ControlPermissions.ApplyPermissionType()
                .Disposal_SummaryEmailTextTextBox_Label.ControlPermissions.ApplyPermissionType()
                .Disposal_SummaryIntroTextTextBox.ControlPermissions.ApplyPermissionType()
                .Disposal_SummaryIntroTextTextBox_Label.ControlPermissions.ApplyPermissionType()
                .Triage_ConsignmentClientEmailTextTextBox.ControlPermissions.ApplyPermissionType()
                .Triage_ConsignmentClientEmailTextTextBox_Label.ControlPermissions.ApplyPermissionType()
                .Triage_ConsignmentClientIntroTextTextBox.ControlPermissions.ApplyPermissionType()
                .Triage_ConsignmentClientIntroTextTextBox_Label.ControlPermissions.ApplyPermissionType()
                .Triage_OriginatorClientEmailTextTextBox.ControlPermissions.ApplyPermissionType()
                .Triage_OriginatorClientEmailTextTextBox_Label.ControlPermissions.ApplyPermissionType()
                .Triage_OriginatorClientIntroTextTextBox.ControlPermissions.ApplyPermissionType()
                .Triage_OriginatorClientIntroTextTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ForeignAsset_ConsignmentClientEmailTextTextBox.ControlPermissions.ApplyPermissionType()
                .ForeignAsset_ConsignmentClientEmailTextTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ForeignAsset_OriginatorClientEmailTextTextBox.ControlPermissions.ApplyPermissionType()
                .ForeignAsset_OriginatorClientEmailTextTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ForeignAssetCCEmailAddressTextBox.ControlPermissions.ApplyPermissionType()
                .ForeignAssetCCEmailAddressTextBox_Label.ControlPermissions.ApplyPermissionType()
                .RepatAssetCCEmailAddressTextBox.ControlPermissions.ApplyPermissionType()
                .RepatAssetCCEmailAddressTextBox_Label.ControlPermissions.ApplyPermissionType()
                .Repatriation_ConsignmentClientEmailTextTextBox.ControlPermissions.ApplyPermissionType()
                .Repatriation_ConsignmentClientEmailTextTextBox_Label.ControlPermissions.ApplyPermissionType()
                .Repatriation_ConsignmentClientIntroTextTextBox.ControlPermissions.ApplyPermissionType()
                .Repatriation_ConsignmentClientIntroTextTextBox_Label.ControlPermissions.ApplyPermissionType()
                .Repatriation_OwnerNotificationEmailTextTextBox.ControlPermissions.ApplyPermissionType()
                .Repatriation_OwnerNotificationEmailTextTextBox_Label.ControlPermissions.ApplyPermissionType()
                .Repatriation_UnknownOwnerNotificationEmailTextTextBox.ControlPermissions.ApplyPermissionType()
                .Repatriation_UnknownOwnerNotificationEmailTextTextBox_Label.ControlPermissions.ApplyPermissionType()
                .DestructionCertificateAddressTextTextBox.ControlPermissions.ApplyPermissionType()
                .DestructionCertificateAddressTextTextBox_Label.ControlPermissions.ApplyPermissionType()
                .DestructionCertificateDocumentControlTextTextBox.ControlPermissions.ApplyPermissionType()
                .DestructionCertificateDocumentControlTextTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ClientInvoiceApprovalExceededEmailTextTextBox.ControlPermissions.ApplyPermissionType()
                .ClientInvoiceApprovalExceededEmailTextTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ClientInvoiceApprovalWarningEmailTextTextBox.ControlPermissions.ApplyPermissionType()
                .ClientInvoiceApprovalWarningEmailTextTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ClientInvoiceCCEmailAddressTextBox.ControlPermissions.ApplyPermissionType()
                .ClientInvoiceCCEmailAddressTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ClientInvoiceDefaultCreditDaysTextBox.ControlPermissions.ApplyPermissionType()
                .ClientInvoiceDefaultCreditDaysTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ClientInvoiceEmailTextTextBox.ControlPermissions.ApplyPermissionType()
                .ClientInvoiceEmailTextTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ClientStatementEmailTextTextBox.ControlPermissions.ApplyPermissionType()
                .ClientStatementEmailTextTextBox_Label.ControlPermissions.ApplyPermissionType()
                .InvoiceFooterTextTextBox.ControlPermissions.ApplyPermissionType()
                .InvoiceFooterTextTextBox_Label.ControlPermissions.ApplyPermissionType()
                .StatementFooterTextTextBox.ControlPermissions.ApplyPermissionType()
                .StatementFooterTextTextBox_Label.ControlPermissions.ApplyPermissionType()
                .AssetEventReportErrorEmailAddressTextBox.ControlPermissions.ApplyPermissionType()
                .AssetEventReportErrorEmailAddressTextBox_Label.ControlPermissions.ApplyPermissionType()
                .InStockAssetReportErrorEmailAddressTextBox.ControlPermissions.ApplyPermissionType()
                .InStockAssetReportErrorEmailAddressTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ReportErrorEmailTextTextBox.ControlPermissions.ApplyPermissionType()
                .ReportErrorEmailTextTextBox_Label.ControlPermissions.ApplyPermissionType()
                ' Tabs and their save buttons are handled in pairs, one pair per tab name used in
                ' Refresh.
                .MainTab.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
                .DisposalTab.ControlPermissions.ApplyPermissionType()
                .DisposalSaveButton.ControlPermissions.ApplyPermissionType()
                .TriageTab.ControlPermissions.ApplyPermissionType()
                .TriageSaveButton.ControlPermissions.ApplyPermissionType()
                .ForeignAssetTab.ControlPermissions.ApplyPermissionType()
                .ForeignAssetSaveButton.ControlPermissions.ApplyPermissionType()
                .RepatriationTab.ControlPermissions.ApplyPermissionType()
                .RepatriationSaveButton.ControlPermissions.ApplyPermissionType()
                .DestructionCertificateTab.ControlPermissions.ApplyPermissionType()
                .DestructionCertificateSaveButton.ControlPermissions.ApplyPermissionType()
                .InvoiceAndStatementTab.ControlPermissions.ApplyPermissionType()
                .InvoiceAndStatementSaveButton.ControlPermissions.ApplyPermissionType()
                .ByBoxErrorEmailAddressesTab.ControlPermissions.ApplyPermissionType()
                .ByBoxErrorEmailAddressesSaveButton.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

        ''' <summary>
        ''' Drawing is suspended here and resumed at the end of Refresh's successful path.
        ''' </summary>
        Public Overrides Sub ShowScreen()
            Me.Fields.Tabs.SuspendDrawing()

            ' Events are suppressed only while the cached item is cleared, so handlers do not
            ' react to that reset.
            WFSV.IsSuppressEvents = True
            SCREENDATA.CacheItem = Nothing
            WFSV.IsSuppressEvents = False

            ' IsInitialised is still False at this point, so this Refresh always runs
            ' RefreshControls.
            Refresh()

            ' Setting initial values after Refresh, and only here, keeps later Refresh calls from
            ' resetting them; IsInitialised becomes True afterwards so later refreshes can skip
            ' the reload.
            DataBinder.SetControlInitialValues() 'Control Permissions moved out of the Refresh method, into here, so permissions are not reset on add/edit
            IsInitialised = True
        End Sub

        Public Overrides Sub Refresh()
            Try
                Me.Fields.Tabs.SuspendDrawing()

                ' For example, an initialised screen with a clean binder and valid data skips the
                ' reload, while any one of not initialised, dirty or invalid forces
                ' RefreshControls.
                If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then _dataBinder.RefreshControls()
                IsContentShowing = True
                ' Only the selected tab gets its permissions refreshed, always as NonEditable with
                ' no extra argument; a tab name not listed here gets no per-tab refresh.
                Select Case Fields.Tabs.SelectedTab
                    Case "Main"
                        _businessLogic.Main_RefreshControlPermissions(UserInteractionType.NonEditable, Nothing)
                    Case "Disposal"
                        _businessLogic.Disposal_RefreshControlPermissions(UserInteractionType.NonEditable, Nothing)
                    Case "Triage"
                        _businessLogic.Triage_RefreshControlPermissions(UserInteractionType.NonEditable, Nothing)
                    Case "ForeignAsset"
                        _businessLogic.ForeignAsset_RefreshControlPermissions(UserInteractionType.NonEditable, Nothing)
                    Case "Repatriation"
                        _businessLogic.Repatriation_RefreshControlPermissions(UserInteractionType.NonEditable, Nothing)
                    Case "DestructionCertificate"
                        _businessLogic.DestructionCertificate_RefreshControlPermissions(UserInteractionType.NonEditable, Nothing)
                    Case "InvoiceAndStatement"
                        _businessLogic.InvoiceAndStatement_RefreshControlPermissions(UserInteractionType.NonEditable, Nothing)
                    Case "ByBoxErrorEmailAddresses"
                        _businessLogic.ByBoxErrorEmailAddresses_RefreshControlPermissions(UserInteractionType.NonEditable, Nothing)
                End Select
                ' Overall state is refreshed after the tab permissions and before focus is
                ' restored.
                _businessLogic.RefreshState()
                SelectInitialControl()
                ' The main form's menu items are refreshed only when the application-wide flag
                ' asks for it.
                If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
                ' Only reached when no exception occurred, so a failed refresh leaves the tabs'
                ' drawing suspended.
                Me.Fields.Tabs.ResumeDrawing()

            Catch ex As ScreenDataException
                SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(ex)
            Finally

                ' On an abort outside validation, the dirty flag is dropped and the Main tab is
                ' set non-editable before the critical error is raised.
                If IsAbortAndClose AndAlso IsNotValidation Then
                    DataBinder.IsDirty = False
                    BusinessLogic.Main_RefreshControlPermissions(UserInteractionType.NonEditable, Nothing)
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' This Function is purely responsible for creating the view for the screen
        ''' </summary>
        Public Overrides Function GetScreenView() As LayoutPanel
            ' Building the layout is left entirely to the View created in Initialise.
            Return _view.CreateScreen()
        End Function

        ''' <summary>
        ''' Key handling is delegated to BusinessLogic; it requires Initialise to have created it.
        ''' </summary>
        Public Overrides Sub KeyDown(key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

        Public Overrides Sub SelectNext()
            ' Guards against Fields or its Tabs not existing yet, for example when navigation is
            ' requested before Initialise.
            If Not Fields Is Nothing AndAlso Not Fields.Tabs Is Nothing Then
                Fields.Tabs.SelectNext()
            End If

        End Sub

        Public Overrides Sub SelectPrevious()
            If Not Fields Is Nothing AndAlso Not Fields.Tabs Is Nothing Then
                Fields.Tabs.SelectPrevious()
            End If
        End Sub

        ''' <summary>
        ''' Uses the base class's InitialControl when one is set; otherwise focus goes to the first
        ''' tab stop in the content panel.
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
        ''' Walks the content panel's tab order in the given direction, recursing past controls
        ''' whose TabStop is False; currentIndex counts lookups, so with the default limit of 50 the
        ''' fifty-first call returns Nothing, and Nothing also comes back when the panel has no
        ''' further control.
        ''' </summary>
        Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control

            currentIndex += 1
            If currentIndex > limit Then
                Return Nothing
            End If

            Dim ctl As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
            ' Recursion continues from the skipped control rather than the original one, so each
            ' call advances one step along the order.
            If ctl IsNot Nothing AndAlso ctl.TabStop = False Then ctl = GetNextControl(currentControl:=ctl, isForward:=isForward, currentIndex:=currentIndex, limit:=limit)
            Return ctl
        End Function

        Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
            ' Unlike GetNextControl, this wraps around, includes nested children and only stops on
            ' tab stops.
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub

        Friend Sub SelectFirstControl()
            ' Passing the panel itself as the starting control selects its first tab stop.
            Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
            ' A NonMaskedTextBox that receives focus this way has its selection reset.
            If TypeOf Screen.ActiveControl Is NonMaskedTextBox Then DirectCast(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
        End Sub

    End Class

    ''' <summary>
    ''' Holds two read-only flags for the add and edit pages, which can only be set through the
    ''' constructor.
    ''' </summary>
    Public Structure State
        ''' <summary>Add Page</summary>
        ReadOnly Property Add As Boolean
        ''' <summary>Edit Page</summary>
        ReadOnly Property Edit As Boolean
#Region "Constructor"

        ''' <summary>
        ''' Assigns both flags at once, since the read-only properties cannot be changed after
        ''' construction.
        ''' </summary>
        Public Sub New(Add As Boolean,
                Edit As Boolean)
            Me.Add = Add
            Me.Edit = Edit
        End Sub

#End Region
    End Structure
End Namespace
