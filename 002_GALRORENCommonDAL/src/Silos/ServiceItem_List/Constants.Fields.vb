' Names the columns of the ServiceItem_List result set as string fields, so rows are read by name
' rather than position. ApplyLinq uses SERVICEITEMTYPEID and ISACTIVE from this list to filter
' cached tables.
Imports GALROREN.Common.DAL.Constants

Namespace Silos.ServiceItem_List
Public Module Fields

	Public SERVICECONTRACTID As String = "SERVICECONTRACTID"
	Public SERVICEITEMID As String = "SERVICEITEMID"
	Public SERVICEITEMNAME As String = "SERVICEITEMNAME"
	Public SERVICEITEMTYPEID As String = "SERVICEITEMTYPEID"
	Public SERVICEITEMTYPENAME As String = "SERVICEITEMTYPENAME"
	Public SORTORDER As String = "SORTORDER"
	Public HASSOFTWARECODE As String = "HASSOFTWARECODE"
	Public ISAUTODESTRUCTIONAPPROVEDONCRITICALFAIL As String = "ISAUTODESTRUCTIONAPPROVEDONCRITICALFAIL"
	Public ISTESTRESULTDIFF As String = "ISTESTRESULTDIFF"
	Public MAXTESTRESULTDIFF As String = "MAXTESTRESULTDIFF"
	Public MINTESTRESULTDIFF As String = "MINTESTRESULTDIFF"
	''' <summary>
	''' Read as a Boolean in ApplyLinq's active filter.
	''' </summary>
	Public ISACTIVE As String = "ISACTIVE"
	Public INVOICELINETYPENAME As String = "INVOICELINETYPENAME"

End Module
End Namespace
