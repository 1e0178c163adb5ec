' Two scheduled jobs that read database rows and send alert emails. SQLTimeoutAlert reads a
' one-row timeout summary view and the config row. On Azure it also compares the current service
' level with the configured elevated level and may raise the level before mailing. Execute fills
' the shared fields (the alert text, the level text and its colour, and the two addresses), and
' SendEmail and SendSMSEmail only read them, so those methods must run after Execute has set them.
' WebsiteActionNotification sums up the latest offline and online website actions in one email,
' and runs the config action only once that email is sent.
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Jobs.Models

Imports System.Drawing
Imports System.Text

Imports GALROREN.Common.Reports.SQLTimeoutAlert.Template
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos

Namespace Global.GALROREN.Common.Jobs

    Public Class SQLTimeoutAlert : Inherits BaseJob

        Private _timeoutAlertFullText As String
        ''' <summary>
        ''' Stays Nothing outside Azure, and both send methods then leave the level line out of the
        ''' body.
        ''' </summary>
        Private _azureLevelText As String = Nothing
        Private _azureLevelTextColour As Color
        Private _alertEmailAddress As String
        Private _smsAlertEmailAddress As String

        Public Sub New(jobExecution As Models.JobExecution)
            MyBase.New(jobExecution)
        End Sub

        Public Overrides Function Execute() As JobExecutionResult

            ' The database name becomes the prefix of the alert text and the email subject.
            Dim dbName = _toAppDbService.DBConnection.AppDbCredentials.Database

            Dim currentAzureLevel As String = Nothing
            Dim elevatedAzureLevel As String = Nothing

            ' Defaults to False and stays False outside Azure, so there only isElevate can add the
            ' "(Elevated)" marker.
            Dim currentAzureLevelIsElevated As Boolean

            Dim azureLevelElevatedDateTime As Date?

            Dim jobHelper As New JobHelper(_jobExecution.DBScheduleJobDataRow, _toAppDbService, Nothing, Nothing)

            'Download the SQLTimeoutAlertText (a view)
            Dim cacheItem As Framework.CacheItem = APSV.DataLayer.ErrorLog_SQLTimeoutAlertText.Get
            ' A failed read is critical; an empty view means nothing to report, so the job
            ' completes without sending anything; more than one row is critical because only row 0
            ' is read.
            If Not cacheItem.Success Then Return JobCriticalErrorResult(cacheItem)
            If cacheItem.IsEmpty Then Return JobCompletionResult()
            If Not cacheItem.IsSingleRow Then Return JobCriticalErrorResult(cacheItem, isSingleRowDataError:=True)

            'Extract the values
            Dim timeoutAlertText As String = cacheItem.Data.Rows(0).Field(Of String)(ErrorLog_SQLTimeoutAlertText.Fields.TIMEOUTALERTTEXT)
            Dim fromDateTime As Date = cacheItem.Data.Rows(0).Field(Of Date)(ErrorLog_SQLTimeoutAlertText.Fields.FROMDATETIME)
            Dim toDateTime As Date = cacheItem.Data.Rows(0).Field(Of Date)(ErrorLog_SQLTimeoutAlertText.Fields.TODATETIME)
            Dim isAlert As Boolean = cacheItem.Data.Rows(0).Field(Of Boolean)(ErrorLog_SQLTimeoutAlertText.Fields.ISALERT)
            Dim isElevate As Boolean = cacheItem.Data.Rows(0).Field(Of Boolean)(ErrorLog_SQLTimeoutAlertText.Fields.ISELEVATE)

            ' The alert text is logged on every run that reaches here, even when isAlert is False
            ' and no email follows.
            AddInfo(timeoutAlertText, writeToConsole:=True)

            'Download the Config values
            cacheItem = APSV.DataLayer.Config.Get()
            If Not cacheItem.Success Then Return JobCriticalErrorResult(cacheItem.ExtendedErrorMessage)
            ' The config must be exactly one row, because every setting below is read from row 0.
            If Not cacheItem.IsSingleRow Then Return JobCriticalErrorResult(cacheItem.SingleRowDataErrorMessage)

            'Extract the values
            azureLevelElevatedDateTime = cacheItem.Data.Rows(0).Field(Of Date?)(Config.Fields.AZURELEVELELEVATEDDATETIME)
            _alertEmailAddress = cacheItem.Data.Rows(0).Field(Of String)(Config.Fields.ALERTEMAILADDRESS)
            _smsAlertEmailAddress = cacheItem.Data.Rows(0).Field(Of String)(Config.Fields.SMSALERTEMAILADDRESS)

            If APSV.DataLayer.IsAzure Then

                'Get the config values for the Azure level
                currentAzureLevel = cacheItem.Data.Rows(0).Field(Of String)(Config.Fields.DEFAULTAZURELEVELNAME)
                ' On Azure both level names are required, and a missing one ends the job before
                ' the level is queried or changed.
                If currentAzureLevel Is Nothing Then Return JobCriticalErrorResult("Default Azure Level has not been specified")

                elevatedAzureLevel = cacheItem.Data.Rows(0).Field(Of String)(Config.Fields.ELEVATEDAZURELEVELNAME)
                If elevatedAzureLevel Is Nothing Then Return JobCriticalErrorResult("Elevated Azure Level has not been specified")

                'Get the current azure level
                Dim jobHelperResult = jobHelper.GetCurrentAzureLevel()
                ' A critical error while reading the level ends the job; otherwise Information
                ' holds the current level name.
                If (jobHelperResult.IsCriticalError) Then Return JobCriticalErrorResult(jobHelperResult)

                ' The current level counts as elevated only when its name equals the configured
                ' elevated name.
                currentAzureLevelIsElevated = jobHelperResult.Information = elevatedAzureLevel

                ' When an elevation time is recorded but the level is not elevated now, the
                ' Config_AzureLevelElevatedDateTime action runs, and its failure ends the job.
                If azureLevelElevatedDateTime.HasValue AndAlso Not currentAzureLevelIsElevated Then
                    Dim procResult = _toAppDbService.Config_AzureLevelElevatedDateTime.Execute()
                    If Not procResult.Success Then Return JobCriticalErrorResult(procResult)
                End If

            End If

            If isAlert Then

                'Create a message for the email
                _timeoutAlertFullText = $"{dbName}{If(isElevate OrElse currentAzureLevelIsElevated, " (Elevated)", "")}: {timeoutAlertText}"

                If APSV.DataLayer.IsAzure Then

                    ' Elevation is attempted only when the view asks for it and the level is not
                    ' already elevated.
                    If isElevate AndAlso Not currentAzureLevelIsElevated Then

                        Dim jobHelperResult = jobHelper.SetAzureLevel(elevatedAzureLevel, AddressOf AddInfo, True)

                        If jobHelperResult.IsCriticalError Then
                            AddError(jobHelperResult.CriticalErrorMessage)
                            ' Clearing isElevate makes the level text below use the default
                            ' wording, unless the level was already elevated.
                            isElevate = False
                        End If

                        'Since we've just elevated the level, download the config row again
                        cacheItem = APSV.DataLayer.Config.Get()
                        If Not cacheItem.Success Then Return JobCriticalErrorResult(cacheItem.ExtendedErrorMessage)
                        If Not cacheItem.IsSingleRow Then Return JobCriticalErrorResult(cacheItem.SingleRowDataErrorMessage)

                        'Extract the value
                        azureLevelElevatedDateTime = cacheItem.Data.Rows(0).Field(Of Date?)(Config.Fields.AZURELEVELELEVATEDDATETIME)

                    End If

                    If isElevate OrElse currentAzureLevelIsElevated Then
                        ' If the elevation time is null, the formatted part comes out empty and
                        ' the sentence ends after "@".
                        _azureLevelText = $"Azure level was elevated to {elevatedAzureLevel} @ {azureLevelElevatedDateTime:ddd dd MMM yyyy HH:mm}"
                        _azureLevelTextColour = Color.Red
                    Else
                        _azureLevelText = $"Azure level is currently at the default level {currentAzureLevel}"
                        _azureLevelTextColour = Color.Black
                    End If

                End If

                ' The main email goes first, and a critical failure here returns before any SMS is
                ' attempted.
                Dim postSendHelperResult = SendEmail()

                If postSendHelperResult.IsCriticalError Then Return JobCriticalErrorResult(postSendHelperResult)

                ' The SMS copy is sent only when an SMS address is configured.
                If Not _smsAlertEmailAddress Is Nothing Then

                    postSendHelperResult = SendSMSEmail()

                    If postSendHelperResult.IsCriticalError Then Return JobCriticalErrorResult(postSendHelperResult)

                End If

            End If

            Return JobCompletionResult()

        End Function

        ''' <summary>
        ''' A plain-text variant without a PDF: the alert text serves as the subject and the first
        ''' body line, followed by the level text when it is present.
        ''' </summary>
        Private Function SendSMSEmail() As Structures.JobHelperResult

            Dim emailBody = New StringBuilder()

            emailBody.AppendLine(_timeoutAlertFullText)

            If (Not _azureLevelText Is Nothing) Then
                emailBody.AppendLine(_azureLevelText)
            End If

            Dim emailHelper = New EmailHelper(DAL.Constants.Enums.RemoteServer.MainEmail) With {
                .Subject = _timeoutAlertFullText,
                .Body = emailBody.ToString
             }
            emailHelper.AddRecipient(_smsAlertEmailAddress)

            Return emailHelper.Send()

        End Function

        Private Function SendEmail() As Structures.JobHelperResult

            ' Builds an HTML colour from the RGB bytes, so Color.Red gives "#FF0000" and
            ' Color.Black gives "#000000".
            Dim htmlColour = $"#{_azureLevelTextColour.R.ToString("X2")}{_azureLevelTextColour.G.ToString("X2")}{_azureLevelTextColour.B.ToString("X2")}"

            Dim emailBody = New StringBuilder()

            emailBody.AppendLine(_timeoutAlertFullText)

            If (Not _azureLevelText Is Nothing) Then
                emailBody.AppendLine($"<p><b><font size=""3"" color=""{htmlColour}"">{_azureLevelText}</font></b></p>")
            End If

            Dim emailHelper = New EmailHelper(DAL.Constants.Enums.RemoteServer.MainEmail) With {
                .Subject = _timeoutAlertFullText,
                .Body = emailBody.ToString
             }

            ' The PDF repeats the same text and colour, and a failure here returns before any
            ' recipient is added or anything is sent.
            Dim jobHelperResult = emailHelper.AttachPDFReport(New Report(_timeoutAlertFullText, _azureLevelText, _azureLevelTextColour))

            If jobHelperResult.IsCriticalError Then
                Return jobHelperResult
            End If

            emailHelper.AddRecipient(_alertEmailAddress)

            Return emailHelper.Send()

        End Function
    End Class

    Public Class WebsiteActionNotification : Inherits BaseJob

        Public Sub New(jobExecution As Models.JobExecution)
            MyBase.New(jobExecution)
        End Sub

        Public Overrides Function Execute() As JobExecutionResult

            'Download the Config values
            Dim cacheItem As Framework.CacheItem = APSV.DataLayer.Config.Get()
            ' Only success is checked, and the offline flag is read from row 0 of the config.
            If Not cacheItem.Success Then Return JobCriticalErrorResult(cacheItem)

            'Extract the value
            Dim isCurrentlyOffline As Boolean = cacheItem.Data.Rows(0).Field(Of Boolean)(Config.Fields.ISWEBSITEOFFLINE)

            cacheItem = APSV.DataLayer.WebsiteAction.Get()
            If Not cacheItem.Success Then Return JobCriticalErrorResult(cacheItem)
            ' With no website actions there is nothing to announce, so no email is sent.
            If cacheItem.IsEmpty Then Return JobCompletionResult

            Dim dataRowFromString As String = String.Empty
            Dim dataRowToString As String = String.Empty

            ' Each row overwrites the matching string, so the last offline row and the last online
            ' row, in the order returned, are the ones reported.
            For Each dataRow As DataRow In cacheItem.Data.Rows

                If dataRow.Field(Of Boolean)(WebsiteAction.Fields.ISWEBSITEOFFLINE) Then

                    dataRowFromString = $"Website offline {dataRow.Field(Of Date?)(WebsiteAction.Fields.ADDEDDATETIME):ddd dd MMM yyyy HH:mm:ss} by {dataRow.Field(Of String)(WebsiteAction.Fields.ADDEDBYUSERDISPLAYNAME)}"

                Else

                    dataRowToString = $"Website online {dataRow.Field(Of Date?)(WebsiteAction.Fields.ADDEDDATETIME):ddd dd MMM yyyy HH:mm:ss} by {dataRow.Field(Of String)(WebsiteAction.Fields.ADDEDBYUSERDISPLAYNAME)}"

                End If

            Next

            Dim emailSubject As String = $"{APSV.AppDisplayName} Website {If(isCurrentlyOffline, "Offline", "Online")} - {APSV.DataLayer.DBConnection.AppDbCredentials.Server}\{APSV.DataLayer.DBConnection.AppDbCredentials.Database}"
            ' With both strings set, the body is the offline line, a newline, then the online
            ' line. With only an online row, the body starts with a newline.
            Dim emailBody As String = $"{dataRowFromString}{If(dataRowToString.Length > 0, $"{vbNewLine}{dataRowToString}", "")}"

            AddInfo(emailSubject, writeToConsole:=True)
            AddInfo(emailBody, writeToConsole:=True)

            Dim emailHelper = New EmailHelper(DAL.Constants.Enums.RemoteServer.MainEmail) With {
                .Subject = emailSubject,
                .Body = $"{emailSubject}{vbNewLine}{vbNewLine}{emailBody}"
                }
            emailHelper.AddRecipient(APSV.AlertEmailAddress)

            Dim jobHelperResult = emailHelper.Send()

            ' A failed send is only logged. The config action is skipped and the job still returns
            ' completion.
            If jobHelperResult.IsCriticalError Then
                AddError(jobHelperResult.CriticalErrorMessage)
            Else
                AddInfo("Email Sent", writeToConsole:=True)
                'The email action succeeded so we need to update the WebsiteOfflineOnlineActionNotified flag in the config table
                Dim action = APSV.DataLayer.Config_IsWebsiteActionNotification
                Dim procResult = action.Execute()
                ' Once the email has gone out, a failure of the config action is still treated as
                ' critical.
                If Not procResult.Success Then Return JobCriticalErrorResult(procResult)
            End If

            Return JobCompletionResult()

        End Function

    End Class

End Namespace
