' Handles the start-up step and buttons of a screen that reviews a staged destruction-approval
' import, returning success, cancel or error results to the base framework. Every handler works
' from the configuration passed to the constructor, reading the client ID, valid count and tab
' control from its Fields. After initialisation the invalid-import tab is brought forward when
' invalid rows are flagged. Commit and cancel each ask for confirmation, then delete the staged
' import for the client and close the screen; commit first runs the approval commit.
Imports RalnoRo.WinForms.Helpers
Imports GALROREN.Common.Helpers

Namespace DestructionApprovalImport.Details
Public Class CustomMethods
  Inherits RalnoRo.WinForms.Base.CustomMethods

  Private ReadOnly _cfg As Configuration

#Region " Constructor "

  Friend Sub New(config As Configuration)

    Me._cfg = config

  End Sub

#End Region

#Region " Screen Lifetime "

  Friend Function PostInitialise() As GALROREN.Common.Structures.ICustomMethodResult

    If _cfg.Fields.HasDestructionApprovalImport_InvalidImport = True Then
      ' The tab is found by this name string, so renaming the tab breaks the selection.
      _cfg.Fields.Tabs.SelectTab("DestructionApproval_InvalidImport")
    End If

    Return New Common.Structures.CustomMethodSuccess

  End Function

#End Region

#Region " DestructionApproval_InvalidImportGrid "

  Friend Function DestructionApproval_InvalidImportGrid_EditDestructionApprovalButton_Click(sender As System.Object, row As RalnoRo.WinForms.Controls.Grids.GridRow) As GALROREN.Common.Structures.ICustomMethodResult

    Dim fields = Me._cfg.Fields

    ' Shows the clicked row's error message; the button only displays it and changes no data.
    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(CStr(row.Value(Fields.DestructionApproval_InvalidImportGrid_Columns.ErrorMessage)), True)

    Return New Common.Structures.CustomMethodSuccess

  End Function

#End Region

#Region " Control Buttons "

  Friend Function CommitImportButton_Click(sender As System.Object, e As System.EventArgs) As GALROREN.Common.Structures.ICustomMethodResult

    Dim fields = Me._cfg.Fields

    If MessageBoxHelper.ShowYesNo(String.Format("Are you sure you want to Approve {0} Asset(s) for Destruction?", fields.DestructionApprovalImport_ValidCount), False) <> DialogResult.Yes Then
      Return New Common.Structures.CustomMethodCancel
    End If

    ' The commit must succeed before the staged rows are deleted; if it fails, nothing is deleted
    ' and the screen stays open.
    Dim procResult = APSV.DataLayer.DestructionApproval_Commit.Execute(fields.ClientID)

    If Not procResult.Success Then
      Return New Common.Structures.CustomMethodError(String.Format("{0} confirming the Destruction Approval Import:{1}{2}{3}", "An error occurred while", vbNewLine, vbNewLine, procResult.ErrorMessage))
    End If

    procResult = APSV.DataLayer.DestructionApprovalImport_Delete.Execute(fields.ClientID)

    If Not procResult.Success Then
      Return New Common.Structures.CustomMethodError(procResult)
    End If

    RalnoRo.WinForms.Base.MainForm.CloseScreen(Me._cfg)

    Return New Common.Structures.CustomMethodSuccess

  End Function

  Friend Function CancelImportButton_Click(sender As System.Object, e As System.EventArgs) As GALROREN.Common.Structures.ICustomMethodResult

    Dim fields = Me._cfg.Fields

    ' Declining returns Cancel, leaving the staged import and the screen unchanged.
    If MessageBoxHelper.ShowYesNo("Are you sure you want to cancel this import?", False) <> DialogResult.Yes Then
      Return New Common.Structures.CustomMethodCancel
    End If

    Dim procResult = APSV.DataLayer.DestructionApprovalImport_Delete.Execute(fields.ClientID)

    If Not procResult.Success Then
      Return New Common.Structures.CustomMethodError(procResult)
    End If

    RalnoRo.WinForms.Base.MainForm.CloseScreen(Me._cfg)

    Return New Common.Structures.CustomMethodSuccess

  End Function

#End Region

End Class
End Namespace
