' Holds the cache item behind the consignment client filter and reports whether it is still
' usable.
Namespace DispatchOrder_Dispatch.List

    Module FILTER_PANEL_DATA

        Public Property ConsignmentClientID_CACHEITEM As Common.DAL.Framework.CacheItem

        Public Function IsValid(ByVal fields As Fields) As Boolean
            ' The cache is checked only while the combo box is Allowed; any other permission type
            ' returns True.
            If fields.ConsignmentClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Allowed Then
                If ConsignmentClientID_CACHEITEM Is Nothing Then Return False
                If GALROREN.Common.Helpers.APSV.DataLayer.Client_SimpleList.CacheExists(ConsignmentClientID_CACHEITEM.CacheItemID) = False OrElse ConsignmentClientID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    ' A missing or expired entry is cleared, so later calls fail at the Nothing
                    ' test.
                    ConsignmentClientID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            Return True

        End Function

    End Module

End Namespace
