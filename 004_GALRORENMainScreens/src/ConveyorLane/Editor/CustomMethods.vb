' Supplies a post-save step that expires all cache through a shared helper, reporting an error
' result only when that expiry is critical and success otherwise.
Namespace ConveyorLane.Editor

	Public Class CustomMethods
		Inherits RalnoRo.WinForms.Base.CustomMethods

#Region "Declarations"
		Private ReadOnly _cfg As Configuration
#End Region

#Region "Constructor"
		Friend Sub New(config As Configuration)
			Me._cfg = config
		End Sub
#End Region

#Region "Main Custom Methods"
		Friend Function Main_PostSave(ByVal sender As Object, ByVal e As EventArgs, ByVal isTabSuccess As Boolean) As Global.GALROREN.Common.Structures.ICustomMethodResult
			Dim result As Global.GALROREN.Common.Structures.JobHelperResult = Global.GALROREN.Common.Helpers.WebServiceHelper.ExpireAllCache()
			' Non-critical problems from the expiry are not reported, so the step still returns a
			' success result in that case.
			If result.IsCriticalError Then
				Return New Global.GALROREN.Common.Structures.CustomMethodError(result)
			End If
			Return New Global.GALROREN.Common.Structures.CustomMethodSuccess()
		End Function
#End Region

	End Class

End Namespace
