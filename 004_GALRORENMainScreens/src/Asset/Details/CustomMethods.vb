' Provides the custom handlers for the asset details screen. A post-refresh step picks a default
' sales order line filter on the storage tab. A grid button deletes an asset instance after a
' Yes/No prompt, recalculates totals, then closes or refreshes the screen. A pre-save prompt
' appears when the badge, label or model differs from the stored previous values, and an
' audit-trail button downloads a stored file and opens it. Every handler reads controls and state
' through the shared Configuration's Fields and reports success, cancel, or an error wrapping a
' failed data-layer result.
Option Explicit On

Imports RalnoRo.WinForms.Base

Imports GALROREN.Common
Imports GALROREN.Common.Constants
Imports GALROREN.Common.Controls
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Imports Telerik.WinControls

Namespace Asset.Details
  Public Class CustomMethods
    Inherits RalnoRo.WinForms.Base.CustomMethods

    ''' <summary>
    ''' Screen configuration supplied by the caller; every handler works through its Fields, and the
    ''' delete handler also closes or refreshes the screen through it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Friend Sub New(ByVal [config] As Configuration)
      Me._cfg = [config]
    End Sub

#Region "Screen"

    Friend Function PostRefresh() As ICustomMethodResult
      With Me._cfg.Fields

        ' Acts only on the storage tab and only while the filter has no value, so a filter the
        ' user already chose survives later refreshes.
        If .Tabs.SelectedTab = .AssetStorageTab.Name Then
          If Not .AssetStorage_SalesOrderLineIDFilterComboBox.SelectedValue.HasValue Then
            Dim cacheItem = APSV.DataLayer.SalesOrderLine_SimpleList.[Get](.AssetID)
            If Not cacheItem.Success Then
              Return New CustomMethodError(cacheItem)
            End If

            ' Default choice: a single in-stock line wins, then the screen's own SalesOrderLineID,
            ' then the first list item. For example, with two in-stock lines and SalesOrderLineID
            ' 5, the filter is set to 5.
            Dim inStock As DataTable = GeneralHelpers.Filter(cacheItem.Data, DAL.Silos.SalesOrderLine_SimpleList.Fields.ISINSTOCK, True)

            If inStock.IsSingleRow Then
              .AssetStorage_SalesOrderLineIDFilterComboBox.SelectedValue = inStock.Rows(0).Field(Of Integer?)(DAL.Silos.SalesOrderLine_SimpleList.Fields.SALESORDERLINEID)
            Else
              If .SalesOrderLineID.HasValue Then
                .AssetStorage_SalesOrderLineIDFilterComboBox.SelectedValue = .SalesOrderLineID
              Else
                .AssetStorage_SalesOrderLineIDFilterComboBox.SelectFirstItem()
              End If
            End If
          End If
        End If

      End With

      Return New CustomMethodSuccess
    End Function

    ''' <summary> Deletes Asset Instance . </summary>
    Friend Function SalesOrderLine_ByAssetIDGrid_DeleteSalesOrderLineButton_Click(ByVal sender As Object, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow) As ICustomMethodResult
      With Me._cfg.Fields
        Dim warningMessage As String

        ' The prompt wording depends on the row's HasTransferFromSalesOrderID flag.
        If CBool(row.Value(Fields.SalesOrderLine_ByAssetIDGrid_Columns.HasTransferFromSalesOrderID)) Then
          warningMessage = "Are you sure you want to delete this Consignment Asset and all related Consignment Assets(s)?"
        Else
          warningMessage = "Are you sure you want to delete this Consignment Order Asset?"
        End If

        warningMessage &= String.Format("{0}{1}All related Movements, Processing Steps and similar will be deleted.", ControlChars.CrLf, ControlChars.CrLf)

        ' Without a dispatched sales order line, the prompt also warns that the asset itself is
        ' deleted.
        If .HasDispatchedSalesOrderLine = False Then
          warningMessage &= String.Format("{0}{1}This will also delete the Asset.", ControlChars.CrLf, ControlChars.CrLf)
        End If

        If MessageBoxHelper.ShowYesNo(warningMessage) = DialogResult.No Then
          Return New CustomMethodCancel
        End If

        Dim procResult = APSV.DataLayer.AssetInstance.Delete(row.Value(Fields.SalesOrderLine_ByAssetIDGrid_Columns.AssetInstanceID), False)

        If procResult.Success = False Then
          Return New CustomMethodError(procResult)
        End If

        ' The totals result is checked only after the screen is closed or refreshed, so a failed
        ' recalculation still leaves the screen updated before the error is returned.
        procResult = APSV.DataLayer.SalesOrderLine_CalcTotals.Execute(Nothing, False, Nothing, Nothing, True)

        ' This matches the prompt: with no dispatched line, the screen is closed rather than
        ' refreshed.
        If .HasDispatchedSalesOrderLine = False Then
          MainForm.CloseScreen(Me._cfg)
        Else
          Me._cfg.Refresh()
        End If

        If procResult.Success = False Then
          Return New CustomMethodError(procResult)
        End If

        Return New CustomMethodSuccess
      End With
    End Function

#End Region

    Friend Function Main_PreSave(ByVal sender As Object, ByVal e As EventArgs) As ICustomMethodResult
      With Me._cfg.Fields
        Dim warningMessage As String = Nothing

        ' The badge/label warning is raised only when a suggested owner client is shown. The Prev
        ' values are the reference for detecting a change.
        If .SuggestedOwnerClientNameTextBox.Value IsNot Nothing AndAlso
          (.BadgeClientIDComboBox.SelectedValue <> .PrevBadgeClientID OrElse
          .LabelClientIDComboBox.SelectedValue <> .PrevLabelClientID) Then

          warningMessage = String.Format("{0}* Badge/Label has been changed. This may not be compatible with calculated Suggested Owner Client", ControlChars.CrLf)
        End If

        ' Appending to a Nothing string works in VB, so a model-only change still produces its own
        ' line of text.
        If .AssetModelIDComboBox.SelectedValue <> .PrevAssetModelID Then
          warningMessage &= String.Format("{0}* Model has been changed. This may mean that current Service Contract would no longer be valid", ControlChars.CrLf)
        End If

        ' All warnings are combined into one prompt, and any answer other than Yes cancels the
        ' save.
        If warningMessage IsNot Nothing Then
          warningMessage = String.Format("Are you sure you want to make these changes?{0}{1}", ControlChars.CrLf, warningMessage)

          If MessageBoxHelper.ShowYesNo(warningMessage) <> DialogResult.Yes Then
            Return New CustomMethodCancel
          End If
        End If
      End With

      Return New CustomMethodSuccess
    End Function

    ''' <summary> Downloads and attempts to view the selected file. </summary>
    Friend Function SalesOrderLine_AuditTrailGrid_ViewSalesOrderLineFileButton_Click(ByVal sender As Object, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow) As ICustomMethodResult
      With Me._cfg.Fields

        Dim salesOrderLineFileID As Integer? = row.Value(Fields.SalesOrderLine_AuditTrailGrid_Columns.SalesOrderLineFileID)

        ' Audit rows without a file ID cancel quietly, and nothing is downloaded.
        If salesOrderLineFileID.HasValue = False Then
          Return New CustomMethodCancel()
        End If

        Dim procResult = APSV.DataLayer.SalesOrderLineFile.Get(salesOrderLineFileID)

        If procResult.Success = False Then
          Return New CustomMethodError(procResult)
        End If

        ' Exactly one file record is required, because its storage name, full name and extension
        ' feed the download.
        If procResult.Data.IsSingleRow = False Then
          Return New CustomMethodSingleRowDataError(procResult)
        End If

        Dim jobHelperResult As JobHelperResult = New BlobStorageHelper().DownloadFile(fileStorageName:=procResult.Data.Rows(0).Field(Of String)(DAL.Silos.SalesOrderLineFile.Fields.FILESTORAGENAME),
                                                                                      fileName:=procResult.Data.Rows(0).Field(Of String)(DAL.Silos.SalesOrderLineFile.Fields.FILEFULLNAME),
                                                                                      fileExtension:=procResult.Data.Rows(0).Field(Of String)(DAL.Silos.SalesOrderLineFile.Fields.FILEEXTENSION))

        If jobHelperResult.IsCriticalError Then
          Return New CustomMethodError(String.Format("{0} downloading the file:{1}{2}* {3}", "An error occurred while", ControlChars.CrLf, ControlChars.CrLf, jobHelperResult.CriticalErrorMessage))
        End If

        ' Information holds the local path of the downloaded copy. It is marked read-only before
        ' being opened for viewing.
        Dim fileInfo As New IO.FileInfo(jobHelperResult.Information)
        fileInfo.IsReadOnly = True
        GALROREN.Main.MainFormHelpers.ViewItem(jobHelperResult.Information)

        Return New CustomMethodSuccess()

      End With

    End Function

  End Class

End Namespace
