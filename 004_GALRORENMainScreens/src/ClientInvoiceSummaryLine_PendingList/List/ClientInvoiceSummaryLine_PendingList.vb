' Holds shared cache handles for a pending-list grid and its filter comboboxes, and checks whether
' each handle can still be reused. A handle is stale when the data layer no longer reports its
' cache entry or its expiry time has passed; a stale handle is set to Nothing, so callers reload
' and assign a new one. Filter handles are checked only for comboboxes whose current permission is
' Execute. SpawnParameters carries two flags that start as False.
Imports System.Windows.Forms
Imports GALROREN.Common
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.DataLayer
Imports GALROREN.Common.DAL.Framework

Namespace ClientInvoiceSummaryLine_PendingList.List

    ''' <summary>
    ''' Module members are shared, so one grid cache handle serves every caller in the application.
    ''' </summary>
    Friend Module Grid_DATA

        ''' <summary>
        ''' Nothing means there is no usable cache for the grid rows.
        ''' </summary>
        Public Property CacheItem As CacheItem
    
        Public Function IsValid() As Boolean
    
            If CacheItem Is Nothing Then
    
                Return False
    
            End If
    
            ' Or evaluates both sides, which is fine here because the Nothing check above
            ' guarantees CacheItem exists; an expiry equal to the current time already counts as
            ' expired.
            If Not GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceSummaryLine_PendingList.CacheExists(CacheItem.CacheItemId) Or CacheItem.ExpiryDateTime <= Date.Now Then
    
                ' Clearing the handle makes later calls fail at the Nothing check until a fresh
                ' item is assigned.
                CacheItem = Nothing
                Return False
    
            End If
    
            Return True
    
        End Function

    End Module
    
    Friend Module FILTER_PANEL_DATA

        ''' <summary>
        ''' One handle per filter combobox, each validated against the data-layer list that feeds
        ''' that combobox.
        ''' </summary>
        Public Property ClientID_CACHEITEM As CacheItem

        Public Property ClientInvoiceGroupID_CACHEITEM As CacheItem

        Public Property InvoiceLineTypeID_CACHEITEM As CacheItem

        Public Property AssetTypeID_CACHEITEM As CacheItem

        Public Property HazardousBatteryConsignmentClientID_CACHEITEM As CacheItem

        ''' <summary>
        ''' Stops at the first failing filter, so later handles are neither checked nor cleared on
        ''' that call. For example, if only the ClientID combobox has Execute permission and its
        ''' cache is live, the result is True even when every other handle is Nothing.
        ''' </summary>
        Public Function IsValid(ByVal fields As Fields) As Boolean

            If fields.ClientIDFilterComboBox.ControlPermissions.CurrentPermissionType =  PermissionType.Execute Then

                If ClientID_CACHEITEM Is Nothing Then

                    Return False

                End If

                If Not GALROREN.Common.Helpers.APSV.DataLayer.Client_SimpleList.CacheExists(ClientID_CACHEITEM.CacheItemId) Or ClientID_CACHEITEM.ExpiryDateTime <= Date.Now Then
    
                    ClientID_CACHEITEM = Nothing
                    Return False
    
                End If

            End If

            If fields.ClientInvoiceGroupIDFilterComboBox.ControlPermissions.CurrentPermissionType =  PermissionType.Execute Then

                If ClientInvoiceGroupID_CACHEITEM Is Nothing Then

                    Return False

                End If

                If Not GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceGroup.CacheExists(ClientInvoiceGroupID_CACHEITEM.CacheItemId) Or ClientInvoiceGroupID_CACHEITEM.ExpiryDateTime <= Date.Now Then
    
                    ClientInvoiceGroupID_CACHEITEM = Nothing
                    Return False
    
                End If

            End If

            If fields.InvoiceLineTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType =  PermissionType.Execute Then

                If InvoiceLineTypeID_CACHEITEM Is Nothing Then

                    Return False

                End If

                If Not GALROREN.Common.Helpers.APSV.DataLayer.InvoiceLineType_SimpleList.CacheExists(InvoiceLineTypeID_CACHEITEM.CacheItemId) Or InvoiceLineTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
    
                    InvoiceLineTypeID_CACHEITEM = Nothing
                    Return False
    
                End If

            End If

            If fields.AssetTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType =  PermissionType.Execute Then

                If AssetTypeID_CACHEITEM Is Nothing Then

                    Return False

                End If

                If Not GALROREN.Common.Helpers.APSV.DataLayer.AssetType_SimpleList.CacheExists(AssetTypeID_CACHEITEM.CacheItemId) Or AssetTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
    
                    AssetTypeID_CACHEITEM = Nothing
                    Return False
    
                End If

            End If

            If fields.HazardousBatteryConsignmentClientIDFilterComboBox.ControlPermissions.CurrentPermissionType =  PermissionType.Execute Then

                If HazardousBatteryConsignmentClientID_CACHEITEM Is Nothing Then

                    Return False

                End If

                ' Validated against the same client list as the ClientID filter.
                If Not GALROREN.Common.Helpers.APSV.DataLayer.Client_SimpleList.CacheExists(HazardousBatteryConsignmentClientID_CACHEITEM.CacheItemId) Or HazardousBatteryConsignmentClientID_CACHEITEM.ExpiryDateTime <= Date.Now Then
    
                    HazardousBatteryConsignmentClientID_CACHEITEM = Nothing
                    Return False
    
                End If

            End If

            ' Reached only when every combobox with Execute permission has a live cache handle.
            Return True

        End Function

    End Module
    
    Public Class SpawnParameters
        Implements ISpawnParameters

        ''' <summary>
        ''' Both flags default to False.
        ''' </summary>
        Public Sub New()
            
            HasSpawnCallValue = False
            HasVisibleFilterSpawnCallValue = False

        End Sub
        
        Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean Implements ISpawnParameters.HasVisibleFilterSpawnCallValue
    End Class

End Namespace
