' Loads the client row for the editor, copies the client name into Fields and tracks whether the
' screen needs reloading. RefreshControls runs with events suppressed. On the first pass it clears
' the client values and takes ClientID from SpawnParameters. LoadScreenData then fetches a
' single-row cache item into the shared SCREENDATA module, and ClientName is read from that row.
' Configuration.Refresh calls it when the screen is uninitialised, dirty or holds an invalid
' cache, then reads GetScreenSubTitle.
Option Explicit On
Option Strict Off

Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Helpers

Namespace ExcelImport_ClientAssetImport_TorviNo.Editor

    Public Class DataBinder

#Region "Class Level Variables"
        Private ReadOnly _cfg As Configuration
        Private _IsDirty As Boolean = False
#End Region

#Region "Class Level Properties"

        Public Property IsDirty As Boolean
            Get
                Return _IsDirty
            End Get
            Set(ByVal value As Boolean)
                _IsDirty = value
            End Set
        End Property

#End Region

#Region "Constructors"


        Public Sub New(ByVal configuration As Configuration)

            _cfg = configuration

            Me.IsDirty = False

        End Sub

#End Region

#Region "LoadScreenData"

        Private Sub LoadScreenData()

            With _cfg.Fields

                ' With no client the cache is cleared rather than fetched, so ClientName stays
                ' Nothing and so does the sub-title.
                If .ClientID Is Nothing Then
                    SCREENDATA.CacheItem = Nothing
                Else

                    Dim ci As Common.DAL.Framework.CacheItem = APSV.DataLayer.Client_ImportCount.Get(.ClientID)
                    ' A failed fetch, or a result that is not exactly one row, raises
                    ' ScreenDataException, which Configuration.Refresh turns into abort-and-close.
                    If Not ci.Success Then
                        Throw New Common.Structures.ScreenDataException(ci, False, False)
                    End If

                    If ci.IsSingleRow = False Then
                        Throw New Common.Structures.ScreenDataException(ci, True, False)
                    End If

                    SCREENDATA.CacheItem = ci
                End If

            End With

        End Sub

#End Region

#Region "Controls Initialisation"

        Public Sub RefreshControls()

            With _cfg.Fields

                'Always Reload the screen rowdata
                WFSV.IsSuppressEvents = True

                ' Only the first load resets the values and adopts the spawned ClientID; later
                ' refreshes keep the ClientID already held.
                If Not _cfg.IsInitialised Then
                    .ClientID = Nothing
                    .ClientName = Nothing
                    .ImportProgressTextBox.Value = Nothing
                    .ClientID = _cfg.SpawnParameters.ClientID
                End If

                Me.LoadScreenData()

                If _cfg.IsAbortAndClose Then
                    WFSV.IsSuppressEvents = False
                    Exit Sub
                End If


                'Configure the screen for the current state and row
                'Parent/Unit info only
                If .ClientID IsNot Nothing Then
                    .ClientName = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Client_ImportCount.Fields.CLIENTNAME, True)
                End If

                WFSV.IsSuppressEvents = False
                ' Cleared after a reload so the next Refresh skips reloading unless the flag is
                ' set again or the cache expires.
                Me.IsDirty = False

            End With

        End Sub

        Public Sub SetControlInitialValues()

        End Sub

#End Region

#Region "Screen SubTitle"

        Public Function GetScreenSubTitle() As String

            Return _cfg.Fields.ClientName

        End Function

#End Region

    End Class

End Namespace
