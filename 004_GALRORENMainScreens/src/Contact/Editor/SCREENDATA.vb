' Keeps the editor's cached data items in module-level state and checks whether they are still
' usable, and defines the parameters passed when the screen is spawned. IsValid first requires the
' main CacheItem, then checks the optional title-combo item. It clears any item that has gone
' stale, so later callers see Nothing and must reload it. SpawnParameters carries optional client
' and contact IDs and raises its spawn flag whenever one is given a value.
Namespace Contact.Editor

    ''' <summary>
    ''' As a module, both properties are shared by every caller in the application rather than held
    ''' per form instance.
    ''' </summary>
    Friend Module SCREENDATA

#Region "Private Data fields..."

        Private _CacheItem As GALROREN.Common.DAL.Framework.CacheItem
        Private _TitleIDComboBox_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
#End Region

#Region "Public data fields..."
        Public Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem
            Get
                Return _CacheItem
            End Get
            Set(value As GALROREN.Common.DAL.Framework.CacheItem)
                _CacheItem = value
            End Set
        End Property


        Public Property TitleIDComboBox_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
            Get
                Return _TitleIDComboBox_CACHEITEM
            End Get
            Set(value As GALROREN.Common.DAL.Framework.CacheItem)
                _TitleIDComboBox_CACHEITEM = value
            End Set
        End Property
#End Region


        ''' <summary>
        ''' Returns False when CacheItem is Nothing, when CacheExists reports False for the item's
        ''' ID, or when the item has expired. An ExpiryDateTime exactly equal to Date.Now counts as
        ''' expired because Compare returns 0 and the test is &lt;= 0.
        ''' </summary>
        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then
                Return False
            Else
                If (GALROREN.Common.Helpers.APSV.DataLayer.Contact.CacheExists(CacheItem.CacheItemID) = False _
                    Or DateTime.Compare(CacheItem.ExpiryDateTime, Date.Now) <= 0) Then
                    ' Clearing the stale reference means the next IsValid call fails at the
                    ' Nothing check without asking the data layer again.
                    CacheItem = Nothing
                    Return False
                End If

            End If

            ' A missing title-combo item is not a failure; only one that exists but is stale makes
            ' the screen invalid.
            If TitleIDComboBox_CACHEITEM Is Nothing Then

            Else
                If (GALROREN.Common.Helpers.APSV.DataLayer.Title.CacheExists(TitleIDComboBox_CACHEITEM.CacheItemID) = False _
                    Or DateTime.Compare(TitleIDComboBox_CACHEITEM.ExpiryDateTime, Date.Now) <= 0) Then
                    TitleIDComboBox_CACHEITEM = Nothing
                    Return False
                End If

            End If


            Return True

        End Function

    End Module

    Public Class SpawnParameters
        Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

        ''' <summary>
        ''' Both flags start False and the IDs start with no value until a caller sets them.
        ''' </summary>
        Private _HasSpawnCallValue As Boolean = False
        Private _HasVisibleFilterSpawnCallValue As Boolean = False
        Private _ClientID As System.Nullable(Of Integer) = New System.Nullable(Of Integer)
        Private _ContactID As System.Nullable(Of Integer) = New System.Nullable(Of Integer)

        Public Property HasSpawnCallValue As Boolean _
            Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
            Get
                Return _HasSpawnCallValue
            End Get
            Set(value As Boolean)
                _HasSpawnCallValue = value
            End Set
        End Property

        Public Property HasVisibleFilterSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue
            Get
                Return _HasVisibleFilterSpawnCallValue
            End Get
            Set(value As Boolean)
                _HasVisibleFilterSpawnCallValue = value
            End Set
        End Property

        Public Property ClientID As System.Nullable(Of Integer)
            Get
                Return _ClientID
            End Get
            Set(value As System.Nullable(Of Integer))
                _ClientID = value
                ' Assigning Nothing stores the empty ID but leaves HasSpawnCallValue unchanged, so
                ' a flag set by an earlier value stays True.
                If value.HasValue Then
                    Me.HasSpawnCallValue = True
                End If
            End Set
        End Property

        Public Property ContactID As System.Nullable(Of Integer)
            Get
                Return _ContactID
            End Get
            Set(value As System.Nullable(Of Integer))
                _ContactID = value
                ' The same rule as ClientID applies: any assigned value flags the spawn call,
                ' whichever ID was set.
                If value.HasValue Then
                    Me.HasSpawnCallValue = True
                End If
            End Set
        End Property

    End Class
End Namespace
