' Usage: mono Example.exe TEXT PASSWORD [LICENCEKEY]
Module Example
    Sub Main(ByVal args() As String)
        Dim objEncryption As New ralviLix.EncryptionClass
        Console.WriteLine("Copyright:           " & objEncryption.GetCopyRight)
        Console.WriteLine("Registration id:     " & objEncryption.GetRegistrationId)
        ' Set the key before the two licence queries below so that they check it; with only two
        ' arguments no key is given.
        If args.Length > 2 Then objEncryption.HaveLicenseKey = args(2)
        Console.WriteLine("Full use:            " & objEncryption.AllowFullUse())
        Console.WriteLine("Distribution:        " & objEncryption.AllowDistroLicense())

        ' The first two arguments are required: with fewer, args(0) or args(1) throws
        ' IndexOutOfRangeException.
        Dim strXor As String = objEncryption.XOREncryption(args(0), args(1))
        Console.WriteLine("XOR:                 " & strXor)
        Console.WriteLine("XOR back:            " & objEncryption.XORDecryption(strXor, args(1)))
        Console.WriteLine("Triple DES:          " & objEncryption.EncryptTripleDES(args(0), args(1)))
        ' Rijndael takes sixteen more integers after the text and password; here they are 1
        ' through 16.
        Console.WriteLine("Rijndael:            " & objEncryption.EncryptRijndael(args(0), args(1), _
            1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13, 14, 15, 16))
        Console.WriteLine("Blowfish:            " & objEncryption.EncryptBlowfish(args(0), args(1)))
    End Sub
End Module
