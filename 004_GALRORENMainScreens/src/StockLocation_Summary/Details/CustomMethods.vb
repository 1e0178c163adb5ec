Namespace StockLocation_Summary.Details
  Public Class CustomMethods
    Inherits RalnoRo.WinForms.Base.CustomMethods

    ''' <summary>
    ''' Set once in the constructor; the handler reads and writes screen state through its Fields.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Friend Sub New(ByVal config As Configuration)
      _cfg = config
    End Sub

#Region " Methods "

    Friend Function LocationIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs) _
      As Common.Structures.ICustomMethodResult
      ' Called when the combobox with the selected location has changed. Changes the filter data and reloads
      ' the table of the left side of the page which list the the records of items in that location.

      With _cfg.Fields
        ' set the new filtered location ID
        .StockLocation_Item_LocationIDFilter =
          .LocationIDFilterComboBox.SelectedValue

        ' invalid cache to reload filter data suggestions
        TAB_STOCKLOCATION_ITEM_FILTER_DATA.StockLocationStockLocationID_CACHEITEM = Nothing
      End With
      ' Reports success for every selection, including none; a null SelectedValue is stored as the
      ' filter as it is.
      Return New Common.Structures.CustomMethodSuccess()
    End Function


#End Region

  End Class
End Namespace
