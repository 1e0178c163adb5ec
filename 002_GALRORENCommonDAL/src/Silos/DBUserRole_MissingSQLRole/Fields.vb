' Column names for this silo's result table, held as mutable module strings.
Namespace Silos.DBUserRole_MissingSQLRole
    Public Module Fields
        Public SQLROLENAME As String = "SQLROLENAME"
        Public USERROLEID As String = "USERROLEID"
    End Module
End Namespace
