' Column names for pick list item list rows, each value spelled the same as its field name.
' CacheItem.ApplyLinq reads the PICKLISTITEMSTATUSID entry when filtering rows.
Namespace Silos.PickListItem_List
Public Module Fields

    Public FROMSTOCKLOCATIONNAME As String = "FROMSTOCKLOCATIONNAME"
    Public ITEMSTOCKLOCATIONID As String = "ITEMSTOCKLOCATIONID"
    Public ITEMSTOCKLOCATIONNAME As String = "ITEMSTOCKLOCATIONNAME"
    Public LASTUPDATEDTEXT As String = "LASTUPDATEDTEXT"
    Public PICKLISTID As String = "PICKLISTID"
    Public PICKLISTITEMID As String = "PICKLISTITEMID"
    Public PICKLISTITEMSTATUSNAME As String = "PICKLISTITEMSTATUSNAME"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"

    Public ISHANDLINGUNIT As String = "ISHANDLINGUNIT"
    Public ISSTOCKCAGE As String = "ISSTOCKCAGE"
    Public ISOUTBOUND As String = "ISOUTBOUND"
    Public ISABORTED As String = "ISABORTED"
    Public ISMISSING As String = "ISMISSING"
    ''' <summary>
    ''' These are public fields, not constants, so any code can reassign them at run time, which
    ''' changes the column name ApplyLinq uses.
    ''' </summary>
    Public PICKLISTITEMSTATUSID As String = "PICKLISTITEMSTATUSID"
    Public ISDISPATCHPALLET As String = "ISDISPATCHPALLET"
    Public ISDELIVERYPALLET As String = "ISDELIVERYPALLET"

    Public SALESORDERID As String = "SALESORDERID"
    
End Module
End Namespace
