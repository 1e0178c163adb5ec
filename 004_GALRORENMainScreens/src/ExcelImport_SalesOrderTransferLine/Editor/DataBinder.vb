Imports GALROREN.Common
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace ExcelImport_SalesOrderTransferLine.Editor

  Public Class DataBinder
    Private ReadOnly _cfg As Configuration

    Public Property IsDirty As Boolean = False 'IsDirty indicates a new or changed business object not yet saved to the database.

    Public Sub New(configuration As Configuration)
      _cfg = configuration
      IsDirty = False
    End Sub

#Region "RefreshControls..."

    ''' <summary>
    ''' Throws ScreenDataException when the read fails or does not return exactly one row. With no
    ''' SalesOrderID, the cached item is cleared.
    ''' </summary>
    Private Sub LoadScreenData()

      'Main form data binding
      With _cfg.Fields

        If .SalesOrderID.HasValue Then
          Dim result As CacheItem = APSV.DataLayer.SalesOrder.Get(.SalesOrderID, Nothing)
          'NOTE: Selected Row should be force to Selected in .API.Get method - globally
          If Not result.Success Then Throw New Common.Structures.ScreenDataException(result, False, False)
          If Not result.IsSingleRow Then Throw New Common.Structures.ScreenDataException(result, True, False)
          SCREENDATA.CacheItem = result
        Else
          SCREENDATA.CacheItem = Nothing
        End If

      End With

    End Sub

    Public Sub RefreshControls()

      'NOTE: Suppress the update events for refresh, It should work based on DB values and not UI events
      WFSV.IsSuppressEvents = True

      With _cfg.Fields
        ' Defaults and the spawned SalesOrderID are applied only before initialisation, so later
        ' refreshes keep the current field values.
        If Not _cfg.IsInitialised Then

          'Set Screen Controls Defaults
          .SalesOrderFullName = Nothing
          .SalesOrderID = Nothing

          .ImportProgressTextBox.Value = Nothing

          'Screen Spawn parameters set to .KEY....
          .SalesOrderID = _cfg.SpawnParameters.SalesOrderID

        End If

        'No need to refresh BO's for Dialog Form..be carefull may overwrite the original .Select key
        Try
          LoadScreenData()
        Catch
          WFSV.IsSuppressEvents = False
          Throw
        End Try

        ' Event suppression is turned off before leaving early so events are not left suppressed.
        If _cfg.IsAbortAndClose Then
          WFSV.IsSuppressEvents = False
          Exit Sub
        End If

        ' This relies on the single-row cache item loaded just above.
        If .SalesOrderID.HasValue Then .SalesOrderFullName = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.SalesOrder.Fields.SALESORDERFULLNAME, True)

      End With

      WFSV.IsSuppressEvents = False

      ' Clearing IsDirty means the next Refresh reloads only when initialisation or data validity
      ' calls for it.
      IsDirty = False

    End Sub

    Public Sub SetControlInitialValues()
      'Set the initial value on controls after the GALROREN Controls are loaded and set to their defaults
    End Sub

    Public Function GetScreenSubTitle() As String
      Return _cfg.Fields.SalesOrderFullName
    End Function

#End Region

  End Class

End Namespace
