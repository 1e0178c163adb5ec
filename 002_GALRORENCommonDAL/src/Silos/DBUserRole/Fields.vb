' Column names for the user-role result table, kept as public module strings so code can refer to
' columns without repeating literals. ApplyLinq in the DBUserRole cache item reads ISNOTSYSTEM,
' USERROLEID and ISNOTADMIN through these. They are mutable fields rather than constants, so an
' assignment anywhere would change the column name for every reader.
Namespace Silos.DBUserRole
    Public Module Fields
        Public ADMINNAME As String = "ADMINNAME"
        Public ISADMIN As String = "ISADMIN"
        Public ISNOTSYSTEM As String = "ISNOTSYSTEM"
        Public ISSYSTEM As String = "ISSYSTEM"
        Public ISUSERDEFINED As String = "ISUSERDEFINED"
        Public SQLROLENAME As String = "SQLROLENAME"
        Public USERROLEID As String = "USERROLEID"
        Public USERROLENAME As String = "USERROLENAME"
        Public ISOPERATIVE As String = "ISOPERATIVE"
        Public ISAUTOCOLLAPSEFILTERPANEL As String = "ISAUTOCOLLAPSEFILTERPANEL"
        Public ISAUTOCOLLAPSELEFTMENU As String = "ISAUTOCOLLAPSELEFTMENU"
        Public ISWEBUSER As String = "ISWEBUSER"
        Public ISWINDOWSUSER As String = "ISWINDOWSUSER"
        Public ISWEBSERVICEUSER As String = "ISWEBSERVICEUSER"
        Public ISINTERNAL As String = "ISINTERNAL"
        Public ISUSERROLEEDITABLE As String = "ISUSERROLEEDITABLE"
        Public USERROLETYPEID As String = "USERROLETYPEID"
        Public USERROLETYPENAME As String = "USERROLETYPENAME"
        Public ISCLIENTINTERNAL As String = "ISCLIENTINTERNAL"
        Public ISNOTADMIN As String = "ISNOTADMIN"
        Public ISALLADMINPASSWORDRESET As String = "ISALLADMINPASSWORDRESET"
        Public ISSUPERUSERORSYSTEM As String = "ISSUPERUSERORSYSTEM"
    End Module
End Namespace
