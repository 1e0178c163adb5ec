Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports System.Linq.Dynamic.Core
 Imports System.Collections.Concurrent


Namespace Silos.FileRef_OrphanList
	''' <summary>
	''' A class to handle cache expiry for this silo.
	''' </summary>
	Public Class CacheExpiry
	End Class
End Namespace
