Namespace DBUserRole.List
Module FILTER_PANEL_DATA

  ''' <summary>
  ''' Every filter panel state is accepted as valid.
  ''' </summary>
  Public Function IsValid(fields As Fields) As Boolean

    'Boolean Function to validate FILTER_PANEL_DATA

    Return True

  End Function

End Module
End Namespace
