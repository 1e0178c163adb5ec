' Holds the editor's screen-specific hooks: an Enter-key shortcut that clicks Save when there are
' unsaved changes, and the pre-save check that BusinessLogic runs before DataBinder.Main_Save.
Imports RalnoRo.WinForms.Base
Imports GALROREN.Common
Imports GALROREN.Main

Namespace PickListItem.Editor
  Public Class CustomMethods
    Inherits RalnoRo.WinForms.Base.CustomMethods
    Private ReadOnly _cfg As Configuration

    Friend Sub New(config As Configuration)
      _cfg = config
    End Sub

    Friend Sub SaveButtonClick(sender As Object, e As EventArgs)
      With _cfg.Fields
        If _cfg.DataBinder.IsDirty Then
          .MainSaveButton.ButtonControl.PerformClick()
        End If
      End With
    End Sub

    ''' <summary>
    ''' Looks up the typed location through the data layer. A failed lookup returns a
    ''' CustomMethodError, and an empty result allows the save. Otherwise, when the first row's
    ''' dispatch-order asset count is above zero, the user must confirm, and answering No returns a
    ''' CustomMethodCancel instead of success.
    ''' </summary>
    Friend Function Main_PreSave(sender As Object, e As EventArgs) As Common.Structures.ICustomMethodResult
      With _cfg.Fields
        Dim cacheItem As Common.DAL.Framework.CacheItem
        cacheItem = GALROREN.Common.Helpers.APSV.DataLayer.PickListItem_DispatchOrderStockLocation.Get(CStr(.ItemStockLocationNameTextBox.Value))
        If Not cacheItem.Success Then
          Return New Common.Structures.CustomMethodError(cacheItem, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Custom\PickListItem.Editor\CustomMethods.vb", "Main_PreSave")
        ElseIf Not cacheItem.IsEmpty Then
          If cacheItem.Data.Rows(0).Field(Of Integer)(Common.DAL.Silos.PickListItem_DispatchOrderStockLocation.Fields.ALLDISPATCHORDERASSETCOUNT) > 0 Then
            If RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowYesNo(String.Format("Are you sure you want to add this Transfer Item? {0} contains Asset(s) that are on an outstanding Dispatch Order.", .ItemStockLocationNameTextBox.Value), False) = DialogResult.No Then
              Return New Common.Structures.CustomMethodCancel
            End If
          End If
        End If

        Return New Common.Structures.CustomMethodSuccess
      End With
    End Function

  End Class
End Namespace
