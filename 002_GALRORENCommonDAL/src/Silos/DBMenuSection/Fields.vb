' Three public string fields, each holding its own name as text.
Namespace Silos.DBMenuSection
Public Module Fields
        
    Public MENUSECTIONID as String = "MENUSECTIONID"
    Public MENUSECTIONNAME as String = "MENUSECTIONNAME"
    Public SORTORDER as String = "SORTORDER"
    
    
End Module
End Namespace
