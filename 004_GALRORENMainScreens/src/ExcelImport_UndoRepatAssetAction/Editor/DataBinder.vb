' Moves data between the client import-count record and the dialog's fields. RefreshControls is
' the entry point from Configuration.Refresh. On an uninitialised screen it resets the fields and
' takes ClientID from the spawn parameters. LoadScreenData then fetches the single matching row
' into SCREENDATA.CacheItem, and the client name is read from it. Events stay suppressed across
' the whole refresh and are re-enabled on every exit path, and IsDirty is cleared after each
' completed refresh.
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Structures
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Grids.BaseGrids
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Buttons
Namespace ExcelImport_UndoRepatAssetAction.Editor


    Public Class DataBinder

#Region " Fields "

        Private ReadOnly _cfg As Configuration
        Private _IsDirty As Boolean = False

#End Region

#Region " Properties "

        Public Property IsDirty() As Boolean
            Get
                Return _IsDirty
            End Get
            Set(ByVal value As Boolean)
                _IsDirty = value
            End Set
        End Property

#End Region

#Region " Constructor "

        Public Sub New(ByVal configuration As Configuration)

            'The constructor method is executed everytime the screen is loaded.
            _cfg = configuration
            _IsDirty = False

        End Sub

#End Region

#Region " Methods "

        ''' <summary>
        ''' With a ClientID, fetches that client's import-count record. An unsuccessful result and a
        ''' result that is not exactly one row each throw ScreenDataException, with a different flag
        ''' for each case. Without a ClientID, the cache is cleared.
        ''' </summary>
        Private Sub LoadScreenData()

            With _cfg.Fields

                If .ClientID.HasValue Then

                    'LOADED ONCE AS IT IS USED IN MULTIPLE METHODS (GetSingle, GetSingleValue and ShowGridDialog)
                    'Adjust the where clause/params as necessary
                    Dim cacheItems As CacheItem = APSV.DataLayer.Client_ImportCount.Get(.ClientID)

                    If Not cacheItems.Success Then
                        Throw New ScreenDataException(cacheItems, False)

                    ElseIf Not cacheItems.IsSingleRow Then
                        Throw New ScreenDataException(cacheItems, True)
                    End If

                    SCREENDATA.CacheItem = cacheItems
                Else
                    SCREENDATA.CacheItem = Nothing

                End If

            End With

        End Sub


        Public Sub RefreshControls()

            With _cfg.Fields

                WFSV.IsSuppressEvents = True

                If (Not _cfg.IsInitialised) Then
                    'Set default values here
                    .ClientID = Nothing
                    .ClientName = Nothing
                    .ImportProgressTextBox.Value = Nothing
                    .ClientID = _cfg.SpawnParameters.ClientID
                    'choose which ever value has been passed in, could b both ar none.

                End If

                ' Events are re-enabled before rethrowing, so a failed load does not leave them
                ' suppressed.
                Try
                    LoadScreenData()
                Catch
                    WFSV.IsSuppressEvents = False
                    Throw
                End Try

                ' When the screen has been flagged to abort, the method stops before reading the
                ' cache, again re-enabling events first.
                If _cfg.IsAbortAndClose Then
                    WFSV.IsSuppressEvents = False
                    Exit Sub
                End If

                'Reload the Cache
                If .ClientID.HasValue Then
                    ' LoadScreenData has already required exactly one row whenever ClientID has a
                    ' value.
                    .ClientName = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.Client_ImportCount.Fields.CLIENTNAME, True)
                End If

                WFSV.IsSuppressEvents = False
                _IsDirty = False


            End With

        End Sub

        Public Sub SetControlInitialValues()

            With _cfg

            End With

        End Sub

        Public Function GetScreenSubTitle() As String

            ' Shown as the dialog subtitle; Nothing when no client is loaded.
            Return _cfg.Fields.ClientName


        End Function

#End Region

    End Class

End Namespace
