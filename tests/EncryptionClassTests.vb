Imports Microsoft.Win32
Imports ralviLix

Public Class EncryptionClassTests
    ''' <summary>
    ''' The tests compare these replies character for character, so each must match the library's
    ''' text exactly.
    ''' </summary>
    Private Const TrialNotice As String = "Trial version. Go to www.dorbebex.example to register"
    Private Const ZeroLength As String = "Zero Lenght String"

    <Fact>
    Public Sub GetCopyRightGivesTheCopyrightLine()
        Assert.Equal("C2004 MELVITO.EXAMPLE AND DORBEBEX.EXAMPLE. ALL RIGHTS RESERVED", New EncryptionClass().GetCopyRight)
    End Sub

    <Fact>
    Public Sub GetRegistrationIdGivesTheSameHexIdTwice()
        Dim objEncryption As New EncryptionClass
        Dim strId As String = objEncryption.GetRegistrationId
        ' The id must be non-empty and contain only uppercase hex digits.
        Assert.Matches("^[0-9A-F]+$", strId)
        ' A second call on the same instance must give the same id.
        Assert.Equal(strId, objEncryption.GetRegistrationId)
    End Sub

    <Fact>
    Public Sub AllowFullUseRefusesAWrongKeyAndKeepsTheRegistrationId()
        Dim objEncryption As New EncryptionClass
        ' Checking a wrong key must give False and must still leave the id in the registry.
        objEncryption.HaveLicenseKey = "WRONGKEY"
        Assert.False(objEncryption.AllowFullUse())
        ' This key must exist under HKLM; if it does not, objKey is Nothing and the next line
        ' throws NullReferenceException.
        Dim objKey As RegistryKey = Registry.LocalMachine.OpenSubKey("Software\ralviLixSoftware")
        Assert.Equal(objEncryption.GetRegistrationId, objKey.GetValue("uagEncDLL"))
    End Sub

    <Fact>
    Public Sub AllowDistroLicenseRefusesAWrongKeyAndNone()
        ' This instance never had HaveLicenseKey set.
        Assert.False(New EncryptionClass().AllowDistroLicense())
        Dim objEncryption As New EncryptionClass
        objEncryption.HaveLicenseKey = "WRONGKEY"
        Assert.False(objEncryption.AllowDistroLicense())
    End Sub

    <Fact>
    Public Sub XOREncryptionGivesHexAndXORDecryptionGivesTheTextBack()
        ' Each text byte becomes two hex digits: 'H' 0x48 Xor 'e' 0x65 gives 0x2D, so five
        ' characters give ten digits.
        Dim objEncryption As New EncryptionClass
        ' H^e, e^y, l^k, l^e, o^y: key character (i Mod 3) + 1 for text character i
        Assert.Equal("2D1C070916", objEncryption.XOREncryption("Hello", "key"))
        ' Decrypting with the same key reverses the hex back into the text.
        Assert.Equal("Hello", objEncryption.XORDecryption("2D1C070916", "key"))
        Assert.Equal(ZeroLength, objEncryption.XOREncryption("", "key"))
        Assert.Equal(ZeroLength, objEncryption.XORDecryption("", "key"))
    End Sub

    <Fact>
    Public Sub TripleDESAnswersTheTrialNoticeWhileUnlicensed()
        Dim objEncryption As New EncryptionClass
        ' An instance with no licence key gets the trial notice from both Encrypt and Decrypt.
        Assert.Equal(TrialNotice, objEncryption.EncryptTripleDES("Hello", "key"))
        Assert.Equal(TrialNotice, objEncryption.DecryptTripleDES("SGVsbG8=", "key"))
        ' For empty text the empty-input reply comes first, ahead of the trial notice.
        Assert.Equal(ZeroLength, objEncryption.EncryptTripleDES("", "key"))
    End Sub

    <Fact>
    Public Sub RijndaelAnswersTheTrialNoticeWhileUnlicensed()
        Dim objEncryption As New EncryptionClass
        ' The sixteen integers follow the password, as in the example program.
        Assert.Equal(TrialNotice, objEncryption.EncryptRijndael("Hello", "key", 1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13, 14, 15, 16))
        Assert.Equal(TrialNotice, objEncryption.DecryptRijndael("SGVsbG8=", "key", 1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13, 14, 15, 16))
        Assert.Equal(ZeroLength, objEncryption.EncryptRijndael("", "key", 1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13, 14, 15, 16))
    End Sub

    <Fact>
    Public Sub BlowfishAnswersTheTrialNoticeWhileUnlicensed()
        Dim objEncryption As New EncryptionClass
        Assert.Equal(TrialNotice, objEncryption.EncryptBlowfish("Hello", "key"))
        Assert.Equal(TrialNotice, objEncryption.DecryptBlowfish("SGVsbG8=", "key"))
        Assert.Equal(ZeroLength, objEncryption.EncryptBlowfish("", "key"))
    End Sub
End Class
