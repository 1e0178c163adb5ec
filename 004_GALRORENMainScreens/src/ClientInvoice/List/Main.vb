' Tracks whether cached data for the client invoice list grid and its filter combo boxes is still
' usable, and holds the values passed when the screen is opened. Grid_DATA and FILTER_PANEL_DATA
' keep their cache items in module-level properties, so every caller in the process shares them.
' Their IsValid functions check each item with the data layer's CacheExists and against its expiry
' time. A stale item is cleared, so checks keep failing until a new item is stored.
' SpawnParameters raises its two flags whenever an ID is given a value.
Namespace ClientInvoice.List

    Module Grid_DATA
        Public Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem

        ''' <summary>
        ''' Returns True only when an item is held, the data layer still reports its ID, and its
        ''' expiry is later than now. Because And is used rather than AndAlso, CacheExists is called
        ''' even when the item has already expired.
        ''' </summary>
        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then Return False
            If Not (GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_List.CacheExists(CacheItem.CacheItemID) And CacheItem.ExpiryDateTime > DateTime.Now) Then
                ' Setting the property to Nothing makes later calls return False at the first
                ' check, without querying the data layer, until a new item is assigned.
                CacheItem = Nothing
                Return False
            End If
            'respond
            Return True
        End Function

    End Module

    Module FILTER_PANEL_DATA

        'setting up cache objects
        Public Property ClientID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
        Public Property InvoiceTypeID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
        Public Property ClientInvoiceGroupTypeID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
        Public Property ClientInvoiceGroupID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
        Public Property FilterInvoiceStatusID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem

        ''' <summary>
        ''' Only combo boxes whose current permission is Populate are checked. A box with any other
        ''' permission type never makes the result False, so if no box is at Populate the function
        ''' returns True. The checks run in a fixed order and stop at the first failure, so stale
        ''' items further down are not cleared on that call.
        ''' </summary>
        Public Function IsValid(fields As Fields) As Boolean

            'setting up FIELDS
            If fields.ClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Populate Then
                If ClientID_CACHEITEM Is Nothing Then Return False
                ' For example, an item that expired one minute ago fails here even if CacheExists
                ' returns True, and it is set to Nothing.
                If Not (GALROREN.Common.Helpers.APSV.DataLayer.Client_SimpleList.CacheExists(ClientID_CACHEITEM.CacheItemID) And ClientID_CACHEITEM.ExpiryDateTime > DateTime.Now) Then
                    ClientID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If fields.InvoiceTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Populate Then
                If InvoiceTypeID_CACHEITEM Is Nothing Then Return False
                If Not (GALROREN.Common.Helpers.APSV.DataLayer.InvoiceType.CacheExists(InvoiceTypeID_CACHEITEM.CacheItemID) And InvoiceTypeID_CACHEITEM.ExpiryDateTime > DateTime.Now) Then
                    InvoiceTypeID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If fields.ClientInvoiceGroupTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Populate Then
                If ClientInvoiceGroupTypeID_CACHEITEM Is Nothing Then Return False
                If Not (GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceGroupType.CacheExists(ClientInvoiceGroupTypeID_CACHEITEM.CacheItemID) And ClientInvoiceGroupTypeID_CACHEITEM.ExpiryDateTime > DateTime.Now) Then
                    ClientInvoiceGroupTypeID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If fields.ClientInvoiceGroupIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Populate Then
                If ClientInvoiceGroupID_CACHEITEM Is Nothing Then Return False
                If Not (GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceGroup.CacheExists(ClientInvoiceGroupID_CACHEITEM.CacheItemID) And ClientInvoiceGroupID_CACHEITEM.ExpiryDateTime > DateTime.Now) Then
                    ClientInvoiceGroupID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            ' The status filter's item is checked through the ClientInvoiceStatus cache helper.
            If fields.FilterInvoiceStatusIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Populate Then
                If FilterInvoiceStatusID_CACHEITEM Is Nothing Then Return False
                If Not (GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceStatus.CacheExists(FilterInvoiceStatusID_CACHEITEM.CacheItemID) And FilterInvoiceStatusID_CACHEITEM.ExpiryDateTime > DateTime.Now) Then
                    FilterInvoiceStatusID_CACHEITEM = Nothing
                    Return False
                End If
            End If
            Return True

        End Function

    End Module

    ''' <summary>
    ''' Both flags start False, and only the ID setters below change them.
    ''' </summary>
    Public Class SpawnParameters
        Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

        Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

        Private _ClientID As Integer? = Nothing
        Private _ClientInvoiceGroupID As Integer? = Nothing

        Public Property ClientID As Integer?
            Get
                Return _ClientID
            End Get
            Set(ByVal value As Integer?)
                _ClientID = value
                ' Assigning Nothing leaves the flags as they are. For example, setting ClientID to
                ' 5 and then to Nothing leaves both flags True.
                If value.HasValue Then Me.HasSpawnCallValue = True
                If value.HasValue Then Me.HasVisibleFilterSpawnCallValue = True
            End Set
        End Property

        Public Property ClientInvoiceGroupID As Integer?
            Get
                Return _ClientInvoiceGroupID
            End Get
            Set(ByVal value As Integer?)
                ' This follows the same rule as ClientID, so a value in either ID marks the
                ' parameters as carrying both a spawn value and a visible filter value.
                _ClientInvoiceGroupID = value
                If value.HasValue Then Me.HasSpawnCallValue = True
                If value.HasValue Then Me.HasVisibleFilterSpawnCallValue = True
            End Set
        End Property

    End Class

End Namespace
