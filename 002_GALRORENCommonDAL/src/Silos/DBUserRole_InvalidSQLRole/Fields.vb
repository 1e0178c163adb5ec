' Column name for this silo's result table, held as a mutable module string.
Namespace Silos.DBUserRole_InvalidSQLRole
    Public Module Fields
        Public SQLROLENAME As String = "SQLROLENAME"
    End Module
End Namespace
