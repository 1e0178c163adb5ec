' Holds a fixed set of twenty-four Boolean flags that describe a service contract, such as add or
' edit mode, confirmation, and contract kind. All of the flags are set once through the
' constructor and can only be read afterwards. Because State is a structure, it is copied when
' passed or assigned, and since no flag can change, every copy stays equal to its source.
Imports GALROREN.Common

Namespace ServiceContract.Details
    ''' <summary>
    ''' The default value of the structure, from Nothing or a parameterless New, has every flag
    ''' False, so both halves of a pair such as IsDisposal and IsNotDisposal read False.
    ''' </summary>
    Public Structure State
        Public ReadOnly Property Add As Boolean
        Public ReadOnly Property Edit As Boolean
        Public ReadOnly Property HasNoModuleSerialNo As Boolean
        Public ReadOnly Property HasNoSalesOrderLine As Boolean
        Public ReadOnly Property HasNoServiceContractItem As Boolean
        Public ReadOnly Property HasNoServiceContractItemImport As Boolean
        Public ReadOnly Property HasNoSIM As Boolean
        Public ReadOnly Property HasServiceContractItemImport As Boolean
        Public ReadOnly Property HasServiceItem As Boolean
        Public ReadOnly Property IsAllAssetModel As Boolean
        Public ReadOnly Property IsConfirmed As Boolean
        Public ReadOnly Property IsDisposal As Boolean
        Public ReadOnly Property IsGasRegulator As Boolean
        Public ReadOnly Property IsNotActive As Boolean
        Public ReadOnly Property IsNotAssetTypeCheckInPhotoReq As Boolean
        ''' <summary>
        ''' Opposite pairs, and the combined IsNotDisposalAndIsNotTriageRefurbishment flag, are
        ''' stored exactly as passed rather than derived from one another, so the caller must supply
        ''' consistent values.
        ''' </summary>
        Public ReadOnly Property IsNotDisposal As Boolean
        Public ReadOnly Property IsNotDisposalAndIsNotTriageRefurbishment As Boolean
        Public ReadOnly Property IsNotQuarantine As Boolean
        Public ReadOnly Property IsNotRepatriation As Boolean
        Public ReadOnly Property IsNotTriageRefurbishment As Boolean
        Public ReadOnly Property IsQuarantine As Boolean
        Public ReadOnly Property IsStorage As Boolean
        Public ReadOnly Property IsTriageRefurbishment As Boolean
        Public ReadOnly Property ServiceContractItem_IsActiveFilter As Boolean

        ''' <summary>
        ''' All twenty-four arguments are Boolean and positional, so swapping two of them still
        ''' compiles. Named arguments at the call site guard against that.
        ''' </summary>
        Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean, ByVal HasNoModuleSerialNo As Boolean, ByVal HasNoSalesOrderLine As Boolean, ByVal HasNoServiceContractItem As Boolean, ByVal HasNoServiceContractItemImport As Boolean, ByVal HasNoSIM As Boolean, ByVal HasServiceContractItemImport As Boolean, ByVal HasServiceItem As Boolean, ByVal IsAllAssetModel As Boolean, ByVal IsConfirmed As Boolean, ByVal IsDisposal As Boolean, ByVal IsGasRegulator As Boolean, ByVal IsNotActive As Boolean, ByVal IsNotAssetTypeCheckInPhotoReq As Boolean, ByVal IsNotDisposal As Boolean, ByVal IsNotDisposalAndIsNotTriageRefurbishment As Boolean, ByVal IsNotQuarantine As Boolean, ByVal IsNotRepatriation As Boolean, ByVal IsNotTriageRefurbishment As Boolean, ByVal IsQuarantine As Boolean, ByVal IsStorage As Boolean, ByVal IsTriageRefurbishment As Boolean, ByVal ServiceContractItem_IsActiveFilter As Boolean)
            ' Each parameter has the same name as its property, and Visual Basic ignores case, so
            ' inside this constructor the plain name means the parameter. Writing to the
            ' underscore backing field is what sets the read-only property, whereas Add = Add
            ' would only assign the parameter to itself.
            _Add = Add
            _Edit = Edit
            _HasNoModuleSerialNo = HasNoModuleSerialNo
            _HasNoSalesOrderLine = HasNoSalesOrderLine
            _HasNoServiceContractItem = HasNoServiceContractItem
            _HasNoServiceContractItemImport = HasNoServiceContractItemImport
            _HasNoSIM = HasNoSIM
            _HasServiceContractItemImport = HasServiceContractItemImport
            _HasServiceItem = HasServiceItem
            _IsAllAssetModel = IsAllAssetModel
            _IsConfirmed = IsConfirmed
            _IsDisposal = IsDisposal
            _IsGasRegulator = IsGasRegulator
            _IsNotActive = IsNotActive
            _IsNotAssetTypeCheckInPhotoReq = IsNotAssetTypeCheckInPhotoReq
            _IsNotDisposal = IsNotDisposal
            _IsNotDisposalAndIsNotTriageRefurbishment = IsNotDisposalAndIsNotTriageRefurbishment
            _IsNotQuarantine = IsNotQuarantine
            _IsNotRepatriation = IsNotRepatriation
            _IsNotTriageRefurbishment = IsNotTriageRefurbishment
            _IsQuarantine = IsQuarantine
            _IsStorage = IsStorage
            _IsTriageRefurbishment = IsTriageRefurbishment
            _ServiceContractItem_IsActiveFilter = ServiceContractItem_IsActiveFilter
        End Sub 'New
    End Structure 'State
End Namespace 'GALROREN.Main.Screens.ServiceContract.Details
