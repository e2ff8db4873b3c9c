Option Strict On
Option Explicit On 

Imports System.IO

''' <summary>
''' The results of each call are kept in fields, so one instance should validate only one file at a
''' time.
''' </summary>
Public Class TlogValidator

#Region "Private Member Variables"
	''' <summary>
	''' After a failed Validate this holds the reason. It is empty after a file passes.
	''' </summary>
	Private mErrorMessage As String
	Private mRecordCount As Integer
	Private mTlogFormat As TlogFormat
#End Region

#Region "Properties"
	Public ReadOnly Property ErrorMessage() As String
		Get
			Return mErrorMessage
		End Get
	End Property

	''' <summary>
	''' After a failure this is the number of the record that failed. After a pass it is the total
	''' number of records read.
	''' </summary>
	Public ReadOnly Property RecordCount() As Integer
		Get
			Return mRecordCount
		End Get
	End Property

	Public Property Format() As TlogFormat
		Get
			Return mTlogFormat
		End Get
		Set(ByVal Value As TlogFormat)
			mTlogFormat = Value
		End Set
	End Property
#End Region

#Region "Constructors"
	Public Sub New()
		' nothing
	End Sub

	Public Sub New(ByVal format As TlogFormat)
		mTlogFormat = format
	End Sub
#End Region

#Region "Public Methods"
	''' <summary>
	''' This resets ErrorMessage and RecordCount on every call. It returns False with a message for
	''' bad content and throws for I/O errors or a format other than Trovato or ARS.
	''' </summary>
	Public Function Validate(ByVal fileName As String) As Boolean
		' initialize class variables
		Me.mErrorMessage = String.Empty
		Me.mRecordCount = 0

		Dim retVal As Boolean

		Try
			' send to appropriate validator
			Select Case mTlogFormat
				Case TlogFormat.Trovato
					retVal = Me.validateTrovato(fileName)
				Case TlogFormat.ARS
					retVal = Me.validateARS(fileName)
				Case Else
					Throw New ApplicationException("Format invalid or not specified.")
			End Select
		Catch ex As Exception
			' The original exception is kept as the inner exception, and the file name is added to
			' the message.
			Dim newEx As New ApplicationException("Error validating file """ & fileName & """.", ex)
			newEx.Source = "TlogValidator::Validate"
			Throw newEx
		End Try

		Return retVal
	End Function
#End Region

#Region "Private Methods"
	Private Function validateTrovato(ByVal fileName As String) As Boolean
		Dim reader As StreamReader
		' tran validation variables
		Dim lastStoreNumber As Integer
		Dim lastRegisterNumber As Integer
		Dim lastTranNumber As Integer
		Dim lastTranDate As Date
		Dim lastHeaderRecord As Integer
		Dim lastRecordType As Integer
		Dim remainingRecords As Integer

		Try
			' initialize file IO objects
			Dim tlog As New FileInfo(fileName)
			' if the file is empty, don't bother reading it
			If tlog.Length = 0 Then
				mErrorMessage = "File is empty."
				Return False
			End If

			Dim storeNumberByFilename As Integer
			' get store number from filename
			' this is to be verified later when the tlog is read
			Try
				' A filename without a usable store number is reported through ErrorMessage, not
				' thrown.
				storeNumberByFilename = getStoreNumberFromFilename(tlog.Name)
			Catch
				mErrorMessage = "Could not determine store number from filename."
				Return False
			End Try
			' open a stream for the file
			' use textreader since it is a trovato tlog (tab delimited text file)
			reader = tlog.OpenText()

			Dim isFirstLine As Boolean = True

			Do While reader.Peek <> -1
				' read a line
				Dim currentLine As String = reader.ReadLine()
				' increment record counter
				mRecordCount += 1
				' split the line on the tabs
				Dim values() As String = currentLine.Split(ControlChars.Tab)

				' A line with too few tab fields makes a values(n) index throw, even inside the
				' inner Catch blocks. It then lands in the Catch below and is reported as a
				' corrupt record instead of an exception.
				Try
					' validate the record type
					Dim recordType As Integer
					Try
						recordType = CInt(values(0))
					Catch
						mErrorMessage = "Invalid record type """ & values(0) & """ at record #" & mRecordCount.ToString & "."
						reader.Close()
						Return False
					End Try
					If recordType < 10 OrElse recordType > 99 Then
						mErrorMessage = "Invalid record type """ & values(0) & """ at record #" & mRecordCount.ToString & "."
						reader.Close()
						Return False
					End If

					' validate the store number
					Dim storeNumber As Integer
					Try
						storeNumber = CInt(values(1))
					Catch
						mErrorMessage = "Invalid store number """ & values(1) & """ at record #" & mRecordCount.ToString & "."
						reader.Close()
						Return False
					End Try
					' The upper bound matches the five-digit store number allowed in the filename.
					If storeNumber < 1 OrElse storeNumber > 99999 Then
						mErrorMessage = "Invalid store number """ & values(1) & """ at record #" & mRecordCount.ToString & "."
						reader.Close()
						Return False
					End If

					' validate the register number
					Dim registerNumber As Integer
					Try
						registerNumber = CInt(values(2))
					Catch
						mErrorMessage = "Invalid register number """ & values(2) & """ at record #" & mRecordCount.ToString & "."
						reader.Close()
						Return False
					End Try
					' Register numbers run from 0 to 5.
					If registerNumber < 0 OrElse registerNumber > 5 Then
						mErrorMessage = "Invalid register number """ & values(2) & """ at record #" & mRecordCount.ToString & "."
						reader.Close()
						Return False
					End If

					' validate the transaction number
					Dim transNumber As Integer
					Try
						transNumber = CInt(values(3))
					Catch
						mErrorMessage = "Invalid transaction number """ & values(3) & """ at record #" & mRecordCount.ToString & "."
						reader.Close()
						Return False
					End Try
					If transNumber < 1 OrElse transNumber > 9999 Then
						mErrorMessage = "Invalid transaction number """ & values(3) & """ at record #" & mRecordCount.ToString & "."
						reader.Close()
						Return False
					End If

					' validate the transaction date
					Dim tranDate As Date
					Try
						' CDate parses with the current culture settings, so the accepted date
						' formats depend on the machine running the check.
						tranDate = CDate(values(4))
					Catch
						mErrorMessage = "Invalid transaction date """ & values(4) & """ at record #" & mRecordCount.ToString & "."
						reader.Close()
						Return False
					End Try
					' everything but the trailer
					' store, register, transaction and tran date should match the header
					If isFirstLine Then
						' The first record of each transaction must be a type 10 header. Only the
						' header is compared with the filename, and later records are compared
						' with the header.
						If recordType = 10 Then
							If storeNumber <> storeNumberByFilename Then
								mErrorMessage = "Store number " & storeNumber.ToString & " at record #" & mRecordCount.ToString & " does not match store number " & storeNumberByFilename.ToString & " found in filename."
								reader.Close()
								Return False
							End If
							' first record should be the header
							' set tran variables so we can verify them
							lastStoreNumber = storeNumber
							lastRegisterNumber = registerNumber
							lastTranNumber = transNumber
							lastTranDate = tranDate

							' validate the record count
							Dim transRecordCount As Integer
							Try
								transRecordCount = CInt(values(9))
							Catch
								mErrorMessage = "Invalid record count """ & values(9) & """ at record #" & mRecordCount.ToString & "."
								reader.Close()
								Return False
							End Try
							' A transaction needs at least a header and a trailer, so any count
							' below 2 is impossible.
							If transRecordCount < 2 OrElse transRecordCount > 9999 Then
								mErrorMessage = "Invalid record count """ & values(9) & """ at record #" & mRecordCount.ToString & "."
								reader.Close()
								Return False
							End If

							' initialize tran validation variables
							lastHeaderRecord = mRecordCount
							lastRecordType = 10
							' subsequent records in transaction should equal one less than the 
							' preceding record count
							' then subtract one since we have passed the header
							remainingRecords = transRecordCount - 1

							' From here until the trailer, every record is checked against the
							' header values saved above.
							isFirstLine = False
						Else
							mErrorMessage = "Expected transaction header at record #" & mRecordCount.ToString & "."
							reader.Close()
							Return False
						End If
					Else
						' not the first record (header has been processed)
						' if the record type = 10 and not the first record, 
						' then there has been an embedded header
						If recordType = 10 Then
							mErrorMessage = "Unexpected transaction header at record #" & mRecordCount.ToString & "."
							reader.Close()
							Return False
						Else
							' decrement remainingRecords
							remainingRecords -= 1
							' if the preceding record before this was a 31,
							' then this is the second part of a 40 record (comps/voids),
							' so compensate for the extra record
							If recordType = 31 AndAlso lastRecordType = 31 Then remainingRecords += 1
							' This must come after the 31/31 check above, because that check
							' compares against the previous record's type.
							lastRecordType = recordType

							' validate store number
							If storeNumber <> lastStoreNumber Then
								mErrorMessage = "Store number " & storeNumber.ToString & " at record #" & mRecordCount.ToString & " does not match store number " & lastStoreNumber.ToString & " at header record #" & lastHeaderRecord.ToString & "."
								reader.Close()
								Return False
							End If
							' validate register number
							If registerNumber <> lastRegisterNumber Then
								mErrorMessage = "Register number " & registerNumber.ToString & " at record #" & mRecordCount.ToString & " does not match register number " & lastRegisterNumber.ToString & " at header record #" & lastHeaderRecord.ToString & "."
								reader.Close()
								Return False
							End If
							' validate transaction number
							If transNumber <> lastTranNumber Then
								mErrorMessage = "Transaction number " & transNumber.ToString & " at record #" & mRecordCount.ToString & " does not match transaction number " & lastTranNumber.ToString & " at header record #" & lastHeaderRecord.ToString & "."
								reader.Close()
								Return False
							End If
							' validate transaction date
							If tranDate <> lastTranDate Then
								mErrorMessage = "Transaction date " & tranDate.ToString & " record #" & mRecordCount.ToString & " does not match transaction date " & lastTranDate.ToString & " at header record #" & lastHeaderRecord.ToString & "."
								reader.Close()
								Return False
							End If

							' validate the trailer
							If remainingRecords = 0 Then
								' now if remaining records = 0, then the current record should be the trailer
								If recordType = 99 Then
									' we have a good one
									isFirstLine = True
								Else
									' something's wrong
									' the trailer is not in the expected position, so there is an 
									' error with the record count.
									' not much else we can do than fail the tlog
									mErrorMessage = "Expected transaction trailer at record #" & mRecordCount.ToString & " for transaction header at record #" & lastHeaderRecord.ToString
									reader.Close()
									Return False
								End If
							Else
								' the current record is not the trailer
								' now if remaining records <> 0, then the current record 
								' should not be the trailer.
								If recordType = 99 Then
									mErrorMessage = "Unexpected transaction trailer at record #" & mRecordCount.ToString & " for transaction header at record #" & lastHeaderRecord.ToString
									reader.Close()
									Return False
								End If
							End If
						End If
					End If
				Catch
					mErrorMessage = "Record #" & mRecordCount.ToString & " is corrupt."
					reader.Close()
					Return False
				End Try
			Loop

			' close the file
			reader.Close()

			' isFirstLine is true only when the last transaction ended with its trailer. The file
			' was not empty, so at least one record was read.
			If isFirstLine = True Then
				' if isFirstLine = true when eof is reached,
				' then the file is good
				Return True
			Else
				' otherwise, the transaction didn't terminate before eof
				mErrorMessage = "Expected transaction trailer before end-of-file."
				Return False
			End If
		Catch ex As Exception
			Try
				' The reader is Nothing when the failure came before the file was opened.
				If Not reader Is Nothing Then
					reader.Close()
				End If
			Catch
				' ignore these exceptions
				' will be either disposed or wont dispose
			End Try
			Dim newEx As New ApplicationException("Error validating tlog """ & fileName & """.", ex)
			newEx.Source = "validateTrovato"
			Throw newEx
		End Try
	End Function

	Private Function validateARS(ByVal fileName As String) As Boolean
		Dim reader As BinaryReader
		Dim remainingRecords As Integer

		Try
			' initialize some file objects
			Dim tlog As New FileInfo(fileName)
			' if the file is empty, don't bother reading it
			If tlog.Length = 0 Then
				mErrorMessage = "File is empty."
				Return False
			End If
			' validate length, should be a multiple of 32
			If tlog.Length Mod 32 <> 0 Then
				mErrorMessage = "File does not contain complete records."
				Return False
			End If

			Dim storeNumberByFilename As Integer
			' get store number from filename
			' this is to be verified later when the tlog is read
			Try
				storeNumberByFilename = getStoreNumberFromFilename(tlog.Name)
			Catch
				mErrorMessage = "Could not determine store number from filename."
				Return False
			End Try

			' open the file stream
			' binary reader so we can read the file as a stream
			reader = New BinaryReader(tlog.OpenRead())
			' stream reading variables
			Dim record(31) As Byte
			Dim storeNumber As Integer

			Dim isFirstLine As Boolean = True

			While reader.PeekChar <> -1
				' The length was already checked to be a multiple of 32, so every read returns a
				' full record.
				record = reader.ReadBytes(32)
				mRecordCount += 1

				Try
					' validate the record type
					Dim recordType As String = Hex(record(0)).PadLeft(2, "0"c)
					' Each hex digit must be 0-9, so the byte reads as two decimal digits; a
					' leading zero is rejected, leaving the types 10-99 used by the text format.
					' For example, byte 16 is hex 10 and byte 153 is hex 99.
					If recordType.IndexOfAny(New Char() {"A"c, "B"c, "C"c, "D"c, "E"c, "F"c}) <> -1 OrElse recordType.IndexOf("0"c) = 0 Then
						mErrorMessage = "Invalid record type """ & recordType & """ at record #" & mRecordCount.ToString & "."
						reader.Close()
						Return False
					End If

					' compare this byte against hex format sign-on tran
					If isFirstLine Then
						' Byte 16 is hex 10, the header type, and byte 153 below is hex 99, the
						' trailer type.
						If record(0) = 16 Then
							' validate store number
							Dim strStoreNumber As String = Hex(record(5)).PadLeft(2, "0"c) & Hex(record(6)).PadLeft(2, "0"c) & Hex(record(7)).PadLeft(2, "0"c)
							' Bytes 5-7 hold six decimal digits, two per byte. For example, bytes
							' 1, 35 and 69 give "012345", which is store 12345. The first digit
							' must be 0, so at most five digits remain, matching the filename
							' limit.
							If strStoreNumber.IndexOfAny(New Char() {"A"c, "B"c, "C"c, "D"c, "E"c, "F"c}) <> -1 OrElse strStoreNumber.Substring(0, 1) <> "0" Then
								mErrorMessage = "Invalid store number """ & strStoreNumber & """ at record #" & mRecordCount.ToString & "."
								reader.Close()
								Return False
							Else
								storeNumber = CInt(strStoreNumber)
								' should match store number in filename
								If storeNumber <> storeNumberByFilename Then
									mErrorMessage = "Store number " & storeNumber.ToString & " at record #" & mRecordCount.ToString & " does not match store number " & storeNumberByFilename.ToString & " found in filename."
									reader.Close()
									Return False
								End If
							End If

							' validate the record count
							Dim transRecordCount As Integer = record(15)
							' The count is a single byte, so it can only be 0-255. Values below 2
							' cannot hold both a header and a trailer.
							If transRecordCount < 2 Then
								mErrorMessage = "Invalid record count " & transRecordCount.ToString & " at record #" & mRecordCount.ToString & "."
								reader.Close()
								Return False
							End If

							' initialize tran validation variables
							' subsequent records in transaction should equal one less than the 
							' preceding record count
							' then subtract one since we have passed the header
							remainingRecords = transRecordCount - 1

							isFirstLine = False
						Else
							mErrorMessage = "Expected transaction header at record #" & mRecordCount.ToString & "."
							reader.Close()
							Return False
						End If
					Else
						' tran is in play, check for embedded header
						' there should be a sign-on only at the beginning of the tran
						If record(0) = 16 Then
							mErrorMessage = "Unexpected transaction header at record #" & mRecordCount.ToString & "."
							reader.Close()
							Return False
						Else
							' decrement remaining records
							remainingRecords -= 1
							If remainingRecords = 0 Then
								' end of tran, verify trailer
								If record(0) = 153 Then
									' goods
									isFirstLine = True
								Else
									' trailer missing
									mErrorMessage = "Expected transaction trailer at record #" & mRecordCount.ToString & "."
									reader.Close()
									Return False
								End If
							Else
								' not end of tran, check for trailer
								' there should not be a trailer before the correct number of records have been read
								If record(0) = 153 Then
									mErrorMessage = "Unexpected transaction trailer at record #" & mRecordCount.ToString & "."
									reader.Close()
									Return False
								End If
							End If
						End If
					End If
				Catch
					mErrorMessage = "Record #" & mRecordCount.ToString & " is corrupt."
					reader.Close()
					Return False
				End Try
			End While

			' close the file
			reader.Close()

			If isFirstLine Then
				Return True
			Else
				' the tran did not terminate before eof
				mErrorMessage = "Expected transaction trailer before end-of-file."
				Return False
			End If
		Catch ex As Exception
			Try
				If Not reader Is Nothing Then
					reader.Close()
				End If
			Catch
				' ignore these exceptions
				' will be either disposed or wont dispose
			End Try
			Dim newEx As New ApplicationException("Error validating tlog """ & fileName & """.", ex)
			newEx.Source = "validateARS"
			Throw newEx
		End Try
	End Function

	' strip the store number from the filename
	' format: snnnnn.ext (s = leading 's', n = store number, ext = PC TLOG Standard)
	' this should match the store number in the records
	Private Function getStoreNumberFromFilename(ByVal fileName As String) As Integer
		' This stays Nothing when the name has no digits. VB's = treats Nothing as equal to
		' String.Empty, so the check below still rejects it.
		Dim storeNumber As String
		' trim file name object to strip leading and trailing whitespace
		fileName = fileName.Trim()
		' if string is empty, throw an error
		If fileName = String.Empty Then Throw New ApplicationException()
		' loop through each character in the string until the extension is reached
		Dim thisChar As Char
		' All digits before the first dot are joined, and every other character is skipped. For
		' example, "s01234.tlg" gives "01234", which is 1234, and "s12a34.x" gives "1234".
		For Each thisChar In fileName.ToCharArray
			Select Case thisChar
				Case "0"c To "9"c
					' numeric character, append to storeNumber
					storeNumber += thisChar
				Case "."c
					' reached filename.extension, exit loop
					Exit For
			End Select
		Next

		' CInt(string) does not always work ("123abc")
		' if string is empty, throw an error
		' if string is > 5 characters, throw an error
		If storeNumber = String.Empty OrElse storeNumber.Length > 5 Then Throw New ApplicationException()

		' At most five digits reach here, so the result is 0-99999 and CInt cannot overflow.
		Return CInt(storeNumber)
	End Function

#End Region

End Class
