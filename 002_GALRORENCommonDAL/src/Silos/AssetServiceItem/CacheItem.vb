Imports Microsoft.Data.SqlClient

Namespace Silos.AssetServiceItem
End Namespace
