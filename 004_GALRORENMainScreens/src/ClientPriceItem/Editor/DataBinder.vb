' Moves data between the cached client price item, the spawn parameters and the screen's fields,
' and checks input before a save. RefreshControls clears the fields on first load. It then fills
' each field from the cached item when ClientPriceItemID is set, or for a new record from the
' spawn parameters, the system date and name lookups by ID. SetControlInitialValues records the
' from date as loaded. Main_PreSave checks the increment inputs against their minimums.
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Framework.Interfaces
Imports GALROREN.Common.Settings
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports System.ComponentModel
Imports RalnoRo.WinForms.Helpers


Namespace ClientPriceItem.Editor

    Public Class DataBinder

        ''' <summary>
        ''' The owning configuration gives access to Fields, IsInitialised, IsAbortAndClose and
        ''' SpawnParameters.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#Region "Public Properties"

        Public Sub New(configuration As Configuration)
            IsDirty = False
            _cfg = configuration

            IsDirty = False
        End Sub
        Private _IsDirty As Boolean
        ''' <summary>
        ''' Configuration.Refresh reloads the controls when this is True; RefreshControls clears it
        ''' after a complete fill.
        ''' </summary>
        Public Property IsDirty As Boolean
            Get
                Return _IsDirty
            End Get
            Set(value As Boolean)
                _IsDirty = value
            End Set
        End Property

#End Region

#Region "Populate/Reload Screen Data"

        Private Sub LoadScreenData()
        End Sub

        ''' <summary>
        ''' Fill all the controls with data from the cache.
        ''' </summary>
        ''' <remarks>Uses the configuration BindSilo entries to bind</remarks>
        Public Sub RefreshControls()

            With _cfg.Fields

                ' Stays on until the fill ends, and is switched off on the abort path as well, so
                ' the change handlers wired by the Controller do not run while values are being
                ' set.
                WFSV.IsSuppressEvents = True

                ''No client price batch update record loaded for editing i.e. this is a new record), so set field values to default. 
                ''These should match the default values in the configuration
                If Not _cfg.IsInitialised Then
                    .AssetTypeID = Nothing
                    .ClientID = Nothing
                    .ClientPrice = Nothing
                    .ClientPriceItemID = Nothing
                    .InvoiceLineTypeID = Nothing
                    .CurrentPriceCount = Nothing
                    .FuturePriceWithDifferentFromDateCount = Nothing
                    .FuturePriceWithSameFromDateCount = Nothing
                    .NoFuturePriceCount = Nothing

                    .FromDateDatePicker.Value = Nothing
                    .IncrementAmountTextBox.Value = Nothing
                    .IncrementPercentTextBox.Value = Nothing
                    .AssetTypeNameTextBox.Value = Nothing
                    .ClientNameTextBox.Value = Nothing
                    .InvoiceLineTypeNameTextBox.Value = Nothing

                End If

                LoadScreenData()

                ' Stops early if loading marked the screen for abort, and turns events back on
                ' before returning.
                If _cfg.IsAbortAndClose Then
                    WFSV.IsSuppressEvents = False
                    Return
                End If

                ' Each field follows one pattern: when a ClientPriceItemID is set, the value is
                ' read from the cached item; when there is none, and only on first load, it comes
                ' from the spawn parameters. For example, a new record spawned with AssetTypeID 5
                ' gets AssetTypeID 5, and the asset type name is then looked up for 5.
                If .ClientPriceItemID IsNot Nothing Then .AssetTypeID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.ClientPriceItem.Fields.ASSETTYPEID, True)
                If .ClientPriceItemID Is Nothing AndAlso Not _cfg.IsInitialised Then
                    .AssetTypeID = _cfg.SpawnParameters.AssetTypeID
                End If

                If .ClientPriceItemID IsNot Nothing Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.ClientPriceItem.Fields.CLIENTID, True)
                If .ClientPriceItemID Is Nothing AndAlso Not _cfg.IsInitialised Then
                    .ClientID = _cfg.SpawnParameters.ClientID
                End If

                ' ClientPrice has no new-record default, so for a new record it keeps the Nothing
                ' set above.
                If .ClientPriceItemID IsNot Nothing Then .ClientPrice = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.ClientPriceItem.Fields.CLIENTPRICE, True)
                If .ClientPriceItemID IsNot Nothing Then .InvoiceLineTypeID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.ClientPriceItem.Fields.INVOICELINETYPEID, True)

                If .ClientPriceItemID Is Nothing AndAlso Not _cfg.IsInitialised Then
                    .InvoiceLineTypeID = _cfg.SpawnParameters.InvoiceLineTypeID
                End If

                If .ClientPriceItemID IsNot Nothing Then .FromDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(Silos.ClientPriceItem.Fields.FROMDATE, True)


                ' A new record's from date defaults to the application's system date.
                If .ClientPriceItemID Is Nothing AndAlso Not _cfg.IsInitialised Then
                    .FromDateDatePicker.Value = APSV.SysDate
                End If

                If .ClientPriceItemID IsNot Nothing Then .AssetTypeNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.ClientPriceItem.Fields.ASSETTYPENAME, True)
                ' The name lookups for a new record check only that the ID is set, so they also
                ' run on later refreshes using the IDs kept from the first load.
                If .ClientPriceItemID Is Nothing AndAlso .AssetTypeID IsNot Nothing Then
                    .AssetTypeNameTextBox.Value = APSV.DataLayer.AssetType.Get(.AssetTypeID).GetSingleValue(Of String)(Silos.AssetType.Fields.ASSETTYPENAME, True)
                End If
                If .ClientPriceItemID IsNot Nothing Then .ClientNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.ClientPriceItem.Fields.CLIENTNAME, True)
                If .ClientPriceItemID Is Nothing AndAlso .ClientID IsNot Nothing Then
                    .ClientNameTextBox.Value = APSV.DataLayer.Client.Get(.ClientID).GetSingleValue(Of String)(Silos.Client.Fields.CLIENTNAME, True)
                End If
                If .ClientPriceItemID IsNot Nothing Then .InvoiceLineTypeNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.ClientPriceItem.Fields.INVOICELINETYPENAME, True)
                If .ClientPriceItemID Is Nothing AndAlso .InvoiceLineTypeID IsNot Nothing Then
                    .InvoiceLineTypeNameTextBox.Value = APSV.DataLayer.InvoiceLineType.Get(.InvoiceLineTypeID).GetSingleValue(Of String)(Silos.InvoiceLineType.Fields.INVOICELINETYPENAME, True)
                End If
                WFSV.IsSuppressEvents = False

                ' Reached only after a complete fill; the abort return above leaves IsDirty
                ' unchanged.
                IsDirty = False

            End With

        End Sub

        Public Sub SetControlInitialValues()
            With _cfg.Fields
                ' Stores the current from date as the picker's initial value, so the loaded or
                ' defaulted date becomes its baseline.
                .FromDateDatePicker.InitialValue = .FromDateDatePicker.Value
            End With
        End Sub
#End Region

        ''' <summary>
        ''' Returns True only when no message was collected. An empty increment value passes. A
        ''' value below its control's MinValue adds a line, and all lines are shown together in one
        ''' message box. For example, an amount below its minimum with a valid percent gives one
        ''' line and returns False.
        ''' </summary>
        Public Function Main_PreSave() As Boolean
            ' Do the pre-save formatting and validation checks


            With _cfg.Fields

                Dim msgList As New List(Of String)

                If (.IncrementAmountTextBox.Value IsNot Nothing AndAlso .IncrementAmountTextBox.Value < .IncrementAmountTextBox.MinValue) Then msgList.Add(String.Format("* Increment Amount is less than the minimum value ({0})", .IncrementAmountTextBox.MinValue))
                If (.IncrementPercentTextBox.Value IsNot Nothing AndAlso .IncrementPercentTextBox.Value < .IncrementPercentTextBox.MinValue) Then msgList.Add(String.Format("* Increment Percent is less than the minimum value ({0})", .IncrementPercentTextBox.MinValue))

                If msgList.Count > 0 Then
                    MessageBoxHelper.ShowOK(String.Join(vbNewLine, msgList), False)
                End If

                Return msgList.Count = 0

            End With

        End Function

    End Class

End Namespace
