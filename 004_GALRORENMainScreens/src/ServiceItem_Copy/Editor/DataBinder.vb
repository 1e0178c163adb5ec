' Loads the target service contract into the screen, fills the editor's values from it, and runs
' the copy on save. RefreshControls seeds the contract ID on first use and calls LoadScreenData,
' which fills the shared SCREENDATA cache. It then copies three contract values into Fields and
' uses two of them to show or hide the source combo. On save, Main_PreSave and then Main_Save run,
' and IsDirty is reset after each refresh and each successful save.
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.DAL

Namespace ServiceItem_Copy.Editor

    Public Class DataBinder

#Region "Member Variables and Constructor"

        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Starts False and is only ever set back to False here, by RefreshControls and a
        ''' successful Main_Save.
        ''' </summary>
        Public Property IsDirty As Boolean = False

        Public Sub New(configuration As Configuration)
            _cfg = configuration

            IsDirty = False

        End Sub

#End Region

#Region "Helper Functions"


        ''' <summary>
        ''' A failed fetch, or a result that is not exactly one row, throws ScreenDataException; the
        ''' two throws differ only in their second flag. With no ID the cached item is cleared, so
        ''' later reads see Nothing.
        ''' </summary>
        Private Sub LoadScreenData()

            With _cfg.Fields

                If .ServiceContractID.HasValue Then
                    Dim cacheItem As GALROREN.Common.DAL.Framework.CacheItem
                    cacheItem = APSV.DataLayer.ServiceContract.Get(.ServiceContractID)
                    If Not cacheItem.Success Then
                        Throw New ScreenDataException(cacheItem, False, False)
                    End If
                    If Not cacheItem.IsSingleRow Then
                        Throw New ScreenDataException(cacheItem, True, False)
                    End If
                    SCREENDATA.CacheItem = cacheItem
                Else
                    SCREENDATA.CacheItem = Nothing
                End If

            End With

        End Sub

#End Region

#Region "Public Functions"

        Public Sub RefreshControls()

            With _cfg.Fields

                ' Suppressed while values and the combo are reset and filled; it is cleared again
                ' before the early exit and at the end.
                WFSV.IsSuppressEvents = True

                ' On first use every derived value and the combo selection are blanked, then the
                ' ID comes from the spawn parameters, e.g. spawned with 5, contract 5 is loaded.
                ' Later refreshes keep the current ID.
                If Not _cfg.IsInitialised Then

                    .AssetTypeID = Nothing
                    .ServiceContractFullName = Nothing
                    .ServiceContractID = Nothing
                    .ServiceTypeID = Nothing

                    .FromServiceContractIDComboBox.SelectedValue = Nothing

                    .ServiceContractID = _cfg.SpawnParameters.ServiceContractID

                End If

                LoadScreenData()

                If _cfg.IsAbortAndClose Then

                    WFSV.IsSuppressEvents = False
                    Exit Sub

                End If

                ' Read only when an ID exists, since SCREENDATA.CacheItem is Nothing otherwise;
                ' without an ID the previous values stay.
                If .ServiceContractID IsNot Nothing Then
                    .AssetTypeID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.ServiceContract.Fields.AssetTypeID, True)
                End If

                If .ServiceContractID IsNot Nothing Then
                    .ServiceContractFullName = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.ServiceContract.Fields.ServiceContractFullName, True)
                End If

                If .ServiceContractID IsNot Nothing Then
                    .ServiceTypeID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.ServiceContract.Fields.ServiceTypeID, True)
                End If

                ' With AssetTypeID 2 and ServiceTypeID 3, the combo is enabled and lists contracts
                ' fetched with those two filters, showing full names and yielding IDs; if either
                ' is missing, it is hidden.
                If .AssetTypeID IsNot Nothing And .ServiceTypeID IsNot Nothing Then
                    .FromServiceContractIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                    SCREENDATA.FromServiceContractIDComboBox_CACHEITEM = APSV.DataLayer.ServiceContract_SimpleList.Get(Nothing, .AssetTypeID, .ServiceTypeID, Nothing, True, False, False, True)
                    If Not SCREENDATA.FromServiceContractIDComboBox_CACHEITEM.Success Then
                        Throw New ScreenDataException(SCREENDATA.FromServiceContractIDComboBox_CACHEITEM, False, False)
                    End If
                    .FromServiceContractIDComboBox.Initialize(SCREENDATA.FromServiceContractIDComboBox_CACHEITEM.Data, GALROREN.Common.DAL.Silos.ServiceContract_SimpleList.Fields.ServiceContractID, GALROREN.Common.DAL.Silos.ServiceContract_SimpleList.Fields.ServiceContractFullName)
                Else
                    .FromServiceContractIDComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
                End If

                WFSV.IsSuppressEvents = False

                IsDirty = False

            End With

        End Sub

        Public Sub SetControlInitialValues()

            'NOT NEEDED

        End Sub

        ''' <summary>
        ''' Returns the name loaded by RefreshControls, or Nothing when no contract is loaded.
        ''' </summary>
        Public Function GetScreenSubTitle() As String
            Return _cfg.Fields.ServiceContractFullName
        End Function

#Region "Instance Save Functions"

        Public Function Main_PreSave() As Boolean

            Dim validationErrors As New System.Collections.Generic.List(Of String)

            With _cfg.Fields

                'NOTHING TO VALIDATE

                'DISPLAY ERRORS (IF ANY)
                If validationErrors.Count > 0 Then
                    ' Collected messages are joined one per line into a single box, and the return
                    ' value is True exactly when the list is empty.
                    MessageBoxHelper.ShowOK(String.Join(vbNewLine, validationErrors), False)
                End If

                Return (validationErrors.Count = 0)

            End With

        End Function

        Public Function Main_Save() As Boolean

            With _cfg.Fields

                Dim procResult As GALROREN.Common.DAL.Framework.ProcResult

                ' Copies from the combo's selected contract into the contract in
                ' ServiceContractID; on success, the ID is replaced by the procedure's return
                ' value.
                procResult = APSV.DataLayer.ServiceItem_Copy.Execute(
                    .ServiceContractID,
                    .FromServiceContractIDComboBox.SelectedValue
                )

                If procResult.Success Then
                    .ServiceContractID = procResult.ReturnValue
                    IsDirty = False
                Else
                    ' Only non-validation failures are logged, but every failure shows the user
                    ' message.
                    If procResult.IsNotValidation Then
                        MainForm.LogScreenProcResultError(procResult)
                    End If
                    MessageBoxHelper.ShowOK(procResult.UserErrorMessage(Nothing, Nothing), False)
                End If

                ' Copied whether or not the save succeeded.
                _cfg.HasRowVersionValidation = procResult.HasRowVersionValidation

                Return procResult.Success

            End With

        End Function

#End Region

#End Region

    End Class

End Namespace
