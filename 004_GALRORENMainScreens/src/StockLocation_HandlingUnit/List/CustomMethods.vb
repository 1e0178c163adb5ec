' Handles the handling unit list screen's actions: a check before the batch-add editor opens, the
' follow-up after that editor returns, and printing a label from a grid row. Each handler reports
' its outcome as an ICustomMethodResult (success, validation or error). The filter controls and
' the list refresh are reached through _cfg.
Imports RalnoRo.WinForms.Controls.Grids
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Namespace StockLocation_HandlingUnit.List
    Public Class CustomMethods
        Inherits RalnoRo.WinForms.Base.CustomMethods

        Private ReadOnly _cfg As Configuration

        Friend Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Prevents the Pre-Nav if the User hasn't filtered for a Stock Location
        ''' </summary>
        Friend Function ADDSTOCKLOCATION_HANDLINGUNITBUTTON_PreNav(sender As Object, e As EventArgs) As ICustomMethodResult
            ' The add goes ahead only when both location filters have values and either a
            ' consignment client is chosen or Internal is checked. For example, with both
            ' locations set, no client and Internal unchecked, validation is returned; checking
            ' Internal lets it pass.
            With _cfg.Fields
                If Not .LocationIDFilterComboBox.SelectedValue.HasValue OrElse
                        Not .ParentStockLocationIDFilterComboBox.SelectedValue.HasValue OrElse
                        (Not .ConsignmentClientIDFilterComboBox.SelectedValue.HasValue AndAlso Not .IsInternalFilterCheckBox.IsChecked) Then
                    Return New CustomMethodValidation("To Batch Add Handling Units, please filter by 'Stock Location' and either 'Internal Use Only' or 'Consignment Client'")
                End If
            End With
            Return New CustomMethodSuccess
        End Function

        Friend Function ADDSTOCKLOCATION_HandlingUnitBUTTON_PostNav(sender As Object, e As EventArgs, dialogFields As Editor.Fields) As ICustomMethodResult
            ' Re-reads the record for the dialog's StockLocationID. A failed or non-single-row
            ' result returns before the list is refreshed or any message is shown.
            Dim rtn As CacheItem = APSV.DataLayer.StockLocation_HandlingUnit.Get(dialogFields.StockLocationID)
            With _cfg.Fields
                If Not rtn.Success Then Return New CustomMethodError(rtn)
                If Not rtn.IsSingleRow Then Return New CustomMethodSingleRowDataError(rtn)
                _cfg.Refresh()
                ' The message combines the count typed into the dialog with the name in the first
                ' returned row.
                RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK($"{dialogFields.HandlingUnitCountTextBox.Value} Handling Units have been created, starting at Handling Unit '{rtn.Data.Rows(0).Field(Of String)(Common.DAL.Silos.StockLocation_HandlingUnit.Fields.STOCKLOCATIONNAME)}'", False)
                Return New CustomMethodSuccess
            End With
        End Function


        Friend Function Grid_PrintLabelButton_Click(sender As Object, row As GridRow) As ICustomMethodResult
            With _cfg.Fields
                ' Prints the label report for this row's StockLocationID. Success is returned
                ' without checking the print outcome.
                RalnoRo.WinForms.PrintHelper.PrintReport(New Common.Reports.StockLocationLabel_HandlingUnit.Custom.Report(row.Value(Fields.Grid_Columns.StockLocationID), Nothing), Nothing)
                Return New CustomMethodSuccess
            End With
        End Function
    End Class
End Namespace
