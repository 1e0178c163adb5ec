' Moves a client invoice's data between the data layer and the editor fields. RefreshControls,
' called from Configuration.Refresh, resets the fields on first show and loads the invoice named
' by the spawn parameters into the shared SCREENDATA cache through LoadScreenData. It then fills
' the approval-method and contact combo boxes and their selected values, with events suppressed
' throughout. When done it clears IsDirty, which Refresh reads to decide whether to reload again.
' GetScreenSubTitle supplies the invoice reference shown in the header.
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Silos
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Settings

Namespace ClientInvoice_StatementApproved.Editor

Public Class DataBinder

    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Set to False after each completed reload; while it is True, the next Refresh reloads the
    ''' controls.
    ''' </summary>
    Public Property IsDirty As Boolean = False ' Is a Refresh required?

    Public Sub New(configuration As Configuration)
        _cfg = configuration
        IsDirty = False
    End Sub

    ''' <summary>
    ''' Fetches the invoice by ClientInvoiceID into SCREENDATA.CacheItem, or clears the cache item
    ''' when no ID is set. A failed fetch, and a result that is not a single row, both throw
    ''' ScreenDataException (the second with an extra True argument), which propagates to the catch
    ''' in Refresh.
    ''' </summary>
    Private Sub LoadScreenData()

        With _cfg.Fields
            If .ClientInvoiceID.HasValue Then
                Dim ci As Framework.CacheItem = APSV.DataLayer.ClientInvoice.Get(.ClientInvoiceID)
                If Not ci.Success Then
                    Throw New ScreenDataException(ci)
                ElseIf Not ci.IsSingleRow Then
                    Throw New ScreenDataException(ci, True)
                End If
                SCREENDATA.CacheItem = ci
            Else
                SCREENDATA.CacheItem = Nothing
            End If
        End With

    End Sub


    Public Sub RefreshControls()

        With _cfg.Fields
            WFSV.IsSuppressEvents = True

            ' First show only: every field is cleared, then the invoice ID is taken from the spawn
            ' parameters; later refreshes keep the current ID and reload it.
            If Not _cfg.IsInitialised Then
                .ClientInvoiceID = Nothing
                .InvoiceRef = Nothing
                .FileSubTypeID = Nothing
                .IsClientVisible = False
                .IsInvoice = False
                .IsStatement = False
                .ApprovalMethodIDComboBox.SelectedValue = Nothing
                .ApprovalNotesTextBox.Value = Nothing
                .ClientID = Nothing
                .StatementApprovedByContactIDComboBox.SelectedValue = Nothing
                .ClientInvoiceID = _cfg.SpawnParameters.ClientInvoiceID
            End If

            LoadScreenData()

            ' Events are re-enabled before the early return, so an aborted load does not leave
            ' them suppressed.
            If _cfg.IsAbortAndClose Then
                WFSV.IsSuppressEvents = False
                Exit Sub
            End If

            ' The invoice reference read here is what GetScreenSubTitle returns for the header.
            If .ClientInvoiceID.HasValue Then
                .InvoiceRef = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.ClientInvoice.Fields.INVOICEREF)
            End If

            ' These defaults apply on first show whatever the invoice ID: FileSubTypeID becomes
            ' the client-invoice-approval subtype, and the three flags become False.
            If .ClientInvoiceID.HasValue AndAlso Not _cfg.IsInitialised Then .FileSubTypeID = CInt(Common.DAL.Constants.Enums.FileSubType.ClientInvoiceApproval)
            If .ClientInvoiceID Is Nothing AndAlso Not _cfg.IsInitialised Then .FileSubTypeID = CInt(Common.DAL.Constants.Enums.FileSubType.ClientInvoiceApproval)
            If .ClientInvoiceID.HasValue AndAlso Not _cfg.IsInitialised Then .IsClientVisible = False
            If .ClientInvoiceID Is Nothing AndAlso Not _cfg.IsInitialised Then .IsClientVisible = False
            If .ClientInvoiceID.HasValue AndAlso Not _cfg.IsInitialised Then .IsInvoice = False
            If .ClientInvoiceID Is Nothing AndAlso Not _cfg.IsInitialised Then .IsInvoice = False
            If .ClientInvoiceID.HasValue AndAlso Not _cfg.IsInitialised Then .IsStatement = False
            If .ClientInvoiceID Is Nothing AndAlso Not _cfg.IsInitialised Then .IsStatement = False

            ' The approval-method list is fetched and bound on every refresh, before the invoice's
            ' stored method is selected, so the selected value is applied to a loaded list.
            SCREENDATA.ApprovalMethodIDComboBox_CACHEITEM = APSV.DataLayer.ApprovalMethod.Get(True)
            If Not SCREENDATA.ApprovalMethodIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.ApprovalMethodIDComboBox_CACHEITEM)
            .ApprovalMethodIDComboBox.Initialize(SCREENDATA.ApprovalMethodIDComboBox_CACHEITEM.Data, ApprovalMethod.Fields.APPROVALMETHODID, ApprovalMethod.Fields.APPROVALMETHODNAME)
            If .ClientInvoiceID.HasValue Then .ApprovalMethodIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.ClientInvoice.Fields.APPROVALMETHODID)
            If .ClientInvoiceID.HasValue Then .ApprovalNotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.ClientInvoice.Fields.APPROVALNOTES)
            If .ClientInvoiceID.HasValue Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.ClientInvoice.Fields.CLIENTID)
            If .ClientInvoiceID Is Nothing AndAlso .ClientInvoiceID.HasValue Then .ClientID = APSV.DataLayer.ClientInvoice.Get(.ClientInvoiceID).GetSingleValue(Of Integer?)(Silos.ClientInvoice.Fields.CLIENTID)

            ' The contact combo depends on the invoice's client. With a ClientID it gets Edit
            ' dependency permission and a contact list fetched with that ClientID; without one it
            ' becomes ReadOnly and its list is not reloaded.
            If .ClientID.HasValue Then
                .StatementApprovedByContactIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit
                SCREENDATA.StatementApprovedByContactIDComboBox_CACHEITEM = APSV.DataLayer.Contact_SimpleList.Get(Not .ClientInvoiceID.HasValue, True, .ClientID)
                If Not SCREENDATA.StatementApprovedByContactIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.StatementApprovedByContactIDComboBox_CACHEITEM)
                .StatementApprovedByContactIDComboBox.Initialize(SCREENDATA.StatementApprovedByContactIDComboBox_CACHEITEM.Data, Silos.Contact_SimpleList.Fields.CONTACTID, Silos.Contact_SimpleList.Fields.CONTACTNAME)
            Else
                .StatementApprovedByContactIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
            End If

            If .ClientInvoiceID.HasValue Then .StatementApprovedByContactIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.ClientInvoice.Fields.STATEMENTAPPROVEDBYCONTACTID)

            ' Clearing IsDirty here means the next Refresh reloads only if the flag is set again,
            ' on first show, or when SCREENDATA becomes invalid.
            WFSV.IsSuppressEvents = False
            Me.IsDirty = False
        End With
    End Sub


    Public Sub SetControlInitialValues()

    End Sub


    ''' <summary>
    ''' Returns Nothing until RefreshControls has read an invoice reference.
    ''' </summary>
    Public Function GetScreenSubTitle() As String
        Return _cfg.Fields.InvoiceRef
    End Function


    ''' <summary>
    ''' Any collected messages are shown together in one box, one per line, and the result is False;
    ''' with none collected it returns True.
    ''' </summary>
    Public Function Main_PreSave() As Boolean
        With _cfg.Fields
            Dim errorMessages As New List(Of String)
            If errorMessages.Count > 0 Then Helpers.MessageBoxHelper.ShowOK(String.Join(ControlChars.NewLine, errorMessages))
            Return errorMessages.Count = 0
        End With
    End Function

End Class

End Namespace
