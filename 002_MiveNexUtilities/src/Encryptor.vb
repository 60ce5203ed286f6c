Imports System
Imports System.IO
Imports System.Security.Cryptography

<System.Security.Permissions.StrongNameIdentityPermissionAttribute(System.Security.Permissions.SecurityAction.LinkDemand, PublicKey:="002400000480000094000000060200000024000052534131000400000100010055CAFD11A6D344E6DDFAC81F0E1FB1550B6FA4548840130880B1CD4055FFBF68AB55AB3C72B80824FDDD013F9F31F3E64C82718DCC68587D0117A766EB49E79FCAFE6F68CCE6137DC7C476F9B55FC983BFB176FA1AF32E03CF30E534AE05CD4499DF505EC255AC1FA6BE516BAC7EAB23F4B1EA35FB39ACFBA519148FF9F94AAA")> _
Public Class Encryptor

	''' <summary>
	''' One provider serves both directions. Each Encrypt or Decrypt call asks it for a fresh
	''' transform built from the stored key and IV.
	''' </summary>
	Private m_des As TripleDESCryptoServiceProvider = _
	 New TripleDESCryptoServiceProvider
	Private m_k(24 - 1) As Byte
	Private m_v(8 - 1) As Byte

	''' <summary>
	''' The 32-byte key is split in two. Bytes 0 to 23 become the 24-byte Triple DES key, and bytes
	''' 24 to 31 become the 8-byte IV.
	''' </summary>
	Public Sub New(ByVal key As Byte())
		If key Is Nothing OrElse key.Length <> 32 Then
			Throw New Exception("invalid key")
		End If
		Array.Copy(key, 0, m_k, 0, 24)
		Array.Copy(key, 24, m_v, 0, 8)
	End Sub

	Public Function Encrypt(ByVal input As Byte()) As Byte()
		' Null or empty input returns a one-byte array holding zero rather than an empty array.
		' Decrypt does the same.
		If input Is Nothing OrElse input.Length = 0 Then
			Return New Byte() {0}
		End If
		Return Transform(input, m_des.CreateEncryptor(m_k, m_v))
	End Function

	Public Function Decrypt(ByVal input As Byte()) As Byte()
		If input Is Nothing OrElse input.Length = 0 Then
			Return New Byte() {0}
		End If
		Return Transform(input, m_des.CreateDecryptor(m_k, m_v))
	End Function

	''' <summary>
	''' Writes the input through a CryptoStream into memory. FlushFinalBlock pads or strips the last
	''' block, so the full output is there before the memory stream is rewound and copied out.
	''' </summary>
	Private Function Transform(ByVal input As Byte(), _
		ByVal CryptoTransform As ICryptoTransform) As Byte()
		Try
			Dim memStream As MemoryStream = New MemoryStream
			Dim cryptStream As CryptoStream = New CryptoStream(memStream, _
			  CryptoTransform, CryptoStreamMode.Write)
			cryptStream.Write(input, 0, input.Length)
			cryptStream.FlushFinalBlock()
			memStream.Position = 0
			' Using Length minus one as the upper bound makes the array exactly Length bytes long.
			' For example, 5 input bytes encrypt to one 8-byte block, so the array holds 8 bytes.
			Dim result(CType(memStream.Length - 1, Integer)) As Byte
			memStream.Read(result, 0, result.Length)
			memStream.Close()
			cryptStream.Close()
			Return result
		Catch e As Exception
		End Try
		Return New Byte() {0}
	End Function

End Class
