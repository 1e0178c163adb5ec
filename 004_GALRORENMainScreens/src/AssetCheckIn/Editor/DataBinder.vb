Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace AssetCheckIn.Editor
Public Class DataBinder


#Region " Class Declarations "

#Region " Private Declarations "
  Private ReadOnly _cfg As Configuration

#End Region

#Region " Properties "

  '// Public
  Private _IsDirty As Boolean = False
  Public Property IsDirty() As Boolean
    Get
      Return Me._IsDirty
    End Get
    Set(value As Boolean)
      Me._IsDirty = value
    End Set
  End Property

#End Region

#End Region


#Region " Public Constructor "

  Public Sub New(ByVal configuration As Configuration)
    Me._cfg = configuration
    Me.IsDirty = False
  End Sub

#End Region


#Region " Private Methods "

  ''' <summary>
  ''' Throws ScreenDataException when the read fails or does not return exactly one row; Refresh
  ''' turns this into abort and close.
  ''' </summary>
  Private Sub LoadScreenData()


    With Me._cfg.Fields
      If .AssetCheckInID IsNot Nothing Then
        Dim item As CacheItem = APSV.DataLayer.AssetCheckIn.Get(.AssetCheckInID, Nothing)
        If item.Success = False Then
          Throw New Common.Structures.ScreenDataException(item, False, False)
        End If
        If item.IsSingleRow = False Then
          Throw New Common.Structures.ScreenDataException(item, True, False)
        End If
        ' A null CacheItem keeps IsValid False, so every Refresh without an ID runs this load
        ' again.
        SCREENDATA.CacheItem = item
      Else
        '// No screen data has been selected from the Filter Panel, so we can just display
        '// the message returned in the cached resultset.
        SCREENDATA.CacheItem = Nothing
      End If
    End With


  End Sub

#End Region

#Region " Public Methods "


  Public Sub RefreshControls()




    Dim f As Fields = Me._cfg.Fields
    ' Every exit must set this back to False, including the early abort return below.
    WFSV.IsSuppressEvents = True

    ' Only the first load takes the ID from SpawnParameters; later refreshes reuse the ID already
    ' held in Fields.
    If Not Me._cfg.IsInitialised Then
      f.AssetCheckInID = Nothing
      f.ErrorMessageTextBox.Value = Nothing
      f.WarningMessageTextBox.Value = Nothing

      '// NOTE: Need to set the filter fields (i.e., f.....ID) to the values in SpawnParameters before
      '//       calling LoadScreenData, because it uses those to populate the SCREENDATA.CacheItem before
      '//       calling the datalink and refreshing the screen.
      f.AssetCheckInID = Me._cfg.SpawnParameters.AssetCheckInID
    End If
    Me.LoadScreenData()


    If Me._cfg.IsAbortAndClose Then
      WFSV.IsSuppressEvents = False
      Return
    End If

    With f
      ' The HasValue guard is needed because CacheItem is Nothing when there is no ID.
      If .AssetCheckInID.HasValue Then .ErrorMessageTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.AssetCheckIn.Fields.ERRORMESSAGE, True)
      If .AssetCheckInID.HasValue Then .WarningMessageTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.AssetCheckIn.Fields.WARNINGMESSAGE, True)
    End With

    WFSV.IsSuppressEvents = False
    Me.IsDirty = False

  End Sub


  Public Sub SetControlInitialValues()

  End Sub

#End Region

End Class
End Namespace
