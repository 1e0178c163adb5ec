' Holds two flags as an immutable value: whether the grid has no data and whether the stock
' location name filter is empty.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Layout.Panels
Imports GALROREN.Common

Namespace SalesOrderLine_BatchDestruction.Details

    ''' <summary>
    ''' Both flags can be set only through the constructor; a default instance has both flags False.
    ''' </summary>
    Public Structure State

        Private _HasNoGridData As Boolean
        Public ReadOnly Property HasNoGridData() As Boolean
            Get
                Return _HasNoGridData
            End Get
        End Property

        Private _HasNoStockLocationNameFilter As Boolean

        Public ReadOnly Property HasNoStockLocationNameFilter() As Boolean
            Get
                Return _HasNoStockLocationNameFilter
            End Get
        End Property


        ''' <summary>
        ''' The arguments are stored in declaration order: the grid flag first, then the stock
        ''' location filter flag.
        ''' </summary>
        Public Sub New(ByVal HasNoGridData As Boolean, ByVal HasNoStockLocationNameFilter As Boolean)
            _HasNoGridData = HasNoGridData
            _HasNoStockLocationNameFilter = HasNoStockLocationNameFilter
        End Sub

    End Structure

End Namespace
