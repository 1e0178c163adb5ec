Namespace SPROC

    ''' <summary>
    ''' Job definition ids that screens queue through DBSchedule_Immediate under the name of the work
    ''' they start. Each is the DBScheduleJobDef whose job does that work.
    ''' </summary>
    Public NotInheritable Class XPBririnex

        ''' <summary>Recalculates the client invoice lines (ClientInvoiceLine_Refresh).</summary>
        Public Const PMV_CalcClientInvoiceLine As Integer = Constants.Enums.DBScheduleJobDef.ExecProcClientInvoiceLineRefresh

        ''' <summary>Updates the client invoice lines' prices, taking IsOvernight (ClientInvoiceLine_ClientPriceRefresh).</summary>
        Public Const PMV_UpdateVesConsumableAndClientInvoiceLine As Integer = Constants.Enums.DBScheduleJobDef.ExecProcClientInvoiceLineClientPriceRefresh

    End Class

End Namespace
