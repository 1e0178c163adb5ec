' Runs the service item editor screen. It handles shortcut keys and field edits, keeps the Save,
' Cancel and Delete buttons and the editability of each field in step with the data, and carries
' out the save, cancel and delete flows. Each field handler marks the shared DataBinder dirty and
' then calls Main_RefreshControlPermissions, which uses Main_IsValid to decide whether Save is
' shown. Handlers whose change affects other fields also call RefreshState, which builds a State
' snapshot and disables controls from it. All shared data lives on the Configuration given to the
' constructor: its Fields, DataBinder, dialog form and abort flag.
Imports RalnoRo.WinForms.Constants
Imports GALROREN.Common.BLL
Imports GALROREN.Common.Structures
Imports GALROREN.Common.DAL.Framework
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Helpers
Imports GALROREN.Common.Helpers

Namespace ServiceItem.Editor
''' <summary>
''' Holds no screen data of its own apart from the last State snapshot and a dirty flag. Everything
''' else is read from and written to the Configuration, so it must be constructed with the same
''' Configuration the screen's fields and binder use.
''' </summary>
Public Class BusinessLogic

    ''' <summary>
    ''' Gives access to the fields, the data binder, the dialog form and the abort/close machinery
    ''' that every method here depends on.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Stores the configuration only. No field or permission is touched until a handler or
    ''' RefreshState runs.
    ''' </summary>
    Public Sub New(config As Configuration)

        _cfg = config
    End Sub
#Region " Form Events "
    ''' <summary>
    ''' Maps function keys and Alt shortcuts onto screen actions. F7 and F8 call SelectNextControl
    ''' from the active control with False and True respectively. F12 and F11 only highlight Save
    ''' and Cancel, while Alt+S and Alt+C actually run them.
    ''' </summary>
    Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)

        With _cfg

            Try
                If e.KeyCode = Keys.F7 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                ElseIf e.KeyCode = Keys.F8 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                ElseIf e.KeyCode = Keys.F12 Then
                    _cfg.Fields.MainSaveButton.Highlight()
                ElseIf e.Alt And e.KeyCode = Keys.S Then
                    'Main SaveButton
                    If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
                        _cfg.Fields.MainSaveButton.Select()
                        ' Passes Nothing for sender and event args because MainSaveButton_Click
                        ' reads neither. It checks the button's permission again itself before
                        ' saving.
                        _cfg.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                    End If
                ElseIf e.KeyCode = Keys.F11 Then
                    _cfg.Fields.MainCancelButton.Highlight()
                ElseIf e.Alt And e.KeyCode = Keys.C Then
                    'Main CancelButton
                    If _cfg.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
                        _cfg.Fields.MainCancelButton.Select()
                        ' Cancel is run only when the Cancel button's current permission is
                        ' Enabled. Main_RefreshControlPermissions always sets it to Enabled, so in
                        ' practice this usually goes through.
                        _cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                End If

            Catch ex As GALROREN.Common.Structures.ScreenDataException
                ' A ScreenDataException carries its own parameter text and user-facing message, so
                ' these are passed on. The general catch below passes Nothing for them instead.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ServiceItem\ServiceItem.Editor\BusinessLogic.vb", "KeyDown")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ServiceItem\ServiceItem.Editor\BusinessLogic.vb", "KeyDown")
            Finally
                ' This check sits in Finally, so it runs whenever the abort flag is set by the
                ' time the handler ends, and not only after this handler caught an exception.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End With
    End Sub




#End Region

#Region " ServiceContractID "

    ''' <summary>
    ''' Caches whether the chosen service contract already has processed asset service items.
    ''' GetState later uses the cached flag to lock fields, and PreSave uses it to ask for
    ''' confirmation. With no contract the flag is reset to False, so nothing is locked and no
    ''' prompt appears.
    ''' </summary>
    Public Sub ServiceContractID_TextChanged(sender As System.Object, e As System.EventArgs)
        Try
            With _cfg.Fields
                If .ServiceContractID.HasValue Then
                    ' Looks up the contract record by its ID and reads a single Boolean column
                    ' from it. A failed lookup surfaces as an exception and is handled by the
                    ' catches below.
                    .HasProcessedAssetServiceItem = APSV.DataLayer.ServiceContract.Get(.ServiceContractID).GetSingleValue(Of Boolean)(DAL.Silos.ServiceContract.Fields.HASPROCESSEDASSETSERVICEITEM, True)
                Else
                    .HasProcessedAssetServiceItem = False
                End If
            End With
        Catch ex As GALROREN.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ServiceItem\ServiceItem.Editor\BusinessLogic.vb", "ServiceContractID_TextChanged")
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ServiceItem\ServiceItem.Editor\BusinessLogic.vb", "ServiceContractID_TextChanged")
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

#End Region

#Region " HasSoftwareCodeCheckBox "

    ''' <summary>
    ''' Marks the form dirty and recomputes only the Save, Cancel and Delete buttons. GetState does
    ''' not read this checkbox, so field enablement is left as it is.
    ''' </summary>
    Public Sub HasSoftwareCodeCheckBox_ToggleStateChanged(sender As System.Object, e As System.EventArgs)

        With _cfg.Fields
            Try


                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(UserInteractionType.DataValueChanged)


            Catch ex As GALROREN.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ServiceItem\ServiceItem.Editor\BusinessLogic.vb", "HasSoftwareCodeCheckBox_ToggleStateChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ServiceItem\ServiceItem.Editor\BusinessLogic.vb", "HasSoftwareCodeCheckBox_ToggleStateChanged")
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try


        End With
    End Sub

#End Region

#Region " IsActiveCheckBox "

    ''' <summary>
    ''' Same pattern as the other simple handlers: the change only makes the form dirty. Neither
    ''' Main_IsValid nor GetState reads this checkbox, so only the button permissions are refreshed.
    ''' </summary>
    Public Sub IsActiveCheckBox_ToggleStateChanged(sender As System.Object, e As System.EventArgs)

        With _cfg.Fields
            Try


                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(UserInteractionType.DataValueChanged)


            Catch ex As GALROREN.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ServiceItem\ServiceItem.Editor\BusinessLogic.vb", "IsActiveCheckBox_ToggleStateChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ServiceItem\ServiceItem.Editor\BusinessLogic.vb", "IsActiveCheckBox_ToggleStateChanged")
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try


        End With
    End Sub

#End Region

#Region " IsAutoDestructionApprovedOnCriticalFailCheckBox "

    ''' <summary>
    ''' Toggling this checkbox only affects dirtiness and the buttons. The service item type handler
    ''' also forces it back to unchecked on every type change.
    ''' </summary>
    Public Sub IsAutoDestructionApprovedOnCriticalFailCheckBox_ToggleStateChanged(sender As System.Object, e As System.EventArgs)

        With _cfg.Fields
            Try


                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(UserInteractionType.DataValueChanged)


            Catch ex As GALROREN.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ServiceItem\ServiceItem.Editor\BusinessLogic.vb", "IsAutoDestructionApprovedOnCriticalFailCheckBox_ToggleStateChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ServiceItem\ServiceItem.Editor\BusinessLogic.vb", "IsAutoDestructionApprovedOnCriticalFailCheckBox_ToggleStateChanged")
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try


        End With
    End Sub

#End Region

#Region " IsTestResultDiffCheckBox "

    ''' <summary>
    ''' Keeps the test result range consistent with the checkbox. Unchecking clears both bounds, and
    ''' RefreshState then disables them.
    ''' </summary>
    Public Sub IsTestResultDiffCheckBox_ToggleStateChanged(sender As System.Object, e As System.EventArgs)

        With _cfg.Fields
            Try


                ' Clearing happens before the dirty flag is set and before the refresh, so the
                ' cleared bounds are what gets saved. When the box is checked the typed values are
                ' kept.
                If Not .IsTestResultDiffCheckBox.IsChecked Then .MaxTestResultDiffTextBox.Value = Nothing
                If Not .IsTestResultDiffCheckBox.IsChecked Then .MinTestResultDiffTextBox.Value = Nothing

                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(UserInteractionType.DataValueChanged)
                ' Needed because the last State argument depends on this checkbox. For example,
                ' unchecking it sets that argument to True, which disables both the Max and Min
                ' text boxes.
                RefreshState()

            Catch ex As GALROREN.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ServiceItem\ServiceItem.Editor\BusinessLogic.vb", "IsTestResultDiffCheckBox_ToggleStateChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ServiceItem\ServiceItem.Editor\BusinessLogic.vb", "IsTestResultDiffCheckBox_ToggleStateChanged")
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try


        End With
    End Sub

#End Region

#Region " MaxTestResultDiffTextBox "

    ''' <summary>
    ''' Editing the upper bound only dirties the form. Whether the box is editable at all is decided
    ''' in RefreshState from the test result checkbox.
    ''' </summary>
    Public Sub MaxTestResultDiffTextBox_TextChanged(sender As System.Object, e As System.EventArgs)

        With _cfg.Fields
            Try


                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(UserInteractionType.DataValueChanged)


            Catch ex As GALROREN.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ServiceItem\ServiceItem.Editor\BusinessLogic.vb", "MaxTestResultDiffTextBox_TextChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ServiceItem\ServiceItem.Editor\BusinessLogic.vb", "MaxTestResultDiffTextBox_TextChanged")
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try


        End With
    End Sub

#End Region

#Region " MinTestResultDiffTextBox "

    ''' <summary>
    ''' Mirrors the upper bound handler. Neither bound is checked by Main_IsValid, so they never
    ''' block Save on their own.
    ''' </summary>
    Public Sub MinTestResultDiffTextBox_TextChanged(sender As System.Object, e As System.EventArgs)

        With _cfg.Fields
            Try


                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(UserInteractionType.DataValueChanged)


            Catch ex As GALROREN.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ServiceItem\ServiceItem.Editor\BusinessLogic.vb", "MinTestResultDiffTextBox_TextChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ServiceItem\ServiceItem.Editor\BusinessLogic.vb", "MinTestResultDiffTextBox_TextChanged")
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try


        End With
    End Sub

#End Region

#Region " ServiceItemNameTextBox "

    ''' <summary>
    ''' The name is one of the three values Main_IsValid requires. Typing here can therefore switch
    ''' Save from hidden to enabled once the contract and type are also set.
    ''' </summary>
    Public Sub ServiceItemNameTextBox_TextChanged(sender As System.Object, e As System.EventArgs)

        With _cfg.Fields
            Try


                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(UserInteractionType.DataValueChanged)


            Catch ex As GALROREN.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ServiceItem\ServiceItem.Editor\BusinessLogic.vb", "ServiceItemNameTextBox_TextChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ServiceItem\ServiceItem.Editor\BusinessLogic.vb", "ServiceItemNameTextBox_TextChanged")
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try


        End With
    End Sub

#End Region

#Region " ServiceItemTypeIDComboBox "

    ''' <summary>
    ''' Changing the service item type reloads the invoice line types available for it, clears the
    ''' fields that depend on the type, and re-reads the type's capability flags before recomputing
    ''' buttons and field enablement.
    ''' </summary>
    Public Sub ServiceItemTypeIDComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)

        With _cfg.Fields
            Try

                ' The old invoice line type belongs to the previous type's list, so it is cleared
                ' before that list is replaced.
                .InvoiceLineTypeIDComboBox.SelectedValue = Nothing

                If .ServiceItemTypeIDComboBox.SelectedValue.HasValue Then
                    ' The dependency permission is a separate layer from the state permission set
                    ' in RefreshState. Both are set on the same combo box.
                    .InvoiceLineTypeIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled

                    ' Fetches the invoice line types for the selected type into the SCREENDATA
                    ' cache item. An unsuccessful result is turned into a ScreenDataException,
                    ' which the catch below turns into an abort and close.
                    SCREENDATA.InvoiceLineTypeIDComboBox_CACHEITEM = APSV.DataLayer.InvoiceLineType_SimpleList.Get(.ServiceItemTypeIDComboBox.SelectedValue)
                    If Not SCREENDATA.InvoiceLineTypeIDComboBox_CACHEITEM.Success Then Throw New GALROREN.Common.Structures.ScreenDataException(SCREENDATA.InvoiceLineTypeIDComboBox_CACHEITEM, False, False)
                    ' Events are suppressed only while the combo box is refilled from the new
                    ' data, then turned back on right after Initialize.
                    Global.RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
                    .InvoiceLineTypeIDComboBox.Initialize(SCREENDATA.InvoiceLineTypeIDComboBox_CACHEITEM.Data, DAL.Silos.InvoiceLineType_SimpleList.Fields.INVOICELINETYPEID, DAL.Silos.InvoiceLineType_SimpleList.Fields.INVOICELINETYPENAME)
                    Global.RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
                Else
                    ' With no type selected there is no list to offer, so the combo box is
                    ' disabled through its dependency permission.
                    .InvoiceLineTypeIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                End If
                ' Together with the next five lines, every type change clears HasSoftwareCode,
                ' InvoiceLineType and IsAutoDestructionApprovedOnCriticalFail, whether or not a
                ' new type is selected.
                If .ServiceItemTypeIDComboBox.SelectedValue Is Nothing Then .HasSoftwareCodeCheckBox.IsChecked = False
                If .ServiceItemTypeIDComboBox.SelectedValue.HasValue Then .HasSoftwareCodeCheckBox.IsChecked = False
                If Not .ServiceItemTypeIDComboBox.SelectedValue.HasValue Then .InvoiceLineTypeIDComboBox.SelectedValue = Nothing
                If .ServiceItemTypeIDComboBox.SelectedValue.HasValue Then .InvoiceLineTypeIDComboBox.SelectedValue = Nothing
                If Not .ServiceItemTypeIDComboBox.SelectedValue.HasValue Then .IsAutoDestructionApprovedOnCriticalFailCheckBox.IsChecked = False
                If .ServiceItemTypeIDComboBox.SelectedValue.HasValue Then .IsAutoDestructionApprovedOnCriticalFailCheckBox.IsChecked = False
                ' Reads the type record's CANHAVESOFTWARECODE column, or uses False when no type
                ' is chosen. GetState turns a False value here into a disabled software code
                ' checkbox.
                If .ServiceItemTypeIDComboBox.SelectedValue.HasValue Then .CanHaveSoftwareCode = APSV.DataLayer.ServiceItemType.Get(.ServiceItemTypeIDComboBox.SelectedValue).GetSingleValue(Of Boolean)(DAL.Silos.ServiceItemType.Fields.CANHAVESOFTWARECODE, True) Else .CanHaveSoftwareCode = False
                ' Same lookup for CANHAVETESTRESULTDIFF. The type record is fetched again rather
                ' than reused from the line above.
                If .ServiceItemTypeIDComboBox.SelectedValue.HasValue Then .CanHaveTestResultDiff = APSV.DataLayer.ServiceItemType.Get(.ServiceItemTypeIDComboBox.SelectedValue).GetSingleValue(Of Boolean)(DAL.Silos.ServiceItemType.Fields.CANHAVETESTRESULTDIFF, True) Else .CanHaveTestResultDiff = False

                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(UserInteractionType.DataValueChanged)
                ' Must come after the two flags above are updated, because GetState reads them
                ' along with the selected type's data row.
                RefreshState()

            Catch ex As GALROREN.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ServiceItem\ServiceItem.Editor\BusinessLogic.vb", "ServiceItemTypeIDComboBox_SelectedValueChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ServiceItem\ServiceItem.Editor\BusinessLogic.vb", "ServiceItemTypeIDComboBox_SelectedValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try


        End With
    End Sub

#End Region

#Region " InvoiceLineTypeIDComboBox "

    ''' <summary>
    ''' Choosing an invoice line type only dirties the form. It is not one of the values
    ''' Main_IsValid requires.
    ''' </summary>
    Public Sub InvoiceLineTypeIDComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)

        With _cfg.Fields
            Try


                _cfg.DataBinder.IsDirty = True

                Main_RefreshControlPermissions(UserInteractionType.DataValueChanged)


            Catch ex As GALROREN.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ServiceItem\ServiceItem.Editor\BusinessLogic.vb", "InvoiceLineTypeIDComboBox_SelectedValueChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ServiceItem\ServiceItem.Editor\BusinessLogic.vb", "InvoiceLineTypeIDComboBox_SelectedValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try


        End With
    End Sub

#End Region


#Region " ControlPermissions "

    ''' <summary>
    ''' Sets the modal permission of the three main buttons. Save is Enabled only when the form is
    ''' dirty and Main_IsValid passes, and is Hidden otherwise. Delete is Enabled only for a record
    ''' that already has a ServiceItemID. For example, a new dirty record with a contract, name and
    ''' type shows Save but not Delete.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)

        With _cfg.Fields

            Dim formDirty As Boolean = _cfg.DataBinder.IsDirty
            Dim isValid As Boolean = True

            If Not Main_IsValid() Then isValid = False
            ' Remembers the dirty flag seen at this refresh in a class field.
            If formDirty <> Main_RefreshControlPermissions_PreviousFormDirty Then Main_RefreshControlPermissions_PreviousFormDirty = formDirty

            If formDirty AndAlso isValid <> False Then
                .MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
            Else
                .MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
            End If

            If Not formDirty Then
                ' A clean form gets the button's default caption back. A dirty one is relabelled
                ' "&Cancel", where the ampersand makes C the button's mnemonic key.
                .MainCancelButton.ResetCaption()
            Else
                .MainCancelButton.Caption = "&Cancel"

            End If
            ' Cancel stays available in every case, so the user can always leave the screen.
            .MainCancelButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled

            If .ServiceItemID.HasValue Then
                .MainDeleteButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
            Else
                .MainDeleteButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
            End If


        End With
    End Sub


    ''' <summary>
    ''' Returns False at the first missing required value and True only when all three are present.
    ''' For example, a contract and a name with no type selected gives False, which keeps Save
    ''' hidden.
    ''' </summary>
    Function Main_IsValid() As Boolean


        With _cfg.Fields
            If Not .ServiceContractID.HasValue Then
                Return False
            End If
            If .ServiceItemNameTextBox.Value Is Nothing Then
                Return False
            End If
            If .ServiceItemTypeIDComboBox.SelectedValue Is Nothing Then
                Return False
            End If

        End With

        Return True
    End Function

#End Region

#Region " State "
    ''' <summary>
    ''' Builds the State snapshot from field values, passing the arguments to State's constructor in
    ''' order. Two arguments test whether ServiceItemID is Nothing or set. Two compare the CanHave
    ''' flags with False through ExactMatch. One is the processed flag combined with an existing
    ''' record. One is the cleaning check and functional test test. The last compares the test
    ''' result checkbox with False.
    ''' </summary>
    Protected Function GetState() as State
        With _cfg.Fields
            ' The sixth argument is True when no type is selected, or when the selected type row
            ' is neither a cleaning check nor a functional test. For example, a type whose
            ' ISCLEANINGCHECK is True makes it False, and the invoice line type combo box stays
            ' enabled.
            Return New State(.ServiceItemID Is Nothing,
                ExactMatch(.CanHaveSoftwareCode, false),
                ExactMatch(.CanHaveTestResultDiff, false),
                .ServiceItemID IsNot Nothing,
                ExactMatch(.HasProcessedAssetServiceItem, true) AndAlso .ServiceItemID IsNot Nothing,
                (.ServiceItemTypeIDComboBox.SelectedValue Is Nothing OrElse ExactMatch(.ServiceItemTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(Common.DAL.Silos.ServiceItemType.Fields.ISCLEANINGCHECK), false)) AndAlso 
                (.ServiceItemTypeIDComboBox.SelectedValue Is Nothing OrElse ExactMatch(.ServiceItemTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(Common.DAL.Silos.ServiceItemType.Fields.ISFUNCTIONALTEST), false)),
                ExactMatch(.IsTestResultDiffCheckBox.IsChecked, false))
        End With
    End Function
    ''' <summary>
    ''' Holds the snapshot from the most recent RefreshState. Until RefreshState first runs it is
    ''' the default value of State.
    ''' </summary>
    Private _currentState as State
    ''' <summary>
    ''' Lets other classes in the assembly read the last snapshot without rebuilding it from the
    ''' fields.
    ''' </summary>
    Friend ReadOnly Property CurrentState As State
        Get
            Return _currentState
        End Get
    End Property
    ''' <summary>
    ''' Recomputes field enablement in three phases: reset every state permission, disable the
    ''' controls whose conditions hold, then apply. The reset must come first, otherwise a control
    ''' disabled by an earlier state would stay disabled after its condition cleared.
    ''' </summary>
    Public Sub RefreshState()
        Try
            With _cfg.Fields
			    _currentState = GetState()
                ' Set to default state
                .MainSaveButton.ControlPermissions.ResetState()
                .MainDeleteButton.ControlPermissions.ResetState()
                 .HasSoftwareCodeCheckBox.ControlPermissions.ResetState()
                 .IsTestResultDiffCheckBox.ControlPermissions.ResetState()
                 .MaxTestResultDiffTextBox.ControlPermissions.ResetState()
                 .MinTestResultDiffTextBox.ControlPermissions.ResetState()
                 .ServiceItemNameTextBox.ControlPermissions.ResetState()
                 .ServiceItemTypeIDComboBox.ControlPermissions.ResetState()
                 .InvoiceLineTypeIDComboBox.ControlPermissions.ResetState()
                ' //Check States and Setup Controls
				If _currentState.CanNotHaveSoftwareCode Then .HasSoftwareCodeCheckBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                ' Rules only ever set Disabled after the reset, so a control ends up disabled if
                ' any one of its conditions holds. For example, the software code checkbox is
                ' disabled either when the type cannot have software code or when the contract has
                ' processed asset service items.
                If _currentState.HasProcessedAssetServiceItem Then .HasSoftwareCodeCheckBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                ' This is the only rule that reads the cleaning check and functional test snapshot
                ' value.
                If _currentState.IsNotCleaningCheckAndIsNotFunctionalTest Then Me._cfg.Fields.InvoiceLineTypeIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                If _currentState.CanNotHaveTestResultDiff Then .IsTestResultDiffCheckBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                If _currentState.HasProcessedAssetServiceItem Then .IsTestResultDiffCheckBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                If _currentState.IsNotTestResultDiff Then Me._cfg.Fields.MaxTestResultDiffTextBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                If _currentState.IsNotTestResultDiff Then Me._cfg.Fields.MinTestResultDiffTextBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                If _currentState.HasProcessedAssetServiceItem Then .ServiceItemNameTextBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                ' Edit is the snapshot value for an existing record, so once a service item is
                ' saved its type is locked even when nothing has been processed yet.
                If _currentState.Edit Then Me._cfg.Fields.ServiceItemTypeIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                If _currentState.HasProcessedAssetServiceItem Then Me._cfg.Fields.ServiceItemTypeIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled

                ' //Apply Permissions
                .HasSoftwareCodeCheckBox.ControlPermissions.ApplyPermissionType()
                ' Apply runs only after every StatePermissionType has been decided, so each
                ' control is updated once, with its final value.
                .IsTestResultDiffCheckBox.ControlPermissions.ApplyPermissionType()
                .MaxTestResultDiffTextBox.ControlPermissions.ApplyPermissionType()
                .MinTestResultDiffTextBox.ControlPermissions.ApplyPermissionType()
                .ServiceItemNameTextBox.ControlPermissions.ApplyPermissionType()
                .ServiceItemTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                .InvoiceLineTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
                .MainDeleteButton.ControlPermissions.ApplyPermissionType()
            End With
        Catch ex As GALROREN.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ServiceItem\ServiceItem.Editor\BusinessLogic.vb", "RefreshState")
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ServiceItem\ServiceItem.Editor\BusinessLogic.vb", "RefreshState")
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

#End Region

#Region " Main Save/Cancel/Delete "

    ''' <summary>
    ''' Written by Main_RefreshControlPermissions whenever the dirty flag changes between refreshes.
    ''' </summary>
    Private Main_RefreshControlPermissions_PreviousFormDirty As Boolean

    ''' <summary>
    ''' Saves only when Save is enabled and both pre-save checks pass. On success the dialog either
    ''' closes with OK, reloads the saved record, or resets to a fresh form, depending on the
    ''' configuration flags. PostSaveDelete then re-sorts the contract's items and refreshes asset
    ''' service items.
    ''' </summary>
    Public Sub MainSaveButton_Click(sender As System.Object, e As System.EventArgs)

        Dim continueSave As Boolean = True
        Dim deleteChildren As Boolean = False

        With _cfg.Fields

            ' AndAlso short-circuits from left to right, so the confirmation prompt in PreSave
            ' appears only if the button is enabled and the binder's Main_PreSave succeeded.
            If .MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled AndAlso _cfg.DataBinder.Main_PreSave AndAlso _cfg.BusinessLogic.PreSave Then

                Dim saveResult As Boolean = _cfg.DataBinder.Main_Save()
                If saveResult Then deleteChildren = True
                If saveResult And continueSave Then
                    If _cfg.IsCloseOnSave Then
                        _cfg.DialogForm.DialogResult = DialogResult.OK
                    ElseIf Not _cfg.IsResetOnSave Then
                        _cfg.IsInitialised = False
                        ' Copies the current ServiceItemID into the spawn parameters so that the
                        ' Refresh below reloads this record instead of the one the screen was
                        ' opened with.
                        _cfg.SpawnParameters.ServiceItemID = .ServiceItemID
                        _cfg.Refresh()
                    End If
                End If
                ' Runs after any successful save, whichever branch ran above. In the reload case
                ' it runs after Refresh, so it reads the field values as reloaded.
                If deleteChildren Then _cfg.BusinessLogic.PostSaveDelete()
                ' The reset-on-save reload comes last, after PostSaveDelete has used the saved
                ' record's contract and item IDs.
                If saveResult And continueSave AndAlso _cfg.IsResetOnSave Then
                    _cfg.IsInitialised = False
                    _cfg.Refresh()
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Closes with a Cancel result straight away. There is no prompt about unsaved changes here,
    ''' even when the form is dirty.
    ''' </summary>
    Public Sub CancelButton_Click(sender As System.Object, e As System.EventArgs)

        With _cfg.Fields
            _cfg.DialogForm.DialogResult = DialogResult.Cancel
            _cfg.DialogForm.Close()
        End With

    End Sub

    ''' <summary>
    ''' Deletes only after the user answers Yes. On success it sets an OK dialog result and then
    ''' re-sorts and refreshes the dependent data through PostSaveDelete.
    ''' </summary>
    Public Sub DeleteButton_Click(sender As System.Object, e As System.EventArgs)

        With _cfg.Fields
            If MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False) = DialogResult.Yes Then
                Dim deleteResult As Boolean = _cfg.DataBinder.Delete()
                If deleteResult Then
                    _cfg.DialogForm.DialogResult = DialogResult.OK
                End If
                If deleteResult Then _cfg.BusinessLogic.PostSaveDelete()
            End If
        End With

    End Sub

    ''' <summary>
    ''' Runs two follow-up procedures after a save or delete. The second runs even if the first
    ''' fails. The result is False if either fails, and each failure is shown to the user.
    ''' </summary>
    Friend Function PostSaveDelete() As Boolean
        With _cfg.Fields
            Dim Result As Boolean = True
            Dim spResult As ProcResult
            spResult = APSV.DataLayer.ServiceItem_SortOrder.Execute(.ServiceContractID)
            If Not spResult.Success Then
                Result = False
                ' Only non-validation failures are logged. Validation failures are just shown as a
                ' message on the next line.
                If spResult.IsNotValidation Then MainForm.LogScreenProcResultError(spResult, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ServiceItem\ServiceItem.Editor\BusinessLogic.vb", "PostSaveDelete")
                MessageBoxHelper.ShowOK(spResult.UserErrorMessage(Nothing, Nothing), False)
            End If
            ' Refreshes asset service items for this service item only, passing Nothing for the
            ' other two arguments.
            spResult = APSV.DataLayer.AssetServiceItem_Refresh.Execute(Nothing, .ServiceItemID, Nothing)
            If Not spResult.Success Then
                Result = False
                If spResult.IsNotValidation Then MainForm.LogScreenProcResultError(spResult, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ServiceItem\ServiceItem.Editor\BusinessLogic.vb", "PostSaveDelete")
                MessageBoxHelper.ShowOK(spResult.UserErrorMessage(Nothing, Nothing), False)
            End If
            Return Result
        End With
    End Function

#End Region

    ''' <summary>
    ''' Returns False, which blocks the save, only when the contract already has processed asset
    ''' service items and the user answers No to the warning. Otherwise it returns True without
    ''' asking.
    ''' </summary>
    Friend Function PreSave() As Boolean
        Dim Result As Boolean = True
        With _cfg.Fields
            ' GetValueOrDefault treats an unknown processed flag as False, which gives an empty
            ' message. For example, a contract with no processed items gives an empty message, so
            ' no prompt is shown.
            Dim message As String = $"{If(.HasProcessedAssetServiceItem.GetValueOrDefault, "Are you sure you want to change this Service Step? This Service Contract has already been confirmed.", "")}"
            If Not String.IsNullOrEmpty(message) AndAlso MessageBoxHelper.ShowYesNo(message, False) = DialogResult.No Then
                Result = False
            Else
                Result = True
            End If
        End With
        Return Result
    End Function

End Class
End Namespace
