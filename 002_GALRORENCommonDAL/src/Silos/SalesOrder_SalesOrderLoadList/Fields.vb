' Declares a public module of string fields for the sales order load list, and each field holds
' exactly its own identifier as text. These are shared, writable fields rather than Const values,
' so an assignment anywhere changes the string for every caller that reads it.
Namespace Silos.SalesOrder_SalesOrderLoadList

    ''' <summary>
    ''' Each value must stay spelled exactly like its field name, because the string itself is the
    ''' whole content.
    ''' </summary>
    Public Module Fields
        Public SALESORDERLOADID As String = "SALESORDERLOADID"
        Public SALESORDERID As String = "SALESORDERID"
        Public SALESORDERNO As String = "SALESORDERNO"
        Public SALESORDERSTATUSNAME As String = "SALESORDERSTATUSNAME"
        Public LOCATIONNAME As String = "LOCATIONNAME"
        Public WEIGHBRIDGETICKETNAME As String = "WEIGHBRIDGETICKETNAME"
        Public UNLOADEDWEIGHT As String = "UNLOADEDWEIGHT"
        Public SCHEDULEDDELIVERYDATE As String = "SCHEDULEDDELIVERYDATE"
        Public SCHEDULEDCOLLECTIONDATE As String = "SCHEDULEDCOLLECTIONDATE"
        Public ACTUALDELIVERYDATETIME As String = "ACTUALDELIVERYDATETIME"
        Public CONSIGNMENTCLIENTNAME As String = "CONSIGNMENTCLIENTNAME"
        Public EXPECTEDPALLETCOUNT As String = "EXPECTEDPALLETCOUNT"
        Public ISCHARGEABLE As String = "ISCHARGEABLE"
        Public ORIGINATORCLIENTNAME As String = "ORIGINATORCLIENTNAME"
        Public ISNOTDELIVERED As String = "ISNOTDELIVERED"
        Public DELIVERYPALLETCOUNT As String = "DELIVERYPALLETCOUNT"
        Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"

    End Module

End Namespace
