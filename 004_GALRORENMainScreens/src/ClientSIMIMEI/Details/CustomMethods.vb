' Drives the details screen for reviewing a client's SIM/IMEI import. On start, it switches to the
' invalid-import tab when Fields reports such rows. A grid button shows the clicked row's error
' message, and two buttons either commit the import or discard it. Both of those paths need a Yes
' answer, call data-layer procedures keyed on Fields.ClientID, and close the screen only when
' every call succeeded.
Imports GALROREN.Common
Imports GALROREN.Common.CustomStructure
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAO
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Namespace ClientSIMIMEI.Details

Public Class CustomMethods
    Inherits RalnoRo.WinForms.Base.CustomMethods

    Private ReadOnly _cfg As Details.Configuration

    Friend Sub New(config As Details.Configuration)
        _cfg = config
    End Sub

    Friend Function PostInitialise() As ICustomMethodResult
        If (_cfg.Fields.HasClientSIMIMEIImport_InvalidImport) Then
            _cfg.Fields.Tabs.SelectTab("ClientSIMIMEI_InvalidImport")
        End If

        Return New CustomMethodSuccess
    End Function

    Friend Function ClientSIMIMEI_InvalidImportGrid_EditClientSIMIMEIButton_Click(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow) As ICustomMethodResult
        Dim f = _cfg.Fields
        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(CStr(row.Value(Fields.ClientSIMIMEI_InvalidImportGrid_Columns.ErrorMessage)), True)
        Return New CustomMethodSuccess
    End Function

    Friend Function CommitImportButton_PreNav(sender As Object, e As EventArgs) As ICustomMethodResult
        Dim f = _cfg.Fields

        ' Any answer other than Yes returns CustomMethodCancel before a data-layer procedure runs.
        If (RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowYesNo("Are you sure you want to confirm this Client SIM IMEI Number Import? You will not be able to undo this.", False) <> DialogResult.Yes) Then
            Return New CustomMethodCancel
        End If

        Dim result As ProcResult = GALROREN.Common.Helpers.APSV.DataLayer.ClientSIMIMEI_Commit.Execute(f.ClientID)

        If (Not result.Success) Then
            Return New CustomMethodError("An error occurred while confirming the Client SIM IMEI Number Import:" & vbNewLine & vbNewLine & result.ErrorMessage)
        End If

        ' This is reached only after a successful commit. If this delete fails, the commit has
        ' already run, and the error is returned without closing the screen.
        result = GALROREN.Common.Helpers.APSV.DataLayer.ClientSIMIMEIImport_Delete.Execute(f.ClientID)

        If (Not result.Success) Then
            Return New CustomMethodError(result)
        End If

        RalnoRo.WinForms.Base.MainForm.CloseScreen(_cfg)
        Return New CustomMethodSuccess
    End Function


    Friend Function CancelImportButton_PreNav(sender As Object, e As EventArgs) As ICustomMethodResult
        Dim f = _cfg.Fields

        If (RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowYesNo("Are you sure you want to cancel this import?", False) <> DialogResult.Yes) Then
            Return New CustomMethodCancel
        End If

        Dim result = GALROREN.Common.Helpers.APSV.DataLayer.ClientSIMIMEIImport_Delete.Execute(f.ClientID)
        If (Not result.Success) Then
            Return New CustomMethodError(result)
        End If

        RalnoRo.WinForms.Base.MainForm.CloseScreen(_cfg)
        Return New CustomMethodSuccess
    End Function

End Class



End Namespace
