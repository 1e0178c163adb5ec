Imports GALROREN.Common.Enums

Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.DataContracts

Imports System.Data.SqlClient

Partial Public Class AppDBService


#Region " SalesOrderLine_ByDispatchLoadID "

    ''' <summary>
    ''' Lets a caller check whether the handler exists without creating it, because reading
    ''' SalesOrderLine_ByDispatchLoadID itself builds one. A True result means the backing field
    ''' holds a handler, since the flag is only set after construction has succeeded.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ByDispatchLoadID_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_ByDispatchLoadID_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Built on the first read and kept for the life of this service object, so every later
    ''' read returns the same instance.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ByDispatchLoadID As SalesOrderLine_ByDispatchLoadID.API
        Get
            If _salesOrderLine_ByDispatchLoadID Is Nothing Then
                ' The credentials are read from DBConnection.AppDbCredentials only at this
                ' moment, so a later change there does not reach a handler that already
                ' exists. If the constructor throws, the field stays Nothing and the flag
                ' stays False, and the next read tries again.
                _salesOrderLine_ByDispatchLoadID = New SalesOrderLine_ByDispatchLoadID.API(DBConnection.AppDbCredentials)
            End If
            ' This sits after the Nothing check so that every successful read sets it, not
            ' only the read that built the handler. Moved above the construction, it would
            ' report True even when the constructor threw.
            _salesOrderLine_ByDispatchLoadID_IsInstantiated = True
            Return _salesOrderLine_ByDispatchLoadID
        End Get
    End Property

#End Region


#Region " SalesOrderLine_ByDispatchOrderID "

    ''' <summary>
    ''' Reading this does not create the handler. Reading SalesOrderLine_ByDispatchOrderID does.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ByDispatchOrderID_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_ByDispatchOrderID_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Created on first read with the credentials current at that moment, then reused on every
    ''' later read.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ByDispatchOrderID As SalesOrderLine_ByDispatchOrderID.API
        Get
            If _salesOrderLine_ByDispatchOrderID Is Nothing Then
                _salesOrderLine_ByDispatchOrderID = New SalesOrderLine_ByDispatchOrderID.API(DBConnection.AppDbCredentials)
            End If
            ' Reached only after a handler exists, so True always comes with a non-Nothing
            ' field.
            _salesOrderLine_ByDispatchOrderID_IsInstantiated = True
            Return _salesOrderLine_ByDispatchOrderID
        End Get
    End Property

#End Region


#Region " SalesOrderLine_CalcSuggestedServiceContractID "

    ''' <summary>
    ''' Stays False until SalesOrderLine_CalcSuggestedServiceContractID is first read without
    ''' throwing.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_CalcSuggestedServiceContractID_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_CalcSuggestedServiceContractID_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' One instance per service object. A failed construction leaves the field Nothing, so the
    ''' next read retries.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_CalcSuggestedServiceContractID As SalesOrderLine_CalcSuggestedServiceContractID.API
        Get
            If _salesOrderLine_CalcSuggestedServiceContractID Is Nothing Then
                _salesOrderLine_CalcSuggestedServiceContractID = New SalesOrderLine_CalcSuggestedServiceContractID.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_CalcSuggestedServiceContractID_IsInstantiated = True
            Return _salesOrderLine_CalcSuggestedServiceContractID
        End Get
    End Property

#End Region


#Region " SalesOrderLine_CalcTotals "

    ''' <summary>
    ''' Use this rather than the handler property when checking existence, because the handler
    ''' property builds on read.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_CalcTotals_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_CalcTotals_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Credentials are taken once, when the first read constructs the handler. Later reads
    ''' reuse it unchanged.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_CalcTotals As SalesOrderLine_CalcTotals.API
        Get
            If _salesOrderLine_CalcTotals Is Nothing Then
                _salesOrderLine_CalcTotals = New SalesOrderLine_CalcTotals.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_CalcTotals_IsInstantiated = True
            Return _salesOrderLine_CalcTotals
        End Get
    End Property

#End Region


#Region " SalesOrderLine_CheckedInList "

    ''' <summary>
    ''' False until the first successful read of SalesOrderLine_CheckedInList, and never reset
    ''' here.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_CheckedInList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_CheckedInList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Builds the handler on first read and returns the cached instance after that.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_CheckedInList As SalesOrderLine_CheckedInList.API
        Get
            If _salesOrderLine_CheckedInList Is Nothing Then
                _salesOrderLine_CheckedInList = New SalesOrderLine_CheckedInList.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_CheckedInList_IsInstantiated = True
            Return _salesOrderLine_CheckedInList
        End Get
    End Property

#End Region


#Region " SalesOrderLine_CheckedInRefresh "

    ''' <summary>
    ''' Checking this never constructs the refresh handler.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_CheckedInRefresh_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_CheckedInRefresh_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Credentials are captured only at construction, and later reads return the same handler.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_CheckedInRefresh As SalesOrderLine_CheckedInRefresh.API
        Get
            If _salesOrderLine_CheckedInRefresh Is Nothing Then
                _salesOrderLine_CheckedInRefresh = New SalesOrderLine_CheckedInRefresh.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_CheckedInRefresh_IsInstantiated = True
            Return _salesOrderLine_CheckedInRefresh
        End Get
    End Property

#End Region


#Region " SalesOrderLine_CheckedInWebList "

    ''' <summary>
    ''' Becomes True on the first read of SalesOrderLine_CheckedInWebList that does not throw.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_CheckedInWebList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_CheckedInWebList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Created once per service object, with a retry on the next read if the constructor
    ''' failed.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_CheckedInWebList As SalesOrderLine_CheckedInWebList.API
        Get
            If _salesOrderLine_CheckedInWebList Is Nothing Then
                _salesOrderLine_CheckedInWebList = New SalesOrderLine_CheckedInWebList.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_CheckedInWebList_IsInstantiated = True
            Return _salesOrderLine_CheckedInWebList
        End Get
    End Property

#End Region


#Region " SalesOrderLine_CheckIn "

    ''' <summary>
    ''' Reports existence without the side effect of building the handler.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_CheckIn_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_CheckIn_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Built on the first read from the current DBConnection.AppDbCredentials and cached after
    ''' that.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_CheckIn As SalesOrderLine_CheckIn.API
        Get
            If _salesOrderLine_CheckIn Is Nothing Then
                _salesOrderLine_CheckIn = New SalesOrderLine_CheckIn.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_CheckIn_IsInstantiated = True
            Return _salesOrderLine_CheckIn
        End Get
    End Property

#End Region


#Region " SalesOrderLine_CheckInChangeList "

    ''' <summary>
    ''' Stays False until the handler below has been read successfully.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_CheckInChangeList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_CheckInChangeList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Lazily built and then shared by every caller of this service object.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_CheckInChangeList As SalesOrderLine_CheckInChangeList.API
        Get
            If _salesOrderLine_CheckInChangeList Is Nothing Then
                _salesOrderLine_CheckInChangeList = New SalesOrderLine_CheckInChangeList.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_CheckInChangeList_IsInstantiated = True
            Return _salesOrderLine_CheckInChangeList
        End Get
    End Property

#End Region


#Region " SalesOrderLine_CheckInEditor "

    ''' <summary>
    ''' Safe to query before first use, because reading it does not create the editor handler.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_CheckInEditor_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_CheckInEditor_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' The first read constructs the handler, and every later read returns that same instance.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_CheckInEditor As SalesOrderLine_CheckInEditor.API
        Get
            If _salesOrderLine_CheckInEditor Is Nothing Then
                _salesOrderLine_CheckInEditor = New SalesOrderLine_CheckInEditor.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_CheckInEditor_IsInstantiated = True
            Return _salesOrderLine_CheckInEditor
        End Get
    End Property

#End Region


#Region " SalesOrderLine_CheckInPhoto "

    ''' <summary>
    ''' True only once SalesOrderLine_CheckInPhoto has been read and the construction succeeded.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_CheckInPhoto_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_CheckInPhoto_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Credentials are fixed at first construction. A change to DBConnection.AppDbCredentials
    ''' afterwards does not affect this instance.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_CheckInPhoto As SalesOrderLine_CheckInPhoto.API
        Get
            If _salesOrderLine_CheckInPhoto Is Nothing Then
                _salesOrderLine_CheckInPhoto = New SalesOrderLine_CheckInPhoto.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_CheckInPhoto_IsInstantiated = True
            Return _salesOrderLine_CheckInPhoto
        End Get
    End Property

#End Region


#Region " SalesOrderLine_ClearConveyor "

    ''' <summary>
    ''' Querying this does not build the handler.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ClearConveyor_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_ClearConveyor_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Constructed on first read and reused after that. A constructor exception leaves nothing
    ''' cached.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ClearConveyor As SalesOrderLine_ClearConveyor.API
        Get
            If _salesOrderLine_ClearConveyor Is Nothing Then
                _salesOrderLine_ClearConveyor = New SalesOrderLine_ClearConveyor.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_ClearConveyor_IsInstantiated = True
            Return _salesOrderLine_ClearConveyor
        End Get
    End Property

#End Region


#Region " SalesOrderLine_ClearLastForeignAssetDecisionByUID "

    ''' <summary>
    ''' False until the first successful read of the handler below.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ClearLastForeignAssetDecisionByUID_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_ClearLastForeignAssetDecisionByUID_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' One cached handler per service object, created from the credentials current at the first
    ''' read.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ClearLastForeignAssetDecisionByUID As SalesOrderLine_ClearLastForeignAssetDecisionByUID.API
        Get
            If _salesOrderLine_ClearLastForeignAssetDecisionByUID Is Nothing Then
                _salesOrderLine_ClearLastForeignAssetDecisionByUID = New SalesOrderLine_ClearLastForeignAssetDecisionByUID.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_ClearLastForeignAssetDecisionByUID_IsInstantiated = True
            Return _salesOrderLine_ClearLastForeignAssetDecisionByUID
        End Get
    End Property

#End Region


#Region " SalesOrderLine_ClearLastRepatAssetDecisionByUID "

    ''' <summary>
    ''' Reading this leaves the handler uncreated.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ClearLastRepatAssetDecisionByUID_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_ClearLastRepatAssetDecisionByUID_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Lazily constructed, and the same instance is returned on each later read.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ClearLastRepatAssetDecisionByUID As SalesOrderLine_ClearLastRepatAssetDecisionByUID.API
        Get
            If _salesOrderLine_ClearLastRepatAssetDecisionByUID Is Nothing Then
                _salesOrderLine_ClearLastRepatAssetDecisionByUID = New SalesOrderLine_ClearLastRepatAssetDecisionByUID.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_ClearLastRepatAssetDecisionByUID_IsInstantiated = True
            Return _salesOrderLine_ClearLastRepatAssetDecisionByUID
        End Get
    End Property

#End Region


#Region " SalesOrderLine_Commit "

    ''' <summary>
    ''' Becomes True on the first successful read of SalesOrderLine_Commit and is not reset
    ''' here.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_Commit_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_Commit_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Built once from DBConnection.AppDbCredentials and cached. If the build fails, the next
    ''' read tries again.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_Commit As SalesOrderLine_Commit.API
        Get
            If _salesOrderLine_Commit Is Nothing Then
                _salesOrderLine_Commit = New SalesOrderLine_Commit.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_Commit_IsInstantiated = True
            Return _salesOrderLine_Commit
        End Get
    End Property

#End Region


#Region " SalesOrderLine_ConveyorList "

    ''' <summary>
    ''' Check this, not the handler property, to avoid creating the handler.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ConveyorList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_ConveyorList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' The first read creates the handler, and later reads return it.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ConveyorList As SalesOrderLine_ConveyorList.API
        Get
            If _salesOrderLine_ConveyorList Is Nothing Then
                _salesOrderLine_ConveyorList = New SalesOrderLine_ConveyorList.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_ConveyorList_IsInstantiated = True
            Return _salesOrderLine_ConveyorList
        End Get
    End Property

#End Region


#Region " SalesOrderLine_DeleteIncorrectCheckIn "

    ''' <summary>
    ''' Stays False until the handler below has been read without an exception.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_DeleteIncorrectCheckIn_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_DeleteIncorrectCheckIn_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Credentials are taken at first construction only, and the instance is reused after that.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_DeleteIncorrectCheckIn As SalesOrderLine_DeleteIncorrectCheckIn.API
        Get
            If _salesOrderLine_DeleteIncorrectCheckIn Is Nothing Then
                _salesOrderLine_DeleteIncorrectCheckIn = New SalesOrderLine_DeleteIncorrectCheckIn.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_DeleteIncorrectCheckIn_IsInstantiated = True
            Return _salesOrderLine_DeleteIncorrectCheckIn
        End Get
    End Property

#End Region


#Region " SalesOrderLine_Destroy "

    ''' <summary>
    ''' Reports existence with no side effect.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_Destroy_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_Destroy_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Created on first read and cached for this service object.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_Destroy As SalesOrderLine_Destroy.API
        Get
            If _salesOrderLine_Destroy Is Nothing Then
                _salesOrderLine_Destroy = New SalesOrderLine_Destroy.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_Destroy_IsInstantiated = True
            Return _salesOrderLine_Destroy
        End Get
    End Property

#End Region


#Region " SalesOrderLine_DestroyAll "

    ''' <summary>
    ''' True once SalesOrderLine_DestroyAll has been read successfully, and never reset here.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_DestroyAll_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_DestroyAll_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' One instance per service object, built lazily from the credentials current at that
    ''' moment.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_DestroyAll As SalesOrderLine_DestroyAll.API
        Get
            If _salesOrderLine_DestroyAll Is Nothing Then
                _salesOrderLine_DestroyAll = New SalesOrderLine_DestroyAll.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_DestroyAll_IsInstantiated = True
            Return _salesOrderLine_DestroyAll
        End Get
    End Property

#End Region


#Region " SalesOrderLine_Destroyed_ReportList "

    ''' <summary>
    ''' Reading this does not construct the report handler.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_Destroyed_ReportList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_Destroyed_ReportList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Constructed on the first read and returned unchanged on later reads.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_Destroyed_ReportList As SalesOrderLine_Destroyed_ReportList.API
        Get
            If _salesOrderLine_Destroyed_ReportList Is Nothing Then
                _salesOrderLine_Destroyed_ReportList = New SalesOrderLine_Destroyed_ReportList.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_Destroyed_ReportList_IsInstantiated = True
            Return _salesOrderLine_Destroyed_ReportList
        End Get
    End Property

#End Region


#Region " SalesOrderLine_DestructionApprovalList "

    ''' <summary>
    ''' False until the first successful read of the handler below.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_DestructionApprovalList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_DestructionApprovalList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Lazily built, and a failed construction is retried on the next read.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_DestructionApprovalList As SalesOrderLine_DestructionApprovalList.API
        Get
            If _salesOrderLine_DestructionApprovalList Is Nothing Then
                _salesOrderLine_DestructionApprovalList = New SalesOrderLine_DestructionApprovalList.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_DestructionApprovalList_IsInstantiated = True
            Return _salesOrderLine_DestructionApprovalList
        End Get
    End Property

#End Region


#Region " SalesOrderLine_DestructionApproved_ReportList "

    ''' <summary>
    ''' Lets callers test for the handler without building it.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_DestructionApproved_ReportList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_DestructionApproved_ReportList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Built from the credentials current at first read and cached after that.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_DestructionApproved_ReportList As SalesOrderLine_DestructionApproved_ReportList.API
        Get
            If _salesOrderLine_DestructionApproved_ReportList Is Nothing Then
                _salesOrderLine_DestructionApproved_ReportList = New SalesOrderLine_DestructionApproved_ReportList.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_DestructionApproved_ReportList_IsInstantiated = True
            Return _salesOrderLine_DestructionApproved_ReportList
        End Get
    End Property

#End Region


#Region " SalesOrderLine_DestructionList "

    ''' <summary>
    ''' Becomes True after the first read of SalesOrderLine_DestructionList that does not throw.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_DestructionList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_DestructionList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' First read constructs the handler, and later reads reuse it.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_DestructionList As SalesOrderLine_DestructionList.API
        Get
            If _salesOrderLine_DestructionList Is Nothing Then
                _salesOrderLine_DestructionList = New SalesOrderLine_DestructionList.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_DestructionList_IsInstantiated = True
            Return _salesOrderLine_DestructionList
        End Get
    End Property

#End Region


#Region " SalesOrderLine_DispatchApprovalList "

    ''' <summary>
    ''' Querying this never creates the handler.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_DispatchApprovalList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_DispatchApprovalList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Cached per service object after the first successful construction.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_DispatchApprovalList As SalesOrderLine_DispatchApprovalList.API
        Get
            If _salesOrderLine_DispatchApprovalList Is Nothing Then
                _salesOrderLine_DispatchApprovalList = New SalesOrderLine_DispatchApprovalList.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_DispatchApprovalList_IsInstantiated = True
            Return _salesOrderLine_DispatchApprovalList
        End Get
    End Property

#End Region


#Region " SalesOrderLine_DispatchApproved_ReportList "

    ''' <summary>
    ''' Stays False until the report handler below is read successfully.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_DispatchApproved_ReportList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_DispatchApproved_ReportList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Credentials are captured once, when this handler is first built.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_DispatchApproved_ReportList As SalesOrderLine_DispatchApproved_ReportList.API
        Get
            If _salesOrderLine_DispatchApproved_ReportList Is Nothing Then
                _salesOrderLine_DispatchApproved_ReportList = New SalesOrderLine_DispatchApproved_ReportList.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_DispatchApproved_ReportList_IsInstantiated = True
            Return _salesOrderLine_DispatchApproved_ReportList
        End Get
    End Property

#End Region


#Region " SalesOrderLine_Dispatched_ReportList "

    ''' <summary>
    ''' Reading this has no side effect on the handler.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_Dispatched_ReportList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_Dispatched_ReportList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Lazily created, then the same instance is returned each time.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_Dispatched_ReportList As SalesOrderLine_Dispatched_ReportList.API
        Get
            If _salesOrderLine_Dispatched_ReportList Is Nothing Then
                _salesOrderLine_Dispatched_ReportList = New SalesOrderLine_Dispatched_ReportList.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_Dispatched_ReportList_IsInstantiated = True
            Return _salesOrderLine_Dispatched_ReportList
        End Get
    End Property

#End Region


#Region " SalesOrderLine_DispatchLayerStockLocationID "

    ''' <summary>
    ''' True only after SalesOrderLine_DispatchLayerStockLocationID has been read without an
    ''' exception.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_DispatchLayerStockLocationID_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_DispatchLayerStockLocationID_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Built on first read from DBConnection.AppDbCredentials and reused after that.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_DispatchLayerStockLocationID As SalesOrderLine_DispatchLayerStockLocationID.API
        Get
            If _salesOrderLine_DispatchLayerStockLocationID Is Nothing Then
                _salesOrderLine_DispatchLayerStockLocationID = New SalesOrderLine_DispatchLayerStockLocationID.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_DispatchLayerStockLocationID_IsInstantiated = True
            Return _salesOrderLine_DispatchLayerStockLocationID
        End Get
    End Property

#End Region


#Region " SalesOrderLine_DispatchPalletStockLocationID "

    ''' <summary>
    ''' Check existence here to avoid building the handler.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_DispatchPalletStockLocationID_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_DispatchPalletStockLocationID_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' One cached instance per service object. A failed constructor leaves the field Nothing,
    ''' so the next read retries.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_DispatchPalletStockLocationID As SalesOrderLine_DispatchPalletStockLocationID.API
        Get
            If _salesOrderLine_DispatchPalletStockLocationID Is Nothing Then
                _salesOrderLine_DispatchPalletStockLocationID = New SalesOrderLine_DispatchPalletStockLocationID.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_DispatchPalletStockLocationID_IsInstantiated = True
            Return _salesOrderLine_DispatchPalletStockLocationID
        End Get
    End Property

#End Region


#Region " SalesOrderLine_ExpectedAsset_ReportList "

    ''' <summary>
    ''' False until the first successful read of the handler below, and not reset here.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ExpectedAsset_ReportList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_ExpectedAsset_ReportList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Constructed lazily on first read and reused on every later read.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ExpectedAsset_ReportList As SalesOrderLine_ExpectedAsset_ReportList.API
        Get
            If _salesOrderLine_ExpectedAsset_ReportList Is Nothing Then
                _salesOrderLine_ExpectedAsset_ReportList = New SalesOrderLine_ExpectedAsset_ReportList.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_ExpectedAsset_ReportList_IsInstantiated = True
            Return _salesOrderLine_ExpectedAsset_ReportList
        End Get
    End Property

#End Region


#Region " SalesOrderLine_FailedInWarranty_ReportList "

    ''' <summary>
    ''' Reading this does not construct the handler.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_FailedInWarranty_ReportList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_FailedInWarranty_ReportList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Credentials are fixed when the first read builds the handler.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_FailedInWarranty_ReportList As SalesOrderLine_FailedInWarranty_ReportList.API
        Get
            If _salesOrderLine_FailedInWarranty_ReportList Is Nothing Then
                _salesOrderLine_FailedInWarranty_ReportList = New SalesOrderLine_FailedInWarranty_ReportList.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_FailedInWarranty_ReportList_IsInstantiated = True
            Return _salesOrderLine_FailedInWarranty_ReportList
        End Get
    End Property

#End Region


#Region " SalesOrderLine_FailedNonWarranty_ReportList "

    ''' <summary>
    ''' Becomes True on the first read of the handler below that does not throw.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_FailedNonWarranty_ReportList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_FailedNonWarranty_ReportList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Built once and cached for this service object.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_FailedNonWarranty_ReportList As SalesOrderLine_FailedNonWarranty_ReportList.API
        Get
            If _salesOrderLine_FailedNonWarranty_ReportList Is Nothing Then
                _salesOrderLine_FailedNonWarranty_ReportList = New SalesOrderLine_FailedNonWarranty_ReportList.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_FailedNonWarranty_ReportList_IsInstantiated = True
            Return _salesOrderLine_FailedNonWarranty_ReportList
        End Get
    End Property

#End Region


#Region " SalesOrderLine_FailedOutWarranty_ReportList "

    ''' <summary>
    ''' Reports existence without the side effect of building the handler.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_FailedOutWarranty_ReportList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_FailedOutWarranty_ReportList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' The first read creates the handler, and subsequent reads return that same instance.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_FailedOutWarranty_ReportList As SalesOrderLine_FailedOutWarranty_ReportList.API
        Get
            If _salesOrderLine_FailedOutWarranty_ReportList Is Nothing Then
                _salesOrderLine_FailedOutWarranty_ReportList = New SalesOrderLine_FailedOutWarranty_ReportList.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_FailedOutWarranty_ReportList_IsInstantiated = True
            Return _salesOrderLine_FailedOutWarranty_ReportList
        End Get
    End Property

#End Region


#Region " SalesOrderLine_FailedUnknownWarranty_ReportList "

    ''' <summary>
    ''' Stays False until SalesOrderLine_FailedUnknownWarranty_ReportList is first read
    ''' successfully.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_FailedUnknownWarranty_ReportList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_FailedUnknownWarranty_ReportList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Lazily built from the credentials current at first read, then cached.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_FailedUnknownWarranty_ReportList As SalesOrderLine_FailedUnknownWarranty_ReportList.API
        Get
            If _salesOrderLine_FailedUnknownWarranty_ReportList Is Nothing Then
                _salesOrderLine_FailedUnknownWarranty_ReportList = New SalesOrderLine_FailedUnknownWarranty_ReportList.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_FailedUnknownWarranty_ReportList_IsInstantiated = True
            Return _salesOrderLine_FailedUnknownWarranty_ReportList
        End Get
    End Property

#End Region


#Region " SalesOrderLine_ForeignAssetActionText "

    ''' <summary>
    ''' Querying this does not create the handler.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ForeignAssetActionText_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_ForeignAssetActionText_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Created on first read and reused after that. A failure leaves nothing cached.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ForeignAssetActionText As SalesOrderLine_ForeignAssetActionText.API
        Get
            If _salesOrderLine_ForeignAssetActionText Is Nothing Then
                _salesOrderLine_ForeignAssetActionText = New SalesOrderLine_ForeignAssetActionText.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_ForeignAssetActionText_IsInstantiated = True
            Return _salesOrderLine_ForeignAssetActionText
        End Get
    End Property

#End Region


#Region " SalesOrderLine_ForeignAssetConfirmedList "

    ''' <summary>
    ''' False until the handler below has been read without an exception.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ForeignAssetConfirmedList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_ForeignAssetConfirmedList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' One instance per service object, built on first read.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ForeignAssetConfirmedList As SalesOrderLine_ForeignAssetConfirmedList.API
        Get
            If _salesOrderLine_ForeignAssetConfirmedList Is Nothing Then
                _salesOrderLine_ForeignAssetConfirmedList = New SalesOrderLine_ForeignAssetConfirmedList.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_ForeignAssetConfirmedList_IsInstantiated = True
            Return _salesOrderLine_ForeignAssetConfirmedList
        End Get
    End Property

#End Region


#Region " SalesOrderLine_ForeignAssetConfirmedSummaryList "

    ''' <summary>
    ''' Checking this never builds the summary handler.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ForeignAssetConfirmedSummaryList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_ForeignAssetConfirmedSummaryList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Credentials are captured only at first construction, and later reads reuse the handler.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ForeignAssetConfirmedSummaryList As SalesOrderLine_ForeignAssetConfirmedSummaryList.API
        Get
            If _salesOrderLine_ForeignAssetConfirmedSummaryList Is Nothing Then
                _salesOrderLine_ForeignAssetConfirmedSummaryList = New SalesOrderLine_ForeignAssetConfirmedSummaryList.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_ForeignAssetConfirmedSummaryList_IsInstantiated = True
            Return _salesOrderLine_ForeignAssetConfirmedSummaryList
        End Get
    End Property

#End Region


#Region " SalesOrderLine_ForeignAssetConsignmentClientEmailSent "

    ''' <summary>
    ''' True once the handler below has been read successfully, and never reset here.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ForeignAssetConsignmentClientEmailSent_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_ForeignAssetConsignmentClientEmailSent_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Lazily constructed and then shared by every caller of this service object.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ForeignAssetConsignmentClientEmailSent As SalesOrderLine_ForeignAssetConsignmentClientEmailSent.API
        Get
            If _salesOrderLine_ForeignAssetConsignmentClientEmailSent Is Nothing Then
                _salesOrderLine_ForeignAssetConsignmentClientEmailSent = New SalesOrderLine_ForeignAssetConsignmentClientEmailSent.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_ForeignAssetConsignmentClientEmailSent_IsInstantiated = True
            Return _salesOrderLine_ForeignAssetConsignmentClientEmailSent
        End Get
    End Property

#End Region


#Region " SalesOrderLine_ForeignAssetDecision "

    ''' <summary>
    ''' Reading this leaves the handler uncreated.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ForeignAssetDecision_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_ForeignAssetDecision_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Built on the first read from DBConnection.AppDbCredentials and returned unchanged after
    ''' that.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ForeignAssetDecision As SalesOrderLine_ForeignAssetDecision.API
        Get
            If _salesOrderLine_ForeignAssetDecision Is Nothing Then
                _salesOrderLine_ForeignAssetDecision = New SalesOrderLine_ForeignAssetDecision.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_ForeignAssetDecision_IsInstantiated = True
            Return _salesOrderLine_ForeignAssetDecision
        End Get
    End Property

#End Region


#Region " SalesOrderLine_ForeignAssetDecisionInProgressList "

    ''' <summary>
    ''' Stays False until the first successful read of the handler below.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ForeignAssetDecisionInProgressList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_ForeignAssetDecisionInProgressList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Constructed once per service object, with a retry on the next read if construction
    ''' threw.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ForeignAssetDecisionInProgressList As SalesOrderLine_ForeignAssetDecisionInProgressList.API
        Get
            If _salesOrderLine_ForeignAssetDecisionInProgressList Is Nothing Then
                _salesOrderLine_ForeignAssetDecisionInProgressList = New SalesOrderLine_ForeignAssetDecisionInProgressList.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_ForeignAssetDecisionInProgressList_IsInstantiated = True
            Return _salesOrderLine_ForeignAssetDecisionInProgressList
        End Get
    End Property

#End Region


#Region " SalesOrderLine_ForeignAssetDecisionReviewList "

    ''' <summary>
    ''' Reports existence with no side effect.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ForeignAssetDecisionReviewList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_ForeignAssetDecisionReviewList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' The first read builds the handler, and later reads return it.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ForeignAssetDecisionReviewList As SalesOrderLine_ForeignAssetDecisionReviewList.API
        Get
            If _salesOrderLine_ForeignAssetDecisionReviewList Is Nothing Then
                _salesOrderLine_ForeignAssetDecisionReviewList = New SalesOrderLine_ForeignAssetDecisionReviewList.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_ForeignAssetDecisionReviewList_IsInstantiated = True
            Return _salesOrderLine_ForeignAssetDecisionReviewList
        End Get
    End Property

#End Region


#Region " SalesOrderLine_ForeignAssetDispatchDestructionList "

    ''' <summary>
    ''' Becomes True after the first read of the handler below that does not throw.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ForeignAssetDispatchDestructionList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_ForeignAssetDispatchDestructionList_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Cached after first construction. Credentials changed later do not reach this instance.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ForeignAssetDispatchDestructionList As SalesOrderLine_ForeignAssetDispatchDestructionList.API
        Get
            If _salesOrderLine_ForeignAssetDispatchDestructionList Is Nothing Then
                _salesOrderLine_ForeignAssetDispatchDestructionList = New SalesOrderLine_ForeignAssetDispatchDestructionList.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_ForeignAssetDispatchDestructionList_IsInstantiated = True
            Return _salesOrderLine_ForeignAssetDispatchDestructionList
        End Get
    End Property

#End Region


#Region " SalesOrderLine_ForeignAssetOriginatorClientEmailSent "

    ''' <summary>
    ''' Querying this does not create the handler.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ForeignAssetOriginatorClientEmailSent_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_ForeignAssetOriginatorClientEmailSent_IsInstantiated
        End Get
    End Property

    ''' <summary>
    ''' Lazily built on first read and reused for the life of this service object.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ForeignAssetOriginatorClientEmailSent As SalesOrderLine_ForeignAssetOriginatorClientEmailSent.API
        Get
            If _salesOrderLine_ForeignAssetOriginatorClientEmailSent Is Nothing Then
                _salesOrderLine_ForeignAssetOriginatorClientEmailSent = New SalesOrderLine_ForeignAssetOriginatorClientEmailSent.API(DBConnection.AppDbCredentials)
            End If
            _salesOrderLine_ForeignAssetOriginatorClientEmailSent_IsInstantiated = True
            Return _salesOrderLine_ForeignAssetOriginatorClientEmailSent
        End Get
    End Property

#End Region


#Region " SalesOrderLine_ForeignAssetPendingList "

    ''' <summary>
    ''' Returns the backing flag, which starts False like every Boolean field.
    ''' </summary>
    Public ReadOnly Property SalesOrderLine_ForeignAssetPendingList_IsInstantiated As Boolean
        Get
            Return _salesOrderLine_ForeignAssetPendingList_IsInstantiated
        End Get
    End Property

#End Region


End Class
