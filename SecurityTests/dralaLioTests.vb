Imports dralaLio

Public Class dralaLioTests
    <Fact>
    Public Sub base64EncodeAndDecodeRoundTrip()
        Dim mCls As New clsMain
        ' "YWJj" is the standard Base64 form of "abc".
        Assert.Equal("YWJj", mCls.base64Encode("abc"))
        Assert.Equal("Parolă de test", mCls.base64Decode(mCls.base64Encode("Parolă de test")))
    End Sub

    <Fact>
    Public Sub clsTripleDESRoundTripAndDecryptPasaport()
        Dim mTripleDES As New clsTripleDES
        Dim by() As Byte = mTripleDES.Encrypt("PC#C#MB#CPU#Linux#1#Owner")
        Assert.NotEqual("PC#C#MB#CPU#Linux#1#Owner", Text.Encoding.UTF8.GetString(by))
        Assert.Equal("PC#C#MB#CPU#Linux#1#Owner", mTripleDES.Decrypt(by))
        ' DecryptPasaport takes the bytes as BitConverter.ToString writes them: hex pairs joined
        ' by dashes.
        Assert.Equal("PC#C#MB#CPU#Linux#1#Owner", mTripleDES.DecryptPasaport(BitConverter.ToString(by)))
    End Sub
End Class
