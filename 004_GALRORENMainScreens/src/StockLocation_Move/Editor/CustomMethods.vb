' Holds the screen's own steps: wiring the Enter key after initialisation, looking up the scanned
' name when the item box is validated, and confirming the move after a save. The lookup fills
' Fields.StockLocationID and StockLocationTypeID, which DataBinder.Main_Save uses to pick the move
' procedure. The location boxes it fills supply the From line of the message in Main_PostSave.
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Namespace StockLocation_Move.Editor
    ''' <summary>
    ''' Field event logic for moving any movable stock item (delivery pallet, stock cage, handling
    ''' unit or dispatch pallet). It checks the scanned item, shows its type and where it sits now,
    ''' and confirms the move after saving. Written after StockLocation_MoveStockCage.Editor and its
    ''' delivery pallet, handling unit and dispatch pallet siblings.
    ''' </summary>
    Public Class CustomMethods : Inherits RalnoRo.WinForms.Base.CustomMethods

        Private ReadOnly _cfg As Configuration

        Friend Sub New(config As Configuration)
            _cfg = config
        End Sub

#Region " PostInitialise "

        ''' <summary>
        ''' Each handler is removed before it is added, so running PostInitialise again does not
        ''' attach it twice; removing a handler that was never attached does nothing.
        ''' </summary>
        Friend Function PostInitialise() As ICustomMethodResult
            With _cfg.Fields

                ' Enter in the item field acts as Tab; Enter in the new parent field saves when
                ' there are unsaved changes.
                RemoveHandler .StockLocationNameTextBox.EnterKeyPressed, AddressOf MainForm.SendTabKeyPress
                AddHandler .StockLocationNameTextBox.EnterKeyPressed, AddressOf MainForm.SendTabKeyPress

                RemoveHandler .ParentStockLocationNameTextBox.EnterKeyPressed, AddressOf SaveButtonClick
                AddHandler .ParentStockLocationNameTextBox.EnterKeyPressed, AddressOf SaveButtonClick

            End With

            Return New CustomMethodSuccess
        End Function

#End Region

#Region " StockLocationNameTextBox_Validated "

        ''' <summary>
        ''' All item fields are cleared first, so a blank box, a failed lookup or a rejected type
        ''' leaves nothing behind from a previous item. A blank box returns success with everything
        ''' cleared.
        ''' </summary>
        Friend Function StockLocationNameTextBox_Validated(sender As Object, e As EventArgs) As ICustomMethodResult
            With _cfg.Fields
                .StockLocationID = Nothing
                .StockLocationTypeID = Nothing

                .StockLocationTypeNameTextBox.Value = Nothing
                .CurrentLocationNameTextBox.Value = Nothing
                .CurrentStockLocationStockLocationNameTextBox.Value = Nothing
                .CurrentHandlingUnitStockLocationNameTextBox.Value = Nothing

                If .StockLocationNameTextBox.Value IsNot Nothing Then
                    Dim result = APSV.DataLayer.StockLocation_SimpleList.Get(Nothing, True, CType(.StockLocationNameTextBox.Value, String))
                    If Not result.Success Then Return New CustomMethodError(result, , "StockLocationNameTextBox_Validated")
                    ' Zero rows and more than one row are both rejected as not a stock location.
                    If Not result.IsSingleRow Then Return New CustomMethodValidation($"'{ .StockLocationNameTextBox.Value}' is not a Stock Location")

                    ' Only the four item types that have a move procedure can be moved here.
                    Dim stockLocationTypeID As Integer = result.Data.Rows(0).Field(Of Integer)(Silos.StockLocation_SimpleList.Fields.STOCKLOCATIONTYPEID)
                    Select Case stockLocationTypeID
                        ' A match on any of the four types falls through this empty case and goes
                        ' on; any other type returns before any field is filled.
                        Case GALROREN.Common.DAL.Constants.StockLocationType.DeliveryPallet, GALROREN.Common.DAL.Constants.StockLocationType.StockCage,
                             GALROREN.Common.DAL.Constants.StockLocationType.HandlingUnit, GALROREN.Common.DAL.Constants.StockLocationType.DispatchPallet
                        Case Else
                            Return New CustomMethodValidation($"'{ .StockLocationNameTextBox.Value}' is not a Delivery Pallet, Stock Cage, Handling Unit or Dispatch Pallet")
                    End Select

                    .StockLocationID = result.Data.Rows(0).Field(Of Integer?)(Silos.StockLocation_SimpleList.Fields.STOCKLOCATIONID)
                    .StockLocationTypeID = stockLocationTypeID
                    .StockLocationTypeNameTextBox.Value = result.Data.Rows(0).Field(Of String)(Silos.StockLocation_SimpleList.Fields.STOCKLOCATIONTYPENAME)

                    .CurrentLocationNameTextBox.Value = result.Data.Rows(0).Field(Of String)(Silos.StockLocation_SimpleList.Fields.LOCATIONNAME)
                    ' When the item sits in a handling unit, the current stock location box gets
                    ' the handling unit's parent and the handling unit box gets the direct parent.
                    ' Otherwise the current stock location box gets the direct parent and the
                    ' handling unit box stays empty from the clearing above.
                    If result.Data.Rows(0).Field(Of Boolean)(Silos.StockLocation_SimpleList.Fields.ISPARENTHANDLINGUNIT) Then
                        .CurrentStockLocationStockLocationNameTextBox.Value = result.Data.Rows(0).Field(Of String)(Silos.StockLocation_SimpleList.Fields.PARENTPARENTSTOCKLOCATIONNAME)
                        .CurrentHandlingUnitStockLocationNameTextBox.Value = result.Data.Rows(0).Field(Of String)(Silos.StockLocation_SimpleList.Fields.PARENTSTOCKLOCATIONNAME)
                    Else
                        .CurrentStockLocationStockLocationNameTextBox.Value = result.Data.Rows(0).Field(Of String)(Silos.StockLocation_SimpleList.Fields.PARENTSTOCKLOCATIONNAME)
                    End If

                    ' Focus moves to the new parent field only after a valid item.
                    _cfg.InitialControl = .ParentStockLocationNameTextBox
                End If
            End With

            Return New CustomMethodSuccess
        End Function

#End Region

#Region " Main_PostSave "

        ''' <summary>
        ''' A failed save returns CustomMethodCancel with no message, since DataBinder.Main_Save has
        ''' already shown the error. On success the message names the item's type and name, with
        ''' From taken from the current stock location box and To from the typed parent text.
        ''' </summary>
        Friend Function Main_PostSave(sender As Object, e As EventArgs, isTabSuccess As Boolean) As ICustomMethodResult
            With _cfg.Fields

                If Not isTabSuccess Then Return New CustomMethodCancel

                Global.RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK($"{ .StockLocationTypeNameTextBox.Value} { .StockLocationNameTextBox.Value} has been moved:{vbNewLine}{vbNewLine}From: { .CurrentStockLocationStockLocationNameTextBox.Value}{vbNewLine}To: { .ParentStockLocationNameTextBox.Value}", False)
                Return New CustomMethodSuccess

            End With
        End Function

#End Region

        ''' <summary>
        ''' Clicks the Save button control only when the DataBinder is dirty, so Enter in an
        ''' unchanged parent box does nothing.
        ''' </summary>
        Private Sub SaveButtonClick(sender As Object, e As KeyEventArgs)
            With _cfg.Fields
                If _cfg.DataBinder.IsDirty Then .MainSaveButton.ButtonControl.PerformClick()
            End With
        End Sub

    End Class
End Namespace
