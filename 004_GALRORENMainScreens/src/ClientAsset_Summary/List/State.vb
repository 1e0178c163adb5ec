' Holds four read-only flags that describe the list screen's state, all set together when it is
' constructed.
Namespace ClientAsset_Summary.List
  Public Structure State
    Public ReadOnly Property HasClientAssetImport_TorviNo() As Boolean

    Public ReadOnly Property HasInvalidGrid() As Boolean

    Public ReadOnly Property HasNoClientAssetImport_TorviNo() As Boolean

    Public ReadOnly Property IsNotTorviNo() As Boolean

    ''' <summary>
    ''' Each argument is stored in the backing field of the property with the same name; the values
    ''' cannot change afterwards.
    ''' </summary>
    Sub New(HasClientAssetImport_TorviNo As Boolean, HasInvalidGrid As Boolean, HasNoClientAssetImport_TorviNo As Boolean, IsNotTorviNo As Boolean)
      _HasClientAssetImport_TorviNo = HasClientAssetImport_TorviNo
      _HasInvalidGrid = HasInvalidGrid
      _HasNoClientAssetImport_TorviNo = HasNoClientAssetImport_TorviNo
      _IsNotTorviNo = IsNotTorviNo
    End Sub
  End Structure

End Namespace
