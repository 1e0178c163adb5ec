' Holds per-instance state for the sales order asset type process API: the database credentials
' given at construction, the info-message buffer that Execute fills, and a cache list with its
' name. The constructor must run before CacheExists is read, because it creates the list.
Imports System.Text


Namespace Silos.SalesOrderAssetType

  Partial Public Class API

    ''' <summary>
    ''' Set only in the constructor, then read by Execute to open each connection.
    ''' </summary>
    Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials
    Private _infoMessage As StringBuilder
    Private _CacheItemList As Concurrent.BlockingCollection(Of GALROREN.Common.DAL.Framework.CacheItem)
    Private _CacheName As String

    Friend Property CacheItemList As Concurrent.BlockingCollection(Of GALROREN.Common.DAL.Framework.CacheItem)
      Get
        Return _CacheItemList
      End Get
      Set(value As Concurrent.BlockingCollection(Of GALROREN.Common.DAL.Framework.CacheItem))
        _CacheItemList = value
      End Set
    End Property

    Friend Property CacheName As String
      Get
        Return _CacheName
      End Get
      Set(value As String)
        _CacheName = value
      End Set
    End Property

    ''' <summary>
    ''' Returns True only when exactly one item carries the id; zero matches or duplicates both give
    ''' False.
    ''' </summary>
    Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return (From item As GALROREN.Common.DAL.Framework.CacheItem In CacheItemList
                Where item.CacheItemID = id).Count = 1
      End Get
    End Property

    Public Sub New(appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials)

      CacheItemList = New Concurrent.BlockingCollection(Of GALROREN.Common.DAL.Framework.CacheItem)
      CacheName = "SalesOrderAssetType"
      _appDbCredentials = appDbCredentials

    End Sub

  End Class


End Namespace
