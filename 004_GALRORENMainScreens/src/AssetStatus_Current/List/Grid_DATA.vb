' Keeps module-level cache handles for the current asset status list grid and its filter combo
' boxes, and checks whether those handles can still be reused. Each IsValid returns False when a
' needed handle is missing, is no longer found in its data layer cache, or has reached its expiry
' time. A stale handle is cleared on the way out, so the caller has to reload it before the screen
' can rely on it. SpawnParameters carries two flags that tell the spawning framework whether a
' spawn call supplied values.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls.Base
Imports GALROREN.Common.Constants
Imports GALROREN.Common.CSForms.Commands.SelectCommands
Imports GALROREN.Common.CSForms.Data
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers.APSV
Imports GALROREN.Common.ValuesForSetParametersMethods

Namespace AssetStatus_Current.List
''' <summary>
''' Module members are shared, so one CacheItem serves every use of this list screen in the process.
''' </summary>
Module Grid_DATA
   Public Property CacheItem As CacheItem

   ''' <summary>
   ''' An item whose ExpiryDateTime equals Date.Now already counts as expired, because the test uses
   ''' &lt;= rather than &lt;.
   ''' </summary>
   Public Function IsValid() As Boolean
      If CacheItem Is Nothing Then
        Return False
      ElseIf Not (DataLayer.AssetStatus_CurrentList.CacheExists(CacheItem.CacheItemID)) _
        Or (CacheItem.ExpiryDateTime <= Date.Now) _
      Then
        ' Clearing the handle means later calls fail at the Nothing test without querying the data
        ' layer again.
        CacheItem = Nothing
        Return False
      End If

      Return True
    End Function
End Module
End Namespace

Namespace AssetStatus_Current.List
Module FILTER_PANEL_DATA


    Public Property AssetStatusID_CACHEITEM As CacheItem

    Public Property AssetTypeID_CACHEITEM As CacheItem

    Public Property AssetModelID_CACHEITEM As CacheItem

    Public Property ManufacturerID_CACHEITEM As CacheItem

    Public Property ConsignmentClientID_CACHEITEM As CacheItem

    Public Property OwnerClientID_CACHEITEM As CacheItem

    Public Property ServiceTypeID_CACHEITEM As CacheItem


   ''' <summary>
   ''' The combo boxes are checked in a fixed order, and the method returns at the first failure.
   ''' Handles for later combo boxes stay untouched, even if stale, until a later call reaches them.
   ''' </summary>
   Public Function IsValid(fields As Fields) As Boolean

      ' Only a combo box whose current permission type is R needs a valid cached list. For any
      ' other permission its handle is skipped, even when it is Nothing.
      If fields.AssetStatusIDFilterComboBox.ControlPermissions.CurrentPermissionType = Security.PermissionType.R Then
         If AssetStatusID_CACHEITEM Is Nothing Then
            Return False
         ElseIf Not (DataLayer.AssetStatus.CacheExists(AssetStatusID_CACHEITEM.CacheItemID)) _
        Or (AssetStatusID_CACHEITEM.ExpiryDateTime <= Date.Now) _
         Then
            AssetStatusID_CACHEITEM = Nothing
            Return False
         End If
      End If

      If fields.AssetTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = Security.PermissionType.R Then
          If AssetTypeID_CACHEITEM Is Nothing Then
              Return False
          ElseIf Not (DataLayer.AssetType_SimpleList.CacheExists(AssetTypeID_CACHEITEM.CacheItemID)) _
        Or (AssetTypeID_CACHEITEM.ExpiryDateTime <= Date.Now) _
          Then
              AssetTypeID_CACHEITEM = Nothing
              Return False
          End If
      End If

      If fields.AssetModelIDFilterComboBox.ControlPermissions.CurrentPermissionType = Security.PermissionType.R Then
          If AssetModelID_CACHEITEM Is Nothing Then
              Return False
          ElseIf Not (DataLayer.AssetModel_SimpleList.CacheExists(AssetModelID_CACHEITEM.CacheItemID)) _
        Or (AssetModelID_CACHEITEM.ExpiryDateTime <= Date.Now) _
          Then
              AssetModelID_CACHEITEM = Nothing
              Return False
          End If
      End If

      If fields.ManufacturerIDFilterComboBox.ControlPermissions.CurrentPermissionType = Security.PermissionType.R Then
          If ManufacturerID_CACHEITEM Is Nothing Then
              Return False
          ElseIf Not (DataLayer.Manufacturer.CacheExists(ManufacturerID_CACHEITEM.CacheItemID)) _
        Or (ManufacturerID_CACHEITEM.ExpiryDateTime <= Date.Now) _
          Then
              ManufacturerID_CACHEITEM = Nothing
              Return False
          End If
      End If

      ' Consignment clients are validated against Client_SimpleList, while owner clients below use
      ' Client_OwnerList. The two client handles therefore belong to different caches.
      If fields.ConsignmentClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = Security.PermissionType.R Then
          If ConsignmentClientID_CACHEITEM Is Nothing Then
              Return False
          ElseIf Not (DataLayer.Client_SimpleList.CacheExists(ConsignmentClientID_CACHEITEM.CacheItemID)) _
        Or (ConsignmentClientID_CACHEITEM.ExpiryDateTime <= Date.Now) _
          Then
              ConsignmentClientID_CACHEITEM = Nothing
              Return False
          End If
      End If

      If fields.OwnerClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = Security.PermissionType.R Then
          If OwnerClientID_CACHEITEM Is Nothing Then
              Return False
          ElseIf Not (DataLayer.Client_OwnerList.CacheExists(OwnerClientID_CACHEITEM.CacheItemID)) _
        Or (OwnerClientID_CACHEITEM.ExpiryDateTime <= Date.Now) _
          Then
              OwnerClientID_CACHEITEM = Nothing
              Return False
          End If
      End If

      If fields.ServiceTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = Security.PermissionType.R Then
          If ServiceTypeID_CACHEITEM Is Nothing Then
              Return False
          ElseIf Not (DataLayer.ServiceType_All.CacheExists(ServiceTypeID_CACHEITEM.CacheItemID)) _
        Or (ServiceTypeID_CACHEITEM.ExpiryDateTime <= Date.Now) _
          Then
              ServiceTypeID_CACHEITEM = Nothing
              Return False
          End If
      End If

      ' Reached only when every R-permission combo box has a present, existing and unexpired cache
      ' item.
      Return True
    End Function

End Module
End Namespace

Namespace AssetStatus_Current.List
Public Class SpawnParameters
    Implements RalnoRo.WinForms.Interfaces.ISpawnParameters


    ''' <summary>
    ''' Both flags start False, so a fresh instance reports that the spawn call supplied nothing
    ''' until a caller sets them.
    ''' </summary>
    Public Sub New()
        MyBase.New()


        ' specify whether a value (or not) is specified to setting the corresponding searchbase property ON SPAWN CALL
        HasSpawnCallValue = False
        HasVisibleFilterSpawnCallValue = False

    End Sub


    ' specify whether a value (or not) is specified to setting the corresponding searchbase property ON SPAWN CALL
    Public Property HasSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

    ''' <summary>
    ''' This is the visible-filter counterpart of HasSpawnCallValue, bound to the matching
    ''' ISpawnParameters member.
    ''' </summary>
    Public Property HasVisibleFilterSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

End Class

End Namespace
