Namespace Client.Details
Partial Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields


    ''' <summary>
    ''' Constants for non-property (button and error columns etc...) columns in the ClientInvoiceGroupGrid grid.
    ''' </summary>
    Partial Friend Structure ClientInvoiceGroupGrid_Columns

        ''' <summary>
        ''' These fields are Shared, so each holds one column reference for the whole process, not
        ''' one per structure value or per open screen. Copying a ClientInvoiceGroupGrid_Columns
        ''' value copies none of them, and a field keeps its value after the grid that set it is
        ''' gone.
        ''' </summary>
        Private Shared _COLUMN_ERRORBUTTON As RalnoRo.WinForms.Controls.Grids.GridColumn
        Private Shared _COLUMN_ERRORTEXT As RalnoRo.WinForms.Controls.Grids.GridColumn
        ''' <summary>
        ''' Each field name is its property name with a leading underscore. The compiler does not
        ''' link the two, so renaming a property means renaming its field by hand to keep the
        ''' pairing readable.
        ''' </summary>
        Private Shared _ClientID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Private Shared _ClientInvoiceGroupID As RalnoRo.WinForms.Controls.Grids.GridColumn
        Private Shared _ClientInvoiceGroupName As RalnoRo.WinForms.Controls.Grids.GridColumn
        Private Shared _Description As RalnoRo.WinForms.Controls.Grids.GridColumn
        Private Shared _SalesOrderCount As RalnoRo.WinForms.Controls.Grids.GridColumn
        Private Shared _IsActive As RalnoRo.WinForms.Controls.Grids.GridColumn
        Private Shared _LastUpdatedText As RalnoRo.WinForms.Controls.Grids.GridColumn
        Private Shared _DeleteButton As RalnoRo.WinForms.Controls.Grids.GridColumn
        Private Shared _GridDropdownButton As RalnoRo.WinForms.Controls.Grids.GridColumn

        ''' <summary>
        ''' Constant for the COLUMN_ERRORBUTTON column in the ClientInvoiceGroupGrid grid.
        ''' </summary>
        Public Shared Property COLUMN_ERRORBUTTON As RalnoRo.WinForms.Controls.Grids.GridColumn
            Get
                ' Until a setter has run, this returns Nothing. A caller that reads before the
                ' grid has assigned its columns must therefore handle Nothing.
                Return _COLUMN_ERRORBUTTON
            End Get
            Set(value As RalnoRo.WinForms.Controls.Grids.GridColumn)
                ' The setter stores whatever it receives, including Nothing, without any check.
                ' The newest assignment replaces the reference for every reader, so if two invoice
                ' group grids assign their columns, both read back the column of whichever
                ' assigned last.
                _COLUMN_ERRORBUTTON = value
            End Set
        End Property

        ''' <summary>
        ''' Constant for the COLUMN_ERRORTEXT column in the ClientInvoiceGroupGrid grid.
        ''' </summary>
        Public Shared Property COLUMN_ERRORTEXT As RalnoRo.WinForms.Controls.Grids.GridColumn
            Get
                Return _COLUMN_ERRORTEXT
            End Get
            Set(value As RalnoRo.WinForms.Controls.Grids.GridColumn)
                _COLUMN_ERRORTEXT = value
            End Set
        End Property

        ''' <summary>
        ''' Constant for the ClientID column in the ClientInvoiceGroupGrid grid.
        ''' </summary>
        Public Shared Property ClientID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Get
                Return _ClientID
            End Get
            Set(value As RalnoRo.WinForms.Controls.Grids.GridColumn)
                ' Because the field is Shared, an assignment made through any structure value, or
                ' through the type name, is seen through every other value as well. No
                ' per-instance ClientID column exists.
                _ClientID = value
            End Set
        End Property

        ''' <summary>
        ''' Constant for the ClientInvoiceGroupID column in the ClientInvoiceGroupGrid grid.
        ''' </summary>
        Public Shared Property ClientInvoiceGroupID As RalnoRo.WinForms.Controls.Grids.GridColumn
            Get
                ' A read goes straight to the shared field. If a caller keeps the returned column
                ' in its own variable, that variable still points at the old column after a later
                ' assignment here.
                Return _ClientInvoiceGroupID
            End Get
            Set(value As RalnoRo.WinForms.Controls.Grids.GridColumn)
                _ClientInvoiceGroupID = value
            End Set
        End Property

        ''' <summary>
        ''' Constant for the ClientInvoiceGroupName column in the ClientInvoiceGroupGrid grid.
        ''' </summary>
        Public Shared Property ClientInvoiceGroupName As RalnoRo.WinForms.Controls.Grids.GridColumn
            Get
                Return _ClientInvoiceGroupName
            End Get
            Set(value As RalnoRo.WinForms.Controls.Grids.GridColumn)
                _ClientInvoiceGroupName = value
            End Set
        End Property

        ''' <summary>
        ''' Constant for the Description column in the ClientInvoiceGroupGrid grid.
        ''' </summary>
        Public Shared Property Description As RalnoRo.WinForms.Controls.Grids.GridColumn
            Get
                Return _Description
            End Get
            Set(value As RalnoRo.WinForms.Controls.Grids.GridColumn)
                ' Assigning Nothing clears the reference for every reader at once. There is no
                ' separate reset member in this structure, so clearing happens one property at a
                ' time.
                _Description = value
            End Set
        End Property

        ''' <summary>
        ''' Constant for the SalesOrderCount column in the ClientInvoiceGroupGrid grid.
        ''' </summary>
        Public Shared Property SalesOrderCount As RalnoRo.WinForms.Controls.Grids.GridColumn
            Get
                Return _SalesOrderCount
            End Get
            Set(value As RalnoRo.WinForms.Controls.Grids.GridColumn)
                _SalesOrderCount = value
            End Set
        End Property

        ''' <summary>
        ''' Constant for the IsActive column in the ClientInvoiceGroupGrid grid.
        ''' </summary>
        Public Shared Property IsActive As RalnoRo.WinForms.Controls.Grids.GridColumn
            Get
                Return _IsActive
            End Get
            Set(value As RalnoRo.WinForms.Controls.Grids.GridColumn)
                _IsActive = value
            End Set
        End Property

        ''' <summary>
        ''' Constant for the LastUpdatedText column in the ClientInvoiceGroupGrid grid.
        ''' </summary>
        Public Shared Property LastUpdatedText As RalnoRo.WinForms.Controls.Grids.GridColumn
            Get
                Return _LastUpdatedText
            End Get
            Set(value As RalnoRo.WinForms.Controls.Grids.GridColumn)
                _LastUpdatedText = value
            End Set
        End Property

        ''' <summary>
        ''' Constant for the DeleteButton column in the ClientInvoiceGroupGrid grid.
        ''' </summary>
        Public Shared Property DeleteButton As RalnoRo.WinForms.Controls.Grids.GridColumn
            Get
                Return _DeleteButton
            End Get
            Set(value As RalnoRo.WinForms.Controls.Grids.GridColumn)
                ' Replacing DeleteButton leaves GridDropdownButton and every other field
                ' untouched. Each of the eleven references is set on its own, so a partial setup
                ' leaves the others at Nothing or at whatever they held before.
                _DeleteButton = value
            End Set
        End Property

        ''' <summary>
        ''' Constant for the GridDropdownButton column in the ClientInvoiceGroupGrid grid.
        ''' </summary>
        Public Shared Property GridDropdownButton As RalnoRo.WinForms.Controls.Grids.GridColumn
            Get
                Return _GridDropdownButton
            End Get
            Set(value As RalnoRo.WinForms.Controls.Grids.GridColumn)
                ' This is the last of the eleven shared references. Anything that must hold a
                ' reference to every invoice group column has to assign all of them, since none is
                ' derived from another.
                _GridDropdownButton = value
            End Set
        End Property

    End Structure


    ''' <summary>
    ''' Constants for non-property (button and error columns etc...) columns in the ClientAssetModelGrid grid.
    ''' </summary>
    Friend Structure ClientAssetModelGrid_Columns

        ''' <summary>
        ''' Constant for the COLUMN_ISVALID column in the ClientAssetModelGrid grid.
        ''' </summary>
        Public Shared Property COLUMN_ISVALID As RalnoRo.WinForms.Controls.Grids.GridColumn

        ''' <summary>
        ''' Constant for the COLUMN_HASCHANGED column in the ClientAssetModelGrid grid.
        ''' </summary>
        Public Shared Property COLUMN_HASCHANGED As RalnoRo.WinForms.Controls.Grids.GridColumn

        ''' <summary>
        ''' Constant for the COLUMN_ISDELETED column in the ClientAssetModelGrid grid.
        ''' </summary>
        Public Shared Property COLUMN_ISDELETED As RalnoRo.WinForms.Controls.Grids.GridColumn

        ''' <summary>
        ''' Constant for the COLUMN_ERRORFLAG column in the ClientAssetModelGrid grid.
        ''' </summary>
        Public Shared Property COLUMN_ERRORFLAG As RalnoRo.WinForms.Controls.Grids.GridColumn

        ''' <summary>
        ''' Constant for the COLUMN_ERRORBUTTON column in the ClientAssetModelGrid grid.
        ''' </summary>
        Public Shared Property COLUMN_ERRORBUTTON As RalnoRo.WinForms.Controls.Grids.GridColumn

        ''' <summary>
        ''' Constant for the COLUMN_ERRORTEXT column in the ClientAssetModelGrid grid.
        ''' </summary>
        Public Shared Property COLUMN_ERRORTEXT As RalnoRo.WinForms.Controls.Grids.GridColumn

        ''' <summary>
        ''' Constant for the ClientAssetModelID column in the ClientAssetModelGrid grid.
        ''' </summary>
        Public Shared Property ClientAssetModelID As RalnoRo.WinForms.Controls.Grids.GridColumn

        ''' <summary>
        ''' Constant for the ClientID column in the ClientAssetModelGrid grid.
        ''' </summary>
        Public Shared Property ClientID As RalnoRo.WinForms.Controls.Grids.GridColumn

        ''' <summary>
        ''' Constant for the AssetTypeID column in the ClientAssetModelGrid grid.
        ''' </summary>
        Public Shared Property AssetTypeID As RalnoRo.WinForms.Controls.Grids.GridColumn

        ''' <summary>
        ''' Constant for the AssetModelID column in the ClientAssetModelGrid grid.
        ''' </summary>
        Public Shared Property AssetModelID As RalnoRo.WinForms.Controls.Grids.GridColumn

        ''' <summary>
        ''' Constant for the MaxAssetPerStockLayer column in the ClientAssetModelGrid grid.
        ''' </summary>
        Public Shared Property MaxAssetPerStockLayer As RalnoRo.WinForms.Controls.Grids.GridColumn

        ''' <summary>
        ''' Constant for the LastUpdatedText column in the ClientAssetModelGrid grid.
        ''' </summary>
        Public Shared Property LastUpdatedText As RalnoRo.WinForms.Controls.Grids.GridColumn

        ''' <summary>
        ''' Constant for the DeleteButton column in the ClientAssetModelGrid grid.
        ''' </summary>
        Public Shared Property DeleteButton As RalnoRo.WinForms.Controls.Grids.GridColumn

    End Structure


    ''' <summary>
    ''' Constants for non-property (button and error columns etc...) columns in the ClientBadgeLabelGrid grid.
    ''' </summary>
    Friend Structure ClientBadgeLabelGrid_Columns

        ''' <summary>
        ''' Constant for the COLUMN_ISVALID column in the ClientBadgeLabelGrid grid.
        ''' </summary>
        Public Shared Property COLUMN_ISVALID As RalnoRo.WinForms.Controls.Grids.GridColumn

        ''' <summary>
        ''' Constant for the COLUMN_HASCHANGED column in the ClientBadgeLabelGrid grid.
        ''' </summary>
        Public Shared Property COLUMN_HASCHANGED As RalnoRo.WinForms.Controls.Grids.GridColumn

        ''' <summary>
        ''' Constant for the COLUMN_ISDELETED column in the ClientBadgeLabelGrid grid.
        ''' </summary>
        Public Shared Property COLUMN_ISDELETED As RalnoRo.WinForms.Controls.Grids.GridColumn

        ''' <summary>
        ''' Constant for the COLUMN_ERRORFLAG column in the ClientBadgeLabelGrid grid.
        ''' </summary>
        Public Shared Property COLUMN_ERRORFLAG As RalnoRo.WinForms.Controls.Grids.GridColumn

        ''' <summary>
        ''' Constant for the COLUMN_ERRORBUTTON column in the ClientBadgeLabelGrid grid.
        ''' </summary>
        Public Shared Property COLUMN_ERRORBUTTON As RalnoRo.WinForms.Controls.Grids.GridColumn

        ''' <summary>
        ''' Constant for the COLUMN_ERRORTEXT column in the ClientBadgeLabelGrid grid.
        ''' </summary>
        Public Shared Property COLUMN_ERRORTEXT As RalnoRo.WinForms.Controls.Grids.GridColumn

        ''' <summary>
        ''' Constant for the ClientBadgeLabelID column in the ClientBadgeLabelGrid grid.
        ''' </summary>
        Public Shared Property ClientBadgeLabelID As RalnoRo.WinForms.Controls.Grids.GridColumn

        ''' <summary>
        ''' Constant for the ClientID column in the ClientBadgeLabelGrid grid.
        ''' </summary>
        Public Shared Property ClientID As RalnoRo.WinForms.Controls.Grids.GridColumn

        ''' <summary>
        ''' Constant for the BadgeLabelClientID column in the ClientBadgeLabelGrid grid.
        ''' </summary>
        Public Shared Property BadgeLabelClientID As RalnoRo.WinForms.Controls.Grids.GridColumn

        ''' <summary>
        ''' Constant for the DeleteButton column in the ClientBadgeLabelGrid grid.
        ''' </summary>
        Public Shared Property DeleteButton As RalnoRo.WinForms.Controls.Grids.GridColumn

    End Structure


    ''' <summary>
    ''' Constants for non-property (button and error columns etc...) columns in the ClientAssetTypeGrid grid.
    ''' </summary>
    Friend Structure ClientAssetTypeGrid_Columns

        ''' <summary>
        ''' Constant for the COLUMN_ISVALID column in the ClientAssetTypeGrid grid.
        ''' </summary>
        Public Shared Property COLUMN_ISVALID As RalnoRo.WinForms.Controls.Grids.GridColumn

        ''' <summary>
        ''' Constant for the COLUMN_HASCHANGED column in the ClientAssetTypeGrid grid.
        ''' </summary>
        Public Shared Property COLUMN_HASCHANGED As RalnoRo.WinForms.Controls.Grids.GridColumn

        ''' <summary>
        ''' Constant for the COLUMN_ISDELETED column in the ClientAssetTypeGrid grid.
        ''' </summary>
        Public Shared Property COLUMN_ISDELETED As RalnoRo.WinForms.Controls.Grids.GridColumn

        ''' <summary>
        ''' Constant for the COLUMN_ERRORFLAG column in the ClientAssetTypeGrid grid.
        ''' </summary>
        Public Shared Property COLUMN_ERRORFLAG As RalnoRo.WinForms.Controls.Grids.GridColumn

        ''' <summary>
        ''' Constant for the COLUMN_ERRORBUTTON column in the ClientAssetTypeGrid grid.
        ''' </summary>
        Public Shared Property COLUMN_ERRORBUTTON As RalnoRo.WinForms.Controls.Grids.GridColumn

        ''' <summary>
        ''' Constant for the COLUMN_ERRORTEXT column in the ClientAssetTypeGrid grid.
        ''' </summary>
        Public Shared Property COLUMN_ERRORTEXT As RalnoRo.WinForms.Controls.Grids.GridColumn

        ''' <summary>
        ''' Constant for the AssetTypeID column in the ClientAssetTypeGrid grid.
        ''' </summary>
        Public Shared Property AssetTypeID As RalnoRo.WinForms.Controls.Grids.GridColumn

        ''' <summary>
        ''' Constant for the ClientAssetTypeID column in the ClientAssetTypeGrid grid.
        ''' </summary>
        Public Shared Property ClientAssetTypeID As RalnoRo.WinForms.Controls.Grids.GridColumn

        ''' <summary>
        ''' Constant for the ClientID column in the ClientAssetTypeGrid grid.
        ''' </summary>
        Public Shared Property ClientID As RalnoRo.WinForms.Controls.Grids.GridColumn

        ''' <summary>
        ''' Constant for the AssetTypeName column in the ClientAssetTypeGrid grid.
        ''' </summary>
        Public Shared Property AssetTypeName As RalnoRo.WinForms.Controls.Grids.GridColumn

        ''' <summary>
        ''' Constant for the IsSelected column in the ClientAssetTypeGrid grid.
        ''' </summary>
        Public Shared Property IsSelected As RalnoRo.WinForms.Controls.Grids.GridColumn

        ''' <summary>
        ''' Constant for the LastUpdatedText column in the ClientAssetTypeGrid grid.
        ''' </summary>
        Public Shared Property LastUpdatedText As RalnoRo.WinForms.Controls.Grids.GridColumn

    End Structure


    ''' <summary>
    ''' Constants for non-property (button and error columns etc...) columns in the ModelGroup_ForeignAssetGrid grid.
    ''' </summary>
    Friend Structure ModelGroup_ForeignAssetGrid_Columns

        ''' <summary>
        ''' Constant for the COLUMN_ISVALID column in the ModelGroup_ForeignAssetGrid grid.
        ''' </summary>
        Public Shared Property COLUMN_ISVALID As RalnoRo.WinForms.Controls.Grids.GridColumn

        ''' <summary>
        ''' Constant for the COLUMN_HASCHANGED column in the ModelGroup_ForeignAssetGrid grid.
        ''' </summary>
        Public Shared Property COLUMN_HASCHANGED As RalnoRo.WinForms.Controls.Grids.GridColumn

        ''' <summary>
        ''' Constant for the COLUMN_ISDELETED column in the ModelGroup_ForeignAssetGrid grid.
        ''' </summary>
        Public Shared Property COLUMN_ISDELETED As RalnoRo.WinForms.Controls.Grids.GridColumn

        ''' <summary>
        ''' Constant for the COLUMN_ERRORFLAG column in the ModelGroup_ForeignAssetGrid grid.
        ''' </summary>
        Public Shared Property COLUMN_ERRORFLAG As RalnoRo.WinForms.Controls.Grids.GridColumn

        ''' <summary>
        ''' Constant for the COLUMN_ERRORBUTTON column in the ModelGroup_ForeignAssetGrid grid.
        ''' </summary>
        Public Shared Property COLUMN_ERRORBUTTON As RalnoRo.WinForms.Controls.Grids.GridColumn

        ''' <summary>
        ''' Constant for the COLUMN_ERRORTEXT column in the ModelGroup_ForeignAssetGrid grid.
        ''' </summary>
        Public Shared Property COLUMN_ERRORTEXT As RalnoRo.WinForms.Controls.Grids.GridColumn

        ''' <summary>
        ''' Constant for the ClientID column in the ModelGroup_ForeignAssetGrid grid.
        ''' </summary>
        Public Shared Property ClientID As RalnoRo.WinForms.Controls.Grids.GridColumn

        ''' <summary>
        ''' Constant for the IsForeignAssetModelGroup column in the ModelGroup_ForeignAssetGrid grid.
        ''' </summary>
        Public Shared Property IsForeignAssetModelGroup As RalnoRo.WinForms.Controls.Grids.GridColumn

        ''' <summary>
        ''' Constant for the IsRepatAssetModelGroup column in the ModelGroup_ForeignAssetGrid grid.
        ''' </summary>
        Public Shared Property IsRepatAssetModelGroup As RalnoRo.WinForms.Controls.Grids.GridColumn

        ''' <summary>
        ''' Constant for the ModelGroupID column in the ModelGroup_ForeignAssetGrid grid.
        ''' </summary>
        Public Shared Property ModelGroupID As RalnoRo.WinForms.Controls.Grids.GridColumn

        ''' <summary>
        ''' Constant for the ServiceContractID column in the ModelGroup_ForeignAssetGrid grid.
        ''' </summary>
        Public Shared Property ServiceContractID As RalnoRo.WinForms.Controls.Grids.GridColumn

        ''' <summary>
        ''' Constant for the AssetTypeID column in the ModelGroup_ForeignAssetGrid grid.
        ''' </summary>
        Public Shared Property AssetTypeID As RalnoRo.WinForms.Controls.Grids.GridColumn

        ''' <summary>
        ''' Constant for the ModelGroupName column in the ModelGroup_ForeignAssetGrid grid.
        ''' </summary>
        Public Shared Property ModelGroupName As RalnoRo.WinForms.Controls.Grids.GridColumn

        ''' <summary>
        ''' Constant for the IsActive column in the ModelGroup_ForeignAssetGrid grid.
        ''' </summary>
        Public Shared Property IsActive As RalnoRo.WinForms.Controls.Grids.GridColumn

        ''' <summary>
        ''' Constant for the IsDefault column in the ModelGroup_ForeignAssetGrid grid.
        ''' </summary>
        Public Shared Property IsDefault As RalnoRo.WinForms.Controls.Grids.GridColumn

        ''' <summary>
        ''' Constant for the DeleteButton column in the ModelGroup_ForeignAssetGrid grid.
        ''' </summary>
        Public Shared Property DeleteButton As RalnoRo.WinForms.Controls.Grids.GridColumn

    End Structure


End Class
End Namespace
