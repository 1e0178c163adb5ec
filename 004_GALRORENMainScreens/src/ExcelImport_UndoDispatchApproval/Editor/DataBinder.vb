' Loads the dispatch order named by the spawn parameters into the screen's fields. On the first
' refresh RefreshControls clears the fields and takes the ID from SpawnParameters. It then calls
' LoadScreenData to fill SCREENDATA.CacheItem and copies the order's full name, which
' GetScreenSubTitle returns as the header subtitle. Control events are suppressed while fields
' change, and IsDirty is cleared after a full reload.
Imports RalnoRo.WinForms.Exceptions
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Constants
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Namespace ExcelImport_UndoDispatchApproval.Editor

    Public Class DataBinder

        Private ReadOnly _cfg As Configuration
        Public Property IsDirty As Boolean = False

        Public Sub New(ByVal configuration As Configuration)
            _cfg = configuration
            IsDirty = False
        End Sub

        ''' <summary>
        ''' A failed fetch or any result other than a single row throws ScreenDataException, with
        ''' False or True marking which case occurred; Configuration.Refresh catches it. No ID
        ''' leaves the cache empty.
        ''' </summary>
        Private Sub LoadScreenData()

            With _cfg.Fields

                If .DispatchOrderID.HasValue Then

                    Dim datasource As GALROREN.Common.DAL.Framework.CacheItem = APSV.DataLayer.DispatchOrder.Get(.DispatchOrderID)

                    If Not datasource.Success Then
                        Throw New ScreenDataException(datasource, False)
                    ElseIf Not datasource.IsSingleRow Then
                        Throw New ScreenDataException(datasource, True)
                    Else
                        SCREENDATA.CacheItem = datasource
                    End If

                Else
                    'Op Add
                    SCREENDATA.CacheItem = Nothing

                End If

            End With

        End Sub

        Public Sub RefreshControls()

            With _cfg.Fields

                Settings.WFSV.IsSuppressEvents = True

                If Not _cfg.IsInitialised Then

                    .DispatchOrderFullName = Nothing
                    .DispatchOrderID = Nothing
                    .ImportProgressTextBox.Value = Nothing

                    ' The ID is cleared first and then replaced from SpawnParameters, so nothing
                    ' from an earlier order survives a reset.
                    .DispatchOrderID = _cfg.SpawnParameters.DispatchOrderID

                End If

                LoadScreenData()
                If _cfg.IsAbortAndClose Then
                    ' Events are turned back on before the early exit so they aren't left
                    ' suppressed.
                    Settings.WFSV.IsSuppressEvents = False
                    'Triggers an early exit!
                    Exit Sub
                End If

                If .DispatchOrderID.HasValue Then
                    .DispatchOrderFullName = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.DispatchOrder.Fields.DISPATCHORDERFULLNAME)
                End If

                Settings.WFSV.IsSuppressEvents = False
                Me.IsDirty = False

            End With

        End Sub

        Public Sub SetControlInitialValues()
            With _cfg.Fields

            End With
        End Sub

        Public Function GetScreenSubTitle() As String
            ' Returns Nothing when no dispatch order is loaded, because the full name is cleared
            ' and only set when an ID exists.
            GetScreenSubTitle = _cfg.Fields.DispatchOrderFullName
        End Function

    End Class

End Namespace
