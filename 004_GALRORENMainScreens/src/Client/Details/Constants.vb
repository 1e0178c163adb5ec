' Declares the string keys of a details screen: twelve tab keys, eleven grid keys and eighteen
' button keys. A grid value is usually its tab value with "Grid" appended, so "Contact" pairs with
' "ContactGrid". Button keys are upper case, and their values equal their names. Every button key
' except DELETEBUTTON starts with the upper-case value of the tab or grid it belongs to.
Namespace Client.Details

Module Constants

    Public Const TAB_MAIN As String = "Main"

    ''' <summary>
    ''' Of the tabs from here down, only InvoiceSettings has no grid below. Each of the other ten
    ''' has a grid whose value is its own value plus "Grid".
    ''' </summary>
    Public Const TAB_CONTACT As String = "Contact"
    Public Const TAB_INVOICESETTINGS As String = "InvoiceSettings"
    Public Const TAB_CLIENTINVOICELINETYPE As String = "ClientInvoiceLineType"
    Public Const TAB_CLIENTINVOICEGROUP As String = "ClientInvoiceGroup"
    Public Const TAB_CLIENTASSETMODEL As String = "ClientAssetModel"
    Public Const TAB_CLIENTBADGELABEL As String = "ClientBadgeLabel"
    Public Const TAB_CLIENTASSETTYPE As String = "ClientAssetType"
    Public Const TAB_MODELGROUP_FOREIGNASSET As String = "ModelGroup_ForeignAsset"
    Public Const TAB_MODELGROUPITEM_FOREIGNASSET As String = "ModelGroupItem_ForeignAsset"
    Public Const TAB_MODELGROUP_REPATASSET As String = "ModelGroup_RepatAsset"
    Public Const TAB_MODELGROUPITEM_REPATASSET As String = "ModelGroupItem_RepatAsset"

    ''' <summary>
    ''' No tab above holds "ClientTypeItem", so this grid is the one grid that does not follow the
    ''' tab-plus-Grid pattern.
    ''' </summary>
    Public Const CLIENTTYPEITEMGRID As String = "ClientTypeItemGrid"
    Public Const CONTACTGRID As String = "ContactGrid"
    Public Const CLIENTINVOICELINETYPEGRID As String = "ClientInvoiceLineTypeGrid"
    Public Const CLIENTINVOICEGROUPGRID As String = "ClientInvoiceGroupGrid"
    Public Const CLIENTASSETMODELGRID As String = "ClientAssetModelGrid"
    Public Const CLIENTBADGELABELGRID As String = "ClientBadgeLabelGrid"
    Public Const CLIENTASSETTYPEGRID As String = "ClientAssetTypeGrid"
    Public Const MODELGROUP_FOREIGNASSETGRID As String = "ModelGroup_ForeignAssetGrid"
    Public Const MODELGROUPITEM_FOREIGNASSETGRID As String = "ModelGroupItem_ForeignAssetGrid"
    Public Const MODELGROUP_REPATASSETGRID As String = "ModelGroup_RepatAssetGrid"
    Public Const MODELGROUPITEM_REPATASSETGRID As String = "ModelGroupItem_RepatAssetGrid"

    ''' <summary>
    ''' This is the only button key with no tab or grid prefix.
    ''' </summary>
    Public Const DELETEBUTTON As String = "DELETEBUTTON"
    Public Const MAIN_EDITADDRESSBUTTON As String = "MAIN_EDITADDRESSBUTTON"
    Public Const MAIN_VIEWSERVICECONTRACTBUTTON As String = "MAIN_VIEWSERVICECONTRACTBUTTON"
    Public Const CONTACT_ADDCONTACTBUTTON As String = "CONTACT_ADDCONTACTBUTTON"
    Public Const CONTACTGRID_EDITCONTACTBUTTON As String = "CONTACTGRID_EDITCONTACTBUTTON"
    ''' <summary>
    ''' The select-all and deselect-all pairs use the tab prefix, with no GRID, for the invoice line
    ''' type section and the asset type section.
    ''' </summary>
    Public Const CLIENTINVOICELINETYPE_SELECTALLBUTTON As String = "CLIENTINVOICELINETYPE_SELECTALLBUTTON"
    Public Const CLIENTINVOICELINETYPE_DESELECTALLBUTTON As String = "CLIENTINVOICELINETYPE_DESELECTALLBUTTON"
    Public Const CLIENTINVOICEGROUPGRID_DELETEBUTTON As String = "CLIENTINVOICEGROUPGRID_DELETEBUTTON"
    Public Const CLIENTINVOICEGROUPGRID_VIEWSALESORDERBUTTON As String = "CLIENTINVOICEGROUPGRID_VIEWSALESORDERBUTTON"
    Public Const CLIENTINVOICEGROUPGRID_VIEWCLIENTINVOICEBUTTON As String = "CLIENTINVOICEGROUPGRID_VIEWCLIENTINVOICEBUTTON"
    Public Const CLIENTASSETMODELGRID_DELETEBUTTON As String = "CLIENTASSETMODELGRID_DELETEBUTTON"
    Public Const CLIENTBADGELABELGRID_DELETEBUTTON As String = "CLIENTBADGELABELGRID_DELETEBUTTON"
    Public Const CLIENTASSETTYPE_SELECTALLBUTTON As String = "CLIENTASSETTYPE_SELECTALLBUTTON"
    Public Const CLIENTASSETTYPE_DESELECTALLBUTTON As String = "CLIENTASSETTYPE_DESELECTALLBUTTON"
    ''' <summary>
    ''' The four model group delete keys differ only in GROUP versus GROUPITEM and FOREIGN versus
    ''' REPAT, so each of the four grids keeps its own delete key.
    ''' </summary>
    Public Const MODELGROUP_FOREIGNASSETGRID_DELETEBUTTON As String = "MODELGROUP_FOREIGNASSETGRID_DELETEBUTTON"
    Public Const MODELGROUPITEM_FOREIGNASSETGRID_DELETEBUTTON As String = "MODELGROUPITEM_FOREIGNASSETGRID_DELETEBUTTON"
    Public Const MODELGROUP_REPATASSETGRID_DELETEBUTTON As String = "MODELGROUP_REPATASSETGRID_DELETEBUTTON"
    Public Const MODELGROUPITEM_REPATASSETGRID_DELETEBUTTON As String = "MODELGROUPITEM_REPATASSETGRID_DELETEBUTTON"

End Module

End Namespace
