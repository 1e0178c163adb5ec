' Three public string fields, each set to its own name as text.
Namespace Silos.DayOfWeek
Public Module Fields
        
    Public DAYOFWEEKID as String = "DAYOFWEEKID"
    Public DAYOFWEEKNAME as String = "DAYOFWEEKNAME"
    Public SORTORDER as String = "SORTORDER"
    
    
End Module
End Namespace
