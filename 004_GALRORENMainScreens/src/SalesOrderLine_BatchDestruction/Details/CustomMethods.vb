' Screen hooks that check the stock location typed into the filter and decide how to mark it
' inactive. PostRefresh looks up the location by name, rejects names that are not a handling unit
' or stock cage, and records IsHandlingUnit and IsInternal for a single match. SetIsMarkAsInactive
' reads those two flags to choose whether to ask the user before setting IsMarkAsInactive. The
' flags are the only state shared between the two methods, so PostRefresh must run first for the
' prompt to match the location.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces.Screens
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Interfaces.Screens
Imports GALROREN.Common.Structures
Imports InventoryDB.DAL.Lookup

Namespace SalesOrderLine_BatchDestruction.Details
Public Class CustomMethods
    Inherits RalnoRo.WinForms.Base.CustomMethods

    Private ReadOnly _cfg As Configuration

    Friend Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub

#Region " Post Refresh Screen Methods "

    ''' <summary>
    ''' Does nothing when the filter is Nothing, leaving every flag unchanged and returning success.
    ''' </summary>
    Friend Function PostRefresh() As ICustomMethodResult
        With _cfg.Fields
            'determine if stocklocation filter is a valid Handling Unit
            If .StockLocationNameFilterTextBox.Value IsNot Nothing Then
                ' Reset on each lookup so that a choice made for an earlier location is not
                ' carried over.
                .IsMarkAsInactive = False
                Dim result As GALROREN.Common.DAL.Framework.CacheItem = GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_SimpleList.Get(Nothing, False, .StockLocationNameFilterTextBox.Value, Nothing)
                ' A failed lookup is returned as an error, and the handling-unit and internal
                ' flags keep their previous values.
                If Not result.Success Then
                    Return New CustomMethodError(result)
                 Else
                    ' Rejects the name when no row comes back or the first row's type is neither
                    ' HandlingUnit nor StockCage; in that case the filter and flags are cleared
                    ' and content is hidden, yet the method still returns success.
                    If result.IsEmpty OrElse (result.Data.Rows(0).Field(Of Integer)(GALROREN.Common.DAL.Silos.StockLocation_SimpleList.Fields.STOCKLOCATIONTYPEID) <> GALROREN.Common.DAL.Constants.StockLocationType.HandlingUnit AndAlso result.Data.Rows(0).Field(Of Integer)(GALROREN.Common.DAL.Silos.StockLocation_SimpleList.Fields.STOCKLOCATIONTYPEID) <> GALROREN.Common.DAL.Constants.StockLocationType.StockCage) Then
                        MessageBoxHelper.ShowOK(String.Format("'{0}' is not a valid Handling Unit / Stock Cage Ref", .StockLocationNameFilterTextBox.Value), False)
                        .StockLocationNameFilterTextBox.Value = Nothing
                        .IsHandlingUnit = False
                        .IsInternal = False
                        _cfg.IsContentShowing = False
                    Else
                        ' Several matching rows clear the filter and flags and return a single-row
                        ' error, but IsContentShowing is left as it was.
                        If Not result.IsSingleRow Then
                            .StockLocationNameFilterTextBox.Value = Nothing
                            .IsHandlingUnit = False
                            .IsInternal = False
                            Return New CustomMethodSingleRowDataError(result)
                        Else
                            ' Only a single valid row sets the flags that SetIsMarkAsInactive
                            ' reads.
                            .IsHandlingUnit = result.Data.Rows(0).Field(Of Boolean)(GALROREN.Common.DAL.Silos.StockLocation_SimpleList.Fields.ISHANDLINGUNIT)
                            .IsInternal = result.Data.Rows(0).Field(Of Boolean)(GALROREN.Common.DAL.Silos.StockLocation_SimpleList.Fields.ISINTERNAL)
                        End If
                    End If
                End If
            End If

            Return New CustomMethodSuccess
        End With
    End Function

#End Region

    'possibility of having different ask user to mark inactive messagebox depending on the stocklocation type
    Friend Function SetIsMarkAsInactive(sender As Object, e As EventArgs) As ICustomMethodResult
        ' A handling unit takes precedence when both flags are True. Answering No leaves
        ' IsMarkAsInactive as it was, which PostRefresh last set to False for a looked-up
        ' location.
        With _cfg.Fields
            If .IsHandlingUnit = True Then
                If MessageBoxHelper.ShowYesNo("Do you want to mark this Handling Unit as inactive?", False) = DialogResult.Yes Then
                    .IsMarkAsInactive = True
                End If
            ElseIf .IsInternal = True Then
                If MessageBoxHelper.ShowYesNo("Do you want to mark this Stock Cage as inactive?", False) = DialogResult.Yes Then
                    .IsMarkAsInactive = True
                End If
            Else
                ' A location that is neither a handling unit nor internal is marked inactive
                ' without a prompt.
                .IsMarkAsInactive = True
            End If

            Return New CustomMethodSuccess
        End With
    End Function


End Class
End Namespace
