' Holds the screen-specific actions that BusinessLogic calls: choosing the opening tab, showing a
' row's error text, and the confirm-then-execute sequences for committing or cancelling the
' import. Each action returns a result object that the caller checks, showing any message and
' navigating only on success. Both import sequences end by closing this screen.
Imports RalnoRo.WinForms.Controls.Grids
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Namespace DispatchOrderImport.Details

' *** YOU MUST FULLY QUALIFY WINFORMS OR COMMON STRUCTURES ITEMS
' *** AS THERE CAN SOMETIMES BE A CONFLICT BETWEEN THEM

' *** YOU MUST DECLARE YOUR CUSTOM METHODS AS FRIENDS SO
' *** THAT GENERATED SID BASE CODE CAN ACCESS THEM

Public Class CustomMethods
  Inherits RalnoRo.WinForms.Base.CustomMethods

  Private ReadOnly _cfg As Configuration

  Friend Sub New(config As Configuration)
    _cfg = config
  End Sub


  ''' <summary>
  ''' Opens on the invalid tab when invalid rows exist, otherwise on the valid tab if valid rows
  ''' exist; with neither flag set, the current tab stays.
  ''' </summary>
  Friend Function PostInitialise() As GALROREN.Common.Structures.ICustomMethodResult

    With _cfg.Fields
      If .HasInvalidImport Then
        _cfg.Fields.Tabs.SelectTab("DispatchOrder_InvalidImport")
      ElseIf .HasValidImport Then
        _cfg.Fields.Tabs.SelectTab("DispatchOrder_ValidImport")
      End If
    End With

    Return New CustomMethodSuccess
  End Function

  ''' <summary>
  ''' Shows the selected row's ErrorMessage column in a message box and always reports success.
  ''' </summary>
  Friend Function DispatchOrder_InvalidImportGrid_EditDispatchOrderImportButton_Click(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow) As GALROREN.Common.Structures.ICustomMethodResult

    With _cfg.Fields
      RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(row.Value(Fields.DispatchOrder_InvalidImportGrid_Columns.ErrorMessage), True)
    End With

    Return New GALROREN.Common.Structures.CustomMethodSuccess
  End Function

  ''' <summary>
  ''' Asks for confirmation using the valid grid's row count; for example, 5 rows gives "add 5
  ''' Asset(s)". It then commits the import, deletes the staged import and recalculates the order
  ''' totals. It stops at the first failed procedure with an error result, so the screen closes only
  ''' after all three succeed.
  ''' </summary>
  Friend Function CommitImportButton_PreNav(sender As Object, e As System.EventArgs) As GALROREN.Common.Structures.ICustomMethodResult

    With _cfg.Fields
      If WinForms.Helpers.MessageBoxHelper.ShowYesNo($"Are you sure you want to add {.DispatchOrder_ValidImportGrid.Data.Rows.Count} Asset(s) to Dispatch Order {.SubtitleText}", False) <> DialogResult.Yes Then
        Return New CustomMethodCancel
      End If
      Dim procResult = APSV.DataLayer.DispatchOrderImport_Commit.Execute(.DispatchOrderID)
      If Not procResult.Success Then
        Return New CustomMethodError($"{"An error occurred while"} adding Asset(s) to the Order:{vbNewLine}{vbNewLine}{procResult.ErrorMessage}")
      End If

      procResult = APSV.DataLayer.DispatchOrderImport_Delete.Execute(.DispatchOrderID)
      If Not procResult.Success Then
        Return New CustomMethodError(procResult)
      End If


      procResult = APSV.DataLayer.DispatchOrder_CalcTotals.Execute(.DispatchOrderID)
      If Not procResult.Success Then
        Return New CustomMethodError(procResult)
      End If

     RalnoRo.WinForms.Base.App.MainForm.CloseScreen(_cfg)

    End With

    Return New GALROREN.Common.Structures.CustomMethodSuccess
  End Function

  ''' <summary>
  ''' Confirms, deletes the staged import for the order, and closes the screen only if the delete
  ''' succeeded; declining returns a cancel result with no data change.
  ''' </summary>
  Friend Function CancelImportButton_PreNav(sender As Object, e As System.EventArgs) As GALROREN.Common.Structures.ICustomMethodResult

    With _cfg.Fields

      If WinForms.Helpers.MessageBoxHelper.ShowYesNo($"Are you sure you want to cancel this import?", False) <> DialogResult.Yes Then
        Return New CustomMethodCancel
      End If

      Dim procResult = APSV.DataLayer.DispatchOrderImport_Delete.Execute(.DispatchOrderID)
      If Not procResult.Success Then
        Return New CustomMethodError(procResult)
      End If

      RalnoRo.WinForms.Base.App.MainForm.CloseScreen(_cfg)

    End With

    Return New GALROREN.Common.Structures.CustomMethodSuccess
  End Function


End Class
End Namespace
