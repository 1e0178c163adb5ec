Option Strict On
Option Explicit On

Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms.Settings

Namespace About.Editor

''' <summary>
''' Fills the About dialog from APSV (display name, the connected database) and VersionHelper
''' (this program's version and the database's). Nothing is saved.
''' </summary>
Public Class DataBinder

    Private ReadOnly _cfg As Configuration

    Public Property IsDirty() As Boolean = False

    Public Sub New(configuration As Configuration)
        _cfg = configuration
    End Sub

    Public Sub RefreshControls()
        With _cfg.Fields
            WFSV.IsSuppressEvents = True
            .DisplayNameTextBox.Value = APSV.AppDisplayName
            .VersionTextBox.Value = $"{VersionHelper.GetAssemblyVersionAsString()} (database {VersionHelper.GetDatabaseVersionAsString()})"
            Dim credentials = APSV.DataLayer.DBConnection.AppDbCredentials
            .DatabaseTextBox.Value = $"{credentials.Server} / {credentials.Database}"
            WFSV.IsSuppressEvents = False
            IsDirty = False
        End With
    End Sub

    Public Sub SetControlInitialValues()
    End Sub

End Class
End Namespace
