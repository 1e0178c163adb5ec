Option Explicit On
Imports GALROREN.Common
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports GALROREN.Main.Screens.Core
Imports RalnoRo
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Enums
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Settings

Namespace ExcelImport_SalesOrderLine.Editor

#Region "CLASS: DataBinder"

Public Class DataBinder
  ' DATA BINDER

#Region "VARIABLES, PROPERTIES, CONSTRUCTORS"

  Private ReadOnly _cfg As Configuration ' THIS CAN ONLY BE SET BY THE CONSTRUCTOR

  ''' <summary>
  ''' When True, Configuration.Refresh reloads the controls. RefreshControls sets it False again.
  ''' </summary>
  Public Property IsDirty As Boolean = False

  Public Sub New(configuration As Configuration)

    _cfg = configuration

    IsDirty = False                               ' - IS SCREEN DATA BOUND TO PARENT / MAIN (I.E. IS IT OUT OF SYNC WITH PARENT CONTEXT)

  End Sub

#End Region

#Region "DATA BINDING"

  ''' <summary>
  ''' With an ID, the order must load successfully and as exactly one row, or a ScreenDataException
  ''' is thrown. Without an ID, the cached screen data is cleared.
  ''' </summary>
  Private Sub [LoadScreenData]()

    With _cfg.Fields

      ' ON LOAD PREVIOUSLY SELECTED RECORD
      '---------------------------------------------------------------------------------------------------------------------------------------------------------
      If .SalesOrderID.HasValue Then

        Dim cacheItem As CacheItem = APSV.DataLayer.SalesOrder.Get(.SalesOrderID, Nothing)

        ' A failed read throws with different flags from the row-count check below.
        If Not cacheItem.Success Then Throw New ScreenDataException(cacheItem, False, False)

        ' Zero rows or several rows for the ID are both rejected here.
        If Not cacheItem.IsSingleRow Then Throw New ScreenDataException(cacheItem, True, False)

        SCREENDATA.CacheItem = cacheItem

      Else

        SCREENDATA.CacheItem = Nothing

      End If
      '---------------------------------------------------------------------------------------------------------------------------------------------------------

    End With

  End Sub

  Public Sub [RefreshControls]()

    With _cfg.Fields

      WFSV.IsSuppressEvents = True                         ' - FLAG TO AVOID TRAPPING VALUE CHANGES AS OCCUR DURING DATA LOAD

      ' LOAD DATA DEPENDING ON STATE
      '---------------------------------------------------------------------------------------------------------------------------------------------------------
      If Not _cfg.IsInitialised Then

        ' SETTING FIELD VALUES HERE DOES THE FOLLOWING:
        ' 1. STATES THE INITIAL VALUES OF ALL FIELDS ENABLING A COMPARISON OF ORIGINAL TO SCREEN AND FINALLY
        '    SAVED TO DATABASE VALUES.
        ' 2. A RECORD KEY, OBJECT INSTANCE ONCE ONLY AT INITIALISATION TIME IS OFTEN SET AT THIS POINT.
        '---------------------------------------------------------------------------------------------------------------------------------------------------------
        .[SalesOrderFullName] = Nothing
        ' Fields are cleared and the ID is taken from SpawnParameters only on the first load.
        ' Later refreshes keep the current ID.
        .[SalesOrderID] = Nothing
        .[ImportProgressTextBox].Value = Nothing
        '-------------------------------------------------------------------------------------------------------------------------------------------------------
        .SalesOrderID = _cfg.SpawnParameters.SalesOrderID

      End If
      '---------------------------------------------------------------------------------------------------------------------------------------------------------

      ' LOAD SCREEN BLOCK 
      '-------------------------------------------------------------------------------------------------------------------------------------------------------
      Try
        [LoadScreenData]()
      Catch
        WFSV.IsSuppressEvents = False
        Throw
      End Try

      ' Event suppression is turned back off before leaving, so an aborted load does not leave
      ' value-change events suppressed.
      If _cfg.IsAbortAndClose Then                         ' - A LOAD ERROR OCCURRED
        WFSV.IsSuppressEvents = False
        Exit Sub
      End If

      If .SalesOrderID.HasValue Then
        ' The name is read only when an order ID exists. Otherwise it stays as it was cleared on
        ' the first load.
        .[SalesOrderFullName] = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.SalesOrder.Fields.SALESORDERFULLNAME, True)
      End If

      WFSV.IsSuppressEvents = False                        ' - FLAG TO AVOID TRAPPING VALUE CHANGES AS OCCUR DURING DATA LOAD

      ' The controls now match the loaded data.
      IsDirty = False

    End With

  End Sub

  ''' <summary>
  ''' Called by ShowScreen after Refresh. It does nothing here.
  ''' </summary>
  Public Sub SetControlInitialValues()

  End Sub

#End Region

  ' OTHER

  Public Function GetScreenSubTitle() As String

    With _cfg

      ' The subtitle is the order's full name. It is Nothing when no order was loaded.
      Return .[Fields].SalesOrderFullName

    End With

  End Function

End Class

#End Region

End Namespace
