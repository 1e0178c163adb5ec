' Holds this silo's row field names as public strings, each equal to its member name, for looking
' up columns by name. The set differs from the list silo's, adding names for return reasons and
' two flags.
#Region " Imports "

#End Region

Namespace Silos.AssetPreCheckInItem_Search

#Region " Fields "

    Public Module Fields

        Public ASSETSERIALNO As String = "ASSETSERIALNO"
        Public CONSIGNMENTCLIENTID As String = "CONSIGNMENTCLIENTID"
        Public HASUNUSEDPRECHECKINITEM As String = "HASUNUSEDPRECHECKINITEM"
        Public PARENTASSETINSTANCEID As String = "PARENTASSETINSTANCEID"
        Public RETURNREASONID As String = "RETURNREASONID"
        Public RETURNREASONNAME As String = "RETURNREASONNAME"
        Public WORKREQATCHECKINYNANSWERISYES As String = "WORKREQATCHECKINYNANSWERISYES"

    End Module

#End Region
End Namespace
