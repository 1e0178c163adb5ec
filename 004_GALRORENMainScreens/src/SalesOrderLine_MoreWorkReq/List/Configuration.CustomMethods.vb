' Turns key presses on this list screen into actions on the fields of the configuration given to
' the constructor.
Imports RalnoRo.WinForms.Base

Namespace SalesOrderLine_MoreWorkReq.List

	Public Class CustomMethods
		Inherits RalnoRo.WinForms.Base.CustomMethods

		Private ReadOnly _cfg As Configuration

		Friend Sub New(config As Configuration)
			_cfg = config
		End Sub

		''' <summary>
		''' Only F1 is acted on; other keys fall through, and e is never marked handled.
		''' </summary>
		Friend Sub KeyDown(e As KeyEventArgs)
			With _cfg.Fields
				Select Case e.KeyCode
				Case Keys.F1 ' Add Work Request
					.AddSalesOrderLine_WorkReqButton.Highlight()
				End Select
			End With
		End Sub
	End Class

End Namespace
