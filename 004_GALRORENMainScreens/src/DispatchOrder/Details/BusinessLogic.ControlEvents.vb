' Reacts to edits on the dispatch order detail screen as part of the BusinessLogic partial class.
' Every handler marks the shared `_cfg.DataBinder` dirty and then re-runs a control permission
' refresh, so the controls reflect the pending edit. Some handlers also call `RefreshState`. The
' dispatch-to client handler also reloads the address combo box for the chosen client and caches
' the result in `SCREENDATA`. Every handler has the same shape: exceptions go to
' `_cfg.SetAbortAndClose`, and the Finally block hands the screen to
' `MainForm.ScreenCriticalError` once it is flagged to abort.
Imports GALROREN.Common.DAL
Imports Telerik.WinControls.UI
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Helpers
Imports System.ComponentModel
Imports RalnoRo.WinForms.Security
Imports System.Data.SqlTypes
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Settings.WFSV
Imports GALROREN.Main.Resources.GALRORENResources

Namespace DispatchOrder.Details

    Partial Public Class BusinessLogic

#Region "Overrided Events"


    ''' <summary>
    ''' When the consignment client is cleared, the negated condition is true because the selected
    ''' value is Nothing or has no value, so the specified serial number box is unchecked; picking
    ''' any client leaves that box as the user set it.
    ''' </summary>
    Public Sub ConsignmentClientIDComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields

                ' If blank..then override IsSpecifiedSerialNoCheckBox
                If Not (.ConsignmentClientIDComboBox.SelectedValue IsNot Nothing AndAlso .ConsignmentClientIDComboBox.SelectedValue.HasValue _
                AndAlso Not _cfg.Fields.ConsignmentClientIDComboBox.SelectedValue Is Nothing) Then
                    .IsSpecifiedSerialNoCheckBox.IsChecked = False
                End If

                ' Clearing the client still counts as an edit, so the dirty flag is set on both
                ' branches before permissions and state are recomputed.
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Screen)
                RefreshState()

            End With

        Catch ex As GALROREN.Common.Structures.ScreenDataException
            ' A ScreenDataException carries a parameter text and a user-facing message that are
            ' passed on; any other exception is recorded with the exception alone.
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            ' This runs in Finally, after either catch has recorded the failure, so an aborted
            ' screen always reaches the main form's critical error handling.
            If _cfg.IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Priority, type, notes, owner and address changes only mark the binder dirty and refresh
    ''' permissions; unlike the client and checkbox handlers, they do not call RefreshState.
    ''' </summary>
    Public Sub DispatchOrderPriorityIDComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Screen)

            End With

        Catch ex As GALROREN.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    Public Sub DispatchOrderTypeIDComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Screen)

            End With

        Catch ex As GALROREN.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Changing the dispatch-to client invalidates the chosen address, so the address is cleared
    ''' first and its list is rebuilt for the new client.
    ''' </summary>
    Public Sub DispatchToClientIDComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields

                ' make sure its empty
                .DispatchToAddressIDComboBox.SelectedValue = Nothing

                If .DispatchToClientIDComboBox.SelectedValue.HasValue Then
                    ' The address list depends on a chosen client: open once one is set, as the
                    ' order's load and DispatchOrderID_TextChanged leave it.
                    .DispatchToAddressIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.FullAccess
                    ' The address list is fetched by both the selected client and this order's ID,
                    ' and it is kept in `SCREENDATA` as the combo's cache item.
                    SCREENDATA.DispatchToAddressIDComboBox_CACHEITEM = GALROREN.Common.Helpers.APSV.DataLayer.Address_ByDispatchOrderID.Get(.DispatchToClientIDComboBox.SelectedValue, .DispatchOrderID)
                    ' A failed data layer result becomes a ScreenDataException, which the catch
                    ' below turns into an abort of the screen instead of leaving a half-filled
                    ' combo.
                    If (Not SCREENDATA.DispatchToAddressIDComboBox_CACHEITEM.Success) Then
                        Throw New GALROREN.Common.Structures.ScreenDataException(SCREENDATA.DispatchToAddressIDComboBox_CACHEITEM, False, False)
                    End If
                    ' The suppression flag is raised only around the refill and is lowered right
                    ' after it.
                    WFSV.IsSuppressEvents = True
                    ' The combo takes `ADDRESSID` as each item's value and `SHORTADDRESSTEXT` as
                    ' its displayed text.
                    .DispatchToAddressIDComboBox.Initialize(SCREENDATA.DispatchToAddressIDComboBox_CACHEITEM.Data, GALROREN.Common.DAL.Silos.Address_ByDispatchOrderID.Fields.ADDRESSID, GALROREN.Common.DAL.Silos.Address_ByDispatchOrderID.Fields.SHORTADDRESSTEXT)
                    WFSV.IsSuppressEvents = False
                Else
                    ' With no client chosen, the address combo's dependency permission drops to
                    ' None, so it is closed until a client is set again.
                    .DispatchToAddressIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.None
                End If

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Screen)

            End With

        Catch ex As GALROREN.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' `IsChecked` is read as a nullable Boolean. Checked adds the asterisk to the owner caption.
    ''' Unchecked removes the asterisk and clears the owner. Indeterminate (Nothing) counts as false
    ''' in both If tests, so it removes the asterisk but keeps the owner.
    ''' </summary>
    Public Sub IsRepatriationCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                Dim isRepatriationSelected As Boolean? = .IsRepatriationCheckBox.IsChecked
                If isRepatriationSelected Then
                    .OwnerClientIDComboBox_Label.Caption = "Owner: *"
                Else
                    .OwnerClientIDComboBox_Label.Caption = "Owner: "
                End If

                ' `Not Nothing` is still Nothing, so this branch runs only for an explicit False,
                ' not for an indeterminate checkbox.
                If (Not isRepatriationSelected) Then
                    .OwnerClientIDComboBox.SelectedValue = Nothing
                End If

                ' Clearing the owner above happens before the dirty flag and refresh, so
                ' permissions and state are computed from the already-cleared owner.
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Screen)
                RefreshState()
            End With

        Catch ex As GALROREN.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Toggling the serial number box changes the screen's state as well as its permissions, so
    ''' RefreshState follows the permission refresh.
    ''' </summary>
    Public Sub IsSpecifiedSerialNoCheckBox_ToggleStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Screen)
                RefreshState()

            End With

        Catch ex As GALROREN.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' This fires on every text change, so each keystroke in the notes marks the binder dirty and
    ''' repeats the permission refresh.
    ''' </summary>
    Public Sub NotesTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Screen)

            End With

        Catch ex As GALROREN.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    Public Sub OwnerClientIDComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Screen)

            End With

        Catch ex As GALROREN.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' This also fires when the dispatch-to client handler sets the address to Nothing, so
    ''' switching clients reaches this handler too.
    ''' </summary>
    Public Sub DispatchToAddressIDComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.Screen)

            End With

        Catch ex As GALROREN.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

#End Region

#Region "Overrided Datagrid Events"

    ''' <summary>
    ''' A drop onto the file list refreshes only the file-related permissions, using the FileListBox
    ''' interaction type, instead of the screen-wide `Main_RefreshControlPermissions`.
    ''' </summary>
    Public Sub FileListBox_DragDrop(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                DispatchOrderFile_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.FileListBox)

            End With

        Catch ex As GALROREN.Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

#End Region

    End Class

End Namespace
