Namespace Movement_CheckedIn.Details
Friend Module FILTER_PANEL_DATA

  ''' <summary>
  ''' The two filters are check boxes with no lookup data behind them, so there is no cached item
  ''' that could go stale.
  ''' </summary>
  Public Function IsValid(fields As Fields) As Boolean
    Return True
  End Function

End Module
End Namespace
