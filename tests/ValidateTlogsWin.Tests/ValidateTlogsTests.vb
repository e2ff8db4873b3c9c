Imports System.IO
Imports System.Text
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Each test writes its tlogs to a folder of its own. The tests share one class, so xunit runs them one
''' at a time and the forms they show never meet.
''' </summary>
Public Class ValidateTlogsTests
	Implements IDisposable

	' The fields of a Trovato record after its type: store 1234, register 1, transaction 1, date.
	Private Const Fields As String = " 1234 1 1 01/02/2026"
	Private Const GoodTrovato As String = "10" & Fields & " x x x x 3|20" & Fields & "|99" & Fields
	' The leading bytes of an ARS header for store 001234, up to its record count.
	Private Const ArsHeader As String = "10" & "00000000" & "001234" & "00000000000000"
	Private Const GoodArs As String = ArsHeader & "03 20 99"

	Private ReadOnly mFolder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())

	Public Sub New()
		Directory.CreateDirectory(mFolder)
	End Sub

	Public Sub Dispose() Implements IDisposable.Dispose
		Directory.Delete(mFolder, True)
	End Sub

	<Fact>
	Public Sub ValidateListsGoodAndBadTrovatoTlogs()
		writeTlog("Tlog01234.txt", trovato(GoodTrovato))
		writeTlog("Tlog05678.txt", trovato(GoodTrovato))

		Dim output As String = validateInForm(0)

		Assert.Contains("*** Good tlog """ & Path.Combine(mFolder, "Tlog01234.txt") & """ (3)", output)
		Assert.Contains("*** Bad tlog """ & Path.Combine(mFolder, "Tlog05678.txt") & """ Store number 1234 at record #1 does not match store number 5678 found in filename.", output)
	End Sub

	<Fact>
	Public Sub ValidateListsGoodAndBadArsTlogs()
		writeTlog("Tlog01234.dat", ars(GoodArs))
		writeTlog("Tlog01235.dat", ars(GoodArs))

		Dim output As String = validateInForm(1)

		Assert.Contains("*** Good tlog """ & Path.Combine(mFolder, "Tlog01234.dat") & """ (3)", output)
		Assert.Contains("*** Bad tlog """ & Path.Combine(mFolder, "Tlog01235.dat") & """ Store number 1234 at record #1 does not match store number 1235 found in filename.", output)
	End Sub

	<Fact>
	Public Sub ExitClosesTheWindow()
		Dim form As New MainForm
		form.Show()

		CType(form.Controls("ExitButton"), Button).PerformClick()

		Assert.True(form.IsDisposed)
	End Sub

	<Theory>
	<InlineData("Tlog01234.txt", "10" & Fields & " x x x x 3|31" & Fields & "|31" & Fields & "|99" & Fields, "")>
	<InlineData("Tlog01234.txt", "", "File is empty.")>
	<InlineData("TlogX.txt", GoodTrovato, "Could not determine store number from filename.")>
	<InlineData("Tlog01234.txt", "20" & Fields, "Expected transaction header at record #1.")>
	<InlineData("Tlog01234.txt", "10" & Fields & " x x x x 1", "Invalid record count ""1"" at record #1.")>
	<InlineData("Tlog01234.txt", "10" & Fields & " x x x x 3|20 1234 2 1 01/02/2026|99" & Fields, "Register number 2 at record #2 does not match register number 1 at header record #1.")>
	<InlineData("Tlog01234.txt", "10" & Fields & " x x x x 3|10" & Fields & " x x x x 3", "Unexpected transaction header at record #2.")>
	<InlineData("Tlog01234.txt", "10" & Fields & " x x x x 3|99" & Fields & "|99" & Fields, "Unexpected transaction trailer at record #2 for transaction header at record #1")>
	<InlineData("Tlog01234.txt", "10" & Fields & " x x x x 2|20" & Fields, "Expected transaction trailer at record #2 for transaction header at record #1")>
	<InlineData("Tlog01234.txt", "10" & Fields & " x x x x 2|99 1234", "Record #2 is corrupt.")>
	<InlineData("Tlog01234.txt", "10" & Fields & " x x x x 3|20" & Fields, "Expected transaction trailer before end-of-file.")>
	Public Sub TrovatoRules(ByVal fileName As String, ByVal lines As String, ByVal expectedError As String)
		Assert.Equal(expectedError, validationError(TlogFormat.Trovato, fileName, trovato(lines)))
	End Sub

	<Theory>
	<InlineData("", "File is empty.")>
	<InlineData("1A", "Invalid record type ""1A"" at record #1.")>
	<InlineData("20", "Expected transaction header at record #1.")>
	<InlineData(ArsHeader & "01 99", "Invalid record count 1 at record #1.")>
	<InlineData(ArsHeader & "03 " & ArsHeader & "03 99", "Unexpected transaction header at record #2.")>
	<InlineData(ArsHeader & "03 99 99", "Unexpected transaction trailer at record #2.")>
	<InlineData(ArsHeader & "03 20", "Expected transaction trailer before end-of-file.")>
	Public Sub ArsRules(ByVal records As String, ByVal expectedError As String)
		Assert.Equal(expectedError, validationError(TlogFormat.ARS, "Tlog01234.dat", ars(records)))
	End Sub

	<Fact>
	Public Sub ArsRejectsAPartialRecord()
		Assert.Equal("File does not contain complete records.", validationError(TlogFormat.ARS, "Tlog01234.dat", New Byte(32) {}))
	End Sub

	<Fact>
	Public Sub ValidateThrowsWithoutAFormat()
		writeTlog("Tlog01234.txt", trovato(GoodTrovato))

		Assert.Throws(Of ApplicationException)(Function() New TlogValidator().Validate(Path.Combine(mFolder, "Tlog01234.txt")))
	End Sub

	''' <summary>
	''' Runs the form as a user would: the spec in the path box, the format picked, Validate clicked.
	''' </summary>
	Private Function validateInForm(ByVal formatIndex As Integer) As String
		Using form As New MainForm
			form.Show()
			form.Controls("TlogPathTextBox").Text = Path.Combine(mFolder, "Tlog*.*")
			CType(form.Controls("FormatComboBox"), ComboBox).SelectedIndex = formatIndex
			CType(form.Controls("ValidateButton"), Button).PerformClick()
			Return form.Controls("OutputTextBox").Text
		End Using
	End Function

	''' <summary>
	''' Validates one file and returns its error message, which is empty exactly when it passes.
	''' </summary>
	Private Function validationError(ByVal format As TlogFormat, ByVal fileName As String, ByVal content As Byte()) As String
		writeTlog(fileName, content)
		Dim validator As New TlogValidator(format)
		Dim passed As Boolean = validator.Validate(Path.Combine(mFolder, fileName))
		Assert.Equal(passed, validator.ErrorMessage = String.Empty)
		Return validator.ErrorMessage
	End Function

	Private Sub writeTlog(ByVal fileName As String, ByVal content As Byte())
		File.WriteAllBytes(Path.Combine(mFolder, fileName), content)
	End Sub

	' Fields are split by spaces and records by "|".
	Private Shared Function trovato(ByVal lines As String) As Byte()
		Return Encoding.ASCII.GetBytes(lines.Replace(" ", vbTab).Replace("|", vbCrLf))
	End Function

	' Each space-separated token gives the leading bytes of one 32-byte record in hex; the rest are zero.
	Private Shared Function ars(ByVal records As String) As Byte()
		Dim hex As String = String.Concat(records.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(r) r.PadRight(64, "0"c)))
		Return Enumerable.Range(0, hex.Length \ 2).Select(Function(i) Convert.ToByte(hex.Substring(i * 2, 2), 16)).ToArray()
	End Function

End Class
