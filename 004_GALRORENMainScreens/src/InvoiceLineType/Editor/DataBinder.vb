' Binds an invoice line type editor's fields to one record fetched through the data layer.
' RefreshControls drives the work: before initialisation it blanks every control and takes the ID
' from the spawn parameters, then LoadScreenData puts the record into the shared SCREENDATA cache,
' and each control is filled from that cached row. Event suppression is switched on for the whole
' refresh and switched off again on each exit path.
Option Explicit On
Option Infer On

Imports RalnoRo

Imports GALROREN.Common
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Helpers.ScreenStateManagement

Namespace InvoiceLineType.Editor

  Public Class DataBinder

    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Set to False at the end of every completed refresh; nothing in this class sets it to True.
    ''' </summary>
    Public Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)
      _cfg = configuration
      IsDirty = False
    End Sub

#Region "Data Loading"

    ''' <summary>
    ''' With no ID the cache is cleared, which is why every later read is guarded by HasValue. A
    ''' failed fetch throws with (False, False) and a result that is not exactly one row throws with
    ''' (True, False), so the cache holds only a successful single-row result.
    ''' </summary>
    Private Sub LoadScreenData()
      With _cfg.Fields
        If .InvoiceLineTypeID.HasValue Then
          Dim item = DataLayer.InvoiceLineType.Get(.InvoiceLineTypeID)
          If Not item.Success Then
            Throw New ScreenDataException(item, False, False)
          End If
          If Not item.IsSingleRow Then
            Throw New ScreenDataException(item, True, False)
          End If
          SCREENDATA.CacheItem = item
        Else
          SCREENDATA.CacheItem = Nothing
        End If
      End With
    End Sub

#End Region

#Region "Data Binding"

    Public Sub RefreshControls()
      With _cfg.Fields
        SETTINGS.IsSuppressEvents = True
        ' Blanking only happens before initialisation; afterwards the ID already on Fields is
        ' kept, so later refreshes reload the same record.
        If Not _cfg.IsInitialised Then
          .InvoiceLineTypeID = Nothing

          .InternalDescTextBox.Value = Nothing


          .InvoiceLineFormatNameTextBox.Value = Nothing


          .InvoiceLineTypeNameTextBox.Value = Nothing


          .InvoicePriceBasisNameTextBox.Value = Nothing


          .InvoiceTypeNameTextBox.Value = Nothing


          .IsAllowNegativePriceCheckBox.IsChecked = False


          .IsInvoiceToManufacturerClientCheckBox.IsChecked = False


          .IsPriceByAssetTypeCheckBox.IsChecked = False


          .NominalCodeTextBox.Value = Nothing


          .PriceDescTextBox.Value = Nothing


          .InvoiceLineTypeID = _cfg.SpawnParameters.InvoiceLineTypeID
        End If
        LoadScreenData()
        ' Suppression is released before leaving so it is not left on, but IsDirty is not reset on
        ' this path.
        If _cfg.IsAbortAndClose Then
          SETTINGS.IsSuppressEvents = False
          Exit Sub
        End If

        ' Each field is read only when an ID exists, because the cache is Nothing otherwise; every
        ' read passes True as the second argument.
        If .InvoiceLineTypeID.HasValue Then .InternalDescTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.InvoiceLineType.Fields.INTERNALDESC, True)
        If .InvoiceLineTypeID.HasValue Then .InvoiceLineFormatNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.InvoiceLineType.Fields.INVOICELINEFORMATNAME, True)
        If .InvoiceLineTypeID.HasValue Then .InvoiceLineTypeNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.InvoiceLineType.Fields.INVOICELINETYPENAME, True)
        If .InvoiceLineTypeID.HasValue Then .InvoicePriceBasisNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.InvoiceLineType.Fields.INVOICEPRICEBASISNAME, True)
        If .InvoiceLineTypeID.HasValue Then .InvoiceTypeNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.InvoiceLineType.Fields.INVOICETYPENAME, True)
        If .InvoiceLineTypeID.HasValue Then .IsAllowNegativePriceCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.InvoiceLineType.Fields.ISALLOWNEGATIVEPRICE, True)
        ' For a new record before initialisation these checkboxes get False again, repeating the
        ' earlier blanking.
        If .InvoiceLineTypeID Is Nothing AndAlso _cfg.IsInitialised = False Then .IsAllowNegativePriceCheckBox.IsChecked = False
        If .InvoiceLineTypeID.HasValue Then .IsInvoiceToManufacturerClientCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.InvoiceLineType.Fields.ISINVOICETOMANUFACTURERCLIENT, True)
        If .InvoiceLineTypeID Is Nothing AndAlso _cfg.IsInitialised = False Then .IsInvoiceToManufacturerClientCheckBox.IsChecked = False
        If .InvoiceLineTypeID.HasValue Then .IsPriceByAssetTypeCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.InvoiceLineType.Fields.ISPRICEBYASSETTYPE, True)
        If .InvoiceLineTypeID Is Nothing AndAlso _cfg.IsInitialised = False Then .IsPriceByAssetTypeCheckBox.IsChecked = False
        If .InvoiceLineTypeID.HasValue Then .NominalCodeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.InvoiceLineType.Fields.NOMINALCODE, True)
        If .InvoiceLineTypeID.HasValue Then .PriceDescTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.InvoiceLineType.Fields.PRICEDESC, True)
        ' Suppression ends and IsDirty is cleared only after every control is set, so the refresh
        ' finishes with the screen counted as unchanged.
        SETTINGS.IsSuppressEvents = False
        IsDirty = False
      End With
    End Sub

    ''' <summary>
    ''' Empty, so calling it changes nothing.
    ''' </summary>
    Public Sub SetControlInitialValues()

    End Sub

#End Region

  End Class

End Namespace
