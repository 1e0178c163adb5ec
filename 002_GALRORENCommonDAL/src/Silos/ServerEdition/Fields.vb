Namespace Silos.ServerEdition
   ''' <summary>
   ''' Public field, not a constant, so code can reassign it.
   ''' </summary>
   Public Module Fields

      ''' <summary>
      ''' Fields.SERVEREDITION
      ''' </summary>
      ''' <remarks>This exists to ensure that the SERVEREDITION Key remains unique</remarks>
      Public SERVEREDITION As String = "SERVEREDITION"

   End Module
End Namespace
