Option Strict Off
Option Explicit On 
Imports Microsoft.VisualBasic
Imports System
''' <summary>
''' Converts text to and from hex-encoded cipher text by calling the native bf_StringEnc and
''' bf_StringDec routines. Each Encrypt/decrypt pair works on a fixed block size: 48 bytes for
''' request and response codes, and 120 bytes for registry codes.
''' </summary>
Public Class Encrypt

	Private Const CLASSNAME As String = "Encrypt"

	''' <summary>
	''' Passing element 0 ByRef hands the native code the address of the first array element, so it
	''' reads and writes the whole buffer in place; both lengths are byte counts.
	''' </summary>
	Private Declare Function bf_StringEnc Lib "di_Blowfish.dll" (ByRef aResult As Byte, ByRef aData As Byte, ByVal lngDataLen As Integer, ByRef aKey As Byte, ByVal lngKeyLen As Integer) As Integer
	Private Declare Function bf_StringDec Lib "di_Blowfish.dll" (ByRef aResult As Byte, ByRef aData As Byte, ByVal lngDataLen As Integer, ByRef aKey As Byte, ByVal lngKeyLen As Integer) As Integer
	
	Public Function decryptRequestcode(ByVal pCipher As String) As String
		Try
			Dim bytKey(7) As Byte
			Dim bytCipher(47) As Byte
			Dim bytPlain(47) As Byte
			Dim bytCipherHex(47) As Byte
			Dim lngRes As Integer
			Dim lngdummy As Integer
			bytKey(0) = &H0
			bytKey(1) = &H0
			bytKey(2) = &H0
			bytKey(3) = &H0
			bytKey(4) = &H0
			bytKey(5) = &H0
			bytKey(6) = &H0
			bytKey(7) = &H0
			' Fills bytCipher from pairs of hex digits, so 96 hex characters fill the block.
			' Shorter input leaves the trailing bytes at zero. Longer input overruns the array;
			' bu_HexStr2Bytes catches that itself, so decryption still runs on the first 48 bytes.
			lngdummy = bu_HexStr2Bytes(pCipher, bytCipher)
			' Always decrypts the full 48-byte block whatever the input length, and the native
			' return code is not checked.
			lngRes = bf_StringDec(bytPlain(0), bytCipher(0), 48, bytKey(0), 8)
			' The result is always 48 characters, including any ChrW(0) padding bytes left after
			' the text.
			Return bu_Bytes2String(bytPlain, 48)
		Catch Ex As Exception
			Utils.LogException(CLASSNAME & ".decryptRequestcode, " & Ex.Source, Ex.Message, False)
			
		End Try
		
	End Function

	Public Function EncryptRequestCode(ByVal pPlain As String) As String
		
		Try
			Dim bytKey(7) As Byte
			Dim bytCipher(47) As Byte
			Dim bytPlain(47) As Byte
			Dim bytPlainHex(47) As Byte
			Dim lngRes As Integer
			Dim lngdummy As Integer
			bytKey(0) = &H0
			bytKey(1) = &H0
			bytKey(2) = &H0
			bytKey(3) = &H0
			bytKey(4) = &H0
			bytKey(5) = &H0
			bytKey(6) = &H0
			bytKey(7) = &H0
			' The round trip through hex copies each character code into one byte. For example,
			' "AB" becomes "4142" and then bytes &H41,&H42 followed by 46 zero bytes.
			lngdummy = bu_HexStr2Bytes(bu_Str2Hex(pPlain), bytPlainHex)
			lngRes = bf_StringEnc(bytCipher(0), bytPlainHex(0), 48, bytKey(0), 8)
			' Returns 96 uppercase hex characters, which is the input form decryptRequestcode
			' expects.
			Return bu_Str2Hex(bu_Bytes2String(bytCipher, 48))
		Catch Ex As Exception
			Utils.LogException(CLASSNAME & ".EncryptRequestCode, " & Ex.Source, Ex.Message, False)
			
		End Try
	End Function
	
	''' <summary>
	''' Uses the same 48-byte scheme as the request code pair; only the key setup sits outside the
	''' Try.
	''' </summary>
	Public Function decryptResponseCode(ByVal pCipher As String) As String
		Dim bytPlainHex(47) As Byte
		Dim bytCipher(47) As Byte
		Dim bytPlain(47) As Byte
		Dim bytKey(7) As Byte
		Dim lngRes As Integer
		Dim lngdummy As Integer
		bytKey(0) = 0
		bytKey(1) = 0
		bytKey(2) = 0
		bytKey(3) = 0
		bytKey(4) = 0
		bytKey(5) = 0
		bytKey(6) = 0
		bytKey(7) = 0
		
		Try
			lngdummy = bu_HexStr2Bytes(pCipher, bytCipher)
			lngRes = bf_StringDec(bytPlain(0), bytCipher(0), 48, bytKey(0), 8)
			Return bu_Bytes2String(bytPlain, 48)
		Catch Ex As Exception
			Utils.LogException(CLASSNAME & ".decryptResponseCode, " & Ex.Source, Ex.Message, False)
			
		End Try
	End Function
	
	Public Function EncryptResponseCode(ByVal pPlain As String) As String
		Dim bytPlainHex(47) As Byte
		Dim bytCipher(47) As Byte
		Dim bytPlain(47) As Byte
		Dim bytKey(7) As Byte
		Dim lngRes As Integer
		Dim lngdummy As Integer
		bytKey(0) = 0
		bytKey(1) = 0
		bytKey(2) = 0
		bytKey(3) = 0
		bytKey(4) = 0
		bytKey(5) = 0
		bytKey(6) = 0
		bytKey(7) = 0
		
		Try
			lngdummy = bu_HexStr2Bytes(bu_Str2Hex(pPlain), bytPlainHex)
			lngRes = bf_StringEnc(bytCipher(0), bytPlainHex(0), 48, bytKey(0), 8)
			Return bu_Str2Hex(bu_Bytes2String(bytCipher, 48))
		Catch Ex As Exception
			Utils.LogException(CLASSNAME & ".EncryptResponseCode, " & Ex.Source, Ex.Message, False)
			
		End Try
	End Function
	
	''' <summary>
	''' Unlike the 48-byte methods, the registry pair has no Try. Failures inside the helpers are
	''' still logged there, but an error from the native call reaches the caller.
	''' </summary>
	Public Function decryptRegistryCode(ByVal pCipher As String) As String
		Dim bytPlainHex(119) As Byte
		Dim bytCipher(119) As Byte
		Dim bytPlain(119) As Byte
		Dim bytKey(7) As Byte
		Dim lngRes As Integer
		Dim lngdummy As Integer
		bytKey(0) = &H0
		bytKey(1) = &H0
		bytKey(2) = &H0
		bytKey(3) = &H0
		bytKey(4) = &H0
		bytKey(5) = &H0
		bytKey(6) = &H0
		bytKey(7) = &H0
		lngdummy = bu_HexStr2Bytes(pCipher, bytCipher)
		lngRes = bf_StringDec(bytPlain(0), bytCipher(0), 120, bytKey(0), 8)
		Return bu_Bytes2String(bytPlain, 120)
	End Function

	Public Function EncryptRegistryCode(ByVal pPlain As String) As String
		Dim bytPlainHex(119) As Byte
		Dim bytCipher(119) As Byte
		Dim bytPlain(119) As Byte
		Dim bytKey(7) As Byte
		Dim lngRes As Integer
		Dim lngdummy As Integer
		bytKey(0) = &H0
		bytKey(1) = &H0
		bytKey(2) = &H0
		bytKey(3) = &H0
		bytKey(4) = &H0
		bytKey(5) = &H0
		bytKey(6) = &H0
		bytKey(7) = &H0
		lngdummy = bu_HexStr2Bytes(bu_Str2Hex(pPlain), bytPlainHex)
		' Encrypts 120 bytes, so the result is 240 hex characters.
		lngRes = bf_StringEnc(bytCipher(0), bytPlainHex(0), 120, bytKey(0), 8)
		Return bu_Str2Hex(bu_Bytes2String(bytCipher, 120))
	End Function
	
	''' <summary>
	''' Returns the byte count as a string, not as a number. An odd trailing digit is ignored, so
	''' "ABC" yields one byte. A bad digit stops the loop in CByte, and the bytes converted before
	''' it are kept.
	''' </summary>
	Public Function bu_HexStr2Bytes(ByRef Str_Renamed As String, ByRef aBytes() As Byte) As String
		Dim i As Integer
		Dim nBytes As Integer
		
		Try
			nBytes = Len(Str_Renamed) \ 2
			For i = 0 To nBytes - 1
				aBytes(i) = CByte("&H" & Mid(Str_Renamed, 2 * i + 1, 2))
			Next i
			bu_HexStr2Bytes = CStr(nBytes)
		Catch Ex As Exception
			Utils.LogException(CLASSNAME & ".bu_HexStr2Bytes, " & Ex.Source, Ex.Message, False)
			
		End Try
	End Function
	
	''' <summary>
	''' nBytes is never changed, so callers can pass a literal such as 48.
	''' </summary>
	Public Function bu_Bytes2String(ByRef aBytes() As Byte, ByRef nBytes As Integer) As String
		Dim i As Integer
		Dim Str_Renamed As String
		
		Try
			For i = 0 To nBytes - 1
				' Each byte becomes the character with the same code, so 0 through 255 map back
				' exactly as bu_Str2Hex reads them.
				Str_Renamed = Str_Renamed & ChrW(aBytes(i))
			Next i
			bu_Bytes2String = Str_Renamed
		Catch Ex As Exception
			Utils.LogException(CLASSNAME & ".bu_Bytes2String, " & Ex.Source, Ex.Message, False)
			
		End Try
	End Function
	
	Public Function bu_Str2Hex(ByRef Str_Renamed As String) As String
		Dim kar As Byte
		Dim ii As Integer
		Dim lengte As Integer
		Dim hexString As String
		
		Try
			hexString = ""
			lengte = Len(Str_Renamed)
			For ii = 1 To lengte
				kar = AscW(Mid(Str_Renamed, ii, 1))
				' Hex drops leading zeros, so a 0 is added in front to keep two digits per
				' character. For example, character 10 gives "0A".
				If Len(Hex(kar)) = 1 Then
					hexString = hexString & "0" & Hex(kar)
				Else
					hexString = hexString & Hex(kar)
				End If
			Next ii
			bu_Str2Hex = hexString
		Catch Ex As Exception
			Utils.LogException(CLASSNAME & ".bu_Str2Hex, " & Ex.Source, Ex.Message, False)
			
		End Try
	End Function
End Class
