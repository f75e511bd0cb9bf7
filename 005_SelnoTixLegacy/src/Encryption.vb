''' <summary>
''' Converts text to and from Base64 with its own per-character encoder and decoder, alongside a
''' library-based encoder. ASEncode marks its output with a leading "#", and ASDecode decodes only
''' text carrying that mark, returning anything else unchanged. EncodeStr64 turns each group of
''' three characters into four symbols through EncodeQuantum. DecodeStr64 reverses this through
''' DecodeQuantum, using a lookup table that MakeDecTab rebuilds on every call. SHL and SHR do the
''' bit shifts as byte arithmetic.
''' </summary>
Public Class Encryption
	Private Const sEncTab As String = "ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789+/"
	''' <summary>
	''' Maps a character code to its 6-bit value, -1 outside the alphabet and 64 for "=".
	''' </summary>
	Private Shared aDecTab(255) As Short

	Public Shared Function EncodeToURL(ByVal input As String) As String
		' ASCII encoding turns each character above 127 into "?" before the standard Base64
		' conversion.
		Dim bytes() As Byte = (New System.Text.ASCIIEncoding).GetBytes(input)
		Return Convert.ToBase64String(bytes)
	End Function

	Public Shared Function DecodeFromURL(ByVal input As String) As String
		Return input
	End Function

	Public Shared Function ASEncode(ByVal ClearText As String) As String
		Return "#" & EncodeStr64(ClearText)
	End Function

	Public Shared Function ASDecode(ByVal ScrambleText As String) As String
		If Len(ScrambleText) < 1 Then
			Return ScrambleText
		End If
		' "#TWFu" decodes to "Man", while "Man" or an empty string comes back unchanged.
		If Mid(ScrambleText, 1, 1) = "#" Then
			Dim sAS As String = Mid(ScrambleText, 2)
			Return DecodeStr64(sAS)
		Else
			Return ScrambleText
		End If
	End Function

	Public Shared Function EncodeStr64(ByRef sInput As String) As String
		Dim abytes(2) As Byte
		Dim sResult3 As String = ""
		Dim intLen As Integer = Len(sInput), intLenDiv3 As Integer = intLen \ 3

		'get the first bytes
		Dim intCnt As Integer, intCntIn3 As Short, sResult As String = ""
		For intCnt = 0 To intLenDiv3 - 1
			For intCntIn3 = 0 To 2
				' Each character is taken as one byte through Asc, so its code must lie from 0 to
				' 255 for CByte to accept it.
				abytes(intCntIn3) = CByte(Asc(Mid(sInput, intCnt * 3 + intCntIn3 + 1, 1)))
			Next intCntIn3
			sResult += EncodeQuantum(abytes)
		Next intCnt 'increment for each wholly dividy by 3

		'get the bytes if the string length is not dividable by 3
		Select Case intLen Mod 3
			Case 0
				sResult3 = ""
			' One leftover character keeps two symbols plus "==", so "M" encodes to "TQ==".
			Case 1
				abytes(0) = CByte(Asc(Mid(sInput, intLen, 1)))
				abytes(1) = 0
				abytes(2) = 0
				sResult3 = EncodeQuantum(abytes)
				sResult3 = Left(sResult3, 2) & "=="
			Case 2
				abytes(0) = CByte(Asc(Mid(sInput, intLen - 1, 1)))
				abytes(1) = CByte(Asc(Mid(sInput, intLen, 1)))
				abytes(2) = 0
				sResult3 = EncodeQuantum(abytes)
				sResult3 = Left(sResult3, 3) & "="
		End Select

		Return sResult & sResult3

	End Function
	Public Shared Function DecodeStr64(ByRef sEncoded As String) As String
		Dim abytes(3) As Byte
		Dim byteInput As Byte
		Dim shtDecoded As Short
		Dim sResult As String = ""

		Dim shtCntInQuantum As Short = 0
		' Rebuilding first guarantees the shared table is filled before the first lookup.
		MakeDecTab()

		For intCnt As Integer = 1 To Len(sEncoded)
			byteInput = CByte(Asc(Mid(sEncoded, intCnt, 1)))
			shtDecoded = aDecTab(byteInput)
			' Characters outside the alphabet, such as spaces or line breaks, are skipped; symbols
			' that do not complete a final group of four are dropped.
			If shtDecoded >= 0 Then
				abytes(shtCntInQuantum) = CByte(shtDecoded)
				shtCntInQuantum += 1
				If shtCntInQuantum = 4 Then
					sResult = sResult & DecodeQuantum(abytes)
					' Each "=" decodes to 64 and yields one surplus character, which is cut off.
					' "TQ==" gives three characters, two trimmed, leaving "M".
					If abytes(3) = 64 Then
						sResult = Left(sResult, Len(sResult) - 1)
					End If
					If abytes(2) = 64 Then
						sResult = Left(sResult, Len(sResult) - 1)
					End If

					shtCntInQuantum = 0
				End If
			End If

		Next

		Return sResult

	End Function

	''' <summary>
	''' Spreads the 24 bits of three bytes over four 6-bit indexes into sEncTab; And binds tighter
	''' than Or, so each low part is masked first. "Man" (77, 97, 110) gives 19, 22, 5 and 46, i.e.
	''' "TWFu".
	''' </summary>
	Private Shared Function EncodeQuantum(ByRef b() As Byte) As String
		Dim sResult As String = "", Index As Integer, nShift As Short

		nShift = 2
		Index = SHR(CByte(b(0)), nShift) And 63
		sResult = sResult & Mid(sEncTab, Index + 1, 1)

		nShift = 4
		Index = CInt(SHL(b(0) And 3, nShift)) Or SHR(b(1), nShift) And 15
		sResult = sResult & Mid(sEncTab, Index + 1, 1)

		nShift = 2
		Index = CInt(SHL(b(1) And 15, nShift)) Or SHR(b(2), 6) And 3
		sResult = sResult & Mid(sEncTab, Index + 1, 1)

		Index = b(2) And 63
		EncodeQuantum = sResult & Mid(sEncTab, Index + 1, 1)
	End Function

	''' <summary>
	''' Each output byte joins the low bits of one symbol shifted up with the high bits of the next
	''' shifted down.
	''' </summary>
	Private Shared Function DecodeQuantum(ByRef d() As Byte) As String
		Dim sResult As String = "", cRestoredChar As Integer
		Dim nShift As Short

		nShift = 2
		cRestoredChar = CInt(SHL(d(0), nShift)) Or SHR(d(1), 4) And 3
		sResult = sResult & Chr(cRestoredChar)

		nShift = 4
		cRestoredChar = CInt(SHL(d(1) And 15, nShift)) Or SHR(d(2), nShift - 2) And 15
		sResult = sResult & Chr(cRestoredChar)

		nShift = 6
		cRestoredChar = CInt(SHL(d(2) And 3, nShift)) Or d(3)
		DecodeQuantum = sResult & Chr(cRestoredChar)
	End Function

	Private Shared Sub MakeDecTab()
		Dim intSrcCnt As Short, intDestCnt As Short
		'First: fill everything with error constant = -1
		For intDestCnt = 0 To 255
			aDecTab(intDestCnt) = -1
		Next
		intSrcCnt = 0
		For intDestCnt = 65 To 90
			aDecTab(intDestCnt) = intSrcCnt
			intSrcCnt += CShort(1)
		Next
		For intDestCnt = 97 To 122
			aDecTab(intDestCnt) = intSrcCnt
			intSrcCnt += CShort(1)
		Next
		For intDestCnt = 48 To 57
			aDecTab(intDestCnt) = intSrcCnt
			intSrcCnt += CShort(1)
		Next
		intDestCnt = 43
		aDecTab(intDestCnt) = intSrcCnt
		intSrcCnt += CShort(1)
		intDestCnt = 47
		aDecTab(intDestCnt) = intSrcCnt
		intSrcCnt += CShort(1)
		intDestCnt = 61
		aDecTab(intDestCnt) = intSrcCnt
	End Sub


	''' <summary>
	''' Multiplication modulo 256 drops bits shifted out of the byte; shifts outside 0 to 7 give 0.
	''' </summary>
	Private Shared Function SHL(ByVal bytValue As Byte, ByRef intShift As Short) As Byte
		If intShift > 0 And intShift < 8 Then
			SHL = CByte(bytValue * (2 ^ intShift) Mod 256)
		ElseIf intShift = 0 Then
			SHL = bytValue
		Else
			SHL = 0
		End If
	End Function

	''' <summary>
	''' Integer division by a power of two, with the same 0 for shifts outside 0 to 7.
	''' </summary>
	Private Shared Function SHR(ByVal bytValue As Byte, ByRef intShift As Short) As Byte
		If intShift > 0 And intShift < 8 Then
			SHR = bytValue \ 2 ^ intShift
		ElseIf intShift = 0 Then
			SHR = bytValue
		Else
			SHR = 0
		End If
	End Function
End Class
