Namespace DBUserRoleSecurity.Editor
   ''' <summary>
   ''' Carries an optional UserRoleSecurityID key and the two ISpawnParameters flags; assigning a
   ''' non-null key is what raises HasSpawnCallValue.
   ''' </summary>
   Public Class SpawnParameters
       Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

       Public Overloads Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
       ''' <summary>
       ''' Nothing in this class sets this flag, so it stays False unless a caller assigns it.
       ''' </summary>
       Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

       ''' <summary>
       ''' Nothing means no key was supplied.
       ''' </summary>
       Private _UserRoleSecurityID As Integer? = Nothing

       Public Property UserRoleSecurityID As Integer?
           Get
               Return _UserRoleSecurityID
           End Get
           Set(value As Integer?)
               _UserRoleSecurityID = value
               ' Assigning Nothing never clears HasSpawnCallValue; once a key is set, the flag
               ' stays True.
               If value.HasValue Then
                   ' For example, assigning 5 stores 5 and sets the flag to True.
                   HasSpawnCallValue = True
               End If
           End Set
       End Property
    End Class
End Namespace
