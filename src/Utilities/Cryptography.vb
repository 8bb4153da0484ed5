Option Explicit On

Imports System
Imports System.Text
Imports System.Security.Cryptography
Imports System.IO

Namespace Utilities
	''' <summary>
	''' Shared helpers that hash strings and encrypt or decrypt them with the .NET crypto providers,
	''' exchanging binary results as Base64 text.
	''' </summary>
	Public Class Cryptography
		Public Enum AsymmetricEncryptionAlgorithms
			DSA
			RSA
		End Enum

		Public Enum SymmetricEncryptionAlgorithms
			DES
			TripleDES
			RC2
			Rijndael
		End Enum

		Public Enum HashingAlgorithms
			''' <summary>
			''' Unknown is -1, so MD5 is 0, SHA1 1, SHA256 2, SHA384 3 and SHA512 4.
			''' </summary>
			Unknown = -1
			MD5
			SHA1
			SHA256
			SHA384
			SHA512
		End Enum

		''' <summary>
		''' Hashes the UTF-8 bytes of input and returns the digest as Base64, for example SHA256
		''' gives 32 bytes, which is 44 Base64 characters, and MD5 gives 16 bytes, which is 24
		''' characters.
		''' </summary>
		Public Shared Function GetHashString(ByVal input As String, ByVal type As HashingAlgorithms) As String
			Dim objUTF8Encoding As UTF8Encoding
			Dim objData() As Byte, objHash() As Byte
			Dim objMD5Hash As System.Security.Cryptography.MD5CryptoServiceProvider
			Dim objSHA1Hash As System.Security.Cryptography.SHA1CryptoServiceProvider
			Dim objSHA256Hash As System.Security.Cryptography.SHA256Managed
			Dim objSHA384Hash As System.Security.Cryptography.SHA384Managed
			Dim objSHA512Hash As System.Security.Cryptography.SHA512Managed

			objUTF8Encoding = New UTF8Encoding()

			ReDim objData(input.Length)
			ReDim objHash(input.Length)

			objData = objUTF8Encoding.GetBytes(input)

			Select Case type
				Case HashingAlgorithms.MD5
					objMD5Hash = New MD5CryptoServiceProvider()
					objHash = objMD5Hash.ComputeHash(objData)
				Case HashingAlgorithms.SHA1
					objSHA1Hash = New SHA1CryptoServiceProvider()
					objHash = objSHA1Hash.ComputeHash(objData)
				Case HashingAlgorithms.SHA256
					objSHA256Hash = New SHA256Managed()
					objHash = objSHA256Hash.ComputeHash(objData)
				Case HashingAlgorithms.SHA384
					objSHA384Hash = New SHA384Managed()
					objHash = objSHA384Hash.ComputeHash(objData)
				Case HashingAlgorithms.SHA512
					objSHA512Hash = New SHA512Managed()
					objHash = objSHA512Hash.ComputeHash(objData)
				' Unknown, and any integer cast in through GetHashingAlgorithm that matches no
				' member, ends up here and throws.
				Case Else
					Throw New Exception("Cryptography: Hashing Algorithm Unknown.")
			End Select

			Return Convert.ToBase64String(objHash)
		End Function

		'used to encrypt the input string, the algorithm used can be further specified by passing SymmetricEncryptionAlgorithms Enum
		Public Shared Function GetSymmetricEncryptionString(ByVal input As String, ByVal type As SymmetricEncryptionAlgorithms, ByVal key As String, ByVal iv As String) As String

			Dim objUTF8Encoding As UTF8Encoding
			Dim objSourceText() As Byte, objKey() As Byte, objIV() As Byte
			Dim objICryptoTransform As ICryptoTransform

			objUTF8Encoding = New UTF8Encoding()

			ReDim objSourceText(input.Length)
			ReDim objKey(key.Length)
			ReDim objIV(iv.Length)

			objSourceText = objUTF8Encoding.GetBytes(input)
			objKey = objUTF8Encoding.GetBytes(key)
			objIV = objUTF8Encoding.GetBytes(iv)

			'encrypt contents into memory stream
			Dim objDESCryptoServiceProvider As DESCryptoServiceProvider
			Dim objRC2CryptoServiceProvider As RC2CryptoServiceProvider
			Dim objRijndaelManaged As RijndaelManaged
			Dim objTripleDESCryptoServiceProvider As TripleDESCryptoServiceProvider
			Select Case type
				Case SymmetricEncryptionAlgorithms.DES
					objDESCryptoServiceProvider = New DESCryptoServiceProvider()
					objICryptoTransform = objDESCryptoServiceProvider.CreateEncryptor(objKey, objIV)
				Case SymmetricEncryptionAlgorithms.RC2
					objRC2CryptoServiceProvider = New RC2CryptoServiceProvider()
					objICryptoTransform = objRC2CryptoServiceProvider.CreateEncryptor(objKey, objIV)
				Case SymmetricEncryptionAlgorithms.Rijndael
					objRijndaelManaged = New RijndaelManaged()
					objICryptoTransform = objRijndaelManaged.CreateEncryptor(objKey, objIV)
				Case SymmetricEncryptionAlgorithms.TripleDES
					objTripleDESCryptoServiceProvider = New TripleDESCryptoServiceProvider()
					objICryptoTransform = objTripleDESCryptoServiceProvider.CreateEncryptor(objKey, objIV)
			End Select

			Dim objMemoryStream As New System.IO.MemoryStream()
			Dim objCryptoStream As New CryptoStream(objMemoryStream, _
									objICryptoTransform, _
									CryptoStreamMode.Write)
			objCryptoStream.Write(objSourceText, 0, objSourceText.Length)
			' FlushFinalBlock pads and writes the last block; with the default PKCS7 padding a
			' 5-byte input under DES becomes one 8-byte block, which is 12 Base64 characters.
			objCryptoStream.FlushFinalBlock()

			'get encrypted stream into byte array
			Dim objBuffer() As Byte
			' The whole ciphertext is read back from the start of the memory stream, so the buffer
			' is sized to exactly Length bytes.
			objMemoryStream.Position = 0
			ReDim objBuffer(CInt(objMemoryStream.Length - 1))
			objMemoryStream.Read(objBuffer, 0, CInt(objMemoryStream.Length))

			' Closing the crypto stream also closes the memory stream beneath it.
			objCryptoStream.Close()

			Return Convert.ToBase64String(objBuffer)
		End Function


		'used to decrypt the string, the algorithm used can be further specified by passing SymmetricEncryptionAlgorithms Enum 
		Public Shared Function GetSymmetricDecryptionString(ByVal input As String, _
															ByVal type As SymmetricEncryptionAlgorithms, _
															ByVal key As String, _
															ByVal iv As String _
															) As String
			Dim objUTF8Encoding As UTF8Encoding
			Dim objSourceText() As Byte, objKey() As Byte, objIV() As Byte
			Dim objICryptoTransform As ICryptoTransform
			' Declared as Object, so Clear and CreateDecryptor are resolved at run time on
			' whichever provider the Select creates.
			Dim objDisposable As Object

			objUTF8Encoding = New UTF8Encoding()

			ReDim objSourceText(input.Length)
			ReDim objKey(key.Length)
			ReDim objIV(iv.Length)

			objSourceText = objUTF8Encoding.GetBytes(input)
			objKey = objUTF8Encoding.GetBytes(key)
			objIV = objUTF8Encoding.GetBytes(iv)

			' This stream holds the UTF-8 bytes of input and is only used to test whether input is
			' empty.
			Dim objMemoryStream As New System.IO.MemoryStream(objSourceText)

			Select Case type
				Case SymmetricEncryptionAlgorithms.DES
					objDisposable = New DESCryptoServiceProvider()
					objICryptoTransform = objDisposable.CreateDecryptor(objKey, objIV)
				Case SymmetricEncryptionAlgorithms.RC2
					objDisposable = New RC2CryptoServiceProvider()
					objICryptoTransform = objDisposable.CreateDecryptor(objKey, objIV)
				Case SymmetricEncryptionAlgorithms.Rijndael
					objDisposable = New RijndaelManaged()
					objICryptoTransform = objDisposable.CreateDecryptor(objKey, objIV)
				Case SymmetricEncryptionAlgorithms.TripleDES
					objDisposable = New TripleDESCryptoServiceProvider()
					objICryptoTransform = objDisposable.CreateDecryptor(objKey, objIV)
			End Select

			Dim result As String
			Try
				'if stream is not empty, then decrypt
				If objMemoryStream.Length > 0 Then
					'ConvertFrom64
					Dim contentArray() As Byte
					ReDim contentArray(input.Length)
					' Base64 decoding gives the raw ciphertext, and TransformFinalBlock decrypts
					' it and removes the padding in a single call.
					contentArray = Convert.FromBase64String(input)
					'Transform Final Block
					result = objUTF8Encoding.GetString(objICryptoTransform.TransformFinalBlock(contentArray, 0, contentArray.Length))
				End If

			Catch ex As Exception
				' A bad Base64 string, wrong key or IV, or failed padding check all return this
				' fixed text, so callers must compare against it.
				result = "DECRYPTION ERROR"
			Finally
				' Cleanup in Finally clears the provider and disposes the transform and stream on
				' both success and error.
				If Not IsNothing(objDisposable) Then
					objDisposable.Clear()
				End If
				If Not IsNothing(objICryptoTransform) Then
					objICryptoTransform.Dispose()
				End If
				If Not IsNothing(objMemoryStream) Then
					objMemoryStream.Close()
				End If
			End Try

			Return result
		End Function

		Public Shared Function GetHashingAlgorithm(ByVal value As Integer) As HashingAlgorithms
			' CType does not check the value, so an integer with no member passes through and is
			' only rejected when it is used, for example by GetHashString.
			Return CType(value, HashingAlgorithms)
		End Function

		Public Shared Function GetSymmetricEncryptionAlgorithm(ByVal value As Integer) As SymmetricEncryptionAlgorithms
			Return CType(value, SymmetricEncryptionAlgorithms)
		End Function

		Public Shared Function GetAsymmetricEncryptionAlgorithm(ByVal value As Integer) As AsymmetricEncryptionAlgorithms
			Return CType(value, AsymmetricEncryptionAlgorithms)
		End Function
	End Class

End Namespace
