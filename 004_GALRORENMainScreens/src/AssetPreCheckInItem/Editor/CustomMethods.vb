' Supplies editor hooks for an asset pre check-in item: Enter-key shortcuts that move focus or
' save, a subtitle built from the tracking code, and a pre-save check for a recent item with the
' same serial number. PostInitialise wires the key handlers. Main_PreSave returns a success, error
' or cancel result, and that result decides whether saving goes ahead.
Option Explicit On
Option Strict On

Imports RalnoRo.WinForms
Imports GALROREN.Common
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Namespace AssetPreCheckInItem.Editor

  Public Class CustomMethods
    Inherits RalnoRo.WinForms.Base.CustomMethods

    Private ReadOnly _cfg As Configuration

    Friend _isCalcTotalsReq As Boolean

    ''' <summary>
    ''' Each handler is removed before it is added, so calling this more than once still leaves one
    ''' subscription and one action per Enter key press.
    ''' </summary>
    Friend Function PostInitialise() As ICustomMethodResult
      With _cfg.Fields
        RemoveHandler .AssetSerialNoTextBox.EnterKeyPressed, AddressOf MainForm.SendTabKeyPress
        AddHandler .AssetSerialNoTextBox.EnterKeyPressed, AddressOf MainForm.SendTabKeyPress

        ' Pressing Enter on this combo box saves straight away through SaveButtonClick instead of
        ' moving focus onward.
        RemoveHandler .WorkReqAtCheckInYNAnswerIDComboBox.EnterKeyPressed, AddressOf SaveButtonClick
        AddHandler .WorkReqAtCheckInYNAnswerIDComboBox.EnterKeyPressed, AddressOf SaveButtonClick
      End With

      Return New CustomMethodSuccess
    End Function

    Friend Sub New(ByVal config As Configuration)
      _cfg = config
    End Sub


    ''' <summary>
    ''' Sets the result through the function name; for example, a tracking code of ABC123 gives
    ''' "Tracking Code: ABC123".
    ''' </summary>
    Friend Function GetScreenSubTitle() As String
      With _cfg.Fields
        GetScreenSubTitle = $"Tracking Code: {.TrackingCode}"
      End With
    End Function

    ''' <summary>
    ''' Clicks Save only when the data binder reports unsaved changes, so pressing Enter on an
    ''' unchanged form does nothing.
    ''' </summary>
    Private Sub SaveButtonClick(ByVal sender As System.Object, ByVal e As KeyEventArgs)
      With _cfg.Fields
        If _cfg.DataBinder.IsDirty Then
          .MainSaveButton.ButtonControl.PerformClick()
        End If
      End With
    End Sub

    ' DATA VALIDATION
    '---------------------------------------------------------------------------------------------------------------------
    Friend Function Main_PreSave(ByVal sender As Object, ByVal e As System.EventArgs) As ICustomMethodResult

      With _cfg.Fields

        ' Looks up existing pre check-in items by the entered serial number within the current
        ' consignment client.
        Dim x As CacheItem = GALROREN.Common.Helpers.APSV.DataLayer.AssetPreCheckInItem_Search.Get(CStr(.AssetSerialNoTextBox.Value),
                                                                                                            .ConsignmentClientID,
                                                                                                            Nothing,
                                                                                                            Nothing)

        ' A failed lookup stops the save and returns an error result that carries the lookup
        ' outcome.
        If Not x.Success Then
          Return New CustomMethodError(x, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Custom\AssetPreCheckInItem.Editor\CustomMethods.vb", "Main_PreSave")
        End If

        ' Only a single returned row whose unused-item flag is true triggers the question. Any
        ' answer other than Yes cancels the save, while no rows, several rows or a false flag fall
        ' through to success.
        If GeneralHelpers.IsSingleRow(x.Data) AndAlso
           x.Data.Rows(0).Field(Of Boolean)(Common.DAL.Silos.AssetPreCheckInItem_Search.Fields.HASUNUSEDPRECHECKINITEM) Then
          If RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowYesNo(
              $"Are you sure you want to add an Asset with this Serial No?{vbCrLf}{vbCrLf}It has an existing Pre Check In Asset added in the last week", False) <> DialogResult.Yes Then
            Return New CustomMethodCancel
          End If
        End If
      End With

      Return New CustomMethodSuccess

    End Function

  End Class


End Namespace
