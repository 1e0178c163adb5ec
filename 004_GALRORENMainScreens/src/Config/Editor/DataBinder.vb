Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.Helpers

Namespace Config.Editor

    ''' <summary>
    ''' Loads the single Config row into the controls and saves the three values back through the
    ''' Config Save. Written after AssetServiceItem_Notes.Editor's binder.
    ''' </summary>
    Public Class DataBinder

        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Set True by Control_Changed and False by RefreshControls or a successful Save. Refresh
        ''' reloads when it is True, and BusinessLogic turns it into the main form's modal lock.
        ''' </summary>
        Public Property IsDirty As Boolean = False

        Public Sub New(configuration As Configuration)
            _cfg = configuration
        End Sub

        ''' <summary>
        ''' Throws ScreenDataException when the fetch fails or does not return exactly one row.
        ''' </summary>
        Private Sub LoadScreenData()
            ' Success is tested before the row count, so a failed fetch never reaches the
            ' single-row check. The two throws pass different flags to the exception.
            Dim screenDataCache As Common.DAL.Framework.CacheItem = APSV.DataLayer.Config.Get()
            If Not screenDataCache.Success Then Throw New Common.Structures.ScreenDataException(screenDataCache, False, False)
            If Not screenDataCache.IsSingleRow Then Throw New Common.Structures.ScreenDataException(screenDataCache, True, False)
            ' Stored only after both checks pass, so a failed load leaves the earlier cache item
            ' in place.
            SCREENDATA.CacheItem = screenDataCache
        End Sub

        Public Sub RefreshControls()
            With _cfg.Fields
                WFSV.IsSuppressEvents = True
                ' If the load throws, the exception reaches Refresh's Catch before any control or
                ' ConfigID has changed.
                LoadScreenData()
                ' ConfigID is not shown in any control. Save passes it back unchanged as its first
                ' argument.
                .ConfigID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.Config.Fields.CONFIGID, True)
                .CurrentDateTimeDateTimePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(Common.DAL.Silos.Config.Fields.CURRENTDATETIME, True)
                .TestEmailAddressTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Config.Fields.TESTEMAILADDRESS, True)
                ' A Nothing value in the row shows as unchecked through GetValueOrDefault.
                .IsWebsiteOfflineCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean?)(Common.DAL.Silos.Config.Fields.ISWEBSITEOFFLINE, True).GetValueOrDefault
                WFSV.IsSuppressEvents = False
                ' Cleared last, after every control setter, so change events raised by those
                ' setters do not leave the screen dirty.
                IsDirty = False
            End With
        End Sub

        Public Function Save() As Common.DAL.Framework.ProcResult
            With _cfg.Fields
                ' Returns the data layer's ProcResult unchanged, and BusinessLogic checks its
                ' Success. An unset check box is saved as False.
                Return APSV.DataLayer.Config.Save(.ConfigID, .CurrentDateTimeDateTimePicker.Value, CStr(.TestEmailAddressTextBox.Value), .IsWebsiteOfflineCheckBox.IsChecked.GetValueOrDefault)
            End With
        End Function

    End Class
End Namespace
