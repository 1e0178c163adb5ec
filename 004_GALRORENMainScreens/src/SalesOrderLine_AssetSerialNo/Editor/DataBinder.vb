' Loads one sales order line for the asset serial number editor, copies its asset id and current
' serial number into the shared Fields, and saves a new serial number through a data layer
' procedure. RefreshControls is the entry point: on an uninitialised configuration it clears the
' fields and takes the line id from the spawn parameters, then LoadScreenData fills
' SCREENDATA.CacheItem, which RefreshControls reads back. Control events are suppressed through
' WFSV while values are assigned. Main_Save sends the asset id, the typed serial number and the
' line id, then keeps the returned id so a later refresh reloads that row.
Imports RalnoRo.WinForms.Settings
Imports Telerik.WinControls.UI
Imports RalnoRo.WinForms.Helpers
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Namespace SalesOrderLine_AssetSerialNo.Editor

  Public Class DataBinder

    ''' <summary>
    ''' Shared with Fields and View, and holds the Fields, the spawn parameters and the screen state
    ''' flags used here.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Cleared after every completed refresh and after a successful save.
    ''' </summary>
    Public Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)

      _cfg = configuration
      IsDirty = False

    End Sub

    ''' <summary>
    ''' Throws ScreenDataException when the fetch fails, or, with the extra True argument, when it
    ''' does not return exactly one row; with no line id the cache is set to Nothing so a row from
    ''' an earlier line is not read.
    ''' </summary>
    Private Sub LoadScreenData()

      With _cfg.Fields
        If .SalesOrderLineID IsNot Nothing Then
          Dim itm = APSV.DataLayer.SalesOrderLine.Get(.SalesOrderLineID)

          If itm.Success = False Then
            Throw New ScreenDataException(itm)
          ElseIf itm.IsSingleRow = False Then
            Throw New ScreenDataException(itm, True)
          Else
            SCREENDATA.CacheItem = itm
          End If
        Else
          SCREENDATA.CacheItem = Nothing
        End If
      End With

    End Sub

    Public Sub RefreshControls()

      With _cfg.Fields

        ' Set before assigning values and reset on both exits, including the early abort below, so
        ' later user edits raise events again.
        WFSV.IsSuppressEvents = True

        ' The reset runs only before initialisation; after that the current SalesOrderLineID is
        ' kept, for example the id stored by Main_Save.
        If Not _cfg.IsInitialised Then
          .SalesOrderLineID = Nothing
          .NewAssetSerialNoTextBox.Value = Nothing
          .AssetID = Nothing
          .AssetSerialNo = Nothing
          .SalesOrderLineID = _cfg.SpawnParameters.SalesOrderLineID
        End If

        LoadScreenData()

        ' Stops before the cache is read, restoring events first.
        If _cfg.IsAbortAndClose Then
          WFSV.IsSuppressEvents = False
          Exit Sub
        End If

        ' Relies on LoadScreenData having just cached the row for this same SalesOrderLineID.
        If .SalesOrderLineID IsNot Nothing Then .AssetID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.SalesOrderLine.Fields.ASSETID)

        If .SalesOrderLineID Is Nothing Then
          If .SalesOrderLineID IsNot Nothing Then .AssetID = APSV.DataLayer.SalesOrderLine.Get(.SalesOrderLineID).GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.SalesOrderLine.Fields.ASSETID)
        End If

        If .SalesOrderLineID IsNot Nothing Then
          If .SalesOrderLineID IsNot Nothing Then .AssetSerialNo = APSV.DataLayer.SalesOrderLine.Get(.SalesOrderLineID).GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.SalesOrderLine.Fields.ASSETSERIALNO)
        End If

        WFSV.IsSuppressEvents = False

        IsDirty = False

      End With

    End Sub

    Public Sub SetControlInitialValues()


    End Sub

    Public Function GetScreenSubTitle() As String
      Return _cfg.Fields.AssetSerialNo
    End Function

    ''' <summary>
    ''' Messages are joined with CRLF into a single message box, and the result is True exactly when
    ''' the list is empty.
    ''' </summary>
    Public Function Main_PreSave() As Boolean

      With _cfg.Fields

        Dim errorMessages As New List(Of String)

        If errorMessages.Count > 0 Then
          MessageBoxHelper.ShowOK(String.Join(vbCrLf, errorMessages))
        End If

        Return errorMessages.Count = 0

      End With

    End Function

    Public Function Main_Save() As Boolean

      With _cfg.Fields

        Dim result As GALROREN.Common.DAL.Framework.ProcResult = APSV.DataLayer.SalesOrderLine_AssetSerialNo.Execute(.AssetID, .NewAssetSerialNoTextBox.Value, .SalesOrderLineID)

        If result.Success = True Then
          ' The returned value becomes the line id, so the next RefreshControls loads the row the
          ' procedure reports.
          .SalesOrderLineID = result.ReturnValue
          IsDirty = False
        Else
          ' Only non-validation failures are logged; the user message is shown in both cases.
          If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
          MessageBoxHelper.ShowOK(result.UserErrorMessage)
        End If

        ' Copied whether or not the save succeeded.
        _cfg.HasRowVersionValidation = result.HasRowVersionValidation
        Return result.Success

      End With

    End Function

  End Class
End Namespace
