' Sends the move to the database. Main_Save picks the stored procedure for the item type found on
' validation, passes it the typed parent name and the item ID, and reports the outcome to the
' user. MainSaveButton_Click passes its Boolean result on to Main_PostSave.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace StockLocation_Move.Editor
    ''' <summary>
    ''' The save half of the move screen's DataBinder (the load half is DataBinder.Main.vb). The
    ''' move goes through the procedure of the item's type, as each single-type move screen does.
    ''' </summary>
    Partial Public Class DataBinder

        Public Function Main_Save() As Boolean

            With _cfg.Fields

                ' The new parent is sent as the text typed into the box, together with the item's
                ' ID.
                Dim parentStockLocationName As String = CStr(.ParentStockLocationNameTextBox.Value)
                Dim saveResult As ProcResult
                ' Any other type value, including no type when no item was validated, is refused
                ' before any procedure runs.
                Select Case .StockLocationTypeID
                    Case GALROREN.Common.DAL.Constants.StockLocationType.DeliveryPallet
                        saveResult = APSV.DataLayer.StockLocation_DeliveryPalletParentStockLocationID.Execute(parentStockLocationName, .StockLocationID)
                    Case GALROREN.Common.DAL.Constants.StockLocationType.StockCage
                        saveResult = APSV.DataLayer.StockLocation_StockCageParentStockLocationID.Execute(parentStockLocationName, .StockLocationID)
                    Case GALROREN.Common.DAL.Constants.StockLocationType.HandlingUnit
                        saveResult = APSV.DataLayer.StockLocation_HandlingUnitParentStockLocationID.Execute(parentStockLocationName, .StockLocationID)
                    Case GALROREN.Common.DAL.Constants.StockLocationType.DispatchPallet
                        saveResult = APSV.DataLayer.StockLocation_DispatchPalletParentStockLocationID.Execute(parentStockLocationName, .StockLocationID)
                    Case Else
                        RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK($"'{ .StockLocationNameTextBox.Value}' is not a Delivery Pallet, Stock Cage, Handling Unit or Dispatch Pallet", False)
                        Return False
                End Select

                ' On success the item ID is replaced by the procedure's return value and the dirty
                ' flag is cleared, which turns Save off at the next permission refresh.
                If saveResult.Success Then
                    .StockLocationID = saveResult.ReturnValue
                    IsDirty = False
                Else
                    ' Validation failures are only shown to the user; other failures are also
                    ' logged.
                    If saveResult.IsNotValidation Then
                        MainForm.LogScreenProcResultError(saveResult, "StockLocation_Move/Editor/DataBinder.vb", NameOf(Main_Save))
                    End If
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(saveResult.UserErrorMessage(Nothing, Nothing), False)
                End If

                ' Copied after both success and failure.
                _cfg.HasRowVersionValidation = saveResult.HasRowVersionValidation

                Return saveResult.Success
            End With
        End Function

    End Class
End Namespace
