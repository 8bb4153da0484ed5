' Holds key settings and checks a supplied key by salted hash comparison. KeySalt and KeyHash must
' be set before IsMatch is called.
Option Strict On

Imports Newtonsoft.Json.Linq

Imports Shenker.Library
Imports Shenker.Library.Auditing
Imports Shenker.Library.Utilities

''' <summary>
''' Holds the key settings of the application and checks keys against the stored hash.
''' </summary>
Public Class ConfigurationSettings
	Inherits ObjectBase

#Region "Fields"

	Private _tripleDesKey As String
	Private _tripleDesIV As String
	Private _keyHash As String
	Private _keySalt As String

#End Region

#Region "Properties"

	Public Property TripleDesKey() As String
		Get
			Return _tripleDesKey
		End Get
		Set(value As String)
			_tripleDesKey = value
		End Set
	End Property
	Public Property TripleDesIV() As String
		Get
			Return _tripleDesIV
		End Get
		Set(value As String)
			_tripleDesIV = value
		End Set
	End Property
	Public Property KeyHash() As String
		Get
			Return _keyHash
		End Get
		Set(value As String)
			_keyHash = value
		End Set
	End Property
	Public Property KeySalt() As String
		Get
			Return _keySalt
		End Get
		Set(value As String)
			_keySalt = value
		End Set
	End Property

#End Region

#Region "Constructors"

	Public Sub New()

	End Sub

#End Region

#Region "Methods"

	Public Function IsMatch(key As String) As Boolean
		' The key and salt are concatenated in that order and hashed with SHA256. The result is
		' compared to the stored hash as an exact string match, so KeyHash must use the same
		' string form.
		Return (Utilities.Cryptography.GetHashString(key + _keySalt, Utilities.Cryptography.HashingAlgorithms.SHA256) = _keyHash)
	End Function

#End Region

End Class
