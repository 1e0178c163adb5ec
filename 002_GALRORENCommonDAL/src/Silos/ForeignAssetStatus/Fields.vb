' Column names in the ForeignAssetStatus result; ApplyLinq reads ISALLCONSIGNMENT and
' ISALLORIGINATOR as Boolean row filters.
Namespace Silos.ForeignAssetStatus

	Public Module Fields

		Public FOREIGNASSETSTATUSID As String = "FOREIGNASSETSTATUSID"
		Public FOREIGNASSETSTATUSNAME As String = "FOREIGNASSETSTATUSNAME"
		Public ISALLCONSIGNMENT As String = "ISALLCONSIGNMENT"
		Public ISALLORIGINATOR As String = "ISALLORIGINATOR"
	End Module

End Namespace
