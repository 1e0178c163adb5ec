' Holds the values SFTPHelper returns. SFTPFolder is a plain list of SFTPFolderContent entries
' built by folder listings. SFTPHelperResult extends the job result base: each payload constructor
' fills one property (existence flag, listing, in-memory download or local path), and the other
' constructors pass error details through to the base.
Imports GALROREN.Common.DAL
Namespace Global.GALROREN.Common.Helpers.SFTPHelper.Models

	Public Class SFTPFolder
        Inherits List(Of SFTPFolderContent)

	End Class

    Public Class SFTPFolderContent

        Public ReadOnly Property Type As Constants.FolderContentType
        Public ReadOnly Property Path As String
        Public ReadOnly Property Name As String

        ''' <summary>
        ''' Plain concatenation with no separator added, so Path must already end in one. Listings
        ''' build Path by cutting Name off the remote full name: "/in/a.csv" minus "a.csv" gives
        ''' "/in/", and FullName rebuilds "/in/a.csv".
        ''' </summary>
        Public ReadOnly Property FullName As String
            Get
                Return Path & Name
            End Get
        End Property

        Public Sub New(ByVal type As Constants.FolderContentType, ByVal path As String, ByVal name As String)

            Me.Type = type
            Me.Path = path
            Me.Name = name

        End Sub

        Public Overrides Function ToString() As String
            Return Name
        End Function

    End Class

    ''' <summary>
    ''' Each payload constructor sets only its own property, and the rest stay Nothing or False.
    ''' Callers should read only the property that matches the operation they called.
    ''' </summary>
    Public Class SFTPHelperResult
        Inherits Structures.JobHelperResult

        Public ReadOnly Property Folder As SFTPFolder
        Public ReadOnly Property PathExists As Boolean
        Public ReadOnly Property FileMemoryStream As IO.MemoryStream
        Public ReadOnly Property DownloadFilePathAndName As String

        Public Sub New(pathExists As Boolean)
            MyBase.New()
            Me.PathExists = pathExists
        End Sub

        Public Sub New(folder As SFTPFolder)
            MyBase.New()
            Me.Folder = folder
        End Sub

        Public Sub New(fileMemoryStream As IO.MemoryStream)
            MyBase.New()
            Me.FileMemoryStream = fileMemoryStream
        End Sub

        ''' <summary>
        ''' A single String argument binds to this overload, not to the error constructor, so error
        ''' text must be passed by name (criticalErrorMessage:=) to reach the base error path.
        ''' </summary>
        Public Sub New(downloadFilePathAndName As String)
            MyBase.New()
            Me.DownloadFilePathAndName = downloadFilePathAndName
        End Sub

        Public Sub New(Optional ByVal criticalErrorMessage As String = Nothing,
                       Optional ByVal information As String = Nothing,
                       Optional ByVal returnResult As Boolean = Nothing,
                       Optional ByVal returnValue As Integer? = Nothing,
                       Optional ByVal customErrorPrefix As String = Nothing)
            MyBase.New(criticalErrorMessage,
                       information,
                       returnResult,
                       returnValue,
                       customErrorPrefix)
        End Sub

        Public Sub New(ByVal cacheItem As DAL.Framework.CacheItem, Optional ByVal isSingleRowDataError As Boolean = False, Optional ByVal isEmptyDataError As Boolean = False, Optional ByVal customErrorPrefix As String = Nothing, Optional ByVal information As String = Nothing)
            MyBase.New(cacheItem, isSingleRowDataError, isEmptyDataError, customErrorPrefix, information)
        End Sub

        Public Sub New(ByVal ex As Exception, ByVal customErrorPrefix As String, Optional ByVal information As String = Nothing)
            MyBase.New(ex, customErrorPrefix, information)
        End Sub

    End Class

End Namespace
