' Names the columns of the search procedure's result set; ApplyLinq reads ISACTIVE and
' SALESORDERLOADID through these values.
Namespace Silos.SalesOrderLoad_Search
  Public Module Fields

    Public HAULIERBOOKINGREF As String = "HAULIERBOOKINGREF"
    Public HAULIERNAME As String = "HAULIERNAME"
    ''' <summary>
    ''' ApplyLinq reads this column as Boolean, and SALESORDERLOADID as a nullable Integer.
    ''' </summary>
    Public ISACTIVE As String = "ISACTIVE"
    Public LOADNO As String = "LOADNO"
    Public LOADTYPENAME As String = "LOADTYPENAME"
    Public SALESORDERLOADID As String = "SALESORDERLOADID"
    Public VEHICLEREG As String = "VEHICLEREG"
    Public SALESORDERCOUNT As String = "SALESORDERCOUNT"
    Public SALESORDERLOADSTATUSNAME As String = "SALESORDERLOADSTATUSNAME"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    Public SCHEDULEDCOLLECTIONDATE As String = "SCHEDULEDCOLLECTIONDATE"
    Public SCHEDULEDDELIVERYDATE As String = "SCHEDULEDDELIVERYDATE"
    Public ORIGINATORCLIENTNAMETEXT As String = "ORIGINATORCLIENTNAMETEXT"

  End Module
End Namespace
