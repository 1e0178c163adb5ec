Imports System.Transactions
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Enums
Imports RalnoRo.WinForms.Extensions
Imports RalnoRo.WinForms.Controls.Editors
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports GALROREN.Common

Namespace Asset.Details
    ''' <summary>
    ''' This partial class contains the definitions for all the screen's fields
    ''' </summary>
    ''' <remarks>All fields that are created for this screen should be defined in this file.</remarks>
    Partial Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Columns within SalesOrderLine_AuditTrailGrid
        ''' </summary>
        Partial Friend Structure SalesOrderLine_AuditTrailGrid_Columns
            ''' <summary>
            ''' These Shared backing fields hold one column reference for the whole process, not one
            ''' per screen instance. Every open instance of the screen reads the same values, and a
            ''' later assignment replaces what all of them see. Each field is Nothing until it is
            ''' assigned.
            ''' </summary>
            Private Shared _SalesOrderLineFileID As GridColumn
            Private Shared _SalesOrderLineID As GridColumn
            Private Shared _ServiceContractID As GridColumn
            Private Shared _SalesOrderNo As GridColumn
            Private Shared _WeighbridgeTicketName As GridColumn
            Private Shared _AuditName As GridColumn
            Private Shared _AuditText As GridColumn
            Private Shared _ShortNotes As GridColumn
            Private Shared _GridDropdownButton As GridColumn

            ''' <summary>
            ''' The properties pass values straight through without checks, so assigning Nothing is
            ''' accepted and later readers get Nothing.
            ''' </summary>
            Public Shared Property SalesOrderLineFileID As GridColumn
                Get
                    Return _SalesOrderLineFileID
                End Get
                Set(value As GridColumn)
                    _SalesOrderLineFileID = value
                End Set
            End Property

            Public Shared Property SalesOrderLineID As GridColumn
                Get
                    Return _SalesOrderLineID
                End Get
                Set(value As GridColumn)
                    _SalesOrderLineID = value
                End Set
            End Property

            Public Shared Property ServiceContractID As GridColumn
                Get
                    Return _ServiceContractID
                End Get
                Set(value As GridColumn)
                    _ServiceContractID = value
                End Set
            End Property

            Public Shared Property SalesOrderNo As GridColumn
                Get
                    Return _SalesOrderNo
                End Get
                Set(value As GridColumn)
                    _SalesOrderNo = value
                End Set
            End Property

            Public Shared Property WeighbridgeTicketName As GridColumn
                Get
                    Return _WeighbridgeTicketName
                End Get
                Set(value As GridColumn)
                    _WeighbridgeTicketName = value
                End Set
            End Property

            Public Shared Property AuditName As GridColumn
                Get
                    Return _AuditName
                End Get
                Set(value As GridColumn)
                    _AuditName = value
                End Set
            End Property

            Public Shared Property AuditText As GridColumn
                Get
                    Return _AuditText
                End Get
                Set(value As GridColumn)
                    _AuditText = value
                End Set
            End Property

            Public Shared Property ShortNotes As GridColumn
                Get
                    Return _ShortNotes
                End Get
                Set(value As GridColumn)
                    _ShortNotes = value
                End Set
            End Property

            Public Shared Property GridDropdownButton As GridColumn
                Get
                    Return _GridDropdownButton
                End Get
                Set(value As GridColumn)
                    _GridDropdownButton = value
                End Set
            End Property
        End Structure
        ''' <summary>
        ''' Columns within MovementGrid
        ''' </summary>
        ''' <remarks>Movement Grid</remarks>
        Friend Structure MovementGrid_Columns
            ''' <summary>
            ''' Shared auto-properties give one value per process for all screen instances. Each one
            ''' stays Nothing until it is assigned. These are separate from the same-named members
            ''' in the other column structures, such as SalesOrderLineID and SalesOrderNo, so
            ''' setting one does not set the other.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn
            Public Shared Property AssetID As GridColumn
            Public Shared Property ChargeableDispatchOrderID As GridColumn
            Public Shared Property DispatchOrderID As GridColumn
            Public Shared Property HasChargeableDispatchOrderID As GridColumn
            Public Shared Property HasDispatchOrderID As GridColumn
            Public Shared Property HasDropdown As GridColumn
            Public Shared Property HasStocktakeID As GridColumn
            Public Shared Property MovementID As GridColumn
            Public Shared Property SalesOrderLineID As GridColumn
            Public Shared Property StocktakeID As GridColumn
            Public Shared Property MovementTypeName As GridColumn
            Public Shared Property FromStockLocationFullName As GridColumn
            Public Shared Property ToStockLocationFullName As GridColumn
            Public Shared Property ConsignmentClientName As GridColumn
            Public Shared Property SalesOrderNo As GridColumn
            Public Shared Property ServiceContractName As GridColumn
            Public Shared Property PostSeparator121744 As GridColumn
            Public Shared Property DispatchOrderNo As GridColumn
            Public Shared Property ChargeableDispatchOrderNo As GridColumn
            Public Shared Property StocktakeRef As GridColumn
            Public Shared Property PostSeparator130845 As GridColumn
            Public Shared Property AddedText As GridColumn
            Public Shared Property GridDropdownButton As GridColumn
        End Structure
        ''' <summary>
        ''' Columns within AssetStorageGrid
        ''' </summary>
        ''' <remarks>Asset Storage Grid</remarks>
        Friend Structure AssetStorageGrid_Columns
            ''' <summary>
            ''' Shared auto-properties give one value per process for all screen instances, and each
            ''' stays Nothing until assigned. The COLUMN_ and SalesOrderLineID members here are
            ''' distinct from the same-named members of MovementGrid_Columns.
            ''' </summary>
            Public Shared Property COLUMN_ISVALID As GridColumn
            Public Shared Property COLUMN_HASCHANGED As GridColumn
            Public Shared Property COLUMN_ISDELETED As GridColumn
            Public Shared Property COLUMN_ERRORFLAG As GridColumn
            Public Shared Property COLUMN_ERRORBUTTON As GridColumn
            Public Shared Property COLUMN_ERRORTEXT As GridColumn
            Public Shared Property AssetStorageID As GridColumn
            Public Shared Property SalesOrderLineID As GridColumn
            Public Shared Property TrafficLightID As GridColumn
            Public Shared Property StartDate As GridColumn
            Public Shared Property EndDate As GridColumn
            Public Shared Property AssetStorageDays As GridColumn
            Public Shared Property AddedText As GridColumn
            Public Shared Property LastUpdatedText As GridColumn
            Public Shared Property DeleteButton As GridColumn
        End Structure
    End Class

    ''' <summary>
    ''' Common data required by this screen
    ''' </summary>
    ''' <remarks>This is used to store globally shared data (data cached for a period of time)</remarks>
    Module SCREENDATA
        ''' <summary>
        ''' Data loaded to populate caches, etc...
        ''' </summary>
        Public Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem

        ''' <summary>
        ''' Check the cache to see if the data is still in the cache and not expired
        ''' </summary>
        ''' <remarks>This is used to determine if the screen needs a full load or whether the cached ui control data can be reused</remarks>
        Function IsValid() As Boolean
            ' The checks run in a fixed order and return at the first failure, so one call clears
            ' at most one cache item. Items checked after it keep their values until a later call
            ' reaches them. A screen cache item that is Nothing always means a full load.
            If CacheItem Is Nothing Then
                Return False
            End If

            ' Check to see if the stored Cache Item is "still there" and whether or not it has passed its expiry time
            If Not GALROREN.Common.Helpers.APSV.DataLayer.Asset_Editor.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
                ' Clearing the item makes the next call fail at the Nothing check without asking
                ' the data layer again. Or evaluates both sides, so CacheExists is called even
                ' when the expiry has already passed. An expiry equal to the current time counts
                ' as expired because the test is <=.
                CacheItem = Nothing
                Return False
            End If

            ' Check each static combobox to make sure the Cache Item is still in the cache.

            ' BadgeClientIDComboBox
            If BadgeClientIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not GALROREN.Common.Helpers.APSV.DataLayer.Client_OwnerList.CacheExists(BadgeClientIDComboBox_CACHEITEM.CacheItemID) Or BadgeClientIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                ' AndAlso skips a combobox cache item that is Nothing, so an unset combobox item
                ' never makes IsValid return False. Only an item that is set but no longer in the
                ' cache, or past its expiry, fails the check and is cleared. Badge and label
                ' clients both query the Client_OwnerList data layer, each with its own
                ' CacheItemID.
                BadgeClientIDComboBox_CACHEITEM = Nothing
                Return False
            End If

            ' LabelClientIDComboBox
            If LabelClientIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not GALROREN.Common.Helpers.APSV.DataLayer.Client_OwnerList.CacheExists(LabelClientIDComboBox_CACHEITEM.CacheItemID) Or LabelClientIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                LabelClientIDComboBox_CACHEITEM = Nothing
                Return False
            End If

            ' ManufacturerID ComboBox
            If ManufacturerIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not GALROREN.Common.Helpers.APSV.DataLayer.Manufacturer.CacheExists(ManufacturerIDComboBox_CACHEITEM.CacheItemID) Or ManufacturerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                ManufacturerIDComboBox_CACHEITEM = Nothing
                Return False
            End If

            ' ManufactureYearComboBox
            If ManufactureYearComboBox_CACHEITEM IsNot Nothing AndAlso (Not GALROREN.Common.Helpers.APSV.DataLayer.ManufactureYear.CacheExists(ManufactureYearComboBox_CACHEITEM.CacheItemID) Or ManufactureYearComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                ManufactureYearComboBox_CACHEITEM = Nothing
                Return False
            End If

            ' AssetModelID ComboBox
            If AssetModelIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not GALROREN.Common.Helpers.APSV.DataLayer.AssetModel_SimpleList.CacheExists(AssetModelIDComboBox_CACHEITEM.CacheItemID) Or AssetModelIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                AssetModelIDComboBox_CACHEITEM = Nothing
                Return False
            End If

            ' This is reached only when the screen cache item exists and is unexpired, and every
            ' combobox cache item is either Nothing or still cached and unexpired.
            Return True
        End Function

        ''' <summary>
        ''' The cache item for the BadgeClientID combobox
        ''' </summary>
        ''' <remarks>Used to store BadgeClientID client data</remarks>
        Public Property BadgeClientIDComboBox_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem

        ''' <summary>
        ''' The cache item for the LabelClientID combobox
        ''' </summary>
        ''' <remarks>Used to store LabelClientID client data</remarks>
        Public Property LabelClientIDComboBox_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem

        ''' <summary>
        ''' The cache item for the ManufacturerID combobox
        ''' </summary>
        ''' <remarks>Used to store ManufacturerID data</remarks>
        Public Property ManufacturerIDComboBox_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem

        ''' <summary>
        ''' The cache item for the ManufactureYear combobox
        ''' </summary>
        ''' <remarks>Used to store ManufactureYear combobox data</remarks>
        Public Property ManufactureYearComboBox_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem

        ''' <summary>
        ''' The cache item for the AssetModelID combobox
        ''' </summary>
        ''' <remarks>Used to store AssetModel simple list data</remarks>
        Public Property AssetModelIDComboBox_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem

    End Module
End Namespace
