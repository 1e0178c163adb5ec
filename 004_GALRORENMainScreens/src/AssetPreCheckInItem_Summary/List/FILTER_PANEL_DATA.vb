Namespace AssetPreCheckInItem_Summary.List
''' <summary>
''' Cache entries behind the filter drop-downs, as in AssetPreCheckInItem_Full.List's FILTER_PANEL_DATA.
''' This screen's filters are only the two added dates, which have no cached list, so the panel
''' is always valid.
''' </summary>
Module FILTER_PANEL_DATA

  Public Function IsValid(fields As Fields) As Boolean
    Return True
  End Function

End Module
End Namespace
