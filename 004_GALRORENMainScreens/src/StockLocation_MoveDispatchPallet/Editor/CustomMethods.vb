' Drives an editor that moves a dispatch pallet to a new parent stock location. PostInitialise
' sets up the Enter key: in the pallet name box it tabs onward, and in the parent box it triggers
' a save. Validating the pallet name runs a stock-location lookup. The lookup fills the shared
' _cfg.Fields with the pallet's ID, type name, current location and current parent, then moves
' initial focus to the parent box. After a save, Main_PostSave reports the move using those stored
' values.
Imports System.ComponentModel
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Helpers
Imports GALROREN.Common
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Namespace StockLocation_MoveDispatchPallet.Editor
Public Class CustomMethods
    Inherits RalnoRo.WinForms.Base.CustomMethods

    ''' <summary>
    ''' Shared screen configuration whose Fields carry state from name validation through to the
    ''' post-save message.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Friend Sub New(config As Configuration)
        _cfg = config
    End Sub

    Friend Function PostInitialise() As ICustomMethodResult
        With _cfg.Fields
            ' Removing each handler before adding it keeps a single subscription per event even if
            ' PostInitialise runs more than once.
            RemoveHandler .StockLocationNameTextBox.EnterKeyPressed, AddressOf MainForm.SendTabKeyPress
            AddHandler .StockLocationNameTextBox.EnterKeyPressed, AddressOf MainForm.SendTabKeyPress
            RemoveHandler .ParentStockLocationNameTextBox.EnterKeyPressed, AddressOf SaveButtonClick
            AddHandler .ParentStockLocationNameTextBox.EnterKeyPressed, AddressOf SaveButtonClick
        End With

        Return New CustomMethodSuccess
    End Function

    Friend Function StockLocationNameTextBox_Validated(sender As Object, e As EventArgs) As ICustomMethodResult
        With _cfg.Fields
            ' Cleared first so a blank, failed or rejected name leaves no details from a
            ' previously looked-up pallet.
            .StockLocationID = Nothing
            .StockLocationTypeName = Nothing
            .CurrentLocationNameTextBox.Value = Nothing
            .CurrentParentStockLocationNameTextBox.Value = Nothing
            If .StockLocationNameTextBox.Value IsNot Nothing Then
                Dim locationItem As CacheItem = APSV.DataLayer.StockLocation_SimpleList.Get(Nothing, True, CStr(.StockLocationNameTextBox.Value))
                ' A failed lookup is passed back whole as an error result, and no fields are
                ' filled.
                If Not locationItem.Success Then
                    Return New CustomMethodError(locationItem,
                                                 "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Custom\StockLocation_MoveDispatchPallet.Editor\CustomMethods.vb",
                                                 NameOf(StockLocationNameTextBox_Validated)
                    )
                ElseIf Not locationItem.IsSingleRow OrElse locationItem.Data.Rows(0).Field(Of Integer)(
                        Silos.StockLocation_SimpleList.Fields.STOCKLOCATIONTYPEID) <> 8 Then
                    ' Reached when the lookup returns zero or several rows, or one row whose type
                    ' ID is not 8. OrElse short-circuits, so Rows(0) is read only when exactly one
                    ' row exists.
                    Return New CustomMethodValidation($"'{ .StockLocationNameTextBox.Value}' is not a valid Dispatch Pallet")
                End If

                .StockLocationID = locationItem.Data.Rows(0).Field(Of Integer?)(Silos.StockLocation_SimpleList.Fields.STOCKLOCATIONID)
                .StockLocationTypeName = locationItem.Data.Rows(0).Field(Of String)(Silos.StockLocation_SimpleList.Fields.STOCKLOCATIONTYPENAME)
                .CurrentLocationNameTextBox.Value = locationItem.Data.Rows(0).Field(Of String)(Silos.StockLocation_SimpleList.Fields.LOCATIONNAME)
                .CurrentParentStockLocationNameTextBox.Value = locationItem.Data.Rows(0).Field(Of String)(Silos.StockLocation_SimpleList.Fields.PARENTSTOCKLOCATIONNAME)
                ' Sends focus to the parent box once a valid pallet is found, ready for the
                ' destination to be entered.
                _cfg.InitialControl = .ParentStockLocationNameTextBox
            End If
        End With

        Return New CustomMethodSuccess
    End Function

    Friend Function Main_PostSave(sender As Object, e As EventArgs, isTabSuccess As Boolean) As ICustomMethodResult
        With _cfg.Fields
            ' A failed tab save cancels, so no move message is shown.
            If Not isTabSuccess Then
                Return New CustomMethodCancel
            Else
                ' "From" is the parent captured at validation; "To" is the parent entered by the
                ' user.
                MessageBoxHelper.ShowOK($"{ .StockLocationTypeName} { .StockLocationNameTextBox.Value} has been moved:{vbNewLine}{vbNewLine}From: { .CurrentParentStockLocationNameTextBox.Value}{vbNewLine}To: { .ParentStockLocationNameTextBox.Value}", False)
            End If
        End With

        Return New CustomMethodSuccess
    End Function


    Private Sub SaveButtonClick(sender As Object, e As KeyEventArgs)
        With _cfg.Fields
            ' Enter in the parent box saves only when bound data has changed; otherwise the key
            ' press does nothing here.
            If _cfg.DataBinder.IsDirty Then
                .MainSaveButton.ButtonControl.PerformClick()
            End If
        End With
    End Sub
End Class
End Namespace
