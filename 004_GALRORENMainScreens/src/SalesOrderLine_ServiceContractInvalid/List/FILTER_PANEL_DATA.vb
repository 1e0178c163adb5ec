' Holds one application-wide cache reference for the consignment client filter list and reports
' whether it is still usable.
Imports RalnoRo.WinForms.Controls.Base

Namespace SalesOrderLine_ServiceContractInvalid.List
''' <summary>
''' Cache reference for the consignment client filter list. Written after
''' SalesOrderLine_ForeignAssetDecisionReview.List.FILTER_PANEL_DATA, with only this screen's filters.
''' </summary>
Module FILTER_PANEL_DATA

    Public Property ConsignmentClientID_CACHEITEM As Common.DAL.Framework.CacheItem

    Public Function IsValid(fields As Fields) As Boolean
        ' The cache is checked only while the combo box is ReadOnly; under any other permission
        ' type the function returns True.
        If CType(fields.ConsignmentClientIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly Then
            If ConsignmentClientID_CACHEITEM Is Nothing Then
                Return False
            ElseIf Not GALROREN.Common.Helpers.APSV.DataLayer.Client_SimpleList.CacheExists(ConsignmentClientID_CACHEITEM.CacheItemID) Or ConsignmentClientID_CACHEITEM.ExpiryDateTime <= Now Then
                ConsignmentClientID_CACHEITEM = Nothing
                Return False
            End If
        End If
        Return True
    End Function

End Module
End Namespace
