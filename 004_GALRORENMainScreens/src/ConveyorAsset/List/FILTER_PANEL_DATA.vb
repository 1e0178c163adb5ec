Imports GALROREN.Common.Helpers

Namespace ConveyorAsset.List
Friend Module FILTER_PANEL_DATA

  Public Property FilterConveyorStatusID_CACHEITEM As Common.DAL.Framework.CacheItem

  ''' <summary>
  ''' Only a read-write status combo must have a valid cached lookup. A missing or expired entry
  ''' is dropped and reported as not valid.
  ''' </summary>
  Public Function IsValid(fields As Fields) As Boolean
    If fields.FilterConveyorStatusIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite Then
      If FilterConveyorStatusID_CACHEITEM Is Nothing Then
        Return False
      End If
      If Not APSV.DataLayer.ConveyorStatus.CacheExists(FilterConveyorStatusID_CACHEITEM.CacheItemID) Or FilterConveyorStatusID_CACHEITEM.ExpiryDateTime <= Date.Now Then
        FilterConveyorStatusID_CACHEITEM = Nothing
        Return False
      End If
    End If
    Return True
  End Function

End Module
End Namespace
