' Keeps the shared cache handles for one sales order line check-in editor and its lookup combo
' boxes, and carries the optional values passed in when that screen is opened. IsValid checks the
' handles against the data layer and their expiry times, and clears the first stale handle it
' finds, so callers should run it before reusing cached data and reload when it returns False.
' SpawnParameters stores optional launch values, and its setters turn on HasSpawnCallValue as soon
' as a meaningful value is assigned. The module's properties are shared, so every open editor
' reads and clears the same handles.
Option Explicit On
Option Infer Off
Option Strict On

Namespace SalesOrderLine_CheckIn.Editor

    ''' <summary>
    ''' Module members are shared across the whole process, so one set of cache handles serves every
    ''' instance of the editor, and clearing one here affects all of them.
    ''' </summary>
    Friend Module SCREENDATA

        ''' <summary>Gets or sets the cache item.</summary>
        Public Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem

        ''' <summary>Look up list of device types</summary>
        Public Property AssetTypeIDComboBox_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
        ''' <summary>Badge Owner, filtered by Client.ClientGroupCode=D</summary>
        Public Property BadgeClientIDComboBox_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
        ''' <summary>Y/N</summary>
        Public Property CleanAtCheckInYNAnswerIDComboBox_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
        ''' <summary>Label Owner, filtered by Client.ClientGroupCode=D</summary>
        Public Property LabelClientIDComboBox_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
        ''' <summary>Ordered by Manufacturer. If Manufacturer is null, then display Unknown.</summary>
        Public Property ManufacturerIDComboBox_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
        ''' <summary>
        ''' Checked by IsValid against the ManufactureYear data layer cache, the same way as the
        ''' other combo handles.
        ''' </summary>
        Public Property ManufactureYearComboBox_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
        ''' <summary>Y/N</summary>
        Public Property RepairAtCheckInYNAnswerIDComboBox_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
        ''' <summary>Y/N</summary>
        Public Property ReverseRepairYNAnswerIDComboBox_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
        ''' <summary>Y/N</summary>
        Public Property SIMRecoveredYNAnswerIDComboBox_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
        ''' <summary>Model Ordered by Manufacturer. If Manufacturer is null, then display Unknown.</summary>
        Public Property AssetModelIDComboBox_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem

        ''' <summary>
        ''' Returns True only when the main handle is present and every combo handle that is set
        ''' still exists and has not expired. It stops at the first failure, so later handles are
        ''' neither checked nor cleared in that call: if the badge and year handles are both
        ''' expired, the first call clears only the badge handle, and the year handle is cleared by
        ''' a later call.
        ''' </summary>
        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then
                Return False
            End If
            ' A handle is stale when its data layer entry is gone or when its expiry is at or
            ' before the local Date.Now. Compare returns 0 when the two times are equal, so an
            ' item whose expiry is exactly now already counts as expired.
            If (Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckInEditor.CacheExists(CacheItem.CacheItemID) = False) _
                OrElse Date.Compare(CacheItem.ExpiryDateTime, Date.Now) <= 0 Then
                ' Clearing the handle makes the next call fail at the Nothing check without asking
                ' the data layer again. The caller then has to rebuild the cache and assign a new
                ' CacheItem.
                CacheItem = Nothing
                Return False
            End If

            ' Combo handles are optional: a Nothing handle is skipped, so a lookup that has not
            ' been loaded yet does not make the screen invalid.
            If AssetTypeIDComboBox_CACHEITEM IsNot Nothing Then
                If (Common.Helpers.APSV.DataLayer.AssetType_SimpleList.CacheExists(AssetTypeIDComboBox_CACHEITEM.CacheItemID) = False) _
                    OrElse Date.Compare(AssetTypeIDComboBox_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
                    AssetTypeIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If
            If BadgeClientIDComboBox_CACHEITEM IsNot Nothing Then
                ' The badge and label handles are both checked against the Client_OwnerList cache,
                ' but each one uses its own CacheItemID and is cleared on its own.
                If (Common.Helpers.APSV.DataLayer.Client_OwnerList.CacheExists(BadgeClientIDComboBox_CACHEITEM.CacheItemID) = False) _
                    OrElse Date.Compare(BadgeClientIDComboBox_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
                    BadgeClientIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If
            If CleanAtCheckInYNAnswerIDComboBox_CACHEITEM IsNot Nothing Then
                ' All four Y/N handles are checked against the YNAnswer_YesNo cache, each by its
                ' own CacheItemID.
                If (Common.Helpers.APSV.DataLayer.YNAnswer_YesNo.CacheExists(CleanAtCheckInYNAnswerIDComboBox_CACHEITEM.CacheItemID) = False) _
                    OrElse Date.Compare(CleanAtCheckInYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
                    CleanAtCheckInYNAnswerIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If
            If LabelClientIDComboBox_CACHEITEM IsNot Nothing Then
                If (Common.Helpers.APSV.DataLayer.Client_OwnerList.CacheExists(LabelClientIDComboBox_CACHEITEM.CacheItemID) = False) _
                    OrElse Date.Compare(LabelClientIDComboBox_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
                    LabelClientIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If
            If ManufacturerIDComboBox_CACHEITEM IsNot Nothing Then
                If (Common.Helpers.APSV.DataLayer.Manufacturer_InclUnknown.CacheExists(ManufacturerIDComboBox_CACHEITEM.CacheItemID) = False) _
                    OrElse Date.Compare(ManufacturerIDComboBox_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
                    ManufacturerIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If
            If ManufactureYearComboBox_CACHEITEM IsNot Nothing Then
                If (Common.Helpers.APSV.DataLayer.ManufactureYear.CacheExists(ManufactureYearComboBox_CACHEITEM.CacheItemID) = False) _
                    OrElse Date.Compare(ManufactureYearComboBox_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
                    ManufactureYearComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If
            If RepairAtCheckInYNAnswerIDComboBox_CACHEITEM IsNot Nothing Then
                If (Common.Helpers.APSV.DataLayer.YNAnswer_YesNo.CacheExists(RepairAtCheckInYNAnswerIDComboBox_CACHEITEM.CacheItemID) = False) _
                    OrElse Date.Compare(RepairAtCheckInYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
                    RepairAtCheckInYNAnswerIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If
            If ReverseRepairYNAnswerIDComboBox_CACHEITEM IsNot Nothing Then
                If (Common.Helpers.APSV.DataLayer.YNAnswer_YesNo.CacheExists(ReverseRepairYNAnswerIDComboBox_CACHEITEM.CacheItemID) = False) _
                    OrElse Date.Compare(ReverseRepairYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
                    ReverseRepairYNAnswerIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If
            If SIMRecoveredYNAnswerIDComboBox_CACHEITEM IsNot Nothing Then
                If (Common.Helpers.APSV.DataLayer.YNAnswer_YesNo.CacheExists(SIMRecoveredYNAnswerIDComboBox_CACHEITEM.CacheItemID) = False) _
                    OrElse Date.Compare(SIMRecoveredYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
                    SIMRecoveredYNAnswerIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If
            If AssetModelIDComboBox_CACHEITEM IsNot Nothing Then
                If (Common.Helpers.APSV.DataLayer.AssetModel_InclUnknown.CacheExists(AssetModelIDComboBox_CACHEITEM.CacheItemID) = False) _
                    OrElse Date.Compare(AssetModelIDComboBox_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
                    AssetModelIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If

            ' Reached only when every check above has passed in this call.
            Return True
        End Function

    End Module

    #Region "3 Spawn Parameters"
    ''' <summary>
    ''' Holds the values a caller supplies when opening the editor. The flag tells the screen
    ''' whether any of them should be applied.
    ''' </summary>
    Public Class SpawnParameters
        Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

        #Region "Support"
        ''' <summary>
        ''' Only the property setters below raise this flag, and none of them resets it. Once it is
        ''' True, assigning Nothing or False afterwards leaves it True.
        ''' </summary>
        Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
        ''' <summary>
        ''' Nothing in this class sets it, so it stays False unless a caller assigns it directly.
        ''' </summary>
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue
        #End Region


        ''' <summary>
        ''' Field initialisers bypass the setters, so a new instance starts with HasSpawnCallValue
        ''' False even though the Boolean fields start as False rather than Nothing.
        ''' </summary>
        Private _DeliveryPalletStockLocationID As Integer? = Nothing
        Private _IsCloseOnSave As Boolean? = False
        Private _IsFromWorkReq As Boolean? = False
        Private _ReverseRepairParentAssetInstanceID As Integer? = Nothing
        Private _SalesOrderMode_IsDisposalCheckInAndDestroy As Boolean? = False
        Private _SalesOrderMode_IsGasRegulatorCheckIn As Boolean? = False
        Private _SalesOrderMode_IsNotCheckInPhotoReq As Boolean? = False
        Private _SalesOrderMode_IsTriageCheckInAndProcess As Boolean? = False


        ''' <summary>
        ''' For the integer IDs, any value, including 0 or a negative number, raises the flag; only
        ''' Nothing leaves it unchanged.
        ''' </summary>
        Public Property DeliveryPalletStockLocationID As System.Nullable(Of Integer)
            Get
                Return _DeliveryPalletStockLocationID
            End Get
            Set
                _DeliveryPalletStockLocationID = value
                If value.HasValue = True Then
                    HasSpawnCallValue = True
                End If
            End Set
        End Property
        ''' <summary>
        ''' For the Boolean options, only True raises the flag. IsCloseOnSave = False stores False
        ''' and leaves the flag alone, and IsCloseOnSave = True stores True and sets the flag.
        ''' </summary>
        Public Property IsCloseOnSave As System.Nullable(Of Boolean)
            Get
                Return _IsCloseOnSave
            End Get
            Set
                _IsCloseOnSave = value
                If value.HasValue = True Then
                    ' GetValueOrDefault is reached only after HasValue, so it returns the assigned
                    ' value and never the default.
                    If value.GetValueOrDefault() = True Then
                        HasSpawnCallValue = True
                    End If
                End If
            End Set
        End Property
        Public Property IsFromWorkReq As System.Nullable(Of Boolean)
            Get
                Return _IsFromWorkReq
            End Get
            Set
                _IsFromWorkReq = value
                If value.HasValue = True Then
                    If value.GetValueOrDefault() = True Then
                        HasSpawnCallValue = True
                    End If
                End If
            End Set
        End Property
        ''' <summary>
        ''' Same rule as DeliveryPalletStockLocationID: any assigned number raises the flag.
        ''' </summary>
        Public Property ReverseRepairParentAssetInstanceID As System.Nullable(Of Integer)
            Get
                Return _ReverseRepairParentAssetInstanceID
            End Get
            Set
                _ReverseRepairParentAssetInstanceID = value
                If value.HasValue = True Then
                    HasSpawnCallValue = True
                End If
            End Set
        End Property
        ''' <summary>
        ''' The SalesOrderMode options follow the Boolean rule: only an assigned True marks the
        ''' parameters as carrying a value.
        ''' </summary>
        Public Property SalesOrderMode_IsDisposalCheckInAndDestroy As System.Nullable(Of Boolean)
            Get
                Return _SalesOrderMode_IsDisposalCheckInAndDestroy
            End Get
            Set
                _SalesOrderMode_IsDisposalCheckInAndDestroy = value
                If value.HasValue = True Then
                    If value.GetValueOrDefault() = True Then
                        HasSpawnCallValue = True
                    End If
                End If
            End Set
        End Property
        Public Property SalesOrderMode_IsGasRegulatorCheckIn As System.Nullable(Of Boolean)
            Get
                Return _SalesOrderMode_IsGasRegulatorCheckIn
            End Get
            Set
                _SalesOrderMode_IsGasRegulatorCheckIn = value
                If value.HasValue = True Then
                    If value.GetValueOrDefault() = True Then
                        HasSpawnCallValue = True
                    End If
                End If
            End Set
        End Property
        Public Property SalesOrderMode_IsNotCheckInPhotoReq As System.Nullable(Of Boolean)
            Get
                Return _SalesOrderMode_IsNotCheckInPhotoReq
            End Get
            Set
                _SalesOrderMode_IsNotCheckInPhotoReq = value
                If value.HasValue = True Then
                    If value.GetValueOrDefault() = True Then
                        HasSpawnCallValue = True
                    End If
                End If
            End Set
        End Property
        Public Property SalesOrderMode_IsTriageCheckInAndProcess As System.Nullable(Of Boolean)
            Get
                Return _SalesOrderMode_IsTriageCheckInAndProcess
            End Get
            Set
                _SalesOrderMode_IsTriageCheckInAndProcess = value
                If value.HasValue = True Then
                    If value.GetValueOrDefault() = True Then
                        HasSpawnCallValue = True
                    End If
                End If
            End Set
        End Property


        ''' <summary>
        ''' Parameterless constructor; all values start at their field defaults, with no spawn value
        ''' flagged.
        ''' </summary>
        Public Sub New()
        End Sub

    End Class

    #End Region

End Namespace
