' Holds the screen-specific logic that BusinessLogic calls into: wiring the Enter keys, looking up
' the pallet the user typed, and reporting the move after saving. The lookup fills shared fields
' (StockLocationID, StockLocationTypeName and the current location boxes). BusinessLogic.GetState
' and the post-save message rely on these, so the lookup must succeed before a save can describe
' the move. Each method returns an ICustomMethodResult, which the caller turns into a message, an
' abort or success.
Imports System.ComponentModel
Imports System.Configuration
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Enums
Imports GALROREN.Common.DAL.Silos


Namespace StockLocation_MoveDeliveryPallet.Editor
  Public Class CustomMethods
    Inherits RalnoRo.WinForms.Base.CustomMethods

    Private ReadOnly _cfg As Configuration

    Friend Sub New(config As Configuration)
      _cfg = config
    End Sub

    Friend Function PostInitialise() As ICustomMethodResult

      With _cfg.Fields
        ' Removing before adding keeps a repeated initialisation from attaching the handler twice.
        ' Enter in the pallet box is passed to MainForm.SendTabKeyPress, and Enter in the parent
        ' box tries to save.
        RemoveHandler .StockLocationNameTextBox.EnterKeyPressed, AddressOf MainForm.SendTabKeyPress
        AddHandler .StockLocationNameTextBox.EnterKeyPressed, AddressOf MainForm.SendTabKeyPress

        RemoveHandler .ParentStockLocationNameTextBox.EnterKeyPressed, AddressOf SaveButtonClick
        AddHandler .ParentStockLocationNameTextBox.EnterKeyPressed, AddressOf SaveButtonClick
      End With

      Return New CustomMethodSuccess
    End Function

    Friend Function StockLocationNameTextBox_Validated(sender As Object, e As EventArgs) As ICustomMethodResult
      Dim result As CacheItem
      With _cfg.Fields
        ' Earlier lookup results are cleared first, so an empty or rejected name leaves no stale
        ' pallet data and GetState reports a new record.
        .StockLocationID = Nothing
        .StockLocationTypeName = Nothing
        .CurrentLocationNameTextBox.Value = Nothing
        .CurrentParentStockLocationNameTextBox.Value = Nothing

        If .StockLocationNameTextBox.Value IsNot Nothing Then

          result = GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_SimpleList.Get(Nothing, True, CStr(.StockLocationNameTextBox.Value))

          If Not result.Success Then
            Return New CustomMethodError(result)
          End If

          ' OrElse avoids reading Rows(0) when the lookup did not return exactly one row. Zero
          ' rows, several rows, or a type id other than 2 are all rejected with the same message.
          If Not result.IsSingleRow OrElse result.Data.Rows(0).Field(Of Integer)(StockLocation_SimpleList.Fields.STOCKLOCATIONTYPEID) <> 2 Then
            Return New CustomMethodValidation($"'{.StockLocationNameTextBox.Value}' is not a valid Delivery Pallet")
          End If

          .StockLocationID = result.Data.Rows(0).Field(Of Integer?)(StockLocation_SimpleList.Fields.STOCKLOCATIONID)
          .StockLocationTypeName = result.Data.Rows(0).Field(Of String)(StockLocation_SimpleList.Fields.STOCKLOCATIONTYPENAME)
          .CurrentLocationNameTextBox.Value = result.Data.Rows(0).Field(Of String)(StockLocation_SimpleList.Fields.LOCATIONNAME)
          .CurrentParentStockLocationNameTextBox.Value = result.Data.Rows(0).Field(Of String)(StockLocation_SimpleList.Fields.PARENTSTOCKLOCATIONNAME)
          ' After a valid pallet is found, the parent box becomes the initial control.
          _cfg.InitialControl = .ParentStockLocationNameTextBox

        End If

      End With

      Return New CustomMethodSuccess
    End Function

    Friend Function Main_PostSave(sender As Object, e As EventArgs, isTabSuccess As Boolean) As ICustomMethodResult

      With _cfg.Fields
        ' A failed save returns Cancel and shows no move message.
        If Not isTabSuccess Then
          Return New CustomMethodCancel
        End If

        ' From shows the parent found at lookup and To shows the newly entered parent, e.g. "From:
        ' A / To: B".
        MessageBoxHelper.ShowOK($"{.StockLocationTypeName} {.StockLocationNameTextBox.Value} has been moved:{vbCrLf}{vbCrLf}From: {.CurrentParentStockLocationNameTextBox.Value}{vbCrLf}To: {.ParentStockLocationNameTextBox.Value}", False)
        Return New CustomMethodSuccess


      End With

    End Function
    ''' <summary>
    ''' Pressing Enter in the parent box clicks Save only when there are unsaved edits, so Enter on
    ''' an unchanged screen does nothing.
    ''' </summary>
    Private Sub SaveButtonClick(sender As Object, e As KeyEventArgs)
      With _cfg.Fields
        If _cfg.DataBinder.IsDirty Then
          .MainSaveButton.ButtonControl.PerformClick()
        End If
      End With
    End Sub


  End Class
End Namespace
