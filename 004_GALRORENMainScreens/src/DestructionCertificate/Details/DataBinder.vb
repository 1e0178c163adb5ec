' Moves one destruction certificate record between the data layer and the screen's fields.
' RefreshControls runs with events suppressed; on a screen not yet initialised it blanks every
' field and takes the certificate id from the spawn parameters. LoadScreenData then fetches the
' record into SCREENDATA, and each field is filled from it when an id is present. Main_PreSave
' checks the weight against its minimum, and Main_Save sends the id and weight to the data layer,
' adopting the id it returns. IsDirty is cleared after each load and each successful save.
Imports GALROREN.Common
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Join
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.DAL.View
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Screens.DestructionCertificate
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers

Namespace DestructionCertificate.Details


Public Class DataBinder

#Region "Member Variables"

    Private ReadOnly _cfg As Configuration

#End Region

#Region "Properties"

    ''' <summary>
    ''' Configuration.Refresh reloads the controls while this is True.
    ''' </summary>
    Public Property IsDirty As Boolean = False

#End Region

#Region "Constructor"

    Public Sub New(configuration As Configuration)
        _cfg = configuration
        IsDirty = False
    End Sub

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' With an id, the record is fetched and must be a successful result holding exactly one row;
    ''' otherwise ScreenDataException is thrown, with the True flag marking the not-single-row case.
    ''' Without an id the cached record is cleared.
    ''' </summary>
    Private Sub LoadScreenData()
        With _cfg.Fields
            'PSEUDO CODE - SCREEN DATA LOADER
            If .DestructionCertificateID.HasValue Then
                Dim dRes As CacheItem = APSV.DataLayer _
                                           .DestructionCertificate _
                                           .Get(.DestructionCertificateID)

                If Not dRes.Success Then
                    Throw New ScreenDataException(dRes)
                End If

                If Not dRes.IsSingleRow Then
                    Throw New ScreenDataException(dRes, True)
                End If

                SCREENDATA.CacheItem = dRes
            Else
                SCREENDATA.CacheItem = Nothing
            End If
        End With
    End Sub

#End Region

#Region "Public Methods"

    Public Sub RefreshControls()
        With _cfg.Fields

            ' Events stay suppressed from here until every field is filled, and are released again
            ' on the abort exit.
            WFSV.IsSuppressEvents = True


            ' First load only: fields are blanked and the id comes from the spawn parameters.
            ' Later refreshes keep the current id, which Main_Save may have replaced with the
            ' saved record's id.
            If Not _cfg.IsInitialised Then

                ' PSEUDO UI NULLIFICATION
                .AssetFileRefID = Nothing
                .CertificateFileRefID = Nothing
                .DestructionCertificateID = Nothing
                ' CType(Nothing, Boolean) is False in VB, so both flags start False; an Integer?
                ' given Nothing is an empty nullable.
                .IsSigned = CType(Nothing, Boolean)
                .IsUnsigned = CType(Nothing, Boolean)
                .TrafficLightID = CType(Nothing, Integer?)
                .AssetQtyTextBox.Value = Nothing
                .AssetTypeNameTextBox.Value = Nothing
                .CertificateNoTextTextBox.Value = Nothing
                .ConsignmentClientNameTextBox.Value = Nothing
                .DestroyedDateTextBox.Value = Nothing
                .DestructionCertificateStatusNameTextBox.Value = Nothing
                .EWCCodeTextBox.Value = Nothing
                .SignedTextTextBox.Value = Nothing
                .WEEEContactNameTextBox.Value = Nothing
                .WEEEContactPositionTextBox.Value = Nothing
                .WeightTextBox.Value = Nothing

                ' PSEUDO UI NULLIFICATION - SPAWN VARIABLES

                .DestructionCertificateID = _cfg.SpawnParameters.DestructionCertificateID
            End If
            ' PSEUDO LOAD
            LoadScreenData()


            ' When the screen is marked to abort, events are released and nothing is filled from
            ' the cache.
            If _cfg.IsAbortAndClose Then
                WFSV.IsSuppressEvents = False
                Exit Sub
            End If

            ' PSEUDO UI ASSIGNMENT
            If .DestructionCertificateID.HasValue Then
                ' Every assignment below is guarded by the id. Without one, SCREENDATA.CacheItem
                ' is Nothing and no read is made, so the blanked values stay.
                .AssetFileRefID = SCREENDATA _
                   .CacheItem _
                   .GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.DestructionCertificate.Fields.ASSETFILEREFID,
                                                True)
            End If

            If .DestructionCertificateID.HasValue Then
                .CertificateFileRefID = SCREENDATA _
                   .CacheItem _
                   .GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.DestructionCertificate.Fields.CERTIFICATEFILEREFID,
                                                True)
            End If

            If .DestructionCertificateID.HasValue Then
                .IsSigned = SCREENDATA _
                   .CacheItem _
                   .GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.DestructionCertificate.Fields.ISSIGNED,
                                               True)
            End If


            If Not .DestructionCertificateID.HasValue AndAlso Not _cfg.IsInitialised Then
                .IsSigned = False
            End If


            If .DestructionCertificateID.HasValue Then
                .IsUnsigned = SCREENDATA _
                   .CacheItem _
                   .GetSingleValue(Of Boolean)(GALROREN.Common.DAL.Silos.DestructionCertificate.Fields.ISUNSIGNED,
                                               True)
            End If

            If .DestructionCertificateID.HasValue Then
                .TrafficLightID = SCREENDATA _
                   .CacheItem _
                   .GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.DestructionCertificate.Fields.TRAFFICLIGHTID,
                                                True)
            End If

            If .DestructionCertificateID.HasValue Then
                .AssetQtyTextBox.Value = SCREENDATA _
                   .CacheItem _
                   .GetSingleValue(Of Integer?)(GALROREN.Common.DAL.Silos.DestructionCertificate.Fields.ASSETQTY,
                                                True)
            End If

            If .DestructionCertificateID.HasValue Then
                .AssetTypeNameTextBox.Value = SCREENDATA _
                   .CacheItem _
                   .GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.DestructionCertificate.Fields.ASSETTYPENAME,
                                              True)
            End If

            If .DestructionCertificateID.HasValue Then
                .CertificateNoTextTextBox.Value = SCREENDATA _
                   .CacheItem _
                   .GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.DestructionCertificate.Fields.CERTIFICATENOTEXT,
                                              True)
            End If

            If .DestructionCertificateID.HasValue Then
                .ConsignmentClientNameTextBox.Value = SCREENDATA _
                   .CacheItem _
                   .GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.DestructionCertificate.Fields.CONSIGNMENTCLIENTNAME,
                                              True)
            End If

            If .DestructionCertificateID.HasValue Then
                .DestroyedDateTextBox.Value = SCREENDATA _
                   .CacheItem _
                   .GetSingleValue(Of Date?)(GALROREN.Common.DAL.Silos.DestructionCertificate.Fields.DESTROYEDDATE,
                                              True)
            End If

            If .DestructionCertificateID.HasValue Then
                .DestructionCertificateStatusNameTextBox.Value = SCREENDATA _
                   .CacheItem _
                   .GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.DestructionCertificate.Fields.DESTRUCTIONCERTIFICATESTATUSNAME,
                                              True)
            End If

            If .DestructionCertificateID.HasValue Then
                .EWCCodeTextBox.Value = SCREENDATA _
                   .CacheItem _
                   .GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.DestructionCertificate.Fields.EWCCODE,
                                              True)
            End If

            If .DestructionCertificateID.HasValue Then
                .SignedTextTextBox.Value = SCREENDATA _
                   .CacheItem _
                   .GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.DestructionCertificate.Fields.SIGNEDTEXT,
                                              True)
            End If

            If .DestructionCertificateID.HasValue Then
                .WEEEContactNameTextBox.Value = SCREENDATA _
                   .CacheItem _
                   .GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.DestructionCertificate.Fields.WEEECONTACTNAME,
                                              True)
            End If

            If .DestructionCertificateID.HasValue Then
                .WEEEContactPositionTextBox.Value = SCREENDATA _
                   .CacheItem _
                   .GetSingleValue(Of String)(GALROREN.Common.DAL.Silos.DestructionCertificate.Fields.WEEECONTACTPOSITION,
                                              True)
            End If

            If .DestructionCertificateID.HasValue Then
                .WeightTextBox.Value = SCREENDATA _
                   .CacheItem _
                   .GetSingleValue(Of Decimal?)(GALROREN.Common.DAL.Silos.DestructionCertificate.Fields.WEIGHT,
                                                True)
            End If

            WFSV.IsSuppressEvents = False

            ' Cleared last so the freshly loaded values count as unchanged.
            IsDirty = False

        End With
    End Sub

    Public Sub SetControlInitialValues()

    End Sub

    Public Function GetScreenSubTitle() As String
        With _cfg.Fields
            Return CStr(.CertificateNoTextTextBox.Value)
        End With

    End Function

    ''' <summary>
    ''' Returns True when nothing blocks the save. An empty weight passes. A weight below
    ''' WeightTextBox.MinValue adds a line, and all lines are shown in one message joined by CR/LF.
    ''' For example, a MinValue of 0 and a weight of -2 give one line and False.
    ''' </summary>
    Public Function Main_PreSave() As Boolean
        With _cfg.Fields
            Dim message As New List(Of String)

            If .WeightTextBox.Value IsNot Nothing Then
                If .WeightTextBox.Value < .WeightTextBox.MinValue Then
                    message.Add($"* Total Weight (kg) is less than the minimum value ({.WeightTextBox.MinValue})")
                End If
            End If

            If message.Count > 0 Then
                MessageBoxHelper.ShowOK(String.Join(vbCrLf,
                                                    message),
                                        False)
            End If

            Return message.Count = 0
        End With
    End Function

    ''' <summary>
    ''' Sends the id, which may be empty, and the weight. On success the returned value becomes the
    ''' current id, so a record saved without one is loaded by that id on the next refresh.
    ''' </summary>
    Public Function Main_Save() As Boolean
        With _cfg.Fields
            'PSEUDO CODE - SAVING LOGIC

            Dim dRes As ProcResult = APSV _
                .DataLayer _
                .DestructionCertificate _
                .Save(.DestructionCertificateID,
                      .WeightTextBox.Value)

            If Not dRes.Success Then

                ' Only errors that are not validation results are logged; both kinds are shown to
                ' the user.
                If dRes.IsNotValidation Then
                    MainForm.LogScreenProcResultError(dRes)
                End If

                MessageBoxHelper.ShowOK(dRes.UserErrorMessage())

            Else
                .DestructionCertificateID = dRes.ReturnValue

                IsDirty = False
            End If

            ' Copied on success and failure alike, so the configuration holds the row-version
            ' outcome of the latest save.
            _cfg.HasRowVersionValidation = dRes.HasRowVersionValidation

            Return dRes.Success
        End With


    End Function

#End Region

End Class

End Namespace
