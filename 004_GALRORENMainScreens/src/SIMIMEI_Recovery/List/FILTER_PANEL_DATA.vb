' Reports whether the cached client list for the consignment client filter can still be used,
' checking it only while that combo box is editable; any other permission state always passes.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms.Security

Namespace SIMIMEI_Recovery.List

    Friend Module FILTER_PANEL_DATA

        Property ConsignmentClientID_CACHEITEM As CacheItem

        Function IsValid(ByVal fields As Fields) As Boolean


            If fields.ConsignmentClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Editable Then

                If ConsignmentClientID_CACHEITEM Is Nothing Then Return False

                ' Or evaluates both tests; a vanished or expired cache clears the stored item, so
                ' the next check fails early.
                If Not APSV.DataLayer.Client_SimpleList.CacheExists(ConsignmentClientID_CACHEITEM.CacheItemID) Or ConsignmentClientID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    ConsignmentClientID_CACHEITEM = Nothing
                    Return False
                End If

            End If


            Return True

        End Function
    End Module

End Namespace
