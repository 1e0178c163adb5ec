' Runs the details screen for a Repat asset action import. After setup, it brings forward the
' invalid-import tab if that flag is set, and otherwise the valid-import tab. The commit handler
' builds a confirmation message from the valid grid's data. It then runs three data-layer calls in
' a fixed order (commit, delete the import, recalculate suggested service contracts), stops at the
' first failure, and closes the screen only when all three succeed. The cancel handler deletes the
' whole action after the user confirms.
Imports GALROREN.Common
Imports GALROREN.Common.Enums
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Forms
Imports RalnoRo.WinForms.Helpers

Namespace RepatAssetAction.Details
    Public Class CustomMethods
        Inherits RalnoRo.WinForms.Base.CustomMethods

        ''' <summary>
        ''' Set once by the constructor; every handler reads screen fields through it and passes it
        ''' to MainForm.CloseScreen.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Friend Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' The invalid-import check comes first, so its tab wins when both flags are set. When
        ''' neither flag is set, the current tab stays selected and success is still returned.
        ''' </summary>
        Friend Function PostInitialise() As ICustomMethodResult
            With _cfg.Fields
                If .HasRepatAssetActionImport_InvalidImport Then
                    _cfg.Fields.Tabs.SelectTab("RepatAssetAction_InvalidImport")
                ElseIf .HasRepatAssetActionImport_ValidImport Then
                    _cfg.Fields.Tabs.SelectTab("RepatAssetAction_ValidImport")
                End If
                Return New CustomMethodSuccess
            End With
        End Function

        ''' <summary>
        ''' Only shows the clicked row's ErrorMessage value in an OK box and always returns success;
        ''' nothing is edited here.
        ''' </summary>
        Friend Function RepatAssetAction_InvalidImportGrid_EditRepatAssetButton_Click(sender As Object, row As GridRow) As ICustomMethodResult
            Dim f = _cfg.Fields

            MessageBoxHelper.ShowOK(row.Value(Fields.RepatAssetAction_InvalidImportGrid_Columns.ErrorMessage), True)
            Return New CustomMethodSuccess

        End Function

        ''' <summary>
        ''' Declining the prompt returns CustomMethodCancel before any data call. Each later failure
        ''' returns immediately, so steps already done, such as the commit, are not undone when a
        ''' later call fails.
        ''' </summary>
        Friend Function REPATASSETACTION_VALIDIMPORT_COMMITIMPORTBUTTON_PreNav(ByVal sender As System.Object, ByVal e As System.EventArgs) As GALROREN.Common.Structures.ICustomMethodResult
            Dim f = _cfg.Fields
            Dim message = ""

            'If the import has a suggested owner different to the owner from the action.. warning
            For Each UniqueOwnerID In GeneralHelpers.DistinctValues(Of Integer?)(f.RepatAssetAction_ValidImportGrid.Data, GALROREN.Common.DAL.Silos.RepatAssetAction_ValidImport.Fields.SUGGESTEDOWNERCLIENTID)
                'Group By suggested owner and count num rows per group where :-
                '- In the table below Remove group where suggested owner =  owner from Owner DD
                '- In the table below Remove group where no Suggested owner is entered
                '- Add text as so if more than 0
                '* X Assets have a Suggested Owner of Y
                If UniqueOwnerID <> f.OwnerClientID AndAlso UniqueOwnerID IsNot Nothing Then
                    ' Handles each distinct suggested owner that is set and differs from the
                    ' screen's owner. It filters the grid data to that owner and adds one line
                    ' with the row count and a name taken by Max over the group. For example,
                    ' three rows suggesting owner "A" add "* 3 Asset(s) have Suggested Owner =
                    ' 'A'".
                    Dim FilteredTable = GeneralHelpers.Filter(f.RepatAssetAction_ValidImportGrid.Data, GALROREN.Common.DAL.Silos.RepatAssetAction_ValidImport.Fields.SUGGESTEDOWNERCLIENTID, UniqueOwnerID)
                    Dim RowCount As Integer? = FilteredTable.Rows.Count
                    Dim SuggestedOwner As String = GeneralHelpers.Max(Of String)(FilteredTable, GALROREN.Common.DAL.Silos.RepatAssetAction_ValidImport.Fields.SUGGESTEDOWNERCLIENTNAME)
                    message &= String.Format("{0} * {1} Asset(s) have Suggested Owner = '{2}'{3} ", vbNewLine, RowCount, SuggestedOwner, vbNewLine)
                End If
            Next

            'Add message if removing owner
            If Not f.ClaimOwnershipYNAnswer_IsYes Then
                ' Appended whenever the claim-ownership answer is not Yes, naming the owner shown
                ' in the text box.
                message &= String.Format("{0}This will remove {1} as the Suggested Owner for these Asset(s) and move them to the Industry List", vbNewLine, f.OwnerClientNameTextBox.Value)
            End If

            ' The built message is appended after the owner question; any answer other than Yes
            ' cancels.
            If MessageBoxHelper.ShowYesNo(String.Format("Are you sure you want to confirm the Repat Assets Action import for Owner '{0}'? {1}{2}", f.OwnerClientNameTextBox.Value, vbNewLine, message), False) <> DialogResult.Yes Then
                Return New CustomMethodCancel
            End If

            ' Commit failures get a custom text that wraps the returned ErrorMessage, while later
            ' failures pass the whole result instead.
            Dim result = GALROREN.Common.Helpers.APSV.DataLayer.RepatAssetAction_Commit.Execute(f.RepatAssetActionID)
            If Not result.Success Then
                Return New CustomMethodError(String.Format("{0} adding Action Text to the Asset(s):{1}{2}{3}", "An error occurred while", vbNewLine, vbNewLine, result.ErrorMessage))
            End If

            ' Removes the import rows for this action, and runs only after the commit has
            ' succeeded.
            result = GALROREN.Common.Helpers.APSV.DataLayer.RepatAssetActionImport_Delete.Execute(f.RepatAssetActionID)
            If Not result.Success Then
                Return New CustomMethodError(result, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Custom\RepatAssetAction.Details\CustomMethods.vb", "REPATASSETACTION_VALIDIMPORT_COMMITIMPORTBUTTON_PreNav")
            End If

            ' Recalculates suggested service contracts for the owner client, with Nothing as the
            ' second argument.
            result = GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_CalcSuggestedServiceContractID.Execute(f.OwnerClientID, Nothing)
            If Not result.Success Then
                Return New CustomMethodError(result, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Custom\RepatAssetAction.Details\CustomMethods.vb", "REPATASSETACTION_VALIDIMPORT_COMMITIMPORTBUTTON_PreNav")
            End If

            ' Reached only after all three data calls have succeeded.
            MainForm.CloseScreen(_cfg)
            Return New CustomMethodSuccess
        End Function

        Friend Function CancelImportButton_PreNav(ByVal sender As System.Object, ByVal e As System.EventArgs) As GALROREN.Common.Structures.ICustomMethodResult
            Dim f = _cfg.Fields

            If MessageBoxHelper.ShowYesNo("Are you sure you want to cancel this import?", False) <> DialogResult.Yes Then
                Return New CustomMethodCancel
            End If

            ' Deletes the action by its ID; on failure the screen stays open and the error is
            ' returned.
            Dim result = APSV.DataLayer.RepatAssetAction.Delete(f.RepatAssetActionID)
            If Not result.Success Then
                Return New CustomMethodError(result, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Custom\RepatAssetAction.Details\CustomMethods.vb", "CancelImportButton_PreNav")
            End If

            MainForm.CloseScreen(_cfg)
            Return New CustomMethodSuccess
        End Function

    End Class
End Namespace
