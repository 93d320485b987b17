' Defines a class with one field that stores a fixed string's hash code.
Imports System.Runtime.CompilerServices

Namespace ZentaLia
Partial Module MTstackF
#Region "MTRI"

	Partial Friend Class MTRI_HashClass
		''' <summary>
		''' Set for each new instance; the hash may differ between processes.
		''' </summary>
		Friend Table As Integer = "table".GetHashCode
	End Class
#End Region

End Module
End Namespace
