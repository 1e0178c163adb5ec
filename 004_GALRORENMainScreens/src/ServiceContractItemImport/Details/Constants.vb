' Defines string keys for a valid-import tab, an invalid-import tab, a grid under each, and
' buttons. Tab and grid values are mixed case, while button values repeat their constant names in
' upper case.
Namespace ServiceContractItemImport.Details

    Module Constants

        Public Const TAB_SERVICECONTRACTITEM_VALIDIMPORT As String = "ServiceContractItem_ValidImport"
        Public Const TAB_SERVICECONTRACTITEM_INVALIDIMPORT As String = "ServiceContractItem_InvalidImport"

        Public Const SERVICECONTRACTITEM_VALIDIMPORTGRID As String = "ServiceContractItem_ValidImportGrid"
        Public Const SERVICECONTRACTITEM_INVALIDIMPORTGRID As String = "ServiceContractItem_InvalidImportGrid"

        Public Const COMMITIMPORTBUTTON As String = "COMMITIMPORTBUTTON"
        Public Const CANCELIMPORTBUTTON As String = "CANCELIMPORTBUTTON"
        Public Const DISCARDINVALIDROWSBUTTON As String = "DISCARDINVALIDROWSBUTTON"
        Public Const EXPORTSERVICECONTRACTITEM_INVALIDROWSBUTTON As String = "EXPORTSERVICECONTRACTITEM_INVALIDROWSBUTTON"

        Public Const EDITSERVICECONTRACTBUTTON As String = "EDITSERVICECONTRACTBUTTON"
        ''' <summary>
        ''' This key is the invalid-import grid's key in upper case followed by the button part, so
        ''' renaming either piece means changing this string as well.
        ''' </summary>
        Public Const SERVICECONTRACTITEM_INVALIDIMPORTGRID_EDITSERVICECONTRACTITEMIMPORTBUTTON As String = "SERVICECONTRACTITEM_INVALIDIMPORTGRID_EDITSERVICECONTRACTITEMIMPORTBUTTON"

    End Module

End Namespace
