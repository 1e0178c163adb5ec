' Holds optional spawn values for the stocktake details screen (tab flags, a stocktake ID and two
' stocktake stock location IDs) and implements the two ISpawnParameters flags that report whether
' any value, or any visible filter value, was supplied. Each setter stores its value and raises
' the flags as a side effect. A tab flag set to True, or a StocktakeID with a value, sets
' HasSpawnCallValue; either stocktake stock location ID with a value also sets
' HasVisibleFilterSpawnCallValue. None of the setters lowers a flag, so setting a value back to
' False or Nothing leaves the flags raised.
Imports RalnoRo.WinForms
Imports GALROREN.Common
Namespace Stocktake.Details
  Public Class SpawnParameters
    Implements RalnoRo.WinForms.Interfaces.ISpawnParameters


#Region "Properties"

    Public Property HasSpawnCallValue() As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

    Private _HasVisibleFilterSpawnCallValue As Boolean = False
    Public Property HasVisibleFilterSpawnCallValue() As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue
      Get
        Return _HasVisibleFilterSpawnCallValue
      End Get
      Set(value As Boolean)
        _HasVisibleFilterSpawnCallValue = value
      End Set
    End Property

    ''' <summary>
    ''' The tab flags start as False rather than Nothing, so reading one on a fresh instance gives
    ''' False.
    ''' </summary>
    Private _IsStocktakeAssetAuditTab As Boolean? = False
    Public Property IsStocktakeAssetAuditTab() As Boolean?
      Get
        Return _IsStocktakeAssetAuditTab
      End Get
      Set(value As Boolean?)
        _IsStocktakeAssetAuditTab = value
        If value.HasValue Then
          ' Only a value of True raises the flag; False or Nothing stores the value and leaves
          ' HasSpawnCallValue as it was.
          Select Case value
            Case True
              HasSpawnCallValue = True
          End Select
        End If
      End Set
    End Property

    Private _IsStocktakeAssetTab As Boolean? = False
    Public Property IsStocktakeAssetTab() As Boolean?
      Get
        Return _IsStocktakeAssetTab
      End Get
      Set(value As Boolean?)
        _IsStocktakeAssetTab = value
        If value.HasValue Then
          Select Case value
            Case True
              HasSpawnCallValue = True
          End Select
        End If
      End Set
    End Property

    Private _IsStocktakeItemTab As Boolean? = False
    Public Property IsStocktakeItemTab() As Boolean?
      Get
        Return _IsStocktakeItemTab
      End Get
      Set(value As Boolean?)
        _IsStocktakeItemTab = value
        If value.HasValue Then
          Select Case value
            Case True
              HasSpawnCallValue = True
          End Select
        End If
      End Set
    End Property

    Private _StocktakeAsset_StocktakeStockLocationID As Integer? = Nothing
    Public Property StocktakeAsset_StocktakeStockLocationID() As Integer?
      Get
        Return _StocktakeAsset_StocktakeStockLocationID
      End Get
      Set(value As Integer?)
        _StocktakeAsset_StocktakeStockLocationID = value
        If value.HasValue Then HasSpawnCallValue = True
        If value.HasValue Then HasVisibleFilterSpawnCallValue = True
      End Set
    End Property

    Private _StocktakeID As Integer? = Nothing
    Public Property StocktakeID() As Integer?
      Get
        Return _StocktakeID
      End Get
      Set(value As Integer?)
        _StocktakeID = value
        ' Unlike the two stocktake stock location IDs, a StocktakeID raises only
        ' HasSpawnCallValue: setting it to 5 leaves HasVisibleFilterSpawnCallValue False unless a
        ' location ID was set.
        If value.HasValue Then HasSpawnCallValue = True
      End Set
    End Property

    Private _StocktakeItem_StocktakeStockLocationID As Integer? = Nothing
    Public Property StocktakeItem_StocktakeStockLocationID() As Integer?
      Get
        Return _StocktakeItem_StocktakeStockLocationID
      End Get
      Set(value As Integer?)
        _StocktakeItem_StocktakeStockLocationID = value
        If value.HasValue Then HasSpawnCallValue = True
        If value.HasValue Then HasVisibleFilterSpawnCallValue = True
      End Set
    End Property

#End Region


  End Class
End Namespace
