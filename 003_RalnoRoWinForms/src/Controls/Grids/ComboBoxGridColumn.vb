' Combo-box grid column that adds a settable DataTable property named data.
Imports System.Data
Imports Telerik.WinControls.UI

Namespace Controls.Grids
Public Class ComboBoxGridColumn

    Inherits GridViewComboBoxColumn

    Property data As DataTable

End Class
End Namespace
