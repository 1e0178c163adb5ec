' Names the ServiceContract_List result columns as strings, each spelled the same as its own name,
' so rows are read by name rather than by literal text. CacheItem.ApplyLinq reads five of them to
' filter cached rows.
Namespace Silos.ServiceContract_List
    Public Module Fields
		''' <summary>
		''' ApplyLinq reads ASSETTYPEID, CLIENTID, ISACTIVE, SERVICETYPEID and ISDEFAULT only when
		''' that criterion is set, and a missing column then throws.
		''' </summary>
		Public ASSETTYPEID As String = "ASSETTYPEID"
		Public ASSETTYPENAME As String = "ASSETTYPENAME"
		Public CLIENTID As String = "CLIENTID"
		Public ISACTIVE As String = "ISACTIVE"
		Public SERVICECONTRACTID As String = "SERVICECONTRACTID"
		Public SERVICECONTRACTNAME As String = "SERVICECONTRACTNAME"
		Public SERVICETYPEID As String = "SERVICETYPEID"
		Public SERVICETYPENAME As String = "SERVICETYPENAME"
		Public CLIENTNAME As String = "CLIENTNAME"
		Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
		Public SERVICEITEMCOUNT As String = "SERVICEITEMCOUNT"
		Public SERVICECONTRACTSTATUSNAME As String = "SERVICECONTRACTSTATUSNAME"
		Public ISDEFAULT As String = "ISDEFAULT"
		Public SERVICECONTRACTREF As String = "SERVICECONTRACTREF"
		Public STOREAFTERDAYS As String = "STOREAFTERDAYS"
		Public SERVICECONTRACTASSIGNMENTCOUNT As String = "SERVICECONTRACTASSIGNMENTCOUNT"
		Public SERVICECONTRACTITEMACTIVECOUNT As String = "SERVICECONTRACTITEMACTIVECOUNT"
	End Module
End Namespace
