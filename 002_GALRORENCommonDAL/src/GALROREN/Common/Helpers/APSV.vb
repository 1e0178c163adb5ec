' Holds process-wide shared state for the application: the data-layer handle, display names,
' report images, runtime flags and a set of callback hooks that the host front end assigns. The
' read-only date and alert-address properties query DataLayer on every access, so DataLayer must
' be assigned before any of them is read. The delegate properties let shared code such as
' WebServiceHelper show and hide busy indicators or report errors without knowing the UI. Callers
' invoke the hooks with a null-conditional call, so a hook left unset is simply skipped.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos

Namespace Global.GALROREN.Common.Helpers
  Public Module APSV

#Region "Fields"

    ''' <summary>
    ''' Backing store for AlertEmailAddress; it keeps the last value read so a later failed lookup
    ''' still returns it.
    ''' </summary>
    Private _alertEmailAddress As String

#End Region

#Region "Properties"

#Region "General"

    ''' <summary>
    ''' Entry point for every database call made through this module and through WebServiceHelper;
    ''' it is never initialised here.
    ''' </summary>
    Public Property DataLayer As DAL.AppDBService
    Public Property AppInstance As Enums.DBAppInstance
    Public Property AppNamespace As String = "GALROREN"
    Public Property AppDisplayName As String = "MI Smart Tech"
    Public Property AuthenticatorAppName As String = "Google Authenticator"

#End Region

#Region "Main"

    Public Property ApplicationImage As Drawing.Bitmap
    Public Property ReportImage As Drawing.Bitmap
    Public Property ReportImage2 As Drawing.Bitmap
    Public Property ReportImage3 As Drawing.Bitmap
    Public Property IsWeb As Boolean
    Public Property HasChangeLog As Boolean
    Public Property IsLiveBuild As Boolean
    Public Property LastDatabaseServer As String
    Public Property LastActivityDateTime As Date
    Public Property IsRefreshMenuCount As Boolean
    Public Property MainToolStripStatusSuffix As String
    Public Property AssemblyName As String

    ''' <summary>
    ''' The dbUserID argument is ignored, so every caller gets the same fixed name.
    ''' </summary>
    Public Function WebAppDisplayName(dbUserID As Integer?) As String

      Return "MI Smart Tech"

    End Function

    Public ReadOnly Property AlertEmailAddress As String
      Get
        ' Queries the config silo on each read. The value is replaced only when the query succeeds
        ' with exactly one row. Otherwise it returns whatever an earlier read stored, or Nothing
        ' if none has succeeded yet.
        Dim result = DataLayer.Config.Get(Nothing)
        If result.Success AndAlso result.Data.IsSingleRow Then _
          _alertEmailAddress = result.Data.Rows(0).Field(Of String)(DAL.Silos.Config.Fields.ALERTEMAILADDRESS)

        Return _alertEmailAddress

      End Get
    End Property

    Public ReadOnly Property SysDate As Date?
      Get
        ' Returns Nothing when the query fails, yields anything other than a single row, or the
        ' column is null. Callers must handle a missing value rather than assume a date.
        Dim result = DataLayer.SysDate.Get

        If result.Success AndAlso result.Data.IsSingleRow Then
          Dim value = result.Data.Rows(0).Field(Of Date?)(DAL.Silos.SysDate.Fields.SYSDATE)
          If value IsNot Nothing Then
            Return value
          End If
        End If

        Return Nothing

      End Get
    End Property

    Public ReadOnly Property SysDateTime As Date?
      Get
        ' Follows the same rule as SysDate: Nothing on failure, on a row count other than one, or
        ' on a null column.
        Dim result = DataLayer.SysDateTime.Get

        If result.Success AndAlso result.Data.IsSingleRow Then
          Dim value = result.Data.Rows(0).Field(Of Date?)(DAL.Silos.SysDateTime.Fields.SYSDATETIME)
          If value IsNot Nothing Then
            Return value
          End If
        End If

        Return Nothing

      End Get
    End Property

    Public ReadOnly Property LocalDateTime As Date?
      Get
        ' Follows the same rule as SysDate and SysDateTime, reading the LOCALDATETIME column
        ' instead.
        Dim result = DataLayer.LocalDateTime.Get

        If result.Success AndAlso result.Data.IsSingleRow Then
          Dim value = result.Data.Rows(0).Field(Of Date?)(DAL.Silos.LocalDateTime.Fields.LOCALDATETIME)
          If value IsNot Nothing Then
            Return value
          End If
        End If

        Return Nothing

      End Get
    End Property

#End Region

#Region "Delegates"

    ''' <summary>
    ''' The Show/Hide pairs are meant to bracket work, and WebServiceHelper calls its Hide in a
    ''' Finally block.
    ''' </summary>
    Public Property ShowDALHourGlass As ShowDALHourGlassDelegate
    Public Property HideDALHourGlass As HideDALHourGlassDelegate
    Public Property ShowProcessHourGlass As ShowProcessHourGlassDelegate
    Public Property HideProcessHourGlass As HideProcessHourGlassDelegate
    Public Property ShowEmailHourGlass As ShowEmailHourGlassDelegate
    Public Property HideEmailHourGlass As HideEmailHourGlassDelegate
    Public Property HandleError As HandleErrorDelegate
    Public Property HandleDALIsMaxRows As HandleDALIsMaxRowsDelegate
    Public Property GetCredentials As GetCredentialsDelegate

#End Region

#End Region

#Region "Delegates"
    Public Delegate Sub ShowDALHourGlassDelegate()
    Public Delegate Sub HideDALHourGlassDelegate()
    Public Delegate Sub ShowProcessHourGlassDelegate()
    Public Delegate Sub HideProcessHourGlassDelegate()
    Public Delegate Sub ShowEmailHourGlassDelegate()
    Public Delegate Sub HideEmailHourGlassDelegate()
    Public Delegate Sub HandleErrorDelegate(errorMessage As String)
    Public Delegate Sub HandleDALIsMaxRowsDelegate(result As CacheItem)
    ''' <summary>
    ''' Supplies login details for a given namespace, server and database on demand.
    ''' </summary>
    Public Delegate Function GetCredentialsDelegate(appNamespace As String, server As String, database As String) As AppDBCredentials
#End Region

  End Module

End Namespace
