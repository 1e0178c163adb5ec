' Drives an editor screen for a service item's failure category. It reacts to field changes by
' pulling related values from the data layer, keeps the save, cancel and delete buttons in step
' with whether the form is dirty and valid, and carries out save, cancel and delete. Data flows
' from the chosen service item to its contract and item type, from the item type to the list of
' failure categories, and from the chosen category to the invoice flags. Most change handlers mark
' the binder dirty and then call Main_RefreshControlPermissions, which consults Main_IsValid.
' RefreshState separately turns field values into a State and locks fields from it, and handlers
' route exceptions to the configuration's abort-and-close path.
Imports GALROREN.Common
Imports GALROREN.Common.Enums
Imports GALROREN.Common.DAL.Silos
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.Helpers

Namespace ServiceItemFailureCategory.Editor
    ''' <summary>
    ''' Holds no field values of its own: everything it reads or writes goes through _cfg.Fields and
    ''' _cfg.DataBinder, so both must be set up on the configuration before any handler here runs.
    ''' </summary>
    Public Class BusinessLogic

        ''' <summary>
        ''' Shared screen configuration; it is also the route back to this object, through
        ''' _cfg.BusinessLogic, in KeyDown.
        ''' </summary>
        Private ReadOnly _cfg As Editor.Configuration
        ''' <summary>
        ''' Written only by RefreshState, so it stays Nothing until RefreshState has run at least
        ''' once.
        ''' </summary>
        Private _currentState As Editor.State

        ''' <summary>
        ''' Returns the state last computed by RefreshState; nothing is recomputed on read, so it
        ''' can lag behind the fields until RefreshState is called again.
        ''' </summary>
        Friend ReadOnly Property CurrentState As Editor.State
            Get
                Return _currentState
            End Get
        End Property

#Region " Constructors "

        ''' <summary>
        ''' Only stores the configuration; no fields are read here, so building this object has no
        ''' effect on the screen.
        ''' </summary>
        Public Sub New(ByVal config As Editor.Configuration)

            _cfg = config

        End Sub

#End Region

#Region " Handlers "

        ''' <summary>
        ''' Screen-wide shortcut keys: F7 and F8 move focus, F12 and F11 highlight the save and
        ''' cancel buttons, and Alt+S or Alt+C press them. Only the first matching branch runs,
        ''' tested in that order.
        ''' </summary>
        Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)

            Try

                With _cfg

                    ' Never assigned, so F7 passes False to SelectNextControl while F8 passes
                    ' True.
                    Dim forScreen As Boolean

                    If e.KeyCode = Keys.F7 Then

                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, forScreen)

                    ElseIf e.KeyCode = Keys.F8 Then

                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)

                    ElseIf e.KeyCode = Keys.F12 Then

                        _cfg.Fields.MainSaveButton.Highlight()

                    ElseIf e.Alt And e.KeyCode = Keys.S AndAlso _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Available Then

                        ' Reached on Alt+S only while the save button is Available; the click
                        ' handler is called directly with no sender or arguments, and it checks
                        ' the same permission again itself.
                        _cfg.Fields.MainSaveButton.Select()
                        _cfg.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)

                    ElseIf e.KeyCode = Keys.F11 Then

                        _cfg.Fields.MainCancelButton.Highlight()

                    ElseIf e.Alt And e.KeyCode = Keys.C AndAlso _cfg.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Available Then

                        ' Alt+C likewise requires the cancel button to be Available before the
                        ' dialog is cancelled and closed.
                        _cfg.Fields.MainCancelButton.Select()
                        _cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)

                    End If

                End With

            Catch ex As Structures.ScreenDataException

                ' A ScreenDataException carries its own message, parameter text and user-facing
                ' message into the abort call; the last two arguments identify where the failure
                ' happened.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ServiceItemFailureCategory\ServiceItemFailureCategory.Editor\BusinessLogic.vb", "KeyDown")

            Catch ex As Exception

                ' Any other exception is passed on its own, leaving the message slots at their
                ' defaults.
                _cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ServiceItemFailureCategory\ServiceItemFailureCategory.Editor\BusinessLogic.vb", "KeyDown")

            Finally

                ' Runs whether or not an exception occurred, so an abort flagged by either catch
                ' escalates to the main form's critical-error handling.
                If _cfg.IsAbortAndClose() Then

                    MainForm.ScreenCriticalError(_cfg)

                End If

            End Try

        End Sub

        ''' <summary>
        ''' Derives three values from the chosen service item: its contract ID, full name and item
        ''' type ID, clearing each when no item is chosen. Each value comes from a separate
        ''' data-layer fetch of the same item.
        ''' </summary>
        Public Sub ServiceItemID_TextChanged(ByVal sender As Object, ByVal e As EventArgs)

            Try

                With _cfg.Fields

                    If .ServiceItemID.HasValue Then
                        .ServiceContractID = APSV.DataLayer.ServiceItem.Get(.ServiceItemID).GetSingleValue(Of Integer?)(DAL.Silos.ServiceItem.Fields.SERVICECONTRACTID, True)
                    Else
                        .ServiceContractID = Nothing
                    End If
                    ' Called right after the contract ID is set, so HasProcessedAssetServiceItem
                    ' is recomputed from the new contract; moving this call above the assignment
                    ' would leave it reflecting the previous contract.
                    ServiceContractID_TextChanged(sender, e)

                    If .ServiceItemID.HasValue Then
                        .ServiceItemFullName = APSV.DataLayer.ServiceItem.Get(.ServiceItemID).GetSingleValue(Of String)(DAL.Silos.ServiceItem.Fields.SERVICEITEMFULLNAME, True)
                    Else
                        .ServiceItemFullName = Nothing
                    End If

                    If .ServiceItemID.HasValue Then
                        .ServiceItemTypeID = APSV.DataLayer.ServiceItem.Get(.ServiceItemID).GetSingleValue(Of Integer?)(DAL.Silos.ServiceItem.Fields.SERVICEITEMTYPEID, True)
                    Else
                        .ServiceItemTypeID = Nothing
                    End If
                    ' Likewise follows the type ID assignment, so the failure category list is
                    ' reloaded for the new item type.
                    ServiceItemTypeID_TextChanged(sender, e)

                End With

            Catch ex As Structures.ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ServiceItemFailureCategory\ServiceItemFailureCategory.Editor\BusinessLogic.vb", "ServiceItemID_TextChanged")

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ServiceItemFailureCategory\ServiceItemFailureCategory.Editor\BusinessLogic.vb", "ServiceItemID_TextChanged")

            Finally

                If _cfg.IsAbortAndClose() Then

                    MainForm.ScreenCriticalError(_cfg)

                End If

            End Try

        End Sub

        ''' <summary>
        ''' Keeps the photo-required checkbox in step with the chosen failure type. With a type
        ''' selected, the box takes that type's ISCRITICAL value; with none, it is unchecked. For
        ''' example, picking a type whose ISCRITICAL is True ticks the box.
        ''' </summary>
        Public Sub FailureTypeIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

            Try

                With _cfg.Fields
                    If Not .FailureTypeIDComboBox.SelectedValue.HasValue Then .IsPhotoReqOnNonRepairableFailureCheckBox.IsChecked = False
                    If .FailureTypeIDComboBox.SelectedValue.HasValue Then
                        .IsPhotoReqOnNonRepairableFailureCheckBox.IsChecked = False
                    End If

                    If .FailureTypeIDComboBox.SelectedValue.HasValue Then
                        .IsPhotoReqOnNonRepairableFailureCheckBox.IsChecked = APSV.DataLayer.FailureType.Get(.FailureTypeIDComboBox.SelectedValue).GetSingleValue(Of Boolean)(FailureType.Fields.ISCRITICAL, True)
                    Else
                        .IsPhotoReqOnNonRepairableFailureCheckBox.IsChecked = False
                    End If

                    ' The record is marked dirty before permissions are refreshed, because the
                    ' refresh enables save only for a dirty, valid form.
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.None)

                End With

            Catch ex As Structures.ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ServiceItemFailureCategory\ServiceItemFailureCategory.Editor\BusinessLogic.vb", "FailureTypeIDComboBox_SelectedValueChanged")

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ServiceItemFailureCategory\ServiceItemFailureCategory.Editor\BusinessLogic.vb", "FailureTypeIDComboBox_SelectedValueChanged")

            Finally

                If _cfg.IsAbortAndClose() Then

                    MainForm.ScreenCriticalError(_cfg)

                End If

            End Try

        End Sub

        ''' <summary>
        ''' Only marks the form dirty and refreshes button permissions; the repairable,
        ''' photo-required and warranty-year handlers follow the same pattern.
        ''' </summary>
        Public Sub IsActiveCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)

            Try

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.None)

                End With

            Catch ex As Structures.ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ServiceItemFailureCategory\ServiceItemFailureCategory.Editor\BusinessLogic.vb", "IsActiveCheckBox_ToggleStateChanged")

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ServiceItemFailureCategory\ServiceItemFailureCategory.Editor\BusinessLogic.vb", "IsActiveCheckBox_ToggleStateChanged")

            Finally

                If _cfg.IsAbortAndClose() Then

                    MainForm.ScreenCriticalError(_cfg)

                End If

            End Try

        End Sub

        ''' <summary>
        ''' Same dirty-and-refresh pattern as IsActiveCheckBox_ToggleStateChanged.
        ''' </summary>
        Public Sub IsRepairableCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)

            Try

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.None)

                End With

            Catch ex As Structures.ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ServiceItemFailureCategory\ServiceItemFailureCategory.Editor\BusinessLogic.vb", "IsRepairableCheckBox_ToggleStateChanged")

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ServiceItemFailureCategory\ServiceItemFailureCategory.Editor\BusinessLogic.vb", "IsRepairableCheckBox_ToggleStateChanged")

            Finally

                If _cfg.IsAbortAndClose() Then

                    MainForm.ScreenCriticalError(_cfg)

                End If

            End Try

        End Sub

        ''' <summary>
        ''' Keeps the warranty-years field in step with the warranty checkbox, and is the only
        ''' change handler that also calls RefreshState.
        ''' </summary>
        Public Sub IsWarrantyCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)

            Try

                With _cfg.Fields

                    If .IsWarrantyCheckBox.IsChecked = True Then
                        ' The trailing asterisk marks the field as required, matching the
                        ' Main_IsValid rule that a checked warranty needs a year value.
                        .WarrantyYearTextBox_Label.Caption = "Warranty Years: *"
                    Else
                        .WarrantyYearTextBox_Label.Caption = "Warranty Years: "
                    End If
                    ' Unchecking discards any entered year; checking the box again does not
                    ' restore it.
                    If .IsWarrantyCheckBox.IsChecked = False Then .WarrantyYearTextBox.Value = Nothing

                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.None)
                    ' RefreshState rebuilds the State from the checkbox, and its IsNotWarranty
                    ' flag is what locks the year field when warranty is off.
                    RefreshState()

                End With

            Catch ex As Structures.ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ServiceItemFailureCategory\ServiceItemFailureCategory.Editor\BusinessLogic.vb", "IsWarrantyCheckBox_ToggleStateChanged")

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ServiceItemFailureCategory\ServiceItemFailureCategory.Editor\BusinessLogic.vb", "IsWarrantyCheckBox_ToggleStateChanged")

            Finally

                If _cfg.IsAbortAndClose() Then

                    MainForm.ScreenCriticalError(_cfg)

                End If

            End Try

        End Sub

        ''' <summary>
        ''' Same dirty-and-refresh pattern; Main_IsValid checks the year only for presence, not for
        ''' its range.
        ''' </summary>
        Public Sub WarrantyYearTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)

            Try

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.None)

                End With

            Catch ex As Structures.ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ServiceItemFailureCategory\ServiceItemFailureCategory.Editor\BusinessLogic.vb", "WarrantyYearTextBox_TextChanged")

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ServiceItemFailureCategory\ServiceItemFailureCategory.Editor\BusinessLogic.vb", "WarrantyYearTextBox_TextChanged")

            Finally

                If _cfg.IsAbortAndClose() Then

                    MainForm.ScreenCriticalError(_cfg)

                End If

            End Try

        End Sub

        ''' <summary>
        ''' Reads whether the contract already has a processed asset service item; with no contract
        ''' the flag is False. PreSave and GetState both read this flag, so it must be current
        ''' before either runs.
        ''' </summary>
        Public Sub ServiceContractID_TextChanged(ByVal sender As Object, ByVal e As EventArgs)

            Try

                With _cfg.Fields

                    If .ServiceContractID.HasValue Then
                        .HasProcessedAssetServiceItem = APSV.DataLayer.ServiceContract.Get(.ServiceContractID).GetSingleValue(Of Boolean)(DAL.Silos.ServiceContract.Fields.HASPROCESSEDASSETSERVICEITEM, True)
                    Else
                        .HasProcessedAssetServiceItem = False
                    End If

                End With

            Catch ex As Structures.ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ServiceItemFailureCategory\ServiceItemFailureCategory.Editor\BusinessLogic.vb", "ServiceContractID_TextChanged")

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ServiceItemFailureCategory\ServiceItemFailureCategory.Editor\BusinessLogic.vb", "ServiceContractID_TextChanged")

            Finally

                If _cfg.IsAbortAndClose() Then

                    MainForm.ScreenCriticalError(_cfg)

                End If

            End Try

        End Sub

        ''' <summary>
        ''' Reloads the failure category choices for the current item type. The selection is cleared
        ''' first in every case, so changing the service item forces a new category choice.
        ''' </summary>
        Public Sub ServiceItemTypeID_TextChanged(ByVal sender As Object, ByVal e As EventArgs)

            Try

                With _cfg.Fields
                    .FailureCategoryIDComboBox.SelectedValue = Nothing

                    If .ServiceItemTypeID.HasValue Then
                        ' With a known type, the combo's dependency permission becomes Available;
                        ' without one, it becomes Unavailable and no list is fetched.
                        .FailureCategoryIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Available
                        ' The list is filtered by item type, and the second argument is True only
                        ' while the record has no ID yet. The result is stored on SCREENDATA
                        ' rather than in a local.
                        SCREENDATA.FailureCategoryIDComboBox_CACHEITEM = APSV.DataLayer.FailureCategory_List.Get(Nothing, Not .ServiceItemFailureCategoryID.HasValue, .ServiceItemTypeID, Nothing)
                        ' A failed fetch becomes a ScreenDataException, which the catch below
                        ' turns into an abort and close, so the combo is never initialized with
                        ' the failed result.
                        If SCREENDATA.FailureCategoryIDComboBox_CACHEITEM.Success = False Then
                            Throw New Structures.ScreenDataException(SCREENDATA.FailureCategoryIDComboBox_CACHEITEM, False, False)
                        End If
                        ' The shared event-suppression flag is raised only around the Initialize
                        ' call and lowered straight after it.
                        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
                        .FailureCategoryIDComboBox.Initialize(SCREENDATA.FailureCategoryIDComboBox_CACHEITEM.Data, FailureCategory_List.Fields.FAILURECATEGORYID, FailureCategory_List.Fields.FAILURECATEGORYNAME)
                        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
                    Else
                        .FailureCategoryIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Unavailable
                    End If

                End With


            Catch ex As Structures.ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ServiceItemFailureCategory\ServiceItemFailureCategory.Editor\BusinessLogic.vb", "ServiceItemTypeID_TextChanged")

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ServiceItemFailureCategory\ServiceItemFailureCategory.Editor\BusinessLogic.vb", "ServiceItemTypeID_TextChanged")

            Finally

                If _cfg.IsAbortAndClose() Then

                    MainForm.ScreenCriticalError(_cfg)

                End If

            End Try

        End Sub

        ''' <summary>
        ''' Same dirty-and-refresh pattern; this box is also set from code by
        ''' FailureTypeIDComboBox_SelectedValueChanged.
        ''' </summary>
        Public Sub IsPhotoReqOnNonRepairableFailureCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)

            Try

                With _cfg.Fields

                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.None)

                End With

            Catch ex As Structures.ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ServiceItemFailureCategory\ServiceItemFailureCategory.Editor\BusinessLogic.vb", "IsPhotoReqOnNonRepairableFailureCheckBox_ToggleStateChanged")

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ServiceItemFailureCategory\ServiceItemFailureCategory.Editor\BusinessLogic.vb", "IsPhotoReqOnNonRepairableFailureCheckBox_ToggleStateChanged")

            Finally

                If _cfg.IsAbortAndClose() Then

                    MainForm.ScreenCriticalError(_cfg)

                End If

            End Try

        End Sub

        ''' <summary>
        ''' Copies three invoicing flags from the chosen failure category: major repair, paint
        ''' repair boss and paint repair cannister. With no category, each flag is unchecked. Each
        ''' flag uses its own fetch of the category by ID, with the type filter left as Nothing.
        ''' </summary>
        Public Sub FailureCategoryIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

            Try

                With _cfg.Fields

                    If .FailureCategoryIDComboBox.SelectedValue.HasValue Then

                        .IsInvoiceAsMajorRepairCheckBox.IsChecked = APSV.DataLayer.FailureCategory_List.Get(.FailureCategoryIDComboBox.SelectedValue, False, Nothing, Nothing).GetSingleValue(Of Boolean)(FailureCategory_List.Fields.ISINVOICEASMAJORREPAIR, True)

                    Else

                        .IsInvoiceAsMajorRepairCheckBox.IsChecked = False

                    End If

                    If .FailureCategoryIDComboBox.SelectedValue.HasValue Then

                        .IsInvoiceAsPaintRepairBossCheckBox.IsChecked = APSV.DataLayer.FailureCategory_List.Get(.FailureCategoryIDComboBox.SelectedValue, False, Nothing, Nothing).GetSingleValue(Of Boolean)(FailureCategory_List.Fields.ISINVOICEASPAINTREPAIRBOSS, True)

                    Else

                        .IsInvoiceAsPaintRepairBossCheckBox.IsChecked = False

                    End If

                    If .FailureCategoryIDComboBox.SelectedValue.HasValue Then

                        .IsInvoiceAsPaintRepairCannisterCheckBox.IsChecked = APSV.DataLayer.FailureCategory_List.Get(.FailureCategoryIDComboBox.SelectedValue, False, Nothing, Nothing).GetSingleValue(Of Boolean)(FailureCategory_List.Fields.ISINVOICEASPAINTREPAIRCANNISTER, True)

                    Else

                        .IsInvoiceAsPaintRepairCannisterCheckBox.IsChecked = False

                    End If

                    ' Marked dirty only after all three flags are set, so the permission refresh
                    ' sees their final values.
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.None)

                End With

            Catch ex As Structures.ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ServiceItemFailureCategory\ServiceItemFailureCategory.Editor\BusinessLogic.vb", "FailureCategoryIDComboBox_SelectedValueChanged")

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ServiceItemFailureCategory\ServiceItemFailureCategory.Editor\BusinessLogic.vb", "FailureCategoryIDComboBox_SelectedValueChanged")

            Finally

                If _cfg.IsAbortAndClose() Then

                    MainForm.ScreenCriticalError(_cfg)

                End If

            End Try

        End Sub

        ''' <summary>
        ''' Sets the modal permissions of the three main buttons from the dirty flag, Main_IsValid
        ''' and whether the record already has an ID.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)

            With _cfg.Fields

                Static _dirtyChanged As Boolean
                Dim _isDirty As Boolean = _cfg.DataBinder.IsDirty
                Dim _isValid As Boolean = True

                If Not Main_IsValid() Then
                    _isValid = False
                End If

                If _isDirty = _dirtyChanged Then
                    'Nothing Changed.  Just let it keep running.
                Else
                    _dirtyChanged = _isDirty
                End If

                ' Save is Available only when the form is dirty and valid. For example, a dirty
                ' form with no failure category picked keeps save Disabled until a category is
                ' chosen.
                If _isDirty AndAlso _isValid <> False Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Available
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                ' A clean form shows the button's default caption; a dirty one shows "&Cancel",
                ' whose access key matches the Alt+C shortcut in KeyDown.
                If _isDirty = False Then
                    .MainCancelButton.ResetCaption()
                Else
                    .MainCancelButton.Caption = "&Cancel"
                End If

                ' Cancel is Available in every case, so the screen can always be left.
                .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Available

                ' Delete needs a saved record: while there is no ID, it stays Disabled.
                If .ServiceItemFailureCategoryID.HasValue Then
                    .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Available
                Else
                    .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

            End With

        End Sub

        ''' <summary>
        ''' Checks the required fields in order (service item, failure type, warranty years when
        ''' warranty is checked, then failure category) and returns False at the first one missing.
        ''' </summary>
        Public Function Main_IsValid() As Boolean

            Dim isValid As Boolean = True

            With _cfg.Fields

                '*** General
                If Not .ServiceItemID.HasValue Then
                    isValid = False
                    Return isValid
                End If

                If Not .FailureTypeIDComboBox.SelectedValue.HasValue Then
                    isValid = False
                    Return isValid
                End If

                ' Warranty years are required only when the warranty box is checked; with it
                ' unchecked, this check passes whatever the year field holds.
                If (.IsWarrantyCheckBox.IsChecked = True AndAlso .WarrantyYearTextBox.Value Is Nothing) Then
                    isValid = False
                    Return isValid
                End If

                If Not .FailureCategoryIDComboBox.SelectedValue.HasValue Then
                    isValid = False
                    Return isValid
                End If

            End With

            Return isValid

        End Function

#End Region

#Region " State "

        ''' <summary>
        ''' Builds a State from four flags, passed in this order: the record is new (no ID); the
        ''' record exists; the contract has a processed asset service item and the record exists;
        ''' the warranty box is exactly False. For example, an existing record on a processed
        ''' contract with warranty checked gives False, True, True, False.
        ''' </summary>
        Protected Function GetState() As Editor.State

            With _cfg.Fields

                Dim result As Editor.State

                result = New Editor.State(Not .ServiceItemFailureCategoryID.HasValue AndAlso True,
                                          .ServiceItemFailureCategoryID.HasValue AndAlso True,
                                          GeneralHelpers.ExactMatch(.HasProcessedAssetServiceItem, True) AndAlso
                                          .ServiceItemFailureCategoryID.HasValue,
                                          GeneralHelpers.ExactMatch(.IsWarrantyCheckBox.IsChecked, False))

                Return result

            End With

        End Function

        ''' <summary>
        ''' Recomputes CurrentState and uses it to decide which fields are locked. Each control's
        ''' permissions are reset, the state rules set StatePermissionType, and only then is
        ''' ApplyPermissionType called. For example, on an existing record the category combo
        ''' becomes Unavailable because Edit is set.
        ''' </summary>
        Public Sub RefreshState()

            Try

                With _cfg.Fields

                    _currentState = GetState()

                    .MainSaveButton.ControlPermissions.ResetState()
                    .MainDeleteButton.ControlPermissions.ResetState()

                    .WarrantyYearTextBox.ControlPermissions.ResetState()
                    .FailureCategoryIDComboBox.ControlPermissions.ResetState()

                    ' Either rule alone makes the category combo Unavailable, so a category can be
                    ' picked only on a new record.
                    If _currentState.Edit Then
                        .FailureCategoryIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Unavailable
                    End If

                    If _currentState.HasProcessedAssetServiceItem Then
                        .FailureCategoryIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Unavailable
                    End If

                    ' With warranty off, the years field is locked here, in addition to being
                    ' cleared by the warranty handler.
                    If _currentState.IsNotWarranty Then
                        .WarrantyYearTextBox.ControlPermissions.StatePermissionType = PermissionType.Unavailable
                    End If


                    ' Applied only after every state rule above has been set; save and delete are
                    ' reset and applied here as well, though no rule in this method sets their
                    ' state permission.
                    .WarrantyYearTextBox.ControlPermissions.ApplyPermissionType()
                    .FailureCategoryIDComboBox.ControlPermissions.ApplyPermissionType()
                    .MainSaveButton.ControlPermissions.ApplyPermissionType()
                    .MainDeleteButton.ControlPermissions.ApplyPermissionType()

                End With

            Catch ex As Structures.ScreenDataException

                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ServiceItemFailureCategory\ServiceItemFailureCategory.Editor\BusinessLogic.vb", "RefreshState")

            Catch ex As Exception

                _cfg.SetAbortAndClose(ex, , , , , "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ServiceItemFailureCategory\ServiceItemFailureCategory.Editor\BusinessLogic.vb", "RefreshState")

            Finally

                If _cfg.IsAbortAndClose() Then

                    MainForm.ScreenCriticalError(_cfg)

                End If

            End Try

        End Sub

#End Region

#Region " Presentation Methods "

        ''' <summary>
        ''' Saves only when save is Available and both pre-save checks pass. Because AndAlso stops
        ''' at the first False, the confirmation in PreSave appears only after the binder's own
        ''' Main_PreSave succeeds.
        ''' </summary>
        Public Sub MainSaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

            Dim isSuccessfullySaved As Boolean = True

            With _cfg.Fields

                If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Available AndAlso _cfg.DataBinder.Main_PreSave() AndAlso _cfg.BusinessLogic.PreSave() Then

                    Dim result As Boolean = _cfg.DataBinder.Main_Save()

                    ' After a successful save with close-on-save set, the dialog ends with OK.
                    ' Otherwise, unless reset-on-save is set, the current ID is copied into the
                    ' spawn parameters and the screen refreshes with IsInitialised False.
                    If result And isSuccessfullySaved Then
                        If _cfg.IsCloseOnSave Then
                            _cfg.DialogForm.DialogResult = DialogResult.OK
                        ElseIf Not _cfg.IsResetOnSave Then
                            _cfg.IsInitialised = False
                            _cfg.SpawnParameters.ServiceItemFailureCategoryID = .ServiceItemFailureCategoryID
                            _cfg.Refresh()
                        End If
                    End If

                    ' Reset-on-save refreshes without copying the ID into the spawn parameters; if
                    ' close-on-save is also set, both the OK result and this refresh happen.
                    If result And isSuccessfullySaved Then
                        If _cfg.IsResetOnSave Then
                            _cfg.IsInitialised = False
                            _cfg.Refresh()
                        End If
                    End If

                End If

            End With

        End Sub

        ''' <summary>
        ''' Cancels and closes at once, with no prompt even when the form is dirty, so unsaved
        ''' changes are dropped.
        ''' </summary>
        Public Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

            With _cfg.Fields

                _cfg.DialogForm.DialogResult = DialogResult.Cancel
                _cfg.DialogForm.Close()

            End With

        End Sub

        ''' <summary>
        ''' Asks for confirmation first, and answering No does nothing. DialogResult becomes OK only
        ''' when the binder reports that the delete succeeded, and, unlike cancel, no explicit Close
        ''' follows.
        ''' </summary>
        Public Sub DeleteButton_Click(ByVal sender As Object, ByVal e As EventArgs)

            With _cfg.Fields

                If MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False) = Windows.Forms.DialogResult.Yes Then

                    If _cfg.DataBinder.Delete() Then
                        _cfg.DialogForm.DialogResult = DialogResult.OK
                    End If

                End If

            End With

        End Sub

        ''' <summary>
        ''' Confirmation step run by MainSaveButton_Click after Main_PreSave. Without a processed
        ''' asset service item the message is empty, and it returns True with no prompt; otherwise
        ''' the user must answer Yes, and No returns False, so the save is skipped.
        ''' </summary>
        Friend Function PreSave() As Boolean

            With _cfg.Fields

                Dim message As String = ""

                message = String.Format("{0}",
                                                    If(.HasProcessedAssetServiceItem = True, "Are you sure you want to change this Service Step Failure Category? This Service Contract has already been confirmed.", ""))

                If String.IsNullOrEmpty(message) Then
                    Return True
                End If

                If RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowYesNo(message, False) = Windows.Forms.DialogResult.No Then
                    Return False
                End If

                Return True

            End With

        End Function

#End Region

    End Class

End Namespace
