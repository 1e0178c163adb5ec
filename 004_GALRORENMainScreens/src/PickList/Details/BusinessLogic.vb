' Declares the screen's business logic, which holds the screen configuration it works on and the
' last computed State that RefreshState exposes.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.Reporting
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Reports
Imports GALROREN.Common.Structures
Imports GALROREN.Main.Screens.StockLocation_DispatchPallet
Imports GALROREN.Main.Screens.StockLocation_StockCage
Imports GALROREN.Main.Screens.StockLocation_HandlingUnit

Namespace PickList.Details

  Public Class BusinessLogic
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Stays Nothing until RefreshState first stores a snapshot.
    ''' </summary>
    Private _currentState As State

    Friend ReadOnly Property CurrentState() As State
      Get
        Return _currentState
      End Get
    End Property

    Public Sub New(config As Configuration)
      _cfg = config
    End Sub

  End Class

End Namespace
