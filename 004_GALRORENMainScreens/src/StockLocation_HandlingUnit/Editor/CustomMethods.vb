' Holds the post-save hook that the editor's save handler calls. After a successful save it
' reloads the StockLocation_HandlingUnitList and prints one label report per row. It returns a
' result object that tells the caller how things went and whether there is a message to show.
Namespace StockLocation_HandlingUnit.Editor
    Public Class CustomMethods
        Inherits RalnoRo.WinForms.Base.CustomMethods

        Private ReadOnly _cfg As Configuration

        Friend Sub New(ByVal config As Configuration)
            Me._cfg = config
        End Sub

        ''' <summary>
        ''' A failed save short-circuits to CustomMethodCancel without loading or printing anything.
        ''' </summary>
        Friend Function Main_PostSave(ByVal sender As Object, ByVal e As System.EventArgs, ByVal isTabSuccess As Boolean) As GALROREN.Common.Structures.ICustomMethodResult

            'Put your custom code here
            Dim fld = Me._cfg.Fields

            If (isTabSuccess) Then

                'Refresh the StockLocationList_HandlingUnit
                Dim cacheItem As Common.DAL.Framework.CacheItem
                cacheItem = Common.Helpers.APSV.DataLayer.StockLocation_HandlingUnitList.Get(False, Nothing, Nothing, Nothing, Nothing, False, True)
                ' A failed load or an empty list returns an error result before any report is
                ' built, so nothing is printed.
                If Not cacheItem.Success Then
                    'fail on error
                    Return New Common.Structures.CustomMethodError(cacheItem)
                ElseIf cacheItem.IsEmpty Then
                    Return New Common.Structures.CustomMethodEmptyDataError(cacheItem)
                End If

                Dim reportList As New List(Of RalnoRo.Reporting.Interfaces.IReport)

                ' Each row yields one label report keyed by its STOCKLOCATIONID; for example,
                ' three rows give three reports, all sent in a single print call.
                For Each row As DataRow In cacheItem.Data.Rows

                    Dim report As New Common.Reports.StockLocationLabel_HandlingUnit.Custom.Report(row.Field(Of Integer?)(Common.DAL.Silos.StockLocation_HandlingUnitList.Fields.STOCKLOCATIONID), Nothing)
                    reportList.Add(report)

                Next

                'Print your reports here
                RalnoRo.WinForms.PrintHelper.PrintReportList(reportList, Nothing)

                Return New Common.Structures.CustomMethodSuccess

            Else
                Return New Common.Structures.CustomMethodCancel
            End If

        End Function

    End Class
End Namespace
