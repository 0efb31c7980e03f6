''' <summary>
''' Checks that Valtafen.Encrypt changes its input and that Decrypt with the same key gives it back,
''' while changing a single character of the encrypted text stops Decrypt from returning the
''' original.
''' </summary>
Public Class ValtafenTests

    <Theory>
    <InlineData("jane")>
    <InlineData("secret-pass")>
    <InlineData("4a1b2c3d4e5f60718293a4b5c6d7e8f9")>
    Public Sub DecryptGivesBackWhatEncryptMade(ByVal text As String)
        Dim crypted As String = Valtafen.Encrypt(text, Valtafen.Key)
        Assert.NotEqual(text, crypted)
        Assert.Equal(text, Valtafen.Decrypt(crypted, Valtafen.Key))
    End Sub

    <Fact>
    Public Sub DecryptOfADamagedTextDoesNotGiveTheTextBack()
        Dim crypted As String = Valtafen.Encrypt("jane", Valtafen.Key)
        ' The character at index 10 is swapped for "1" if it is "0", and for "0" otherwise, so it
        ' always changes.
        Dim damaged As String = crypted.Substring(0, 10) & If(crypted(10) = "0"c, "1", "0") & crypted.Substring(11)
        Assert.NotEqual("jane", Valtafen.Decrypt(damaged, Valtafen.Key))
    End Sub
End Class
