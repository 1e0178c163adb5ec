' Holds one process-wide cache item for the template-file list and reports whether it can still be
' used. IsValid needs the data layer to confirm that the cache ID exists and the expiry to be in
' the future. A failed check clears the item, so later calls return False until a new item is
' assigned.
Option Strict On
Option Explicit On

Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls.Labels
Imports GVDT = Telerik.WinControls.UI.GridViewDataType
Imports GALROREN.Common.DAL.Silos
Imports RalnoRo.WinForms

Namespace TemplateFile.List

    Friend Module Grid_DATA

        Public Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem

        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then Return False
            ' And, not AndAlso, so the data layer is queried even after expiry.
            Dim result As Boolean = (GALROREN.Common.Helpers.APSV.DataLayer.TemplateFile.CacheExists(CacheItem.CacheItemID) = True) And (CacheItem.ExpiryDateTime > Date.Now())
            If result = False Then
                ' Clearing the item makes later calls take the Nothing shortcut.
                CacheItem = Nothing
                Return False
            End If
            Return True
        End Function
    End Module
End Namespace
