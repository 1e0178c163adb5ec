' Runs before a client record is saved and decides whether the save may go ahead. When the active
' checkbox has just been cleared on a client that was active, it loads the client's contacts and
' checks eight contact flags. If any contact carries one of them, it asks the user to confirm and
' lists each flag found. The result is a success, cancel or error object, built from field state
' held in the configuration passed to the constructor.
Imports GALROREN.Common

Namespace Client.Details
Public Class CustomMethods
    Inherits RalnoRo.WinForms.Base.CustomMethods

    ''' <summary>
    ''' Source of the form's current and previous field values, read on every save and set only in
    ''' the constructor.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Friend Sub New(config As Configuration)
        _cfg = config
    End Sub

    Friend Function Main_PreSave(sender As Object, e As EventArgs) As GALROREN.Common.Structures.ICustomMethodResult
        With _cfg.Fields
            ' Only a change from active to inactive triggers the check, so saving a client that
            ' stays active or was already inactive goes straight to success.
            If .IsActiveCheckBox.IsChecked = False AndAlso .PrevIsActive Then
                Dim getContacts = Helpers.APSV.DataLayer.Contact_List.Get(_cfg.Fields.ClientID, False)
                If getContacts.Success Then
                    ' Each flag is true when at least one contact has that field set to True, e.g.
                    ' a single invoice recipient makes isInvoice true.
                    Dim isEmployed = Helpers.GeneralHelpers.IsNotEmpty(Helpers.GeneralHelpers.Filter(getContacts.Data, DAL.Silos.Contact_List.Fields.ISFOREIGNASSETRECIPIENT, True))
                    Dim isEmployedOwner = Helpers.GeneralHelpers.IsNotEmpty(Helpers.GeneralHelpers.Filter(getContacts.Data, DAL.Silos.Contact_List.Fields.ISREPATASSETSUGGESTEDOWNERRECIPIENT, True))
                    Dim isRepatAsset = Helpers.GeneralHelpers.IsNotEmpty(Helpers.GeneralHelpers.Filter(getContacts.Data, DAL.Silos.Contact_List.Fields.ISREPATASSETALLOWNERRECIPIENT, True))
                    Dim isConsignmentSummary = Helpers.GeneralHelpers.IsNotEmpty(Helpers.GeneralHelpers.Filter(getContacts.Data, DAL.Silos.Contact_List.Fields.ISCONSIGNMENTSUMMARYRECIPIENT, True))
                    Dim isStatementActivity = Helpers.GeneralHelpers.IsNotEmpty(Helpers.GeneralHelpers.Filter(getContacts.Data, DAL.Silos.Contact_List.Fields.ISSTATEMENTAPPROVALRECIPIENT, True))
                    Dim isInvoice = Helpers.GeneralHelpers.IsNotEmpty(Helpers.GeneralHelpers.Filter(getContacts.Data, DAL.Silos.Contact_List.Fields.ISINVOICERECIPIENT, True))
                    Dim isWEEE = Helpers.GeneralHelpers.IsNotEmpty(Helpers.GeneralHelpers.Filter(getContacts.Data, DAL.Silos.Contact_List.Fields.ISWEEE, True))
                    Dim isKeyContact = Helpers.GeneralHelpers.IsNotEmpty(Helpers.GeneralHelpers.Filter(getContacts.Data, DAL.Silos.Contact_List.Fields.ISKEYCONTACT, True))
                    ' When no contact has any of the eight flags, no prompt is shown and the save
                    ' continues.
                    If isEmployed OrElse isEmployedOwner OrElse isRepatAsset OrElse isConsignmentSummary OrElse isStatementActivity OrElse isInvoice OrElse isWEEE OrElse isKeyContact Then
                        Dim msg = $"Are you sure you want to set this Client as inactive?{vbCrLf}{vbCrLf}Contact(s) will no longer be flagged as:"
                        If isEmployed Then msg &= $"{vbCrLf}* Foreign Asset Notification"
                        If isEmployedOwner Then msg &= $"{vbCrLf}* Repat Asset Suggested Owner Notification"
                        If isRepatAsset Then msg &= $"{vbCrLf}* Repat Asset Industry List Notification"
                        If isConsignmentSummary Then msg &= $"{vbCrLf}* Consignment Summary Notification"
                        If isStatementActivity Then msg &= $"{vbCrLf}* Statement Activity Notification"
                        If isInvoice Then msg &= $"{vbCrLf}* Invoice Notification"
                        If isWEEE Then msg &= $"{vbCrLf}* WEEE Contact"
                        If isKeyContact Then msg &= $"{vbCrLf}* Key Contact"
                        ' Any answer other than Yes cancels the save, and Yes falls through to the
                        ' success result.
                        If RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowYesNo(msg, False) <> DialogResult.Yes Then Return New Structures.CustomMethodCancel
                    End If
                Else
                    ' A failed contact lookup stops the save with an error that wraps the lookup
                    ' result, so deactivation never proceeds unchecked.
                    Return New Structures.CustomMethodError(getContacts)
                End If
            End If
        End With
        Return New Structures.CustomMethodSuccess
    End Function

End Class
End Namespace
