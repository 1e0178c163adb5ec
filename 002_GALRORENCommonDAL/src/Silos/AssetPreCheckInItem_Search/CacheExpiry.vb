' Declares CacheExpiry for this silo as a class with no members.
#Region " Option Statements "

#End Region

#Region " Imports "

#End Region

Namespace Silos.AssetPreCheckInItem_Search

#Region " CacheExpiry "

    Public Class CacheExpiry

    End Class

#End Region
End Namespace
