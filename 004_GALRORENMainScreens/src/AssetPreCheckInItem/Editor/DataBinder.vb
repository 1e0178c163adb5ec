Imports RalnoRo
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Namespace AssetPreCheckInItem.Editor

    ''' <summary>
    ''' Moves data between the database layer and Fields: it loads the item record and the Yes/No
    ''' list, saves the item, and tracks unsaved changes with IsDirty.
    ''' </summary>
    Public Class DataBinder

        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Cleared after every full RefreshControls and after each successful save; when True,
        ''' Configuration.Refresh reloads the controls.
        ''' </summary>
        Public Property IsDirty As Boolean = False

        Public Sub New(configuration As Configuration)
            _cfg = configuration
            IsDirty = False
        End Sub

        ''' <summary>
        ''' With an item ID, the record must load successfully and return exactly one row; otherwise
        ''' a ScreenDataException is thrown for the refresh to catch. Without an ID, the cache is
        ''' cleared for add mode.
        ''' </summary>
        Private Sub LoadScreenData()
            With _cfg.Fields
                If .AssetPreCheckInItemID.HasValue Then
                    Dim cacheItem = APSV.DataLayer.AssetPreCheckInItem.Get(.AssetPreCheckInItemID)
                    If Not cacheItem.Success Then Throw New ScreenDataException(cacheItem)
                    If Not cacheItem.IsSingleRow Then Throw New ScreenDataException(cacheItem, isSingleRowDataError:=True)
                    SCREENDATA.CacheItem = cacheItem
                Else
                    SCREENDATA.CacheItem = Nothing
                End If
            End With
        End Sub

        Public Sub RefreshControls()
            With _cfg.Fields
                ' Events are suppressed while values are set by code, and the suppression is
                ' lifted on both the normal exit and the abort return below.
                WFSV.IsSuppressEvents = True
                ' Only on first load are all field values cleared and the item ID taken from the
                ' spawn parameters. Later refreshes keep the current ID, such as the one assigned
                ' by Main_Save.
                If Not _cfg.IsInitialised Then
                    .AssetPreCheckInID = Nothing
                    .AssetPreCheckInItemID = Nothing
                    .AssetSerialNoTextBox.Value = Nothing
                    .WorkReqAtCheckInYNAnswerIDComboBox.SelectedValue = Nothing
                    .ConsignmentClientID = Nothing
                    .TrackingCode = Nothing
                    .AssetPreCheckInItemID = _cfg.SpawnParameters.AssetPreCheckInItemID
                End If
                LoadScreenData()
                If _cfg.IsAbortAndClose Then
                    WFSV.IsSuppressEvents = False
                    Return
                End If

                ' In edit mode the parent pre check-in ID comes from the cached item row.
                If .AssetPreCheckInItemID.HasValue Then
                    .AssetPreCheckInID = SCREENDATA.CacheItem.GetSingleValue(Of Nullable(Of Integer))(Silos.AssetPreCheckInItem.Fields.ASSETPRECHECKINID, True)
                End If

                ' In add mode on first load, the parent ID comes from the spawn parameters.
                If Not .AssetPreCheckInItemID.HasValue AndAlso Not _cfg.IsInitialised Then
                    .AssetPreCheckInID = _cfg.SpawnParameters.AssetPreCheckInID
                End If

                If .AssetPreCheckInItemID.HasValue Then
                    .AssetSerialNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.AssetPreCheckInItem.Fields.ASSETSERIALNO, True)
                End If

                ' The Yes/No list is fetched again on every refresh and bound before the selection
                ' is set, so the stored answer ID can match a list item.
                SCREENDATA.WorkReqAtCheckInYNAnswerIDComboBox_CACHEITEM = APSV.DataLayer.YNAnswer_YesNo.Get(Nothing, Nothing)
                If Not SCREENDATA.WorkReqAtCheckInYNAnswerIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.WorkReqAtCheckInYNAnswerIDComboBox_CACHEITEM)
                .WorkReqAtCheckInYNAnswerIDComboBox.Initialize(SCREENDATA.WorkReqAtCheckInYNAnswerIDComboBox_CACHEITEM.Data, Silos.YNAnswer_YesNo.Fields.YNANSWERID, Silos.YNAnswer_YesNo.Fields.YNANSWERNAME)

                If .AssetPreCheckInItemID.HasValue Then
                    .WorkReqAtCheckInYNAnswerIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.AssetPreCheckInItem.Fields.WORKREQATCHECKINYNANSWERID, True)
                End If

                If .AssetPreCheckInItemID.HasValue Then
                    .ConsignmentClientID = SCREENDATA.CacheItem.GetSingleValue(Of Nullable(Of Integer))(Silos.AssetPreCheckInItem.Fields.CONSIGNMENTCLIENTID, True)
                End If
                ' A new item takes its consignment client from the parent pre check-in record. The
                ' tracking code below repeats this pattern with a separate fetch of the same
                ' parent.
                If Not .AssetPreCheckInItemID.HasValue AndAlso .AssetPreCheckInID.HasValue Then
                    .ConsignmentClientID =
                        APSV.DataLayer.AssetPreCheckIn.Get(.AssetPreCheckInID).GetSingleValue(Of Nullable(Of Integer))(
                        Silos.AssetPreCheckIn.Fields.CONSIGNMENTCLIENTID, True)
                End If

                If .AssetPreCheckInItemID.HasValue Then
                    .TrackingCode = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.AssetPreCheckInItem.Fields.TRACKINGCODE, True)
                End If
                If Not .AssetPreCheckInItemID.HasValue AndAlso .AssetPreCheckInID.HasValue Then
                    .TrackingCode =
                        APSV.DataLayer.AssetPreCheckIn.Get(.AssetPreCheckInID).GetSingleValue(Of String)(
                        Silos.AssetPreCheckIn.Fields.TRACKINGCODE, True)
                End If

                WFSV.IsSuppressEvents = False
                IsDirty = False
            End With
        End Sub

        Public Sub SetControlInitialValues()
        End Sub

        ''' <summary>
        ''' Delegates to CustomMethods; Configuration.Refresh shows the result as the header
        ''' subtitle.
        ''' </summary>
        Public Function GetScreenSubTitle() As String
            Return _cfg.CustomMethods.GetScreenSubTitle()
        End Function

        Public Function Main_PreSave() As Boolean
            With _cfg.Fields

                Dim validationMessages As New List(Of String)
                If validationMessages.Count > 0 Then
                    WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbCrLf, validationMessages))
                End If
                Return validationMessages.Count = 0
            End With
        End Function

        ''' <summary>
        ''' Sends the parent ID, the item ID (Nothing when adding), the serial number and the
        ''' selected answer to the save procedure. Returns whether the save succeeded.
        ''' </summary>
        Public Function Main_Save() As Boolean
            With _cfg.Fields

                Dim procResult = APSV.DataLayer.AssetPreCheckInItem.Save(
                    AssetPreCheckInID:=.AssetPreCheckInID,
                    AssetPreCheckInItemID:=.AssetPreCheckInItemID,
                    AssetSerialNo:=.AssetSerialNoTextBox.Value,
                    WorkReqAtCheckInYNAnswerID:=.WorkReqAtCheckInYNAnswerIDComboBox.SelectedValue)

                If Not procResult.Success Then
                    ' Validation failures are not logged, but every failure shows the user its
                    ' message.
                    If procResult.IsNotValidation Then
                        MainForm.LogScreenProcResultError(procResult)
                    End If
                    WinForms.Helpers.MessageBoxHelper.ShowOK(procResult.UserErrorMessage())
                Else
                    ' Storing the returned ID means later refreshes and saves treat the record as
                    ' an existing item.
                    .AssetPreCheckInItemID = procResult.ReturnValue
                    IsDirty = False
                End If
                ' Recorded whether or not the save succeeded.
                _cfg.HasRowVersionValidation = procResult.HasRowVersionValidation

                Return procResult.Success
            End With
        End Function

    End Class

End Namespace
