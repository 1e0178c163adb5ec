' Holds five flags describing the editor's current mode and data. They can be set only through the
' constructor and are read-only afterwards.
Namespace SalesOrderLine.Editor

    Public Structure State

        Public ReadOnly Property Add As Boolean
        Public ReadOnly Property Edit As Boolean
        Public ReadOnly Property HasAssetID As Boolean
        Public ReadOnly Property HasNoOriginalAssetTypeID As Boolean
        Public ReadOnly Property IsNotRepatriation As Boolean

        ''' <summary>
        ''' Copies each argument into the backing field of the property with the same name.
        ''' </summary>
        Public Sub New(ByVal Add As Boolean,
                       ByVal Edit As Boolean,
                       ByVal HasAssetID As Boolean,
                       ByVal HasNoOriginalAssetTypeID As Boolean,
                       ByVal IsNotRepatriation As Boolean)
            _Add = Add
            _Edit = Edit
            _HasAssetID = HasAssetID
            _HasNoOriginalAssetTypeID = HasNoOriginalAssetTypeID
            _IsNotRepatriation = IsNotRepatriation
        End Sub

    End Structure

End Namespace
