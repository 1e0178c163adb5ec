' Declares the keys of a details screen with eight tabs, six of which pair with a grid. Button
' keys are declared at screen level, on tabs and on individual grids. Tab and grid values use
' mixed case, while every button value repeats its uppercase constant name.
Namespace ServiceContract.Details

    Module Constants

        Public Const TAB_MAIN As String = "Main"
        Public Const TAB_SERVICECONTRACT_CHECKIN As String = "ServiceContract_CheckIn"
        Public Const TAB_SERVICECONTRACTMODEL As String = "ServiceContractModel"
        Public Const TAB_MODELGROUP As String = "ModelGroup"
        Public Const TAB_MODELGROUPITEM As String = "ModelGroupItem"
        Public Const TAB_SERVICEITEM As String = "ServiceItem"
        Public Const TAB_SERVICECONTRACTITEM As String = "ServiceContractItem"
        Public Const TAB_SERVICECONTRACTFILE As String = "ServiceContractFile"

        ''' <summary>
        ''' Each grid key is its tab key with "Grid" appended, so "ModelGroup" becomes
        ''' "ModelGroupGrid". Main and ServiceContract_CheckIn have no matching grid key.
        ''' </summary>
        Public Const SERVICECONTRACTMODELGRID As String = "ServiceContractModelGrid"
        Public Const MODELGROUPGRID As String = "ModelGroupGrid"
        Public Const MODELGROUPITEMGRID As String = "ModelGroupItemGrid"
        Public Const SERVICEITEMGRID As String = "ServiceItemGrid"
        Public Const SERVICECONTRACTITEMGRID As String = "ServiceContractItemGrid"
        Public Const SERVICECONTRACTFILEGRID As String = "ServiceContractFileGrid"

        ''' <summary>
        ''' DELETEBUTTON has no tab or grid prefix, which makes it a separate key from the five
        ''' prefixed grid delete keys below.
        ''' </summary>
        Public Const DELETEBUTTON As String = "DELETEBUTTON"
        Public Const CONFIRMSERVICECONTRACTBUTTON As String = "CONFIRMSERVICECONTRACTBUTTON"
        Public Const EXPORTSERVICEITEMREPORTBUTTON As String = "EXPORTSERVICEITEMREPORTBUTTON"
        Public Const MAIN_VIEWSERVICECONTRACTASSIGNMENTBUTTON As String = "MAIN_VIEWSERVICECONTRACTASSIGNMENTBUTTON"
        Public Const MAIN_VIEWASSETBUTTON As String = "MAIN_VIEWASSETBUTTON"

        ''' <summary>
        ''' All five grid delete keys end with the text of DELETEBUTTON. Only an exact comparison,
        ''' not a suffix test, separates the screen-level delete from a grid row delete.
        ''' </summary>
        Public Const SERVICECONTRACTMODELGRID_DELETEBUTTON As String = "SERVICECONTRACTMODELGRID_DELETEBUTTON"
        Public Const MODELGROUPGRID_DELETEBUTTON As String = "MODELGROUPGRID_DELETEBUTTON"
        Public Const MODELGROUPITEMGRID_DELETEBUTTON As String = "MODELGROUPITEMGRID_DELETEBUTTON"

        Public Const SERVICEITEM_ADDSERVICEITEMBUTTON As String = "SERVICEITEM_ADDSERVICEITEMBUTTON"
        Public Const SERVICEITEM_EDITSERVICEITEM_COPYBUTTON As String = "SERVICEITEM_EDITSERVICEITEM_COPYBUTTON"

        Public Const SERVICEITEMGRID_ADDSERVICEITEMFAILURECATEGORYBUTTON As String = "SERVICEITEMGRID_ADDSERVICEITEMFAILURECATEGORYBUTTON"
        Public Const SERVICEITEMGRID_EDITSERVICEITEMBUTTON As String = "SERVICEITEMGRID_EDITSERVICEITEMBUTTON"
        Public Const SERVICEITEMGRID_DELETEBUTTON As String = "SERVICEITEMGRID_DELETEBUTTON"
        Public Const SERVICEITEMGRID_EDITSERVICEITEMFAILURECATEGORYBUTTON As String = "SERVICEITEMGRID_EDITSERVICEITEMFAILURECATEGORYBUTTON"

        ''' <summary>
        ''' These two keys share the stem SERVICECONTRACTITEM_EDITEXCELIMPORT_SERVICECONTRACTITEM
        ''' and differ only after it, BUTTON versus _REMOVEBUTTON. They must be compared in full.
        ''' </summary>
        Public Const SERVICECONTRACTITEM_EDITEXCELIMPORT_SERVICECONTRACTITEMBUTTON As String = "SERVICECONTRACTITEM_EDITEXCELIMPORT_SERVICECONTRACTITEMBUTTON"
        Public Const SERVICECONTRACTITEM_EDITEXCELIMPORT_SERVICECONTRACTITEM_REMOVEBUTTON As String = "SERVICECONTRACTITEM_EDITEXCELIMPORT_SERVICECONTRACTITEM_REMOVEBUTTON"
        Public Const SERVICECONTRACTITEM_EDITSERVICECONTRACTITEMIMPORTBUTTON As String = "SERVICECONTRACTITEM_EDITSERVICECONTRACTITEMIMPORTBUTTON"
        Public Const SERVICECONTRACTITEM_EXPORTSERVICECONTRACTITEMBUTTON As String = "SERVICECONTRACTITEM_EXPORTSERVICECONTRACTITEMBUTTON"

        ''' <summary>
        ''' Row-action keys for the file grid, prefixed with that grid's uppercase name.
        ''' </summary>
        Public Const SERVICECONTRACTFILEGRID_EXTOPENFILEBUTTON As String = "SERVICECONTRACTFILEGRID_EXTOPENFILEBUTTON"
        Public Const SERVICECONTRACTFILEGRID_DELETEBUTTON As String = "SERVICECONTRACTFILEGRID_DELETEBUTTON"

    End Module

End Namespace
