' Holds the screen-specific hooks that run before the import screen's buttons act or navigate
' away: picking the invalid-rows tab after setup, showing a row's error text, and confirming then
' committing or discarding the staged import. Each hook returns a result object. The calling
' handler in BusinessLogic stops on any non-success result and shows its message if it has one.
' Commit and cancel both delete the staged import and close this screen before returning success,
' and only then does the handler open the summary screen.
Option Strict On
Option Explicit On

Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common
Imports GALROREN.Common.DALWrite
Imports GALROREN.Common.Helpers

Namespace ClientAssetImport_TorviNo.Details
    Public Class CustomMethods
        Inherits Base.CustomMethods

        Private ReadOnly _cfg As Configuration
        Friend Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' When invalid rows exist, the invalid tab is selected so problem rows are seen first.
        ''' Otherwise the default tab stays selected.
        ''' </summary>
        Friend Function PostInitialise() As Structures.ICustomMethodResult
            Dim f = _cfg.Fields

            ' If there are invalid rows, default to showing the invalid tab
            If f.HasClientAssetImport_TorviNo_InvalidImport Then
                f.Tabs.SelectTab("ClientAssetImport_TorviNo_InvalidImport")
            End If

            Return New Structures.CustomMethodSuccess()
        End Function

        ''' <summary>
        ''' Shows the clicked row's hidden ErrorMessage column. The returned success carries no
        ''' message, so the caller shows nothing more.
        ''' </summary>
        Friend Function ClientAssetImport_TorviNo_InvalidImportGrid_EditClientAssetImport_TorviNoButton_Click(sender As Object, row As GridRow) As Structures.ICustomMethodResult
            Dim f = _cfg.Fields

            ' Add code here to dispay the hidden column value - error message
            MessageBoxHelper.ShowOK(CStr(row.Value(Fields.ClientAssetImport_TorviNo_InvalidImportGrid_Columns.ErrorMessage)))

            Return New Structures.CustomMethodSuccess()
        End Function

        Friend Function CommitImportButton_PreNav(sender As Object, e As EventArgs) As Structures.ICustomMethodResult
            Dim f = _cfg.Fields
            ' Override this method if you want to do any processing before navigating away to ClientAssetSummary.  
            ' To cancel the navigation, return a failure message.
            Dim result As DAL.Framework.CacheItem
            result = APSV.DataLayer.ClientAsset_TorviNo_ImportCount.Get
            If Not result.Success Then Return New Structures.CustomMethodError(result)


            Dim addcount As Integer? = result.Data.Rows(0).Field(Of Integer?)(DAL.Silos.ClientAsset_TorviNo_ImportCount.Fields.ADDCOUNT)
            Dim updateCount As Integer? = result.Data.Rows(0).Field(Of Integer?)(DAL.Silos.ClientAsset_TorviNo_ImportCount.Fields.UPDATECOUNT)
            Dim deleteCount As Integer? = result.Data.Rows(0).Field(Of Integer?)(DAL.Silos.ClientAsset_TorviNo_ImportCount.Fields.DELETECOUNT)

            ' Nullable arithmetic: if any count is Nothing, the total is Nothing, and Nothing = 0
            ' is not True, so the confirmation branch runs. Example: adds 3, updates 0, deletes 2
            ' gives a total of 5. The question then lists Added: 3 and Deleted: 2, and Updated is
            ' left out because 0 > 0 is false. A Nothing count is also left out.
            Dim totalChangesCount As Integer? = addcount + updateCount + deleteCount

            If totalChangesCount = 0 Then
                MessageBoxHelper.ShowOK("There are no updates for the TorviNo Limited Asset Owner Library. This import will be cancelled.")

            Else
                Dim question As String = "Are you sure you want to update the TorviNo Limited Asset Owner Library?"

                question &= String.Format("{0}The following changes will be made:", vbCrLf & vbCrLf)

                If addcount > 0 Then
                    question &= String.Format("{0} * Asset(s) Added: {1:n0}", vbCrLf, addcount)
                End If

                If updateCount > 0 Then
                    question &= String.Format("{0} * Asset(s) Updated: {1:n0}", vbCrLf, updateCount)
                End If

                If deleteCount > 0 Then
                    question &= String.Format("{0} * Asset(s) Deleted: {1:n0}", vbCrLf, deleteCount)
                End If

                ' Any answer other than Yes returns a cancel before the commit and the delete run,
                ' so the staged rows remain and the screen stays open.
                If MessageBoxHelper.ShowYesNo(question) <> DialogResult.Yes Then
                    Return New Structures.CustomMethodCancel()
                End If



                Dim result2 = APSV.DataLayer.ClientAssetImport_TorviNo_Commit.Execute()
                If Not result2.Success Then
                    ' A commit failure returns a fixed message instead of the data-layer result's
                    ' own error.
                    Return New Structures.CustomMethodError(String.Format("{0} updating the TorviNo Limited Asset Owner Library", "An error occurred while"))
                End If
            End If


            ' The delete runs after a successful commit and also when there are zero changes, so
            ' an import with nothing to apply is discarded. If the delete fails, an error is
            ' returned and the screen stays open.
            Dim result3 = APSV.DataLayer.ClientAssetImport_TorviNo_Delete.Execute()
            If Not result3.Success Then
                Return New Structures.CustomMethodError(result3)
            End If
            ' The screen is closed here, before the success result lets the caller open the
            ' summary screen.
            MainForm.CloseScreen(_cfg)
            Return New Structures.CustomMethodSuccess()
        End Function

        Friend Function CancelImportButton_PreNav(sender As Object, e As EventArgs) As Structures.ICustomMethodResult
            Dim f = _cfg.Fields
            ' Override this method if you want to do any processing before cancelling the import and navigating to the ClientAssetSummary.  
            ' The base method will delete the ClientAssetImport_TorviNo import.
            ' To cancel the process, return a failure message.
            If MessageBoxHelper.ShowYesNo("Are you sure you want to cancel this import?") <> DialogResult.Yes Then
                Return New Structures.CustomMethodCancel()
            End If

            Dim result = APSV.DataLayer.ClientAssetImport_TorviNo_Delete.Execute()
            If Not result.Success Then
                Return New Structures.CustomMethodError(result)
            End If

            MainForm.CloseScreen(_cfg)
            Return New Structures.CustomMethodSuccess()
        End Function
    End Class
End Namespace
