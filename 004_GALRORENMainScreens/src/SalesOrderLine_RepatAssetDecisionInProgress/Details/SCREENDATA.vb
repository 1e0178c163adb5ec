' Keeps the screen's main cached record and three combo box lookup items as module-level state,
' shared by everything that reads the screen data. IsValid requires the main item and checks it
' against the Client_Simple cache, then checks each combo item only when one is set. Any item
' whose cache entry no longer exists, or whose expiry time is at or before now, is set to Nothing
' and makes the method return False immediately, so the items after it are not examined on that
' call.
Imports GALROREN.Common
Imports GALROREN.Common.Helpers.APSV
Imports RalnoRo.WinForms.Controls.Screens
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Interfaces

Namespace SalesOrderLine_RepatAssetDecisionInProgress.Details


    Friend Module SCREENDATA

        Public Property CacheItem As DAL.Framework.CacheItem
        Public Property ClientInvoiceGroupTypeIDComboBox_CACHEITEM As DAL.Framework.CacheItem
        Public Property ClientInvoiceGroupIDComboBox_CACHEITEM As DAL.Framework.CacheItem
        Public Property RepatAssetDecisionIDComboBox_CACHEITEM As DAL.Framework.CacheItem

        ''' <summary>
        ''' Unlike the filter panel check, permissions play no part here: a missing combo item is
        ''' accepted, while a missing main item always fails.
        ''' </summary>
        Public Function IsValid() As Boolean

            'Check if the global SCREENDATA object is valid
            If CacheItem Is Nothing Then
                Return False
            End If

            If Not DataLayer.Client_Simple.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                Return False
            End If


            'Check if the global ClientInvoiceGroupTypeIDComboBox_CACHEITEM object is valid
            If ClientInvoiceGroupTypeIDComboBox_CACHEITEM IsNot Nothing Then
                ' Once this clears the property, a second IsValid call skips this combo and can
                ' return True without the item being loaded again.
                If Not DataLayer.ClientInvoiceGroupType.CacheExists(ClientInvoiceGroupTypeIDComboBox_CACHEITEM.CacheItemID) Or ClientInvoiceGroupTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    ClientInvoiceGroupTypeIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If

            'Check if the global ClientInvoiceGroupIDComboBox_CACHEITEM object is valid
            If ClientInvoiceGroupIDComboBox_CACHEITEM IsNot Nothing Then
                If Not DataLayer.ClientInvoiceGroup.CacheExists(ClientInvoiceGroupIDComboBox_CACHEITEM.CacheItemID) Or ClientInvoiceGroupIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    ClientInvoiceGroupIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If

            'Check if the global RepatAssetDecisionIDComboBox_CACHEITEM object is valid
            If RepatAssetDecisionIDComboBox_CACHEITEM IsNot Nothing Then
                If Not DataLayer.RepatAssetDecision.CacheExists(RepatAssetDecisionIDComboBox_CACHEITEM.CacheItemID) Or RepatAssetDecisionIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    RepatAssetDecisionIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If


            Return True

        End Function

    End Module

End Namespace
