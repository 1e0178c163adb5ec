' Moves sales order delivery data between the data layer and the editor's field controls.
' RefreshControls resets the fields on the first refresh and takes the order ID from the spawn
' parameters. It then loads that order's single row into the shared SCREENDATA.CacheItem and
' copies its values into the controls while events are suppressed. Main_PreSave checks each
' entered number against its control's minimum and returns whether all checks passed. Main_Save
' sends the values and the Undo flag to the delivery procedure and takes the returned ID.
Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls

Namespace SalesOrder_Delivery.Editor
  Public Class DataBinder

    ''' <summary>
    ''' Shared configuration; its Fields object holds both the order state and the controls this
    ''' class reads and writes.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Cleared after every refresh and after a successful save.
    ''' </summary>
    Public Property IsDirty As Boolean = False


    Public Sub New(ByVal configuration As Configuration)
      _cfg = configuration
      IsDirty = False
    End Sub

    ''' <summary>
    ''' Throws ScreenDataException when the fetch fails or does not return a single row, leaving the
    ''' previous cache item in place; with no ID it clears the cache so no earlier order's row is
    ''' read.
    ''' </summary>
    Private Sub LoadScreenData()
      'Bring in the ScreenData
      With _cfg.Fields
        If .SalesOrderID.HasValue Then
          Dim item As DAL.Framework.CacheItem = DataLayer.SalesOrder.Get(.SalesOrderID)
          If Not item.Success Then Throw New Structures.ScreenDataException(item)
          If Not item.IsSingleRow Then Throw New Structures.ScreenDataException(item, True)
          SCREENDATA.CacheItem = item
        Else
          SCREENDATA.CacheItem = Nothing
        End If
      End With
    End Sub

    Public Sub RefreshControls()
      With _cfg.Fields

        ' Suppresses control events while values are assigned; the exception, abort and normal
        ' exits each turn it back off.
        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True

        'Update form's CONTROLS with the DATA

        If Not _cfg.IsInitialised Then
          .SalesOrderFullName = Nothing
          .SalesOrderID = Nothing
          .Undo = False
          'These updates have no screen effects
          .DeliveryPalletCountTextBox.Value = Nothing
          .UnloadedWeightTextBox.Value = Nothing
          .WeighbridgeTicketNoTextBox.Value = Nothing

          'Set the PrimaryID field values
          .SalesOrderID = _cfg.SpawnParameters.SalesOrderID
        End If

        'Load the Screen Data
        Try
          LoadScreenData()
        Catch
          ' Restores events before rethrowing, so a failed load does not leave the form with
          ' events switched off.
          RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
          Throw
        End Try

        If _cfg.IsAbortAndClose Then
          RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
          Exit Sub
        End If

        'Transfer the DB Data to the form's Controls
        If .SalesOrderID.HasValue Then
          ' Every read from the cache is guarded by SalesOrderID.HasValue, because CacheItem is
          ' Nothing when there is no ID.
          .SalesOrderFullName = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.SalesOrder.Fields.SalesOrderFullName)
        End If
        ' With this and the next check, Undo ends up False after the first refresh whether or not
        ' an ID was supplied.
        If .SalesOrderID.HasValue AndAlso Not _cfg.IsInitialised Then
          .Undo = False
        End If

        If Not .SalesOrderID.HasValue AndAlso Not _cfg.IsInitialised Then
          .Undo = False
        End If


        If .SalesOrderID.HasValue Then
          .DeliveryPalletCountTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.SalesOrder.Fields.DeliveryPalletCount)
        End If

        If .SalesOrderID.HasValue Then
          .UnloadedWeightTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Common.DAL.Silos.SalesOrder.Fields.UnloadedWeight)
        End If

        If .SalesOrderID.HasValue = True Then
          .WeighbridgeTicketNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Int32?)(Common.DAL.Silos.SalesOrder.Fields.WeighbridgeTicketNo)
        End If


        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
        ' The controls now match the stored row, so there are no unsaved edits.
        Me.IsDirty = False
      End With
    End Sub


    Public Sub SetControlInitialValues()



    End Sub

    Public Function GetScreenSubTitle() As String
      Return _cfg.Fields.SalesOrderFullName
    End Function


    ''' <summary>
    ''' Blank controls are skipped. For example, a pallet count of -1 with MinValue 0 adds "* No of
    ''' Pallets is less than the minimum value (0)". All messages are shown in one box, one per
    ''' line, and True is returned only when there are none.
    ''' </summary>
    Public Function Main_PreSave() As Boolean
      With _cfg.Fields

        Dim errs As New List(Of String)

        If .DeliveryPalletCountTextBox.Value IsNot Nothing AndAlso .DeliveryPalletCountTextBox.Value < .DeliveryPalletCountTextBox.MinValue Then _
          errs.Add(String.Format("* No of Pallets is less than the minimum value ({0})", .DeliveryPalletCountTextBox.MinValue))

        If .UnloadedWeightTextBox.Value IsNot Nothing AndAlso .UnloadedWeightTextBox.Value < .UnloadedWeightTextBox.MinValue Then _
          errs.Add(String.Format("* Unloaded Weight (kg) is less than the minimum value ({0})", .UnloadedWeightTextBox.MinValue))

        If .WeighbridgeTicketNoTextBox.Value IsNot Nothing AndAlso .WeighbridgeTicketNoTextBox.Value < .WeighbridgeTicketNoTextBox.MinValue Then _
          errs.Add(String.Format("* Weighbridge Ticket No is less than the minimum value ({0})", .WeighbridgeTicketNoTextBox.MinValue))


        If errs.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbCrLf, errs))


        Return (errs.Count = 0)

      End With
    End Function


    'Performs the SAVE Action against the DB
    Public Function Main_Save() As Boolean
      With _cfg.Fields
        ' Blank controls pass Nothing. On success the ID is replaced by the procedure's return
        ' value.
        Dim result = DataLayer.SalesOrder_Delivery.Execute(.SalesOrderID, .UnloadedWeightTextBox.Value, .WeighbridgeTicketNoTextBox.Value, .DeliveryPalletCountTextBox.Value, .Undo)
        If result.Success Then
          .SalesOrderID = result.ReturnValue
          Me.IsDirty = False
        Else
          'Log error
          If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)

          'Display error message
          MessageBoxHelper.ShowOK(result.UserErrorMessage)
        End If

        ' Copied on both success and failure, so the configuration always reflects the last save
        ' attempt.
        _cfg.HasRowVersionValidation = result.HasRowVersionValidation
        Return result.Success
      End With
    End Function

  End Class
End Namespace
