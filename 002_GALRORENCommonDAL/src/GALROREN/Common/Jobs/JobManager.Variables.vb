' Adds shared state to the partial JobManager class: one cache entry that every instance shares.
Imports GALROREN.Common.DAL
Imports Renci.SshNet
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Jobs.FileProcessing
Imports System.Net.Mail
Imports System.Transactions
Imports GALROREN.Common.DAL.Methods

Namespace Global.GALROREN.Common.Jobs
   Partial Public Class JobManager

      ''' <summary>
      ''' Starts as Nothing and stays so until some code assigns it.
      ''' </summary>
      Private Shared _remoteServerCacheItem As CacheItem


   End Class

End Namespace
