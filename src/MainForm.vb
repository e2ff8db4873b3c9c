' A Windows Forms tool that checks every file matching a wildcard path with a TlogValidator and
' lists each file as good or bad in the output box. On load the format combo is filled, and its
' selection picks the format. Browse writes a "Tlog*.*" pattern for the chosen folder into the
' path box. Validate expands that pattern and checks each match. Good and bad file and record
' counts build up in fields across successive runs.
Imports System.IO
Imports CA.Common.FileSystem

''' <summary>
''' Providing the main form functionality.
''' </summary>
Public Class MainForm

	''' <summary>
	''' Holds a directory part plus a file-name pattern, split apart before searching.
	''' </summary>
	Private mTlogFileSpec As String
	Private mGoodTlogCount As Integer
	Private mBadTlogCount As Integer
	Private mGoodRecordCount As Integer
	Private mBadRecordCount As Integer

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub

	''' <summary>
	''' Entry point.
	''' </summary>
	<STAThread()> Public Shared Sub Main()
		Application.Run(New MainForm)
	End Sub

	''' <summary>
	''' Validate tlogs.
	''' </summary>
	Private Sub validateTlogs()
		Dim DirInfo As DirectoryInfo
		Dim FileInfoArray() As FileInfo
		Dim Tv As TlogValidator

		Try
			mTlogFileSpec = TlogPathTextBox.Text

			' Valid file spec?
			If Not IsValidFileSpec(mTlogFileSpec) Then
				MessageBox.Show("Invalid tlog path.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Stop)
				TlogPathTextBox.Focus()
				Exit Sub
			End If

			OutputTextBox.Clear()

			' Index 0 is "Trovato", as added first in initFormatComboBox; any other index means
			' ARS.
			If FormatComboBox.SelectedIndex = 0 Then
				Tv = New TlogValidator(TlogFormat.Trovato)
			Else
				Tv = New TlogValidator(TlogFormat.ARS)
			End If

			' For example, "C:\Logs\Tlog*.*" gives directory "C:\Logs" and pattern "Tlog*.*". Only
			' that folder is searched, and no matches leaves the output empty.
			DirInfo = New DirectoryInfo(Path.GetDirectoryName(mTlogFileSpec))
			FileInfoArray = DirInfo.GetFiles(Path.GetFileName(mTlogFileSpec))

			For Each FileInfo As FileInfo In FileInfoArray
				' One validator serves every file, so RecordCount and ErrorMessage are read
				' straight after each Validate call.
				If Tv.Validate(FileInfo.FullName) Then
					mGoodTlogCount += 1
					mGoodRecordCount += Tv.RecordCount
					OutputTextBox.AppendText("*** Good tlog """ & FileInfo.FullName & """ (" & Tv.RecordCount & ")" & vbCrLf)
				Else
					mBadTlogCount += 1
					mBadRecordCount += Tv.RecordCount
					OutputTextBox.AppendText("*** Bad tlog """ & FileInfo.FullName & """ " & Tv.ErrorMessage & vbCrLf)
				End If
			Next FileInfo

		Catch ex As Exception
			' Any exception, such as a missing directory, ends the loop, and lines already
			' appended stay.
			MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Stop)
		End Try
	End Sub

	''' <summary>
	''' Browse for TLog folder.
	''' </summary>
	Private Sub browseTlogFolder()
		With TlogFolderBrowser
			.ShowDialog()

			' A folder was selected => put file spec for all Tlog files in selected folder in TlogPathTextBox
			If .SelectedPath <> String.Empty Then
				' Avoids a doubled separator; for example, "C:\" becomes "C:\Tlog*.*".
				If .SelectedPath.EndsWith("\") Then
					TlogPathTextBox.Text = .SelectedPath & "Tlog*.*"
				Else
					TlogPathTextBox.Text = .SelectedPath & "\Tlog*.*"
				End If
			End If
		End With
	End Sub

	''' <summary>
	''' Initialize the Format combobox.
	''' </summary>
	Private Sub initFormatComboBox()
		With FormatComboBox
			.Items.Add("Trovato")
			.Items.Add("ARS")
			.SelectedIndex = 0
		End With
	End Sub

	Private Sub TlogBrowseButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TlogBrowseButton.Click
		browseTlogFolder()
	End Sub

	Private Sub ValidateButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ValidateButton.Click
		validateTlogs()
	End Sub

	Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		initFormatComboBox()
	End Sub

	Private Sub ExitButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitButton.Click
		Me.Close()
	End Sub
End Class
