Imports MiveNex.Utilities
Imports Xunit

''' <summary>
''' The program is tested unregistered: every key here is one that must be refused. The trial is
''' left to the tests that render with the program's own Encryptor, which share its start file.
''' </summary>
Public Class RegistrationTests
  Private Shared ReadOnly Enc As New Encryptor(Text.Encoding.ASCII.GetBytes("0123456789abcdefghijklmnopqrstuv"))

  <Theory>
  <InlineData("")>
  <InlineData("00000000-00000000-00000000-00000000")>
  <InlineData("0123456789ABCDEF0123456789ABCDEF")>
  <InlineData("not a key")>
  Public Sub WrongKeysAreRefusedAndNotStored(key As String)
    Dim stored As String = ProductInfo.LicenseKey
    Dim r As New Registration("Name", "someone@mail.example", "12345678123456781234567812345678", Enc)
    Assert.False(r.RegisterProduct(key))
    Assert.False(r.IsRegistrationOk)
    Assert.Equal(stored, ProductInfo.LicenseKey)
  End Sub

  <Theory>
  <InlineData("someone@mail.example")>
  <InlineData("registrant@mail.example")>
  Public Sub TheDummyRegistrationIsRefused(email As String)
    Assert.False(New Registration("Name", email, "12345678123456781234567812345678", Enc).IsRegistrationOk)
  End Sub

  <Fact>
  Public Sub NoStoredKeyIsUnregistered()
    Assert.False(New Registration(Enc).IsRegistrationOk)
  End Sub
End Class
