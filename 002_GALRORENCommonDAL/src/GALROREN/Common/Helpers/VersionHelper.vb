' Compares a version, either passed in or read from the executing assembly, against the single
' current-version row in the database and classifies the result. GetVersionStatus is the only
' method that fills the shared database fields, so GetDatabaseVersionAsString reports zeros until
' it has run successfully. Assembly version parts are read by reflection once and cached in shared
' fields, with no locking.
Imports GALROREN.Common.DAL
Namespace Global.GALROREN.Common.Helpers

    Public Class VersionHelper

        ''' <summary>
        ''' Filled by GetAssemblyVersion; the build field takes Version.Revision, the fourth
        ''' component, not Version.Build.
        ''' </summary>
        Private Shared _assemblyMajorVersion As Integer
        Private Shared _assemblyMinorVersion As Integer
        Private Shared _assemblyBuildVersion As Integer

        Private Shared _databaseMajorVersion As Integer
        Private Shared _databaseMinorVersion As Integer
        Private Shared _databaseBuildVersion As Integer

        ''' <summary>
        ''' Nothing until GetAssemblyVersion first runs, and doubles as the flag that the three
        ''' assembly part fields are filled.
        ''' </summary>
        Private Shared _assemblyVersion As Version

        Public Shared Function GetVersionStatus(Optional ByVal majorVersion As Integer? = Nothing,
                                                Optional ByVal minorVersion As Integer? = Nothing,
                                                Optional ByVal buildVersion As Integer? = Nothing) As VersionStatus
            ' If any one part is missing, all three are replaced by the assembly's parts, so
            ' partial input is discarded.
            If Not majorVersion.HasValue OrElse Not minorVersion.HasValue OrElse Not buildVersion.HasValue Then
                GetAssemblyVersion()
                majorVersion = _assemblyMajorVersion
                minorVersion = _assemblyMinorVersion
                buildVersion = _assemblyBuildVersion
            End If

            Dim rslt = RENNONOR.DataLayer.CurrentVersion.Get()

            ' A failed query and zero or several rows both give Failed and leave the database
            ' fields holding their previous values.
            If Not rslt.Success OrElse Not rslt.IsSingleRow Then
                Return VersionStatus.Failed
            End If

            _databaseMajorVersion = rslt.Data.Rows(0).Field(Of Int32)(DAL.Silos.CurrentVersion.Fields.MAJORVERSION)
            _databaseMinorVersion = rslt.Data.Rows(0).Field(Of Int32)(DAL.Silos.CurrentVersion.Fields.MINORVERSION)
            _databaseBuildVersion = rslt.Data.Rows(0).Field(Of Int32)(DAL.Silos.CurrentVersion.Fields.BUILDVERSION)

            ' Major and minor must match exactly, but the build may be ahead: app 2.3 build 15
            ' against database 2.3 build 12 is Valid, build 10 is not.
            If majorVersion = _databaseMajorVersion AndAlso minorVersion = _databaseMinorVersion AndAlso buildVersion >= _databaseBuildVersion Then
                Return VersionStatus.Valid
            End If

            ' Major and minor are packed as major*10000+minor, which orders correctly only while
            ' minor stays below 10000. Example: 2.5 gives 20005 against database 2.3 at 20003, so
            ' PreRelease; equal major and minor with a lower build give equal sums and land on
            ' PreviousRelease.
            If (majorVersion * 10000) + minorVersion > (_databaseMajorVersion * 10000) + _databaseMinorVersion Then
                Return VersionStatus.PreRelease
            Else
                Return VersionStatus.PreviousRelease
            End If
        End Function

        Public Shared Function GetAssemblyVersionAsString() As String
            GetAssemblyVersion()
            Return _assemblyVersion.ToString()
        End Function

        Public Shared Function GetDatabaseVersionAsString() As String
            ' The third part is always written as 0 and the stored build goes in the fourth
            ' position.
            Return $"{_databaseMajorVersion}.{_databaseMinorVersion}.0.{_databaseBuildVersion}"
        End Function

        Private Shared Sub GetAssemblyVersion()
            If _assemblyVersion Is Nothing Then
                _assemblyVersion = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version
                _assemblyMajorVersion = _assemblyVersion.Major
                _assemblyMinorVersion = _assemblyVersion.Minor
                _assemblyBuildVersion = _assemblyVersion.Revision
            End If
        End Sub

        ''' <summary>
        ''' Values start at 1, so 0 is not a defined member.
        ''' </summary>
        Public Enum VersionStatus
            Valid = 1
            PreviousRelease = 2
            PreRelease = 3
            Failed = 4
        End Enum

    End Class

End Namespace
