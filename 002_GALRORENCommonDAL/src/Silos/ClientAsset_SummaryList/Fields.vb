Namespace Silos.ClientAsset_SummaryList
  ''' <summary>
  ''' Column names that ApplyLinq reads from MasterData. Each value must match a column in the
  ''' cached table, or row.Field throws during filtering. These are mutable Public fields, not
  ''' constants, so assigning one changes every later lookup.
  ''' </summary>
  Public Module Fields

    ''' <summary>
    ''' Represents the table field [ClientAsset].[ASSETMODELID]
    ''' </summary>
    Public ASSETMODELID As String = "ASSETMODELID"

    ''' <summary>
    ''' Represents the table field [AssetModel].[ASSETMODELNAME]
    ''' </summary>
    Public ASSETMODELNAME As String = "ASSETMODELNAME"

    ''' <summary>
    ''' Represents the table field [AssetType].[ASSETTYPEID]
    ''' </summary>
    Public ASSETTYPEID As String = "ASSETTYPEID"

    ''' <summary>
    ''' Represents the table field [AssetType].[ASSETTYPENAME]
    ''' </summary>
    Public ASSETTYPENAME As String = "ASSETTYPENAME"

    ''' <summary>
    ''' Represents the table field [ClientAsset].[CLIENTASSETCOUNT]
    ''' </summary>
    Public CLIENTASSETCOUNT As String = "CLIENTASSETCOUNT"

    ''' <summary>
    ''' Represents the table field [Client].[CLIENTID]
    ''' </summary>
    Public CLIENTID As String = "CLIENTID"

    ''' <summary>
    ''' Represents the table field [Client].[CLIENTNAME]
    ''' </summary>
    Public CLIENTNAME As String = "CLIENTNAME"

    ''' <summary>
    ''' Represents the table field [ClientAsset].[MANUFACTURERID]
    ''' </summary>
    Public MANUFACTURERID As String = "MANUFACTURERID"

    ''' <summary>
    ''' Represents the table field [Manufacturer].[MANUFACTURERNAME]
    ''' </summary>
    Public MANUFACTURERNAME As String = "MANUFACTURERNAME"

  End Module

End Namespace
