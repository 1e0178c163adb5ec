Imports RalnoRo.WinForms.Interfaces

Namespace AssetStorage_Report.Details
''' <summary>
''' This class holds only the two flags saying whether the spawn call supplied each setting, not the
''' setting values themselves.
''' </summary>
Public Class SpawnParameters : Implements ISpawnParameters

#Region "ISpawnParameters Members"
    ''' <summary>
    ''' Property to note if the Spawn Call (the form creation call) for 
    ''' the AssetStorage_Report class explicitly sent a value for the 'HasSpawnCallValue' setting.
    ''' </summary>
    ''' <value>Boolean <c>True</c> if Spawn Call explicitly sent a value for the 'HasSpawnCallValue' setting, 
    ''' Boolean <c>False</c> if the Spawn Call did not supply a value for 'HasSpawnCallValue'.</value>
    Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue

    ''' <summary>
    ''' Property to note if the Spawn Call (the form creation call) for 
    ''' the AssetStorage_Report class explicitly sent a value for the 'HasVisibleFilterSpawnCallValue' setting.
    ''' </summary>
    ''' <value>Boolean <c>True</c> if Spawn Call explicitly sent a value for the 'HasVisibleFilterSpawnCallValue' setting, 
    ''' Boolean <c>False</c> if the Spawn Call did not supply a value for 'HasVisibleFilterSpawnCallValue'.</value>
    Public Property HasVisibleFilterSpawnCallValue As Boolean Implements ISpawnParameters.HasVisibleFilterSpawnCallValue
#End Region

    ''' <summary>
    ''' Both flags start False, so a new instance reports that neither setting was supplied; the
    ''' spawn call has to set True for each value it passes.
    ''' </summary>
    Public Sub New()
        HasSpawnCallValue = False
        HasVisibleFilterSpawnCallValue = False
    End Sub
End Class
End Namespace
