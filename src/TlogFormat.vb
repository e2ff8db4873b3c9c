''' <summary>
''' Enumerator the tlog expected field format.
''' </summary>
Public Enum TlogFormat
	''' <summary>
	''' Trovato's format.
	''' </summary>
	Trovato = 1
	''' <summary>
	''' ARS format.
	''' </summary>
	ARS = 2
End Enum
