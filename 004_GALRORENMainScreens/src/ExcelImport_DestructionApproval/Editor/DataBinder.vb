Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Settings

Namespace ExcelImport_DestructionApproval.Editor
''' <summary>
''' Loads the client's import count row into SCREENDATA and copies the client name into Fields.
''' </summary>
Public Class DataBinder

#Region "Public Properties"

    Public Property IsDirty As Boolean = False
    Private ReadOnly _cfg As Configuration

#End Region

#Region "Constructors"

    Public Sub New(ByVal configuration As Configuration)
        _cfg = configuration
        IsDirty = False
    End Sub

#End Region

#Region "Load Methods"

    Private Sub LoadScreenData()

        With _cfg.Fields

            If .ClientID.HasValue Then
                ' Needs exactly one row: a failed call or any other row count throws, and
                ' Configuration.Refresh turns that into an abort and close.
                Dim cacheItem As Common.DAL.Framework.CacheItem = APSV.DataLayer.Client_ImportCount.Get(.ClientID)
                If Not cacheItem.Success Then Throw New ScreenDataException(cacheItem, False, False)
                If Not cacheItem.IsSingleRow Then Throw New ScreenDataException(cacheItem, True, False)

                SCREENDATA.CacheItem = cacheItem
            Else
                ' Without a client the cache stays Nothing, so IsValid stays False and every
                ' Refresh reloads.
                SCREENDATA.CacheItem = Nothing
            End If

        End With
    End Sub

#End Region

#Region "Refresh Controls"

    Public Sub RefreshControls()

        With _cfg.Fields

            'Suppress Any DataEvents During Load
            WFSV.IsSuppressEvents = True

            'Initialise controls that are dependent on Non-Data bound source values
            If Not _cfg.IsInitialised Then
                ' Only the first load resets these values and takes ClientID from the spawn
                ' parameters. Later refreshes keep the current ClientID.
                .ClientID = Nothing
                .ClientName = Nothing
                .ImportProgressTextBox.Value = Nothing
                .ClientID = _cfg.SpawnParameters.ClientID
            End If

            'Refresh all the screen data here
            LoadScreenData()

            'Cancel Initialise if Aborted
            If _cfg.IsAbortAndClose Then
                ' Events are turned back on before the early exit, so an abort does not leave them
                ' suppressed.
                WFSV.IsSuppressEvents = False
                Exit Sub
            End If

            'Lets populate values from the cache into the screen controls here
            If .ClientID.HasValue Then .ClientName = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Client_ImportCount.Fields.CLIENTNAME, True)

            'DONT re-enable DataEvents Until after ALL controls are loaded
            WFSV.IsSuppressEvents = False

            'Finally we can reset the datachanged value
            IsDirty = False

        End With

    End Sub

#End Region

#Region "Set Initial Control Values"

    Public Sub SetControlInitialValues()
    End Sub

#End Region

#Region "GetSubTitle"

    Public Function GetScreenSubTitle() As String
        ' Returns Nothing when no client was given, which leaves the subtitle blank.
        Return _cfg.Fields.ClientName
    End Function

#End Region

End Class
End Namespace
