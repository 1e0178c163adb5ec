Option Explicit On
Option Infer On

Namespace ConveyorAsset.Editor

    Public Class DataBinder

        Private ReadOnly _cfg As Configuration

        Public Property IsDirty As Boolean = Nothing

        Public Sub New(configuration As Configuration)
            _cfg = configuration
            IsDirty = False
        End Sub

        ' *** Call that Loads the Screen's Data from the Spawn Parameters
        Private Sub LoadScreenData()

            With _cfg.Fields

                ' *** Get any Data from the Silos
                If (.ConveyorAssetID.HasValue) Then
                    Dim cacheItem As GALROREN.Common.DAL.Framework.CacheItem = GALROREN.Common.Helpers.APSV.DataLayer.ConveyorAsset.Get(.ConveyorAssetID)

                    If (Not cacheItem.Success()) Then
                        Throw New GALROREN.Common.Structures.ScreenDataException(cacheItem)
                    End If

                    If (Not cacheItem.IsSingleRow()) Then
                        Throw New GALROREN.Common.Structures.ScreenDataException(cacheItem, True)
                    End If

                    SCREENDATA.CacheItem = cacheItem

                Else

                    SCREENDATA.CacheItem = Nothing

                End If


            End With

        End Sub

        ' Resets the Controls and reloads form with current data (used when tab changed to this screen)
        ' also called on Close and Discard
        ' also called as the first refresh
        Public Sub RefreshControls()

            ' *** Pre Silo/Control Logic

            With _cfg.Fields

                ' Events stay suppressed for the whole rebind and are switched back on at both
                ' exits below.
                RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
                Try

                ' On first show only, the message boxes are cleared and the ID is taken afresh
                ' from the spawn parameters.
                If Me._cfg.IsInitialised = False Then
                    ' *** First time only or after a Save

                    ' *** Reset the Current ID to the Page Settings
                    .ConveyorAssetID = Nothing

                    ' *** Set Controls to Initial State
                    .ErrorMessageTextBox.Value = Nothing
                    .WarningMessageTextBox.Value = Nothing
                    ' *** Set Controls to Initial State from Page Settings
                    .ConveyorAssetID = _cfg.SpawnParameters.ConveyorAssetID

                End If

                ' *** Tell the Screen to load the Silo and validate
                Me.LoadScreenData()
                ' Events must be re-enabled before leaving early.
                If _cfg.IsAbortAndClose Then
                    RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
                    Exit Sub
                End If

                ' *** If the ID has been provided (exact cache match)
                ' then just Set Silo Value to Control Value
                If .ConveyorAssetID.HasValue Then
                    ' Values are read only when there is an ID, because the cached item is Nothing
                    ' otherwise.
                    .ErrorMessageTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.ConveyorAsset.Fields.ERRORMESSAGE)
                End If
                If .ConveyorAssetID.HasValue Then
                    .WarningMessageTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.ConveyorAsset.Fields.WARNINGMESSAGE)
                End If
                RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
                ' *** Post Silo/Control Logic

                Me.IsDirty = False

                Finally
                    RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
                End Try

            End With

        End Sub

        Public Sub SetControlInitialValues()

        End Sub

    End Class
End Namespace
