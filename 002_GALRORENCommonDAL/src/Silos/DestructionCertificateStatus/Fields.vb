' Name constants for the two fields of a destruction certificate status.
Namespace Silos.DestructionCertificateStatus
Public Module Fields
	Public DESTRUCTIONCERTIFICATESTATUSID As String = "DESTRUCTIONCERTIFICATESTATUSID"
	Public DESTRUCTIONCERTIFICATESTATUSNAME As String = "DESTRUCTIONCERTIFICATESTATUSNAME"
End Module
End Namespace
