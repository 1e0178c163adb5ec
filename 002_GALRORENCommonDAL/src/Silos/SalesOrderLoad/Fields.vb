' Names the columns of sales order load data as upper-case strings. Each value matches its member
' name, so other code can refer to a column by a symbol instead of repeating the literal.
Namespace Silos.SalesOrderLoad
Public Module Fields
    ''' <summary>
    ''' These are public variables, not constants, so any code can reassign one at runtime, and
    ''' every later reader then gets the new column name.
    ''' </summary>
    Public DRIVERNAME As String = "DRIVERNAME"
    Public HAULIERBOOKINGREF As String = "HAULIERBOOKINGREF"
    Public HAULIERID As String = "HAULIERID"
    Public LOADTYPEID As String = "LOADTYPEID"
    Public NOTES As String = "NOTES"
    Public SALESORDERLOADID As String = "SALESORDERLOADID"
    Public VEHICLEREG As String = "VEHICLEREG"
    Public SALESORDERCOUNT As String = "SALESORDERCOUNT"
    Public SCHEDULEDCOLLECTIONDATE As String = "SCHEDULEDCOLLECTIONDATE"
    Public SCHEDULEDDELIVERYDATE As String = "SCHEDULEDDELIVERYDATE"
    Public SALESORDERLOADSTATUSNAME As String = "SALESORDERLOADSTATUSNAME"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    Public ISCANCELLED As String = "ISCANCELLED"
    Public ISCOMPLETE As String = "ISCOMPLETE"
    Public ISDELIVERED As String = "ISDELIVERED"
    Public ADDEDTEXT As String = "ADDEDTEXT"
    Public CANCELLEDTEXT As String = "CANCELLEDTEXT"
    Public LOADFULLNAME As String = "LOADFULLNAME"
    Public ISDELIVEREDPARTIAL As String = "ISDELIVEREDPARTIAL"
    Public ORIGINATORCLIENTNAMETEXT As String = "ORIGINATORCLIENTNAMETEXT"
    Public LOADNOTEXT As String = "LOADNOTEXT"
End Module
End Namespace
