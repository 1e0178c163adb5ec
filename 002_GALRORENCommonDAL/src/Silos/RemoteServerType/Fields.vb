Namespace Silos.RemoteServerType

''' <summary>
''' String keys whose values equal their member names.
''' </summary>
Public Module Fields

	''' <summary>
	''' Declared as public module variables, not constants, so all code shares one copy and any
	''' reassignment changes the key everywhere.
	''' </summary>
	Public ADMINNAME As String = "ADMINNAME"
	Public ISBLOB As String = "ISBLOB"
	Public ISEMAIL As String = "ISEMAIL"
	Public ISFILESERVER As String = "ISFILESERVER"
	Public ISFTP As String = "ISFTP"
	Public ISMAILSERVER As String = "ISMAILSERVER"
	Public SEPARATORCHAR As String = "SEPARATORCHAR"
	Public SERVERTYPEID As String = "SERVERTYPEID"
	Public SERVERTYPENAME As String = "SERVERTYPENAME"
	''' <summary>
	''' ISSFTP and ISFTP are distinct keys; looking up one never reads the other.
	''' </summary>
	Public ISSFTP As String = "ISSFTP"
End Module

End Namespace
