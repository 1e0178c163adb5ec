Option Explicit On
Option Strict On

Imports RalnoRo.Reporting.Helpers
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common
Imports GALROREN.Common.DALWrite
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Reports  ' Load the reports

Namespace ClientAssetImport_TorviNo.Details

#Region "BusinessLogic"

    Public Class BusinessLogic

        Private ReadOnly _cfg As Configuration
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

#Region "Screen Customisations"    ' (Note: you don't need to customise the Business Logic. This is here if you want to override the default behaviour.)

        Friend Sub TabChanged(sender As Object, e As EventArgs)

            ' The whole screen is refreshed on every tab switch.
            _cfg.Refresh()

            ' Do any common, on-tab-changed actions here.  Dimension changes specific to last selected tab goes into RefreshTabState_[TabName]() method.

        End Sub

        Public Sub COMMITIMPORTBUTTON_Click(sender As Object, e As EventArgs)

            ' Add any custom behaviour you want when the control is clicked here (before navigating to the ClientAssetSummary screen).  
            ' By default the screen will execute ClientAssetImport_TorviNo_Commit to migrate data to real tables, and navigate back to the ClientAssetSummary screen.
            ' To cancel, throw an Exception.

            Dim f = _cfg.Fields

            Try
                ' User defined Functionality #1
                _cfg.CustomMethodResult = _cfg.CustomMethods.CommitImportButton_PreNav(sender, e)
                If _cfg.CustomMethodResult.Success Then
                    ' User defined Functionality #2

                Else
                    ' A non-Success result, including a declined confirmation or a commit or
                    ' delete error, stops here. The screen stays and nothing navigates.
                    If _cfg.CustomMethodResult.HasMessage Then
                        MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                    End If
                    Exit Sub
                End If

            Catch ex As Exception
                ' An exception from the custom method is only logged. The user sees no message and
                ' the screen stays.
                MainForm.LogCustomMethodException(ex)
                Exit Sub
            End Try


            ' This is reached only after the custom method returned Success, which has already
            ' closed this screen. ClientID comes from the fields reference taken before the close.
            Base.App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.ClientAsset_Summary.List.Configuration), New GALROREN.Main.Screens.ClientAsset_Summary.List.SpawnParameters() With {.ClientID = f.ClientID})
        End Sub

        Public Sub CANCELIMPORTBUTTON_Click(sender As Object, e As EventArgs)

            ' Add any custom behaviour you want when the control is clicked here (before navigating to the ClientAssetSummary screen).  
            ' By default this control will discard the entire import and navigate back to the ClientAssetSummary screen.
            ' To cancel, throw an Exception.

            Dim f = _cfg.Fields

            Try
                ' User defined Functionality #1
                _cfg.CustomMethodResult = _cfg.CustomMethods.CancelImportButton_PreNav(sender, e)
                If _cfg.CustomMethodResult.Success Then
                    ' User defined Functionality #2

                Else
                    If _cfg.CustomMethodResult.HasMessage Then
                        MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                    End If
                    Exit Sub
                End If

            Catch ex As Exception
                MainForm.LogCustomMethodException(ex)
                Exit Sub
            End Try

            ' This is reached only after the import was deleted and this screen closed by the
            ' custom method.
            Base.App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.ClientAsset_Summary.List.Configuration), New GALROREN.Main.Screens.ClientAsset_Summary.List.SpawnParameters() With {.ClientID = f.ClientID})
        End Sub


        Public Sub EDITCLIENTBUTTON_Click(sender As Object, e As EventArgs)

            Dim f = _cfg.Fields

            Base.App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.Client.Details.Configuration), New GALROREN.Main.Screens.Client.Details.SpawnParameters() With {.ClientID = f.ClientID}, False)
        End Sub

        Public Sub DiscardInvalidRowsButton_Click(sender As Object, e As EventArgs)
            Dim f = _cfg.Fields
            ' Confirmation, error messages and the refresh all happen inside DeleteInvalid. Its
            ' Boolean result is not needed here.
            _cfg.BusinessLogic.ClientAssetImport_TorviNo_DeleteInvalid()

        End Sub

        Public Sub ExportClientAssetImport_TorviNo_InvalidRowsButton_Click(sender As Object, e As EventArgs)
            Dim f = _cfg.Fields

            Try
                Dim helper = New ReportHelper(New GALROREN.Common.Reports.ClientAssetImport_TorviNo_InvaldImport.Excel.Report())
                If Not helper.OpenAsExcel() Then
                    MessageBoxHelper.ShowOK(helper.ErrorMessage)
                End If

            Catch ex As Structures.CacheItemException
                ' This catch must stay ahead of the general one, which would otherwise take this
                ' exception and hide its user message.
                MainForm.LogCustomMethodException(ex)
                MessageBoxHelper.ShowOK(ex.UserErrorMessage)
            Catch ex As Exception
                ' Other export failures are logged, and the user gets their message.
                MainForm.LogCustomMethodException(ex)
                MessageBoxHelper.ShowOK(ex.Message)
            End Try
        End Sub

        Public Sub KeyDown(e As KeyEventArgs)
            Try
                Dim f = _cfg.Fields

                ' Add any custom behaviour you want when the form is KeyDown here.  Otherwise remove this method from this file.
                ' By default this method does nothing unless navigation behaviour has been specified in the Designer.  
                ' F1 (Help) is reserved and cannot be specified in the Designer.

                If e.KeyCode = Keys.F11 Then
                    Exit Sub
                End If


                If e.Alt AndAlso e.KeyCode = Keys.C Then
                    Exit Sub
                End If


            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' Critical error handling mirrors RefreshState, and any exception here closes the
                ' screen.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub RefreshGrids_ClientAssetImport_TorviNo_ValidImportTab(sender As Object, e As EventArgs)

            ' The grid is initialised once, before any refresh binds data to it.
            If Not _cfg.Fields.ClientAssetImport_TorviNo_ValidImportGrid.IsInitialised Then _cfg.Fields.ClientAssetImport_TorviNo_ValidImportGrid.Initialise()
            ' Data reloads only on first load, for a dirty grid, or when the cached data no longer
            ' reports valid. Otherwise switching tabs reuses the rows already bound.
            If Not _cfg.IsInitialised OrElse _cfg.Fields.ClientAssetImport_TorviNo_ValidImportGrid.IsDirty OrElse Not ClientAssetImport_TorviNo_ValidImportGrid_DATA.IsValid() Then
                _cfg.DataBinder.Refresh_ClientAssetImport_TorviNo_ValidImportGrid()
                _cfg.Fields.ClientAssetImport_TorviNo_ValidImportGrid.ControlPermissions.DependencyPermissionType = PermissionType.Show
            End If

        End Sub
        Public Sub RefreshGrids_ClientAssetImport_TorviNo_InvalidImportTab(sender As Object, e As EventArgs)

            If Not _cfg.Fields.ClientAssetImport_TorviNo_InvalidImportGrid.IsInitialised Then _cfg.Fields.ClientAssetImport_TorviNo_InvalidImportGrid.Initialise()
            If Not _cfg.IsInitialised OrElse _cfg.Fields.ClientAssetImport_TorviNo_InvalidImportGrid.IsDirty OrElse Not ClientAssetImport_TorviNo_InvalidImportGrid_DATA.IsValid() Then
                _cfg.DataBinder.Refresh_ClientAssetImport_TorviNo_InvalidImportGrid()
                _cfg.Fields.ClientAssetImport_TorviNo_InvalidImportGrid.ControlPermissions.DependencyPermissionType = PermissionType.Show
            End If

        End Sub


        Public Sub ClientAssetImport_TorviNo_InvalidImportGrid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
            Dim f = _cfg.Fields

            ' Code here is used to manage the button, which can be clicked by the user (leftclick, button press or index select) or tabbed to (button press or index select).
            ' buttonName should be a uppercase concatenation of FormControl_Tab_DataGridControl_Button (Grid Button) or FormControl_Button (Non-Grid Button).
            ' Put code here for Edit, Delete, Print, Email, Download... buttons etc.  In short for custom buttons.
            ' Use the row argument to access the specific underlying row data for the button (this row is the same row selected in the grid).
            ' Edit/View allow full programatic control over screen parameters (create/spawn parameters) / add/edit security - read permissions (manually specified in the designer).
            ' New/Delete buttons don't automatically have security (read permissions) implemented and are governed by the edit screen
            ' (these buttons still have programatic control over screen parameters / add/edit security - read permissions for specific use cases).
            ' Please also be aware that these grid buttons are automatically disabled if it's Primary Screen control (@..Form) returns FALSE for PermissionType.None
            ' (you normally want the New/Delete functionality to behave this way as they manage data changes to screen).
            ' If your control does not linked to the primary control (i.e. much like a regular button) you may want to override this default behaviour (via Designer).

            Select Case buttonName

                ' This must equal the literal passed by RowDoubleClick. A button name with no
                ' matching Case does nothing.
                Case "CLIENTASSETIMPORT_TORVINO_INVALIDIMPORTGRID_EDITCLIENTASSETIMPORT_TORVINOBUTTON"
                    Try
                        _cfg.CustomMethodResult = _cfg.CustomMethods.ClientAssetImport_TorviNo_InvalidImportGrid_EditClientAssetImport_TorviNoButton_Click(sender, row)
                        If _cfg.CustomMethodResult.HasMessage Then
                            MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                        End If
                    Catch ex As Exception
                        MainForm.LogCustomMethodException(ex)
                        Exit Sub
                    End Try

            End Select


        End Sub

        Friend Sub ClientAssetImport_TorviNo_InvalidImportGrid_RowDoubleClick(sender As Object, row As GridRow)
            Dim f = _cfg.Fields

            ' This behaviour can be overridden via Designer.

            ' Test to see if we're Viewing, can do the edit button's click
            If (f.ClientAssetImport_TorviNo_InvalidImportGrid_Columns.EditClientAssetImport_TorviNoButton.ControlPermissions.CurrentPermissionType = PermissionType.Show) OrElse ((f.ClientAssetImport_TorviNo_InvalidImportGrid_Columns.EditClientAssetImport_TorviNoButton.ControlPermissions.CurrentPermissionType = PermissionType.Edit) AndAlso Not f.ClientAssetImport_TorviNo_InvalidImportGrid_Columns.EditClientAssetImport_TorviNoButton.IsDataAction AndAlso Not f.ClientAssetImport_TorviNo_InvalidImportGrid_Columns.EditClientAssetImport_TorviNoButton.ControlPermissions.IsModal) Then
                ' Double-click acts as the edit button only when that button is shown, or editable
                ' without being a data action or modal. Otherwise double-click does nothing.
                ClientAssetImport_TorviNo_InvalidImportGrid_ButtonClick(sender, "CLIENTASSETIMPORT_TORVINO_INVALIDIMPORTGRID_EDITCLIENTASSETIMPORT_TORVINOBUTTON", row)
            End If


        End Sub


#End Region

#Region "Screen Dependency State"

        Private _currentState As State
        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property

        Protected Function GetState() As State
            Dim f = _cfg.Fields

            ' Add your Dependency State tests here
            Dim hasNoClientAssetImport_TorviNo_ As Boolean = ExactMatch(f.HasNoClientAssetImport_TorviNo, True)
            Dim hasNoClientAssetImport_TorviNo_InvalidImport As Boolean = ExactMatch(f.HasClientAssetImport_TorviNo_InvalidImport, False)
            Dim hasNoClientAssetImport_TorviNo_ValidImport_ As Boolean = ExactMatch(f.HasClientAssetImport_TorviNo_ValidImport, False)
            ' This is true when there are no valid rows or when any invalid row exists. Commit
            ' therefore needs at least one valid row and zero invalid rows.
            Dim hasNoValidImportOrInvalidImport As Boolean = (ExactMatch(f.HasClientAssetImport_TorviNo_ValidImport, False) OrElse ExactMatch(f.HasClientAssetImport_TorviNo_InvalidImport, True))



            ' The arguments are positional, so their order must match the State constructor's
            ' parameters.
            Return New State(hasNoClientAssetImport_TorviNo_, hasNoClientAssetImport_TorviNo_InvalidImport, hasNoClientAssetImport_TorviNo_ValidImport_, hasNoValidImportOrInvalidImport)
        End Function

        Public Sub RefreshState()
            Try
                Dim f = _cfg.Fields

                Dim currentState = GetState()

                ' The state is stored before any permission work, so CurrentState holds the new
                ' state even if a later step throws and the screen is aborted.
                _currentState = currentState

                ' Set all field state-based permissions back to normal (everything visible, enabled).
                ' StatePermissionType allows you to turn things on and off based on Dependency state (bound controls).
                ' DependencyPermissionType is typically a reflection of the state of another controls state (as a bound control).                
                f.ClientAssetImport_TorviNo_ValidImportTab.ControlPermissions.ResetState()
                f.ClientAssetImport_TorviNo_InvalidImportTab.ControlPermissions.ResetState()

                If f.Tabs.SelectedTab = f.ClientAssetImport_TorviNo_InvalidImportTab.Name Then
                    f.ClientAssetImport_TorviNo_InvalidImportTab.ControlPermissions.ResetState()
                End If

                ' The resets must come before the overrides below. Those overrides only ever set
                ' Disabled, so without the reset a button disabled by an earlier state would stay
                ' disabled after the rows change.
                f.CommitImportButton.ControlPermissions.ResetState()
                f.CancelImportButton.ControlPermissions.ResetState()
                f.DiscardInvalidRowsButton.ControlPermissions.ResetState()
                f.ExportClientAssetImport_TorviNo_InvalidRowsButton.ControlPermissions.ResetState()

                ' Permission overrides based on Dependency State
                If currentState.HasNoClientAssetImport_TorviNo_InvalidImport Then
                    ' Naturally it's not possible to view the ClientAssetImport_TorviNo_InvalidImportTab grid even once it's refreshed based on the Dependency State, display as Disabled instead
                    f.ClientAssetImport_TorviNo_InvalidImportTab.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    ' If we're showing the ClientAssetImport_TorviNo_InvalidImportTab tab, switch to default tab
                    If f.Tabs.SelectedTab = f.ClientAssetImport_TorviNo_InvalidImportTab.Name Then f.Tabs.SelectDefaultTab()
                End If
                If currentState.HasNoValidImportOrInvalidImport Then
                    ' Can't commit if no rows
                    f.CommitImportButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                End If
                If currentState.HasNoClientAssetImport_TorviNo Then
                    ' Can't cancel twice
                    f.CancelImportButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                End If
                ' Discard needs both invalid and valid rows. This check and the next each force
                ' Disabled, so either one failing is enough to disable the button.
                If currentState.HasNoClientAssetImport_TorviNo_InvalidImport Then
                    ' Can only discard invalid rows if invalid rows exist
                    f.DiscardInvalidRowsButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                End If
                If currentState.HasNoClientAssetImport_TorviNo_ValidImport Then
                    ' Can only discard invalid rows if valid rows exist
                    f.DiscardInvalidRowsButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                End If
                If currentState.HasNoClientAssetImport_TorviNo_InvalidImport Then
                    ' Can only export invalid rows if invalid rows exist
                    f.ExportClientAssetImport_TorviNo_InvalidRowsButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                End If


                ' Update all the dependency fields based on the visible tab selected
                f.CommitImportButton.ControlPermissions.ApplyPermissionType()
                f.CancelImportButton.ControlPermissions.ApplyPermissionType()
                f.DiscardInvalidRowsButton.ControlPermissions.ApplyPermissionType()
                f.ExportClientAssetImport_TorviNo_InvalidRowsButton.ControlPermissions.ApplyPermissionType()
                ' The tabs are applied after the buttons. The Disabled state set above on the
                ' invalid tab only takes effect through this call.
                f.ClientAssetImport_TorviNo_ValidImportTab.ControlPermissions.ApplyPermissionType()
                f.ClientAssetImport_TorviNo_InvalidImportTab.ControlPermissions.ApplyPermissionType()

                ' Update all the dependency fields based on the visible tab selected
                If f.Tabs.SelectedTab = f.ClientAssetImport_TorviNo_InvalidImportTab.Name Then
                    f.ClientAssetImport_TorviNo_InvalidImportTab.ControlPermissions.ApplyPermissionType()
                End If

            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' This also runs when nothing was thrown here, so an abort flag set earlier still
                ' reports the critical error.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
#End Region

        Friend Sub ApplyTabCount()
            Dim f = _cfg.Fields

            ' Add code here to set the counts on the tabs.
            If f.ClientID.HasValue Then

                ' For example, a cached valid count of 12 gives the caption "Valid Rows (12)". The
                ' first argument must match the tab's name.
                f.Tabs.SetCaption("ClientAssetImport_TorviNo_ValidImport", "Valid Rows (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.Client_ImportCount.Fields.CLIENTASSETIMPORT_TORVINO_VALIDCOUNT, True) & ")")
                f.Tabs.SetCaption("ClientAssetImport_TorviNo_InvalidImport", "Invalid Rows (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.Client_ImportCount.Fields.CLIENTASSETIMPORT_TORVINO_INVALIDCOUNT, True) & ")")
            Else
                ' Without a ClientID no counts are read, and the captions carry no number.
                f.Tabs.SetCaption("ClientAssetImport_TorviNo_ValidImport", "Valid Rows")
                f.Tabs.SetCaption("ClientAssetImport_TorviNo_InvalidImport", "Invalid Rows")
            End If

        End Sub

        Friend Function ClientAssetImport_TorviNo_DeleteInvalid() As Boolean
            Dim f = _cfg.Fields

            Dim question As String = String.Format("Are you sure you want to discard all invalid row(s)?{0}You will not be able to add these invalid row(s) to the TorviNo Limited Asset Owner Library after discarding them. Alternatively you could cancel the import, correct the Excel file and try importing again.", vbCrLf & vbCrLf)
            If Not String.IsNullOrEmpty(question) Then
                ' Only an explicit No stops here. Any other dialog result goes on to delete the
                ' invalid rows.
                If MessageBoxHelper.ShowYesNo(question) = DialogResult.No Then
                    Return False
                End If
            End If

            Dim success As Boolean = True

            Dim result = APSV.DataLayer.ClientAssetImport_TorviNo_DeleteInvalid.Execute()
            If Not result.Success Then
                success = False
                ' Validation failures are shown but not logged. Any other failure is logged and
                ' then shown.
                If result.IsNotValidation Then _
                    MainForm.LogScreenProcResultError(result)

                MessageBoxHelper.ShowOK(result.UserErrorMessage())
            End If


            ' This runs whether or not the delete succeeded, so counts and button states reflect
            ' whatever the delete left behind.
            _cfg.Refresh()

            Return success
        End Function

    End Class

#End Region
End Namespace
