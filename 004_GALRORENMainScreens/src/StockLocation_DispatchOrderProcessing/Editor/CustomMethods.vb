' Holds the screen-specific hooks for the dispatch pallet editor. After initialisation, pressing
' Enter in the pallet name box triggers a save, and the suggested pallet for the order and cage is
' loaded. The add button creates a new dispatch pallet when there is no suggestion, then
' re-queries and prints its label. Every successful suggestion lookup ends in
' BusinessLogic.RefreshState, so the control locks follow the suggested ID. On close, the order's
' totals are recalculated.
Imports System.Drawing.Printing
Imports System.Windows.Forms
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Structures
Imports GALROREN.Common
Imports GALROREN.Common.Structures
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.DAL.Silos.StockLocation_AddDispatchPallet
Imports GALROREN.Common.DAL.Silos.DispatchOrder_CalcTotals
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Reports.StockLocationLabel_DispatchPallet.Custom
Namespace StockLocation_DispatchOrderProcessing.Editor
Public Class CustomMethods
    Inherits RalnoRo.WinForms.Base.CustomMethods

    Private ReadOnly _cfg As Configuration

    Friend Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub

    Friend Function PostInitialise() As ICustomMethodResult
        With _cfg.Fields
            ' The handler is removed before it is added, so repeated PostInitialise calls leave
            ' exactly one handler and one Enter press triggers one save.
            RemoveHandler .DispatchPalletStockLocationNameTextBox.EnterKeyPressed, AddressOf SaveButtonClick
            AddHandler .DispatchPalletStockLocationNameTextBox.EnterKeyPressed, AddressOf SaveButtonClick
            ' Loads the first suggestion; the result of this call is discarded.
            SetSuggestedStockLocationName(Nothing, Nothing)
        End With

        Return New CustomMethodSuccess()
    End Function

    ''' <summary>
    ''' Acts only when there is no suggested pallet; otherwise it returns success without doing
    ''' anything. A parent stock location is required before a pallet is created.
    ''' </summary>
    Friend Function Main_AddStockLocationButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) As ICustomMethodResult
        Dim result As ProcResult

        With _cfg.Fields
            If Not .SuggestedDispatchPalletStockLocationID.HasValue Then
                If .SuggestedParentStockLocationFullNameTextBox.Value Is Nothing Then
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK("Please enter the Stock Location for the new Dispatch Pallet", False)
                    Return New CustomMethodCancel()
                Else
                    result = APSV.DataLayer.StockLocation_AddDispatchPallet.Execute(.DispatchOrderID, .LayerCountTextBox.Value, .LocationID, .SuggestedParentStockLocationFullNameTextBox.Value, Nothing, Nothing)
                    If Not result.Success Then
                        ' A duplicate-key failure on the StockLocation index is treated as a
                        ' matching pallet already existing. The suggestion is re-queried: if one
                        ' now exists, the user is pointed to it; if not, a generic retry error is
                        ' returned.
                        If result.ErrorMessage.Contains("Cannot insert duplicate key row in object 'dbo.StockLocation' with unique index 'IX_StockLocation'") Then
                            Dim requeryResult As ICustomMethodResult = SetSuggestedStockLocationName(sender, e)
                            If Not requeryResult.Success Then Return requeryResult
                            If Not .SuggestedDispatchPalletStockLocationID.HasValue Then
                                Return New CustomMethodError(String.Format("{0} creating a new Dispatch Pallet. Please try again", "An error occurred while"))
                            Else
                                Return New CustomMethodError("An existing Dispatch Pallet was found which matches your requirements. Please use this Suggested Dispatch Pallet instead")
                            End If
                        Else
                            Return New CustomMethodError(procResult:=result, methodName:="Main_AddStockLocationButton_Click")
                        End If
                    Else

                        ' After a successful insert, the new pallet should come back as the
                        ' suggestion. Its label is printed only if the re-query returned an ID.
                        Dim suggestResult As ICustomMethodResult = SetSuggestedStockLocationName(sender, e)
                        If Not suggestResult.Success Then Return suggestResult

                        'Print new Dispatch Pallet
                        If .SuggestedDispatchPalletStockLocationID.HasValue Then
                            PrintHelper.PrintReport(New GALROREN.Common.Reports.StockLocationLabel_DispatchPallet.Custom.Report(.SuggestedDispatchPalletStockLocationID, Nothing), Nothing)
                        End If

                    End If

                End If
            End If

        End With

        Return New CustomMethodSuccess()
    End Function

    ''' <summary>
    ''' Queries by order and cage. Zero rows clears the suggestion, one row sets both the ID and the
    ''' name, and more than one row returns an error. On that error, and on a failed query, the
    ''' fields are left unchanged and RefreshState is not called.
    ''' </summary>
    Private Function SetSuggestedStockLocationName(ByVal sender As Object, ByVal e As System.EventArgs) As ICustomMethodResult
        With _cfg.Fields
            Dim procResult As CacheItem = APSV.DataLayer.StockLocation_SuggestedDispatchPallet.Get(Nothing, .DispatchOrderID, .StockCageStockLocationID, Nothing)

            If Not procResult.Success Then Return New CustomMethodError(procResult, methodName:="SetSuggestedStockLocationName")
            If Not procResult.IsEmpty AndAlso Not procResult.IsSingleRow Then Return New CustomMethodSingleRowDataError(cacheItem:=procResult, methodName:="SetSuggestedStockLocationName")

            If Not procResult.IsEmpty Then
                .SuggestedDispatchPalletStockLocationID = procResult.Data.Rows(0).Field(Of Integer?)(StockLocation_SuggestedDispatchPallet.Fields.DISPATCHPALLETSTOCKLOCATIONID)
                .SuggestedDispatchPalletStockLocationNameTextBox.Value = procResult.Data.Rows(0).Field(Of String)(StockLocation_SuggestedDispatchPallet.Fields.DISPATCHPALLETSTOCKLOCATIONNAME)
            Else
                .SuggestedDispatchPalletStockLocationID = Nothing
                .SuggestedDispatchPalletStockLocationNameTextBox.Value = Nothing
            End If

            'Refresh control states based on .SuggestedDispatchPalletStockLocationID result
            _cfg.BusinessLogic.RefreshState()

            Return New CustomMethodSuccess()
        End With
    End Function

    ''' <summary>
    ''' Saves only when there are edits. It goes through the save button's PerformClick rather than
    ''' calling the save directly.
    ''' </summary>
    Private Sub SaveButtonClick(ByVal sender As Object, ByVal e As KeyEventArgs)
        With _cfg.Fields
            If _cfg.DataBinder.IsDirty Then
                .MainSaveButton.ButtonControl.PerformClick()
            End If
        End With
    End Sub

    Friend Function ScreenClosed() As ICustomMethodResult
        With _cfg.Fields
            ' Without an order there is nothing to recalculate, so a cancel result is returned.
            ' Otherwise a failed recalculation becomes an error result.
            If Not .DispatchOrderID.HasValue Then
                Return New CustomMethodCancel()
            Else
                Dim result As ProcResult = APSV.DataLayer.DispatchOrder_CalcTotals.Execute(.DispatchOrderID, False, Nothing)

                If Not result.Success Then Return New CustomMethodError(procResult:=result, methodName:="ScreenClosed")
            End If

            Return New CustomMethodSuccess()
        End With
    End Function

End Class
End Namespace
