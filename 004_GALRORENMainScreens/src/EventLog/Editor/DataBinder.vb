' Loads one Event Log record into the editor's controls. RefreshControls, called from
' Configuration.Refresh, resets the fields on the first load and takes the record ID from
' SpawnParameters. It then fetches the record into the shared SCREENDATA cache through
' LoadScreenData and copies its values into Fields with screen events suppressed. Refresh reads
' IsDirty to decide whether to reload.
Option Strict On
Option Explicit On

Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Settings

Namespace EventLog.Editor

Public Class DataBinder

    Private ReadOnly _cfg As Configuration
    Private Sub LoadScreenData()
        With _cfg.Fields

            ' reference the key field
            If .EventLogID.HasValue Then

                ' get screen data
                Dim CacheItem = APSV.DataLayer.EventLog.Get(.EventLogID)
                ' A failed fetch and a result that is not exactly one row both throw
                ' ScreenDataException, which Configuration.Refresh catches and turns into
                ' abort-and-close.
                If Not CacheItem.Success Then Throw New ScreenDataException(CacheItem, False)
                If Not CacheItem.IsSingleRow Then Throw New ScreenDataException(CacheItem, True)
                SCREENDATA.CacheItem = CacheItem
            Else
                ' no screen data
                SCREENDATA.CacheItem = Nothing
            End If
        End With
    End Sub

    Public Property IsDirty() As Boolean = False
    Public Sub RefreshControls()
        ' set screen control data values
        With _cfg.Fields

            ' reload screen data
            ' prevents screen events while databinding
            WFSV.IsSuppressEvents = True

            ' Only the first load resets the ID and controls and takes EventLogID from
            ' SpawnParameters; later reloads keep the current ID and fetch it again.
            If Not _cfg.IsInitialised Then
                'reset parameters
                .EventLogID = Nothing
                .TrafficLightID = Nothing

                .CompositeEventStatusNameTextBox.Value = Nothing
                .JobDisplayNameTextBox.Value = Nothing
                .NotesTextBox.Value = Nothing


                .EventLogID = _cfg.SpawnParameters.EventLogID
            End If


            ' load screen data
            Try
                ' Turns event suppression back off before rethrowing, so a load failure does not
                ' leave screen events suppressed.
                LoadScreenData()
            Catch
                WFSV.IsSuppressEvents = False
                Throw
            End Try

            ' exit if screen invalid
            If _cfg.IsAbortAndClose Then
                WFSV.IsSuppressEvents = False
                Exit Sub
            End If
            ' -----------------------------------------------------------------------
            ' assign screen data element values to controls
            ' if no screen data then handled by controls allowed no value
            If .EventLogID.HasValue Then .TrafficLightID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.EventLog.Fields.TRAFFICLIGHTID)
            If .EventLogID.HasValue Then .CompositeEventStatusNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.EventLog.Fields.COMPOSITEEVENTSTATUSNAME)
            If .EventLogID.HasValue Then .JobDisplayNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.EventLog.Fields.JOBDISPLAYNAME)
            If .EventLogID.HasValue Then .NotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.EventLog.Fields.NOTES)


            ' -----------------------------------------------------------------------

            WFSV.IsSuppressEvents = False
            ' Clearing IsDirty after a successful bind stops Refresh from reloading again until
            ' the data is marked dirty or the cache lapses.
            IsDirty = False

        End With
    End Sub

    Public Sub New(configuration As Configuration)
        _cfg = configuration
        IsDirty = False
    End Sub

    ''' <summary>
    ''' sets initial screen control values
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SetControlInitialValues()
    End Sub

End Class
End Namespace
