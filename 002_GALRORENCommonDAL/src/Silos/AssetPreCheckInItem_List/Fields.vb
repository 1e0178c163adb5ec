' Holds this silo's row field names as public strings, each equal to its own member name, for
' looking up columns by name.
#Region " Imports "

#End Region

Namespace Silos.AssetPreCheckInItem_List

#Region " Fields "

    Public Module Fields

        Public ASSETPRECHECKINID As String = "ASSETPRECHECKINID"
        Public ASSETPRECHECKINITEMID As String = "ASSETPRECHECKINITEMID"
        Public ASSETSERIALNO As String = "ASSETSERIALNO"
        Public WORKREQATCHECKINYNANSWER As String = "WORKREQATCHECKINYNANSWER"
        Public CONSIGNMENTCLIENTID As String = "CONSIGNMENTCLIENTID"

    End Module

#End Region
End Namespace
