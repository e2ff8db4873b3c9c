' Stand-in for the maker's shared CA.Common library, which is not part of this project: it holds only
' the member that ValidateTlogsWin calls.
Imports System.IO

Public Module FileSystem

	''' <summary>
	''' True when the spec is an existing folder plus a file pattern, which may hold wildcards.
	''' </summary>
	Public Function IsValidFileSpec(ByVal fileSpec As String) As Boolean
		If fileSpec Is Nothing OrElse fileSpec.Trim() = String.Empty Then Return False
		If fileSpec.IndexOfAny(Path.GetInvalidPathChars()) <> -1 Then Return False

		Dim folder As String = Path.GetDirectoryName(fileSpec)
		Dim pattern As String = Path.GetFileName(fileSpec)
		If folder = String.Empty OrElse pattern = String.Empty Then Return False

		Return Directory.Exists(folder)
	End Function

End Module
