Option Explicit On
Option Infer Off
Option Strict On

Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Namespace ForeignAssetActionImport.Details

    ''' <summary>
    ''' Button and startup handlers for the import details screen. Each returns a result object:
    ''' success, cancel when the user declines the confirmation, or an error built from the failed
    ''' data call.
    ''' </summary>
    Public Class CustomMethods
        Inherits RalnoRo.WinForms.Base.CustomMethods

        ''' <summary>
        ''' Screen configuration passed in by the caller; every handler reads the consignment client
        ''' ID and the tabs through its Fields.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Friend Sub New(config As Configuration)
            _cfg = config
        End Sub

        Friend Function PostInitialise() As ICustomMethodResult
            ' When invalid rows exist, the screen opens on the invalid rows tab.
            If _cfg.Fields.HasForeignAssetActionImport_InvalidImport = True Then
                _cfg.Fields.Tabs.SelectTab("ForeignAssetAction_InvalidImport")
            End If
            Return New CustomMethodSuccess
        End Function

        Friend Function ForeignAssetAction_InvalidImportGrid_EditForeignAssetActionButton_Click(sender As Object, row As GridRow) As ICustomMethodResult
            ' Shows the stored error of the clicked invalid row.
            MessageBoxHelper.ShowOK(CStr(row.Value(Fields.ForeignAssetAction_InvalidImportGrid_Columns.ErrorMessage)), True)
            Return New CustomMethodSuccess
        End Function

        ''' <summary>
        ''' Commits the valid rows of this consignment client's import, then deletes its staged rows.
        ''' A failed commit keeps the staged rows for a retry or a cancel.
        ''' </summary>
        Friend Function CommitImportButton_PreNav(ByVal sender As Object, ByVal e As System.EventArgs) As ICustomMethodResult
            With _cfg.Fields
                ' Any answer other than Yes returns a cancel result before any data call runs, so
                ' nothing is committed or deleted.
                If MessageBoxHelper.ShowYesNo("Are you sure you want to confirm the Foreign Asset Action import?", False) <> DialogResult.Yes Then
                    Return New CustomMethodCancel
                End If

                Dim pr As ProcResult = APSV.DataLayer.ForeignAssetAction_Commit.Execute(.ConsignmentClientID)
                If Not pr.Success Then
                    ' The commit's own error text follows a fixed heading and a blank line.
                    Return New CustomMethodError($"An error occurred while applying the Foreign Asset Actions:{vbCrLf}{vbCrLf}{pr.ErrorMessage}")
                End If

                ' This delete runs only after a successful commit. If it fails, the error is
                ' returned and the screen stays open with the actions already applied.
                pr = APSV.DataLayer.ForeignAssetActionImport_Delete.Execute(.ConsignmentClientID)
                If Not pr.Success Then
                    Return New CustomMethodError(pr)
                End If

                ' Reached only when both data calls succeed; each failure returns earlier, leaving
                ' the screen open.
                MainForm.CloseScreen(_cfg)
            End With
            Return New CustomMethodSuccess
        End Function

        Friend Function CancelImportButton_PreNav(ByVal sender As Object, ByVal e As System.EventArgs) As ICustomMethodResult
            With _cfg.Fields
                ' Declining returns a cancel result and keeps the staged rows.
                If MessageBoxHelper.ShowYesNo("Are you sure you want to cancel this import?", False) <> DialogResult.Yes Then
                    Return New CustomMethodCancel
                End If

                ' Cancelling deletes only the staged rows of this consignment client.
                Dim pr As ProcResult = APSV.DataLayer.ForeignAssetActionImport_Delete.Execute(.ConsignmentClientID)
                ' A failed delete returns the procedure result as an error and skips closing the
                ' screen.
                If Not pr.Success Then
                    Return New CustomMethodError(pr)
                End If

                MainForm.CloseScreen(_cfg)
            End With
            Return New CustomMethodSuccess
        End Function

    End Class

End Namespace
