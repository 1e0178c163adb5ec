' Runs checks before navigation for the repatriation summary list's emailer buttons. Each check
' loads data through the data layer, turns a failed load into an error result that carries the
' method's name, and turns an empty load into a validation message. Otherwise it returns success
' or cancel. Two handlers work on all owners, while the grid handler keys its lookups on the
' clicked row's owner client. The configuration passed to the constructor supplies the grid column
' keys.
Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL

Namespace SalesOrderLine_RepatSummary.List
Public Class CustomMethods
    Inherits RalnoRo.WinForms.Base.CustomMethods
    ''' <summary>
    ''' Set once in the constructor; the grid handler reads its column keys from here.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    Friend Sub New(config As Configuration)
        _cfg = config
    End Sub

#Region "PreNav"
    Friend Function REPATASSETSUGGESTEDOWNEREMAILER_ALLCLIENTSBUTTON_PreNav(sender As Object, e As EventArgs) As Structures.ICustomMethodResult
        Dim fields = _cfg.Fields
        ' No owner ID is passed here, unlike the grid handler, which passes the row's owner ID.
        Dim cache = APSV.DataLayer.SalesOrderLine_RepatSummaryList.Get(Nothing, True, False)
        If cache.Success = False Then Return New Structures.CustomMethodError(cache, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Custom\SalesOrderLine_RepatSummary.List\CustomMethods.vb", "REPATASSETSUGGESTEDOWNEREMAILER_ALLCLIENTSBUTTON_PreNav")
        If cache.IsEmpty = True Then Return New Structures.CustomMethodValidation("* There are no Suggested Owner emails to be sent")

        ' Starts as Nothing so the excluded-owners section is only built when at least one row
        ' matches; with no matches, String.Format renders Nothing as empty and the prompt ends at
        ' its question mark.
        Dim ownersWithoutContacts$ = Nothing
        ' Keeps only rows flagged as having no active suggested owner recipient.
        Dim dt = GeneralHelpers.Filter(cache.Data, Silos.SalesOrderLine_RepatSummaryList.Fields.HASNOACTIVEREPATASSETSUGGESTEDOWNERRECIPIENT, True)
        For Each row As DataRow In dt.Rows
            ' Each owner adds a new line plus a bulleted quoted name, so owners A and B produce
            ' CRLF* 'A' CRLF* 'B'.
            ownersWithoutContacts &= String.Format("{0}* '{1}'", vbCrLf, row.Field(Of String)(Silos.SalesOrderLine_RepatSummaryList.Fields.COMPOSITEOWNERCLIENTNAME))
        Next
        ' Puts a blank line between the question and the header, and the header comes before the
        ' owner list.
        If Not ownersWithoutContacts Is Nothing Then ownersWithoutContacts = String.Format("{0}{1}The following Suggested Owner(s) do not have a Repat Asset Suggested Notification Contact and will be excluded:{2}{3}", vbCrLf, vbCrLf, vbCrLf, ownersWithoutContacts)

        Dim result = RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowYesNo(String.Format("Are you sure you want to send the Repat Assets Suggested Owner Email to ALL Suggested Owner Clients?{0}", ownersWithoutContacts), False)
        ' Any answer other than Yes returns cancel, which carries no message.
        If result <> DialogResult.Yes Then Return New Structures.CustomMethodCancel

        Return New Structures.CustomMethodSuccess
    End Function

    Friend Function EMAILALLOWNERSBUTTON_PreNav(sender As Object, e As EventArgs) As Structures.ICustomMethodResult
        Dim fields = _cfg.Fields

        Dim cache = APSV.DataLayer.SalesOrderLine_RepatAllOwnerEmailList.Get()
        If cache.Success = False Then Return New Structures.CustomMethodError(cache, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Custom\SalesOrderLine_RepatSummary.List\CustomMethods.vb", "EMAILALLOWNERSBUTTON_PreNav")
        ' The recipient list is only loaded after the email list has loaded with data, so an empty
        ' email list reports that case first.
        If cache.IsEmpty = True Then Return New Structures.CustomMethodValidation("* There are no Industry List emails to be sent")

        Dim cache_contact = APSV.DataLayer.RepatAssetAllOwner_RecipientList.Get(True)
        If cache_contact.Success = False Then Return New Structures.CustomMethodError(cache_contact, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Custom\SalesOrderLine_RepatSummary.List\CustomMethods.vb", "EMAILALLOWNERSBUTTON_PreNav")
        If cache_contact.IsEmpty = True Then Return New Structures.CustomMethodValidation("* There are no Industry List recipients")

        Return New Structures.CustomMethodSuccess
    End Function

    Friend Function Grid_RepatAssetSuggestedOwnerEmailerButton_PreNav(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow) As Structures.ICustomMethodResult
        Dim fields = _cfg.Fields
        ' Both loads in this handler use the clicked row's owner client ID, and both validation
        ' messages name that row's owner.
        Dim cache_Repat = APSV.DataLayer.SalesOrderLine_RepatSummaryList.Get(row.Value(fields.Grid_Columns.CompositeOwnerClientID), True, False)
        If cache_Repat.Success = False Then Return New Structures.CustomMethodError(cache_Repat, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Custom\SalesOrderLine_RepatSummary.List\CustomMethods.vb", "Grid_RepatAssetSuggestedOwnerEmailerButton_PreNav")
        If cache_Repat.IsEmpty = True Then Return New Structures.CustomMethodValidation(String.Format("* There are no Repatriation emails to be sent for '{0}'", row.Value(fields.Grid_Columns.CompositeOwnerClientName)))

        Dim cache_contact = APSV.DataLayer.RepatAsset_SuggestedOwnerRecipientList.Get(row.Value(fields.Grid_Columns.CompositeOwnerClientID), True)
        If cache_contact.Success = False Then Return New Structures.CustomMethodError(cache_contact, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Custom\SalesOrderLine_RepatSummary.List\CustomMethods.vb", "Grid_RepatAssetSuggestedOwnerEmailerButton_PreNav")
        ' Reached only when the row has emails to send but its owner has no recipients.
        If cache_contact.IsEmpty = True Then Return New Structures.CustomMethodValidation(String.Format("* '{0}' does not have a Repat Notification Contact", row.Value(fields.Grid_Columns.CompositeOwnerClientName)))

        Return New Structures.CustomMethodSuccess
    End Function
#End Region

End Class
End Namespace
