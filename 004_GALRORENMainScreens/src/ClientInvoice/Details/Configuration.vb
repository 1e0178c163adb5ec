' Sets up a client invoice details screen: it checks the user's permission, builds the screen's
' helper objects, and controls how the screen is shown, refreshed and focused. Initialise creates
' Fields, CustomMethods, DataBinder, BusinessLogic, Controller and View, handing each this
' configuration, so they can reach one another through its read-only properties. ShowScreen clears
' cached screen and grid data while events are suppressed, then calls Refresh. Refresh reloads
' controls only when needed and refreshes only the selected tab, then updates subtitle, state,
' focus, tab counts and traffic light. Errors in Initialise and Refresh become an abort-and-close
' state, which can end in a critical error report to the main form.
Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Base
Imports System.ComponentModel
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings.WFSV
Imports RalnoRo.WinForms.Interfaces

Namespace ClientInvoice.Details

  Public Class Configuration
    Inherits RalnoRo.WinForms.Base.Configuration

    ''' <summary>
    ''' Helper objects built in Initialise only while still Nothing, so calling Initialise again on
    ''' the same configuration reuses the existing instances instead of replacing them.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller
    Private _customMethods As CustomMethods

    ''' <summary>
    ''' Stored by Initialise; on the first Refresh its IsClientInvoiceQueryTab flag decides whether
    ''' the query tab is selected before the tab logic runs.
    ''' </summary>
    Property SpawnParameters As SpawnParameters
    Friend Property CustomMethodResult As Common.Structures.ICustomMethodResult

#Region "   PROPERTIES"

    ''' <summary>
    ''' Finds the content panel of the screen window by its id. It is typed as Object, so calls made
    ''' on it such as ActiveControl, GetNextControl and SelectNextControl are resolved at run time.
    ''' </summary>
    Friend ReadOnly Property Screen() As Object
      Get
        Return Me.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing)
      End Get
    End Property

    Friend ReadOnly Property BusinessLogic() As BusinessLogic
      Get
        Return _businessLogic
      End Get
    End Property

    Friend ReadOnly Property DataBinder() As DataBinder
      Get
        Return _dataBinder
      End Get
    End Property

    Friend ReadOnly Property Fields() As Fields
      Get
        Return _fields
      End Get
    End Property

    ''' <summary>
    ''' True only when the active control inside the content panel has the Name "CancelButton".
    ''' </summary>
    Friend ReadOnly Property IsCancelButtonActive() As Boolean
      Get
        Return Me.Screen.ActiveControl.Name = "CancelButton"
      End Get
    End Property

    Friend ReadOnly Property CustomMethods() As CustomMethods
      Get
        Return _customMethods
      End Get
    End Property

#End Region

#Region "   INITIALISE"

    ''' <summary>
    ''' Runs the permission check first, then creates any missing helper objects and initialises
    ''' custom methods, the default tab and the view. Any failure is recorded through
    ''' SetAbortAndClose rather than rethrown.
    ''' </summary>
    Public Overrides Sub Initialise(spawnParameters As RalnoRo.WinForms.Interfaces.ISpawnParameters)

      Me.SpawnParameters = spawnParameters
      'Set the screen name
      Me.IsInitialised = False
      ' Clears any abort state from an earlier run, so the check in Finally reflects only this
      ' attempt.
      Me.ClearAbortAndClose()
      Me.ScreenName = "ClientInvoice.Details"
      Me.ScreenTitle = "Client Statement/Invoice Details"
      ' On Access Denied the method returns before building anything. On a first call Fields and
      ' the other helpers therefore stay Nothing, which is why the focus methods below test Fields
      ' for Nothing.
      If WFSV.CurrentUser.SecurityContext.GetPermissionType("Client Invoices", False) = RalnoRo.WinForms.Security.PermissionType.AccessDenied Then
        Me.AccessDenied(String.Format("User has Access Denied permission for {0} Security Group", "Client Invoices"),
                        "You do not have permission to access to this screen", "Initialise")
        Exit Sub
      End If

      Try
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

        Me.Fields.Tabs.SelectDefaultTab(True)
        _view.Initialise()

      Catch ex As Common.Structures.ScreenDataException
        ' A ScreenDataException passes its message, parameter text and user-facing message on to
        ' the abort record; any other exception passes only the exception itself.
        Me.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

      Catch ex As Exception
        Me.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

      Finally
        ' Finally runs on both success and failure, so the critical error is raised whenever any
        ' step above set abort-and-close.
        If Me.IsAbortAndClose Then
          MainForm.ScreenCriticalError(Me)
        End If
      End Try

    End Sub

    ''' <summary>
    ''' Applies the stored permission type to each listed control: each data field and its label,
    ''' the action buttons, each tab and each tab's save button. A control added to the screen gets
    ''' no permission applied here unless a line is added for it.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()
      With Me.Fields
        .ClientInvoiceGroupNameTextBox.ControlPermissions.ApplyPermissionType()
        .ClientInvoiceGroupNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .ClientInvoiceGroupTypeNameTextBox.ControlPermissions.ApplyPermissionType()
        .ClientInvoiceGroupTypeNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .ClientNameTextBox.ControlPermissions.ApplyPermissionType()
        .ClientNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .ClientPORefTextBox.ControlPermissions.ApplyPermissionType()
        .ClientPORefTextBox_Label.ControlPermissions.ApplyPermissionType()
        .FromDateTextBox.ControlPermissions.ApplyPermissionType()
        .FromDateTextBox_Label.ControlPermissions.ApplyPermissionType()
        .FullAddressTextBox.ControlPermissions.ApplyPermissionType()
        .FullAddressTextBox_Label.ControlPermissions.ApplyPermissionType()
        .InvoiceDateTextBox.ControlPermissions.ApplyPermissionType()
        .InvoiceDateTextBox_Label.ControlPermissions.ApplyPermissionType()
        .InvoiceDueDateTextBox.ControlPermissions.ApplyPermissionType()
        .InvoiceDueDateTextBox_Label.ControlPermissions.ApplyPermissionType()
        .InvoiceFrequencyNameTextBox.ControlPermissions.ApplyPermissionType()
        .InvoiceFrequencyNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .InvoiceRefTextBox.ControlPermissions.ApplyPermissionType()
        .InvoiceRefTextBox_Label.ControlPermissions.ApplyPermissionType()
        .InvoiceStatusNameTextBox.ControlPermissions.ApplyPermissionType()
        .InvoiceStatusNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .InvoiceTypeNameTextBox.ControlPermissions.ApplyPermissionType()
        .InvoiceTypeNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .IsAccrueToActivityDatesCheckBox.ControlPermissions.ApplyPermissionType()
        .IsAccrueToActivityDatesCheckBox_Label.ControlPermissions.ApplyPermissionType()
        .SageInvoiceNoTextBox.ControlPermissions.ApplyPermissionType()
        .SageInvoiceNoTextBox_Label.ControlPermissions.ApplyPermissionType()
        .SalesOrderNoTextBox.ControlPermissions.ApplyPermissionType()
        .SalesOrderNoTextBox_Label.ControlPermissions.ApplyPermissionType()
        .StatementDateTextBox.ControlPermissions.ApplyPermissionType()
        .StatementDateTextBox_Label.ControlPermissions.ApplyPermissionType()
        .StatementVersionNoTextBox.ControlPermissions.ApplyPermissionType()
        .StatementVersionNoTextBox_Label.ControlPermissions.ApplyPermissionType()
        .ToDateTextBox.ControlPermissions.ApplyPermissionType()
        .ToDateTextBox_Label.ControlPermissions.ApplyPermissionType()
        .TotalPriceExcVATTextBox.ControlPermissions.ApplyPermissionType()
        .TotalPriceExcVATTextBox_Label.ControlPermissions.ApplyPermissionType()
        .TotalPriceIncVATTextBox.ControlPermissions.ApplyPermissionType()
        .TotalPriceIncVATTextBox_Label.ControlPermissions.ApplyPermissionType()
        .TotalPriceVATTextBox.ControlPermissions.ApplyPermissionType()
        .TotalPriceVATTextBox_Label.ControlPermissions.ApplyPermissionType()
        .VATRateTextBox.ControlPermissions.ApplyPermissionType()
        .VATRateTextBox_Label.ControlPermissions.ApplyPermissionType()
        .FileListBox.ControlPermissions.ApplyPermissionType()
        .FileListBox_Label.ControlPermissions.ApplyPermissionType()
        .ApprovalMethodNameTextBox.ControlPermissions.ApplyPermissionType()
        .ApprovalMethodNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .ApprovalNotesTextBox.ControlPermissions.ApplyPermissionType()
        .ApprovalNotesTextBox_Label.ControlPermissions.ApplyPermissionType()
        .InvoiceSentTextTextBox.ControlPermissions.ApplyPermissionType()
        .InvoiceSentTextTextBox_Label.ControlPermissions.ApplyPermissionType()
        .LastUpdatedTextTextBox.ControlPermissions.ApplyPermissionType()
        .LastUpdatedTextTextBox_Label.ControlPermissions.ApplyPermissionType()
        .StatementApprovedContactNameTextBox.ControlPermissions.ApplyPermissionType()
        .StatementApprovedContactNameTextBox_Label.ControlPermissions.ApplyPermissionType()
        .StatementApprovedTextTextBox.ControlPermissions.ApplyPermissionType()
        .StatementApprovedTextTextBox_Label.ControlPermissions.ApplyPermissionType()
        .StatementCancelledTextTextBox.ControlPermissions.ApplyPermissionType()
        .StatementCancelledTextTextBox_Label.ControlPermissions.ApplyPermissionType()
        .StatementConfirmedTextTextBox.ControlPermissions.ApplyPermissionType()
        .StatementConfirmedTextTextBox_Label.ControlPermissions.ApplyPermissionType()
        .RefreshClientInvoiceLineButton.ControlPermissions.ApplyPermissionType()
        .ClientInvoice_ConfirmedButton.ControlPermissions.ApplyPermissionType()
        .EditClientInvoice_StatementApprovedButton.ControlPermissions.ApplyPermissionType()
        .ClientInvoice_CancelButton.ControlPermissions.ApplyPermissionType()
        .Main_EditSalesOrderButton.ControlPermissions.ApplyPermissionType()
        .Main_ViewSalesOrderButton.ControlPermissions.ApplyPermissionType()
        .ClientInvoiceSummaryLine_ExportClientInvoiceSummaryLineButton.ControlPermissions.ApplyPermissionType()
        .ClientInvoiceQuery_AddClientInvoiceQueryButton.ControlPermissions.ApplyPermissionType()
        .ClientInvoiceDebitLine_AddClientInvoiceDebitLineButton.ControlPermissions.ApplyPermissionType()
        .ClientInvoiceCreditLine_AddClientInvoiceCreditLineButton.ControlPermissions.ApplyPermissionType()
        .MainTab.ControlPermissions.ApplyPermissionType()
        .MainSaveButton.ControlPermissions.ApplyPermissionType()
        .ClientInvoiceSummaryLineTab.ControlPermissions.ApplyPermissionType()
        .ClientInvoiceQueryTab.ControlPermissions.ApplyPermissionType()
        .ClientInvoiceQuerySaveButton.ControlPermissions.ApplyPermissionType()
        .ClientInvoiceDebitLineTab.ControlPermissions.ApplyPermissionType()
        .ClientInvoiceDebitLineSaveButton.ControlPermissions.ApplyPermissionType()
        .ClientInvoiceCreditLineTab.ControlPermissions.ApplyPermissionType()
        .ClientInvoiceCreditLineSaveButton.ControlPermissions.ApplyPermissionType()
        .ClientInvoiceFileTab.ControlPermissions.ApplyPermissionType()
        .ClientInvoiceFileSaveButton.ControlPermissions.ApplyPermissionType()
        .ClientInvoiceEmailTab.ControlPermissions.ApplyPermissionType()
        .ClientInvoiceNominalBreakdownTab.ControlPermissions.ApplyPermissionType()
        .ClientInvoiceJournalTab.ControlPermissions.ApplyPermissionType()
        .AuditTrailTab.ControlPermissions.ApplyPermissionType()
      End With
    End Sub

#End Region

#Region "   SHOW SCREEN, REFRESH"

    Public Overrides Sub ShowScreen()

      ' Stops tab redrawing while the caches and grids are cleared.
      Me.Fields.Tabs.SuspendDrawing()

      ' Events are suppressed so clearing the grids does not trigger their handlers. The flag is
      ' turned off again before Refresh, so events raised while loading behave normally.
      WFSV.IsSuppressEvents = True

      ' Drops the cached screen data, then each tab's grid cache, and empties each grid, so no tab
      ' can show rows left over from a previously shown record.
      SCREENDATA.CacheItem = Nothing
      ClientInvoiceSummaryLineGrid_DATA.CacheItem = Nothing
      Me.Fields.ClientInvoiceSummaryLineGrid.Clear()
      ClientInvoiceQueryGrid_DATA.CacheItem = Nothing
      Me.Fields.ClientInvoiceQueryGrid.Clear()
      ClientInvoiceDebitLineGrid_DATA.CacheItem = Nothing
      Me.Fields.ClientInvoiceDebitLineGrid.Clear()
      ClientInvoiceCreditLineGrid_DATA.CacheItem = Nothing
      Me.Fields.ClientInvoiceCreditLineGrid.Clear()
      ClientInvoiceFileGrid_DATA.CacheItem = Nothing
      Me.Fields.ClientInvoiceFileGrid.Clear()
      ClientInvoiceEmailGrid_DATA.CacheItem = Nothing
      Me.Fields.ClientInvoiceEmailGrid.Clear()
      ClientInvoiceNominalBreakdownGrid_DATA.CacheItem = Nothing
      Me.Fields.ClientInvoiceNominalBreakdownGrid.Clear()
      ClientInvoiceJournalGrid_DATA.CacheItem = Nothing
      Me.Fields.ClientInvoiceJournalGrid.Clear()

      WFSV.IsSuppressEvents = False

      ' Runs while IsInitialised is still False, so it takes the first-time branches: it loads
      ' controls, sets up drag-drop and may select the query tab.
      Refresh()

      ' Called after Refresh, so the initial values are taken from the data just loaded.
      Me.DataBinder.SetControlInitialValues()

      ' Set last, so later Refresh calls skip the first-time steps and reload controls only when
      ' the binder is dirty or the screen data is invalid.
      Me.IsInitialised = True

    End Sub

    ''' <summary>
    ''' Refreshes only the selected tab's content. Drawing is suspended for the whole run and
    ''' resumed in Finally on every path, including the early Exit Sub branches.
    ''' </summary>
    Public Overrides Sub Refresh()

      Try
        Me.Fields.Tabs.SuspendDrawing()

        'Get the specific Business objects
        If Not Me.IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then
          ' When the screen is already initialised, not dirty and its data is still valid, the
          ' current control values are kept and nothing is reloaded.
          _dataBinder.RefreshControls()
        End If

        ' Set here, before the per-tab branches below test it.
        Me.IsContentShowing = True

        'Create new DragDrop object if not already initialised
        If Not IsInitialised Then
          ' Drag-drop is set up only on the first refresh after Initialise.
          _businessLogic.InitialiseDragDrop()
        End If

        'If necessary, select the required Tab before Logic is run
        If Not IsInitialised AndAlso Me.SpawnParameters.IsClientInvoiceQueryTab Then
          ' Selecting the query tab before the Select Case means that tab's grids and permissions
          ' are the ones loaded on first display.
          Me.Fields.Tabs.SelectTab("ClientInvoiceQuery")
        End If

        ' Main refreshes permissions only. SummaryLine, Email, NominalBreakdown and Journal
        ' refresh grids only. Query, DebitLine, CreditLine and File refresh grids and then
        ' permissions. AuditTrail does nothing here. A grid refresh that sets abort skips the
        ' remaining steps.
        Select Case Me.Fields.Tabs.SelectedTab
          Case "Main"
            _businessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Refreshing, Nothing)
          Case "ClientInvoiceSummaryLine"
            If Me.IsContentShowing Then _businessLogic.RefreshGrids_ClientInvoiceSummaryLineTab(Nothing, Nothing)
            ' Exit Sub inside Try still runs Finally, so the abort is reported and drawing
            ' resumes.
            If Me.IsAbortAndClose Then Exit Sub
          Case "ClientInvoiceQuery"
            If Me.IsContentShowing Then _businessLogic.RefreshGrids_ClientInvoiceQueryTab(Nothing, Nothing)
            If Me.IsAbortAndClose Then Exit Sub
            _businessLogic.ClientInvoiceQuery_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Refreshing, Nothing)
          Case "ClientInvoiceDebitLine"
            If Me.IsContentShowing Then _businessLogic.RefreshGrids_ClientInvoiceDebitLineTab(Nothing, Nothing)
            If Me.IsAbortAndClose Then Exit Sub
            _businessLogic.ClientInvoiceDebitLine_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Refreshing, Nothing)
          Case "ClientInvoiceCreditLine"
            If Me.IsContentShowing Then _businessLogic.RefreshGrids_ClientInvoiceCreditLineTab(Nothing, Nothing)
            If Me.IsAbortAndClose Then Exit Sub
            _businessLogic.ClientInvoiceCreditLine_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Refreshing, Nothing)
          Case "ClientInvoiceFile"
            If Me.IsContentShowing Then _businessLogic.RefreshGrids_ClientInvoiceFileTab(Nothing, Nothing)
            If Me.IsAbortAndClose Then Exit Sub
            _businessLogic.ClientInvoiceFile_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Refreshing, Nothing)
          Case "ClientInvoiceEmail"
            If Me.IsContentShowing Then _businessLogic.RefreshGrids_ClientInvoiceEmailTab(Nothing, Nothing)
            If Me.IsAbortAndClose Then Exit Sub
          Case "ClientInvoiceNominalBreakdown"
            If Me.IsContentShowing Then _businessLogic.RefreshGrids_ClientInvoiceNominalBreakdownTab(Nothing, Nothing)
            If Me.IsAbortAndClose Then Exit Sub
          Case "ClientInvoiceJournal"
            If Me.IsContentShowing Then _businessLogic.RefreshGrids_ClientInvoiceJournalTab(Nothing, Nothing)
            If Me.IsAbortAndClose Then Exit Sub
          Case "AuditTrail"
        End Select

        ' These steps run after the tab work for every tab, AuditTrail included, and each uses the
        ' data just loaded.
        Me.Fields.HeaderPanelSubTitleLabel.Caption = Me.DataBinder.GetScreenSubTitle 'show sub title if there is a record in screen
        _businessLogic.RefreshState()      'reset Marker, handle birthing window
        SelectInitialControl()       'this handles setting focus on ira and birth window
        _businessLogic.ApplyTabCount()      'updates tab text with counts from summary
        _businessLogic.ApplyTrafficLight()
        ' The main form's menu items are refreshed only when this flag is set.
        If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()     'updates workflow menu with counts...called from summary

      Catch ex As Common.Structures.ScreenDataException
        Me.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

      Catch ex As Exception
        Me.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

      Finally
        ' The critical error is reported only when aborting outside validation. Before that, the
        ' dirty flag is cleared and the Main tab permissions are recomputed.
        If Me.IsAbortAndClose AndAlso Me.IsNotValidation Then
          Me.DataBinder.IsDirty = False
          Me.BusinessLogic.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Refreshing, Nothing)
          MainForm.ScreenCriticalError(Me)
        End If
        ' Runs on every path, so each Refresh resumes the drawing it suspended.
        Me.Fields.Tabs.ResumeDrawing()
      End Try

    End Sub

#End Region

#Region "   VIEW"

    ''' <summary>
    ''' Delegates to the View, which exists only once Initialise has got past the permission check.
    ''' </summary>
    Public Overrides Function GetScreenView() As LayoutPanel
      Return _view.CreateScreen()
    End Function

#End Region

#Region "   KEY DOWN"

    ''' <summary>
    ''' Key handling is passed unchanged to the business logic.
    ''' </summary>
    Public Overrides Sub KeyDown(key As KeyEventArgs)
      _businessLogic.KeyDown(key)
    End Sub

#End Region

#Region "   FOCUS"

    ''' <summary>
    ''' The Nothing checks cover a configuration whose Initialise stopped at the permission check
    ''' before Fields was created.
    ''' </summary>
    Public Overrides Sub SelectNext()

      If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then
        Me.Fields.Tabs.SelectNext()
      End If

    End Sub

    Public Overrides Sub SelectPrevious()

      If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then
        Me.Fields.Tabs.SelectPrevious()
      End If

    End Sub

    ''' <summary>
    ''' An InitialControl, when set, receives both focus and selection; otherwise the first tab-stop
    ''' control in the content panel is selected.
    ''' </summary>
    Public Overrides Sub SelectInitialControl()
      If InitialControl IsNot Nothing Then
        InitialControl.Focus()
        InitialControl.Select()
      Else
        SelectFirstControl()
      End If
    End Sub

    ''' <summary>
    ''' Walks the content panel's tab order from currentControl, recursing past controls whose
    ''' TabStop is False. It returns the first tab-stop control found, or Nothing when the panel has
    ''' no further control.
    ''' </summary>
    Friend Function GetNextControl(currentControl As Control, isForward As Boolean, Optional currentIndex As Integer = 0, Optional limit As Integer = 50) As Control
      'This handles Navigable Panel - escape first & last control...tab/up and context menu are also dealing with it
      'Also skips un-tabbable controls
      'This also jumps outside Panels for next selection
      currentIndex += 1
      ' Each call raises currentIndex by one, starting from the caller's value. With the defaults,
      ' call k carries index k, so after 50 non-tab-stop controls in a row the 51st call returns
      ' Nothing instead of recursing further.
      If currentIndex > limit Then Return Nothing
      Dim c As Control = Screen.GetNextControl(ctl:=currentControl, forward:=isForward)
      If c IsNot Nothing AndAlso Not c.TabStop Then
        Return GetNextControl(c, isForward, currentIndex, limit)
      Else
        Return c
      End If
    End Function

    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
      ' Unlike GetNextControl, this wraps from the last control back to the first and also enters
      ' nested containers, skipping controls that are not tab stops.
      Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstControl()
      ' Starting from the panel itself selects the first tab-stop control inside it, in tab order.
      Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
      ' Only a NonMaskedTextBox that ends up active gets ResetSelection; other control types keep
      ' their default selection.
      If TypeOf Screen.ActiveControl Is RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
        DirectCast(Screen.ActiveControl, RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
      End If
    End Sub

#End Region


  End Class

End Namespace
