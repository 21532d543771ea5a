Option Explicit On

Imports System.Text
Imports System.Security.Cryptography 'Required
Imports System.IO 'System.IO.MemoryStream,IO.File for accessing files, System.IO.Stream

Imports Microsoft.Win32
Imports System.Management

Namespace ralviLix
    ''' <summary>
    ''' Offers four string ciphers: Triple DES, Rijndael, Blowfish and a hex-encoded XOR. Every one
    ''' except the XOR pair returns a fixed trial message unless bRegistered is True, and only
    ''' AllowDistroLicense or AllowFullUse set that flag. A caller therefore assigns HaveLicenseKey,
    ''' calls one of those checks, and only then encrypts or decrypts. Empty or Nothing input to any
    ''' cipher returns the literal "Zero Lenght String" instead of raising.
    ''' </summary>
    Public Class EncryptionClass
        ''' <summary>
        ''' Key bytes of the most recent Blowfish call, produced by GetKeyAsBytes and replaced on
        ''' every EncryptBlowfish or DecryptBlowfish.
        ''' </summary>
        Private m_bytKey() As Byte
        ''' <summary>
        ''' Last Blowfish result, set by both Blowfish methods.
        ''' </summary>
        Private m_strOutputString As String
        ''' <summary>
        ''' Hex text of m_bytKey, two characters per byte, built by GetPString.
        ''' </summary>
        Private m_strP As String
        Private m_strS As String
        ''' <summary>
        ''' Registration flag read by every Triple DES, Rijndael and Blowfish method. Once it is
        ''' True, AllowDistroLicense and AllowFullUse return True at once for this instance without
        ''' touching the registry again.
        ''' </summary>
        Private bRegistered As Boolean = False
        Private MyGotKey As Boolean = False

        ''' <summary>
        ''' Number of Feistel rounds run by BFEncipher and BFDecipher.
        ''' </summary>
        Private Const MAXROUNDS% = 16
        ''' <summary>
        ''' Upper limit on the key bytes mixed in by InitializeHashTable; longer keys are cut to
        ''' this many.
        ''' </summary>
        Private Const MAXKEYBYTES% = 56
        ''' <summary>
        ''' Subkey array with bounds 0 to MAXROUNDS+1, which gives 18 entries. Sixteen are used
        ''' inside the rounds and the last two are XORed into the output halves. InitPS resets the
        ''' array and Digest then mixes the key into it.
        ''' </summary>
        Private P_subkey(MAXROUNDS + 1) As Int32
        ''' <summary>
        ''' Four substitution boxes of 256 entries each, indexed by one byte of the value passed to
        ''' F.
        ''' </summary>
        Private S_sbox(3, 255) As Int32
        ''' <summary>
        ''' 2^32, used to map signed 32-bit values to their unsigned value and back.
        ''' </summary>
        Private Const MODULUS = 4294967296.0#
        ''' <summary>
        ''' Largest positive signed 32-bit value; DoubleToLong subtracts MODULUS from anything above
        ''' it.
        ''' </summary>
        Private Const TOPLONG = 2147483647.0#

        ''' <summary>
        ''' Set through HaveLicenseKey and compared in both license checks.
        ''' </summary>
        Private MyLicenseKey As String
        Private MySerialNumber As String = "Trial"

        ''' <summary>
        ''' Must be set before AllowDistroLicense or AllowFullUse runs. An unset key reaches the XOR
        ''' helpers as Nothing, yields the "Zero Lenght String" text there, and so never matches,
        ''' which makes both checks fail.
        ''' </summary>
        WriteOnly Property HaveLicenseKey() As String
            Set(ByVal Value As String)
                MyLicenseKey = Value
            End Set
        End Property

        ReadOnly Property GetCopyRight() As String
            Get
                Return "C2004 MELVITO.EXAMPLE AND DORBEBEX.EXAMPLE. ALL RIGHTS RESERVED"
            End Get
        End Property

        ''' <summary>
        ''' Returns the processor ID that ReturnEncKey reads through WMI, queried afresh on each
        ''' access; AllowFullUse derives the expected license key from this same value.
        ''' </summary>
        ReadOnly Property GetRegistrationId() As String
            Get
                Return ReturnEncKey()
            End Get
        End Property


        ''' <summary>
        ''' Grants registration when the license key, XOR-decoded with the fixed key string, begins
        ''' with the 20-character marker "[*****c2004uag*****]". The registry work before the check
        ''' writes values but does not take part in the decision. For example, a key made by
        ''' XOREncryption of the marker followed by any text, under the same key string, decodes
        ''' back to that text, so its first 20 characters equal the marker.
        ''' </summary>
        Public Function AllowDistroLicense() As Boolean
            'reterived key in registry 
            Dim MyDistroRetreivedSL, myuagsl As String
            ' Cached result: once registered, later calls skip the registry entirely.
            If bRegistered = True Then
                Return True
            End If
            ' Opening HKEY_LOCAL_MACHINE\Software for writing needs rights to write there.
            ' CreateSubKey then opens or creates ralviLixSoftware as the writable handle.
            Dim rk_l As RegistryKey = Registry.LocalMachine.OpenSubKey("Software", True)
            Dim rk_write As RegistryKey = rk_l.CreateSubKey("ralviLixSoftware")
            Dim MyReg_Read As RegistryKey
            MyReg_Read = Registry.LocalMachine
            ' A separate read handle on the same subkey, opened only after CreateSubKey above has
            ' run.
            MyReg_Read = MyReg_Read.OpenSubKey("Software\ralviLixSoftware")


            If MyReg_Read Is Nothing Then
                'creating key value first time
                rk_write.SetValue("uagEncDLL", ReturnEncKey())
                ' The trial info stores the current date in ddMMyyyy form between two fixed digit
                ' strings.
                rk_write.SetValue("uagTrialInfo1", "873284636423" & Format(Now, "ddMMyyyy") & "3763786784")

                'Code to set serial number
                MyDistroRetreivedSL = MyReg_Read.GetValue("uagEncDLL")
                myuagsl = XOREncryption("[*****c2004uag*****]" & MyDistroRetreivedSL, "LICENSE_XOR_KEY_PLACEHOLDER")

                rk_write.SetValue("uagSL", myuagsl)
                'getting Encrypted key from registry
                MyDistroRetreivedSL = MyReg_Read.GetValue("uagSL")
            Else
                'reading key if exists in regisry
                MyDistroRetreivedSL = MyReg_Read.GetValue("uagSL") 'gets the key if license key has not beed removed
            End If

            ' Only the license key decides the result here: its decoded text must match the marker
            ' exactly in its first 20 characters.
            If Left(XORDecryption(MyLicenseKey, "LICENSE_XOR_KEY_PLACEHOLDER"), 20) = "[*****c2004uag*****]" Then
                bRegistered = True
                Return True
            Else
                bRegistered = False
                Return False
            End If
        End Function

        ''' <summary>
        ''' Ties registration to this machine. The expected license key is XOREncryption of the
        ''' processor ID with the serial key string, compared with MyLicenseKey or, when it exists,
        ''' with the text of C:\myuagdeckey.txt. Example: for processor ID "AB" and serial key "XY",
        ''' position 1 uses key character 2 and position 2 wraps to key character 1. That gives
        ''' Hex(65 Xor 89) = "18" and Hex(66 Xor 88) = "1A", so the expected key is "181A".
        ''' </summary>
        Public Function AllowFullUse() As Boolean
            Dim MySLRetreivedKey, MyDLLFileSerialNumber, myuagsl As String
            If bRegistered = True Then
                Return True
            End If

            Dim rk_l As RegistryKey = Registry.LocalMachine.OpenSubKey("Software", True)
            Dim rk_write As RegistryKey = rk_l.CreateSubKey("ralviLixSoftware")
            Dim MyReg_Read As RegistryKey

            MyReg_Read = Registry.LocalMachine
            MyReg_Read = MyReg_Read.OpenSubKey("Software\ralviLixSoftware")

            If MyReg_Read Is Nothing Then
                'creating key value first time
                rk_write.SetValue("uagEncDLL", ReturnEncKey())
                rk_write.SetValue("uagTrialInfo1", "873284636423" & Format(Now, "ddMMyyyy") & "3763786784")

                'Code to set serial number
                MySLRetreivedKey = MyReg_Read.GetValue("uagEncDLL")
                myuagsl = XOREncryption("[*****c2004uag*****]" & MySLRetreivedKey, "LICENSE_XOR_KEY_PLACEHOLDER")

                rk_write.SetValue("uagSL", myuagsl)
                'getting the key from registry
                MySLRetreivedKey = MyReg_Read.GetValue("uagSL")
            Else
                'reading key if exists in regisry
                rk_write.SetValue("uagEncDLL", ReturnEncKey())
                'Code to set serial number
                MySLRetreivedKey = MyReg_Read.GetValue("uagEncDLL")
                myuagsl = XOREncryption("[*****c2004uag*****]" & MySLRetreivedKey, "LICENSE_XOR_KEY_PLACEHOLDER")

                rk_write.SetValue("uagSL", myuagsl)
                'getting the registry
                MySLRetreivedKey = MyReg_Read.GetValue("uagSL")

                ' Reads back the processor ID just written; this is the serial the license key is
                ' checked against.
                MyDLLFileSerialNumber = MyReg_Read.GetValue("uagEncDLL") ' stores the default EncDll if license key has not beed removed

                ' Without the key file only HaveLicenseKey can register. bRegistered is cleared
                ' first so that a mismatch leaves it False.
                If File.Exists("C:\myuagdeckey.txt") = False Then

                    bRegistered = False

                    ' Registered only when the hex XOR of the stored processor ID equals
                    ' HaveLicenseKey exactly. This includes letter case, and XOREncryption writes
                    ' its hex digits in uppercase.
                    If XOREncryption(MyDLLFileSerialNumber, "SERIAL_XOR_KEY_PLACEHOLDER") = MyLicenseKey Then
                        bRegistered = True
                    End If
                Else
                    Dim TextLine As String
                    Dim objReader As System.IO.StreamReader = File.OpenText("C:\myuagdeckey.txt")
                    TextLine = objReader.ReadToEnd()
                    ' VB And binds tighter than Or, so this reads as (the file text matches And
                    ' the read handle exists) Or the license key matches. Neither operator
                    ' short-circuits, so all comparisons run. ReadToEnd keeps any trailing
                    ' newline, so the file must hold the key text exactly.
                    If XOREncryption(MyDLLFileSerialNumber, "SERIAL_XOR_KEY_PLACEHOLDER") = TextLine And MyReg_Read IsNot Nothing Or XOREncryption(MyDLLFileSerialNumber, "SERIAL_XOR_KEY_PLACEHOLDER") = MyLicenseKey Then
                        bRegistered = True
                        Return True
                    End If

                    bRegistered = False
                    Return False
                End If
            End If
            ' Reached after the no-file branch; returns whatever that comparison left in
            ' bRegistered.
            Return bRegistered
        End Function

        ' Get the processor id of this machine
        Private Function ReturnEncKey() As String
            Dim Serial As String
            ' Queries WMI's Win32_Processor class and scans every property of every returned
            ' processor object. Serial ends up holding the ProcessorId of the last processor
            ' enumerated, so on a machine with several processors the order WMI returns them in
            ' decides the value.
            Dim query As New ManagementObjectSearcher("SELECT * FROM Win32_Processor")
            Dim queryCollection As ManagementObjectCollection = query.Get

            Dim mObj As ManagementObject

            For Each mObj In queryCollection

                Dim p As PropertyData

                For Each p In mObj.Properties

                    Try
                        If p.Name = "ProcessorId" Then

                            Serial = Convert.ToString(p.Value)
                        End If
                    Catch ex As System.ArgumentException
                        Serial = "38978439748932873894743578748747"
                        GoTo DummyFun1
                    End Try
                Next
            Next

            Return Serial
DummyFun1:
            Exit Function
        End Function

        ''' <summary>
        ''' Encrypts with Triple DES in ECB mode and returns Base64. The key is the 16-byte MD5 hash
        ''' of the ASCII key text, so any key length is accepted and the same key text always gives
        ''' the same cipher key. Characters outside ASCII become '?' and do not survive a round
        ''' trip. ECB uses no IV, so equal plaintexts under one key give equal output.
        ''' </summary>
        Public Function EncryptTripleDES(ByVal strTextToBeEncrypted As String, ByVal strEncryptionKey As String) As String

            Dim objDESprovider As TripleDESCryptoServiceProvider
            Dim objHashMD5 As MD5CryptoServiceProvider

            Dim bytePlainText() As Byte
            Dim objEncryptor As ICryptoTransform

            ' Comparing a String with Nothing in VB treats Nothing as empty, so this test catches
            ' both Nothing and an empty string. The literal message is returned in place of
            ' ciphertext.
            If strTextToBeEncrypted = Nothing Or strTextToBeEncrypted = "" Then 'remove this and it will give error when there is a nothing string and hang up the system
                Return "Zero Lenght String"
            End If

            ' Without a prior successful license check, the trial message is returned instead of
            ' ciphertext.
            If bRegistered = True Then
                'Prefix the text with xxxxxxxxxx, it is removed again when decoding
                strTextToBeEncrypted = "xxxxxxxxxx" & strTextToBeEncrypted
                'initialize the DESprovider object
                objDESprovider = New TripleDESCryptoServiceProvider
                objHashMD5 = New MD5CryptoServiceProvider

                'Create an MD5 hash of the Key specified
                'This is our encryption key
                objDESprovider.Key = objHashMD5.ComputeHash( _
                System.Text.ASCIIEncoding.ASCII.GetBytes(strEncryptionKey))

                'put it in electronic code book mode so we only need to 
                'have one key
                objDESprovider.Mode = CipherMode.ECB

                'Create a DES encryptor from the DESprovider
                objEncryptor = objDESprovider.CreateEncryptor()

                'get the string
                bytePlainText = _
                System.Text.ASCIIEncoding.ASCII.GetBytes(strTextToBeEncrypted)
                ' TransformFinalBlock applies the provider's default PKCS7 padding, so the output
                ' is padded up to a multiple of 8 bytes. For example, 5 characters plus the
                ' 10-character prefix is 15 bytes, padded to 16, and Base64 of 16 bytes is 24
                ' characters.
                Return Convert.ToBase64String(objEncryptor.TransformFinalBlock(bytePlainText, 0, bytePlainText.Length))
            Else
                Return "Trial version. Go to www.dorbebex.example to register"
            End If

        End Function

        ''' <summary>
        ''' Reverses EncryptTripleDES, so it must keep the same MD5-of-key, ECB and ASCII choices,
        ''' and it drops the 10-character prefix added there. Input that is not valid Base64 makes
        ''' Convert.FromBase64String raise FormatException.
        ''' </summary>
        Public Function DecryptTripleDES(ByVal strTextToBeDecrypted As String, ByVal strEncryptionKey As String) As String

            Dim objDESprovider As TripleDESCryptoServiceProvider
            Dim objHashMD5 As MD5CryptoServiceProvider
            Dim byteBuff() As Byte
            Dim objDecryptor As ICryptoTransform
            Dim strDecrypted As String
            If strTextToBeDecrypted = Nothing Or strTextToBeDecrypted = "" Then 'remove this and it will give error when there is a nothing string and hang up the system
                Return "Zero Lenght String"
            End If

            If bRegistered = True Then

                'initialize the DESprovider object
                objDESprovider = New TripleDESCryptoServiceProvider
                objHashMD5 = New MD5CryptoServiceProvider

                'this is our encryption key, an MD5 hash of the key specified
                objDESprovider.Key = objHashMD5.ComputeHash( _
                System.Text.ASCIIEncoding.ASCII.GetBytes(strEncryptionKey))

                objDESprovider.Mode = CipherMode.ECB

                'Create a DES decryptor from the DESprovider
                objDecryptor = objDESprovider.CreateDecryptor()

                byteBuff = Convert.FromBase64String(strTextToBeDecrypted)

                ' Example of the prefix removal below: a decrypted "xxxxxxxxxxhello" has length
                ' 15, and Right keeps its last 5 characters, "hello".
                strDecrypted = System.Text.ASCIIEncoding.ASCII.GetString( _
                objDecryptor.TransformFinalBlock(byteBuff, 0, byteBuff.Length))

                'Since we encode it with xxxxxxxxxx when encoding we decode it
                'by removing xxxxxxxxxx
                strDecrypted = Right(strDecrypted, Len(strDecrypted) - 10)

                Return strDecrypted
            Else
                Return "Trial version. Go to www.dorbebex.example to register"
            End If
        End Function

        ''' <summary>
        ''' Encrypts with RijndaelManaged and its defaults: a 128-bit block, CBC mode and PKCS7
        ''' padding. The 256-bit key is built from the key text, and the 16-byte IV is taken from
        ''' the sixteen Short arguments in order. Decryption succeeds only with identical key text
        ''' and the same sixteen values.
        ''' </summary>
        Public Function EncryptRijndael(ByVal strTextToBeEncrypted As String, _
        ByVal strEncryptionKey As String, _
        ByVal MyBit1 As Short, _
        ByVal MyBit2 As Short, _
        ByVal MyBit3 As Short, _
        ByVal MyBit4 As Short, _
        ByVal MyBit5 As Short, _
        ByVal MyBit6 As Short, _
        ByVal MyBit7 As Short, _
        ByVal MyBit8 As Short, _
        ByVal MyBit9 As Short, _
        ByVal MyBit10 As Short, _
        ByVal MyBit11 As Short, _
        ByVal MyBit12 As Short, _
        ByVal MyBit13 As Short, _
        ByVal MyBit14 As Short, _
        ByVal MyBit15 As Short, _
        ByVal MyBit16 As Short) As String
            If strTextToBeEncrypted = Nothing Or strTextToBeEncrypted = "" Then 'remove this and it will give error when there is a nothing string and hang up the system
                Return "Zero Lenght String"
            End If

            If bRegistered = True Then
                ' Each Short is converted implicitly to Byte when assigned, so with VB's default
                ' integer overflow checks the values must lie between 0 and 255, or an
                ' OverflowException is raised.
                Dim arrWork(15) As Byte
                Dim objRijndaelManaged As System.Security.Cryptography.RijndaelManaged
                Dim arrIV(), arrWorkEncoded(), arrWorkClear() As Byte
                Dim lngLen As Integer
                Dim objMemoryStream As System.IO.MemoryStream
                Dim objCryptoStream As System.Security.Cryptography.CryptoStream

                arrWork(0) = MyBit1
                arrWork(1) = MyBit2
                arrWork(2) = MyBit3
                arrWork(3) = MyBit4
                arrWork(4) = MyBit5
                arrWork(5) = MyBit6
                arrWork(6) = MyBit7
                arrWork(7) = MyBit8
                arrWork(8) = MyBit9
                arrWork(9) = MyBit10
                arrWork(10) = MyBit11
                arrWork(11) = MyBit12
                arrWork(12) = MyBit13
                arrWork(13) = MyBit14
                arrWork(14) = MyBit15
                arrWork(15) = MyBit16

                ' arrIV keeps this 16-byte array. The later assignment of the key bytes to arrWork
                ' rebinds that variable to a new array and leaves arrIV untouched.
                arrIV = arrWork
                objMemoryStream = New IO.MemoryStream
                ' Embedded NUL characters are removed before encryption, so they never reach the
                ' ciphertext.
                strTextToBeEncrypted = CleanNull(strTextToBeEncrypted)

                ' ASCII encoding maps every character outside ASCII to '?'.
                arrWorkClear = System.Text.Encoding.ASCII.GetBytes(strTextToBeEncrypted.ToCharArray)
                ' Example: a 6-character key gets 26 X characters appended to reach 32, and a
                ' 40-character key keeps its first 32. The 32 ASCII characters give exactly 32
                ' bytes, the 256-bit key size.
                lngLen = Len(strEncryptionKey)

                'The key is cut or padded with X to 32 characters
                If lngLen >= 32 Then
                    strEncryptionKey = Left(strEncryptionKey, 32)
                Else
                    lngLen = Len(strEncryptionKey)
                    Dim intPadLength As Integer = 32 - lngLen
                    strEncryptionKey = strEncryptionKey & StrDup(intPadLength, "X")
                End If
                arrWork = System.Text.Encoding.ASCII.GetBytes(strEncryptionKey.ToCharArray) 'CREATE A BYTEARRAY FROM 256 BIT KEY

                objRijndaelManaged = New RijndaelManaged

                Try
                    ' The CryptoStream writes ciphertext into objMemoryStream. FlushFinalBlock
                    ' must run before ToArray so that the last, padded block is included.
                    objCryptoStream = New CryptoStream(objMemoryStream, _
                    objRijndaelManaged.CreateEncryptor(arrWork, arrIV), _
                    CryptoStreamMode.Write)

                    objCryptoStream.Write(arrWorkClear, 0, arrWorkClear.Length)
                    objCryptoStream.FlushFinalBlock()
                    ' The output holds only the ciphertext, not the IV, so the decrypting side
                    ' must supply the same sixteen values itself.
                    arrWorkEncoded = objMemoryStream.ToArray
                    objMemoryStream.Close()
                    objCryptoStream.Close()
                Catch Exc As Exception
                End Try

                'Encrypt the string
                EncryptRijndael = Convert.ToBase64String(arrWorkEncoded)
            Else
                Return "Trial version. Go to www.dorbebex.example to register"
            End If
        End Function

        ''' <summary>
        ''' Mirrors EncryptRijndael. The IV built from the sixteen Short arguments, and the key cut
        ''' or padded with X to 32 characters, must match what was used to encrypt.
        ''' </summary>
        Public Function DecryptRijndael(ByVal strTextToBeDecrypted As String, _
        ByVal strEncryptionKey As String, _
        ByVal MyBit1 As Short, _
        ByVal MyBit2 As Short, _
        ByVal MyBit3 As Short, _
        ByVal MyBit4 As Short, _
        ByVal MyBit5 As Short, _
        ByVal MyBit6 As Short, _
        ByVal MyBit7 As Short, _
        ByVal MyBit8 As Short, _
        ByVal MyBit9 As Short, _
        ByVal MyBit10 As Short, _
        ByVal MyBit11 As Short, _
        ByVal MyBit12 As Short, _
        ByVal MyBit13 As Short, _
        ByVal MyBit14 As Short, _
        ByVal MyBit15 As Short, _
        ByVal MyBit16 As Short) As String

            If strTextToBeDecrypted = Nothing Or strTextToBeDecrypted = "" Then 'remove this and it will give error when there is a nothing string and hang up the system
                Return "Zero Lenght String"
            End If

            If bRegistered = True Then
                Dim arrWork(15) As Byte
                Dim objRijndaelManaged As System.Security.Cryptography.RijndaelManaged
                Dim arrIV, arrWorkEncoded As Byte()
                Dim intLenKey As Integer
                Dim objMemoryStream As System.IO.MemoryStream
                Dim objCryptoStream As System.Security.Cryptography.CryptoStream

                arrWork(0) = MyBit1
                arrWork(1) = MyBit2
                arrWork(2) = MyBit3
                arrWork(3) = MyBit4
                arrWork(4) = MyBit5
                arrWork(5) = MyBit6
                arrWork(6) = MyBit7
                arrWork(7) = MyBit8
                arrWork(8) = MyBit9
                arrWork(9) = MyBit10
                arrWork(10) = MyBit11
                arrWork(11) = MyBit12
                arrWork(12) = MyBit13
                arrWork(13) = MyBit14
                arrWork(14) = MyBit15
                arrWork(15) = MyBit16

                arrIV = arrWork
                objRijndaelManaged = New RijndaelManaged

                'Since the encryption was encoded to base64 it must be
                'decoded before decrypting the string
                arrWorkEncoded = System.Convert.FromBase64String(strTextToBeDecrypted)
                intLenKey = Len(strEncryptionKey)

                'The key is cut or padded with X to 32 characters
                If intLenKey >= 32 Then
                    strEncryptionKey = Left(strEncryptionKey, 32)
                Else
                    intLenKey = Len(strEncryptionKey)
                    Dim intPadLength As Integer = 32 - intLenKey
                    strEncryptionKey = strEncryptionKey & StrDup(intPadLength, "X")
                End If
                arrWork = System.Text.Encoding.ASCII.GetBytes(strEncryptionKey.ToCharArray)

                ' Dim with upper bound Length gives Length+1 bytes, more than the plaintext can
                ' need because padding makes the ciphertext longer. Bytes the read leaves unfilled
                ' stay 0 and are removed by CleanNull before returning.
                Dim arrWorkClear(arrWorkEncoded.Length) As Byte

                ' The ciphertext bytes become the source stream that CryptoStream decrypts as it
                ' is read.
                objMemoryStream = New IO.MemoryStream(arrWorkEncoded)
                Try
                    objCryptoStream = New CryptoStream(objMemoryStream, _
                    objRijndaelManaged.CreateDecryptor(arrWork, arrIV), _
                    CryptoStreamMode.Read)
                    objCryptoStream.Read(arrWorkClear, 0, arrWorkClear.Length)
                    If Not objCryptoStream.HasFlushedFinalBlock Then objCryptoStream.FlushFinalBlock()
                    objMemoryStream.Close()
                    objCryptoStream.Close()
                Catch Exc As Exception
                End Try

                'returns the value back to caller after converting it from encrypted 
                'Byte to string format
                Return (CleanNull(System.Text.Encoding.ASCII.GetString(arrWorkClear)))
            Else
                Return "Trial version. Go to www.dorbebex.example to register"
            End If
        End Function

        ''' <summary>
        ''' Removes NUL characters by finding each one in the original input and cutting the
        ''' character at that position out of the working copy. Example: "ab" followed by two NULs.
        ''' InStr finds position 3 and the copy becomes "ab" plus one NUL. The next search from 3
        ''' finds 3 again and the copy becomes "ab". Because 3 is now past its length of 2, the loop
        ''' stops. Input without NUL makes InStr return 0 at once and comes back unchanged.
        ''' </summary>
        Private Function CleanNull(ByVal vstrStringWithNulls As String) As String
            Dim j As Integer
            Dim vstrCleanString As String
            j = 1
            vstrCleanString = vstrStringWithNulls
            While j > 0
                ' InStr is 1-based and returns 0 when nothing is found, which also ends the While
                ' loop.
                j = InStr(j, vstrStringWithNulls, vbNullChar)
                If j > 0 Then
                    vstrCleanString = Left(vstrCleanString, j - 1) _
                    & Right(vstrCleanString, Len(vstrCleanString) - j)
                End If
                If j > vstrCleanString.Length Then Exit While
            End While
            Return (vstrCleanString)
        End Function

        ' This function decodes a string of two-digit hex values that was
        ' XOR encrypted with the key.
        Public Function XORDecryption(ByVal strTextToBeDecrypted As String, _
                                      ByVal strEncryptionKey As String) As String
            Dim X As Integer
            Dim Y As Integer
            Dim i As Long
            ' Empty input returns the message text rather than an empty string, so callers
            ' comparing the result must allow for it.
            If strTextToBeDecrypted = Nothing Or strTextToBeDecrypted = "" Then 'remove this and it will give error when there is a nothing string and hang up the system
                Return "Zero Lenght String"
            End If

            ' Each pair of hex digits is one character. The pair is parsed with Val("&H" ...) and
            ' XORed with the key character at position (i Mod key length)+1, the same position
            ' XOREncryption used. Example with key "AB": "03" at i=1 pairs with key character 2,
            ' "B" (66), and 3 Xor 66 = 65 gives "A".
            Dim sFinalData As String
            'Because of the way we encrypted the string we have to read
            '2 characters at a time, convert them from hex and XOR the
            'value with the corresponding key character

            For i = 1 To Len(strTextToBeDecrypted) / 2
                'Convert the Hex value back to Number format, need It in this format
                'in order to do the logic operation
                X = Val("&H" + Mid(strTextToBeDecrypted, 2 * i - 1, 2))
                'Convert the Key to Number
                Y = Asc(Mid(strEncryptionKey, (i Mod Len(strEncryptionKey)) + 1, 1))

                'Convert the hex value and the key using
                'Logical XOR to return the original letter that was encrypted.
                'We are taking xxx XOR yyy = zzz, then zzz XOR yyy = xxx
                sFinalData = sFinalData & Chr(X Xor Y)
            Next i

            Return (sFinalData)
        End Function

        'Encryption function
        Public Function XOREncryption(ByVal strTextToBeEncrypted As String, _
                                      ByVal strEncryptionKey As String) As String
            Dim X As Integer
            Dim Y As Integer
            Dim i As Long
            Dim intXorValue As Integer
            Dim strHexData As String

            If strTextToBeEncrypted = Nothing Or strTextToBeEncrypted = "" Then 'remove this and it will give error when there is a nothing string and hang up the system
                Return "Zero Lenght String"
            End If

            ' Output is two uppercase hex digits per input character. For example, "A" (65) with
            ' key "AB" uses key character "B" (66), and 65 Xor 66 = 3 is written as "03".
            Dim sEncryptedData As String
            'Cycle thru and obtain letter by letter all the chacters
            For i = 1 To Len(strTextToBeEncrypted)
                'Convert to the byte representation of letter
                X = Asc(Mid(strTextToBeEncrypted, i, 1))
                ' The key position is (i Mod key length)+1, so the key starts at its second
                ' character and wraps. With a 3-character key, positions 1, 2, 3, 4 use key
                ' characters 2, 3, 1, 2. The key must be non-empty, since its length is the Mod
                ' divisor.
                Y = Asc(Mid(strEncryptionKey, (i Mod Len(strEncryptionKey)) + 1, 1))
                'Do an XOR to encrypt the string
                intXorValue = X Xor Y
                'put into Hex format
                strHexData = Hex(intXorValue)
                'Make it equal atleast 2 charaacters by adding
                'a letter 0 in front of it.
                If Len(strHexData) = 1 Then
                    ' A one-digit Hex result gets a leading 0 so that XORDecryption can read fixed
                    ' two-character pairs.
                    strHexData = "0" & strHexData
                End If
                'Store the hex value
                sEncryptedData = sEncryptedData & strHexData
            Next i
            'Encrypted value is ready to written 
            Return sEncryptedData
        End Function

        ''' <summary>
        ''' Rebuilds the key-dependent tables from strEncryptionKey on every call, then encrypts in
        ''' 8-byte blocks. The key text becomes bytes through the system's default ANSI code page.
        ''' The result is not Base64 but a string with one character per cipher byte under code page
        ''' 1252, so it must be passed back to DecryptBlowfish unchanged.
        ''' </summary>
        Public Function EncryptBlowfish(ByVal strTextToBeEncrypted As String, _
        ByVal strEncryptionKey As String) As String
            If strTextToBeEncrypted = Nothing Or strTextToBeEncrypted = "" Then 'remove this and it will give error when there is a nothing string and hang up the system
                Return "Zero Lenght String"
            End If

            If bRegistered = True Then
                m_bytKey = GetKeyAsBytes(strEncryptionKey)
                m_strP = GetPString(m_bytKey)
                ' InitializeHashTable resets P_subkey and S_sbox through InitPS before mixing in
                ' the key, so tables left by an earlier call with another key do not carry over.
                Call InitializeHashTable(m_bytKey)
                ' strTextToBeEncrypted is passed ByRef and gets padded inside BFEncryptString. It
                ' is this method's own ByVal copy, so the caller's string is unchanged.
                m_strOutputString = BFEncryptString(strTextToBeEncrypted)
                EncryptBlowfish = m_strOutputString
            Else
                EncryptBlowfish = "Trial version. Go to www.dorbebex.example to register"
            End If
        End Function

        ''' <summary>
        ''' Recreates the same tables from the key, so the identical key text is required; padding
        ''' removal happens in BFDecryptString.
        ''' </summary>
        Public Function DecryptBlowfish(ByVal strTextToBeDecrypted As String, _
        ByVal strEncryptionKey As String) As String
            If strTextToBeDecrypted = Nothing Or strTextToBeDecrypted = "" Then 'remove this and it will give error when there is a nothing string and hang up the system
                Return "Zero Lenght String"
            End If

            If bRegistered = True Then
                m_bytKey = GetKeyAsBytes(strEncryptionKey)
                m_strP = GetPString(m_bytKey)
                Call InitializeHashTable(m_bytKey)
                DecryptBlowfish = BFDecryptString(strTextToBeDecrypted)
                m_strOutputString = DecryptBlowfish
            Else
                Return "Trial version. Go to www.dorbebex.example to register"
            End If
        End Function

        '--------*********************-----Core with hashtable replication---------*********************--------

        Private Function BFEncryptString(ByRef strData As String) As String
            ' Pads the text with 1 to 8 characters, each holding the pad count, so the length
            ' becomes a multiple of 8. It then encrypts each 8-byte block through code page 1252
            ' bytes. Example: 5 characters get (0+1)*8-5 = 3 characters Chr(3), making one block.
            ' 8 characters get (1+1)*8-8 = 8 characters Chr(8), making two blocks, so the last
            ' byte can carry the pad count.
            Dim strBuff As String
            Dim bytData() As Byte

            Dim L As Long
            Dim lngPaddingByte As Long
            Dim lngLen As Long
            Dim lngCount As Long

            strBuff = Space(8)

            lngLen = Len(strData)
            'PAD this string out to block size
            lngPaddingByte = (((lngLen \ 8) + 1) * 8) - lngLen
            strBuff = New String(Chr(lngPaddingByte), lngPaddingByte)
            strData = strData & strBuff
            lngLen = Len(strData)
            ' divided by eight because the algorithm works on 64 bits
            ' so every time a block of 8 bytes is encrypted as two
            ' items of 4 bytes each
            lngCount = lngLen \ 8

            ' The result string is preallocated at full length and filled block by block through
            ' Mid$ assignment.
            BFEncryptString = New String(" ", lngLen)
            lngLen = 0 'reuse this variable as array pointer

            For L = 1 To lngCount
                strBuff = Mid$(strData, lngLen + 1, 8)
                ' The same code page is used both ways so that each of the 8 characters maps to
                ' one byte and back.
                bytData = System.Text.Encoding.GetEncoding(1252).GetBytes(strBuff)
                Call BFEncrypt(bytData)
                strBuff = System.Text.Encoding.GetEncoding(1252).GetString(bytData)
                Mid$(BFEncryptString, lngLen + 1, 8) = strBuff
                lngLen = lngLen + 8
            Next
        End Function

        ''' <summary>
        ''' Decrypts each 8-byte block of the input, then reads the last decrypted character as the
        ''' pad count and drops that many characters; a value above 8 is treated as no padding.
        ''' Example: a 16-character input whose last decrypted character is Chr(8) returns its first
        ''' 8 characters.
        ''' </summary>
        Private Function BFDecryptString(ByRef strData As String) As String
            Dim strBuff As String
            Dim bytData() As Byte

            Dim L As Long
            Dim lngLen As Long
            Dim lngPos As Long
            Dim lngCount As Long
            Dim lngPaddingByte As Long

            strBuff = New String(" ", 8)

            lngLen = Len(strData)
            lngCount = lngLen \ 8
            BFDecryptString = New String(" ", lngLen)
            lngPos = 0
            For L = 1 To lngCount
                strBuff = Mid$(strData, lngPos + 1, 8)
                bytData = System.Text.Encoding.GetEncoding(1252).GetBytes(strBuff)
                Call BFDecrypt(bytData)
                strBuff = System.Text.Encoding.GetEncoding(1252).GetString(bytData)
                Mid$(BFDecryptString, lngPos + 1, 8) = strBuff
                lngPos = lngPos + 8
            Next
            ' Asc gives the code of the last decrypted character, which BFEncryptString set to the
            ' pad count.
            lngPaddingByte = Asc(Right$(BFDecryptString, 1))
            If lngPaddingByte > 8 Then
                lngPaddingByte = 0
            End If
            BFDecryptString = Left$(BFDecryptString, lngLen - lngPaddingByte)
        End Function

        ''' <summary>
        ''' Splits the 8-byte block into two 32-bit halves, most significant byte first, enciphers
        ''' them and writes them back into the same array, so the caller's bytes are replaced by
        ''' cipher bytes.
        ''' </summary>
        Private Sub BFEncrypt(ByRef aBytes() As Byte)
            Dim XL As Long
            Dim XR As Long
            XL = Word4ToLong(aBytes(0), aBytes(1), aBytes(2), aBytes(3))
            XR = Word4ToLong(aBytes(4), aBytes(5), aBytes(6), aBytes(7))
            Call BFEncipher(XL, XR)
            Call LongToWord4(XL, aBytes(0), aBytes(1), aBytes(2), aBytes(3))
            Call LongToWord4(XR, aBytes(4), aBytes(5), aBytes(6), aBytes(7))
        End Sub

        ''' <summary>
        ''' Runs MAXROUNDS Feistel rounds. Each round XORs the left half with the next subkey, XORs
        ''' F of it into the right half and swaps the halves. The loop's last swap is undone
        ''' afterwards, and subkeys MAXROUNDS and MAXROUNDS+1 are XORed into the right and left
        ''' halves. Digest calls this routine while still filling the tables, so it uses whatever
        ''' P_subkey and S_sbox hold at that moment.
        ''' </summary>
        Private Sub BFEncipher(ByRef xL As Long, ByRef xR As Long)
            Dim lngTemp As Long
            Dim i As Long
            For i = 0 To MAXROUNDS - 1
                xL = xL Xor P_subkey(i)
                xR = F(xL) Xor xR
                lngTemp = xL
                xL = xR
                xR = lngTemp
            Next i
            lngTemp = xL
            xL = xR
            xR = lngTemp
            xR = xR Xor P_subkey(MAXROUNDS)
            xL = xL Xor P_subkey(MAXROUNDS + 1)
        End Sub

        ''' <summary>
        ''' Inverse of BFEncipher. It uses the same round structure with subkeys taken from
        ''' MAXROUNDS+1 down to 2, and subkeys 1 and 0 for the final XORs. Applied to BFEncipher's
        ''' output with the same tables, it restores the input pair.
        ''' </summary>
        Private Sub BFDecipher(ByRef xL As Long, ByRef xR As Long)
            Dim lngTemp As Long
            Dim i As Long
            For i = MAXROUNDS + 1 To 2 Step -1
                xL = xL Xor P_subkey(i)
                xR = F(xL) Xor xR
                lngTemp = xL
                xL = xR
                xR = lngTemp
            Next i
            lngTemp = xL
            xL = xR
            xR = lngTemp
            xR = xR Xor P_subkey(1)
            xL = xL Xor P_subkey(0)
        End Sub

        ''' <summary>
        ''' Same conversion between bytes and halves as BFEncrypt, with BFDecipher in the middle.
        ''' </summary>
        Private Sub BFDecrypt(ByRef aBytes() As Byte)
            Dim XL As Long
            Dim XR As Long
            XL = Word4ToLong(aBytes(0), aBytes(1), aBytes(2), aBytes(3))
            XR = Word4ToLong(aBytes(4), aBytes(5), aBytes(6), aBytes(7))
            Call BFDecipher(XL, XR)
            Call LongToWord4(XL, aBytes(0), aBytes(1), aBytes(2), aBytes(3))
            Call LongToWord4(XR, aBytes(4), aBytes(5), aBytes(6), aBytes(7))
        End Sub
        '
        Private Function Word4ToLong(ByRef a As Byte, ByRef b As Byte, ByRef C As Byte, ByRef d As Byte) As Long
            ' Packs four bytes into a 32-bit value with a as the most significant byte. The top
            ' bit of a is left out of the multiplication and added afterwards as the sign bit,
            ' keeping the result in signed 32-bit range. For example, bytes &H80, 0, 0, 1 give
            ' &H80000000 Or 1, the value -2147483647.
            Dim lngResult As Long
            lngResult = ((CInt(a) And &H7F%) * &H1000000) Or (b * &H10000) Or (CInt(C) * &H100&) Or CInt(d)
            ' a And &H80 is non-zero when the top bit is set, which the If treats as True.
            If a And &H80% Then
                lngResult = lngResult Or (&H80000000)
            End If
            Word4ToLong = lngResult
        End Function
        '
        Private Function GetPString(ByRef aBytes() As Byte) As String
            ' Builds hex text of the byte array, two uppercase digits per byte through Hex2; for
            ' example, bytes 1 and 255 give "01FF".
            Dim i As Long
            Dim j As Long
            GetPString = Space(((UBound(aBytes) - LBound(aBytes)) + 1) * 2)
            j = 1
            For i = LBound(aBytes) To UBound(aBytes)
                Mid$(GetPString, j, 2) = Hex2(aBytes(i))
                j = j + 2
            Next
        End Function
        '
        Private Function GetKeyAsBytes(ByRef strInput As String) As Byte()
            ' Encoding.Default is the system's ANSI code page, so the same key text can give
            ' different bytes on systems with different code pages.
            GetKeyAsBytes = System.Text.Encoding.Default.GetBytes(strInput)
        End Function
        '
        Private Function Hex2(ByVal x As Object) As String
            ' Only the low byte is kept, and values below 16 get a leading 0. For example, 10
            ' gives "0A", and 300 gives 300 And 255 = 44, written "2C".
            x = x And 255
            If x < 16 Then
                Hex2 = "0" & Hex(x)
            Else
                Hex2 = Hex(x)
            End If
        End Function

        ''' <summary>
        ''' Key schedule. It first restores the initial tables, then XORs each of the 18 subkeys
        ''' with 32 bits taken from the key bytes in a repeating cycle. Next it enciphers a running
        ''' pair that starts at zero and overwrites the subkeys two at a time, then all S-box
        ''' entries, with the successive outputs. Each encipherment uses the tables as already
        ''' updated, so the order of filling matters.
        ''' </summary>
        Private Sub Digest(ByRef aBytes() As Byte, ByRef nKeyBytes As Long)

            Dim x As Long
            Dim i As Long
            Dim j As Long
            Dim k As Long
            Dim lngBuff As Long
            Dim lngDataL As Long
            Dim lngDataR As Long
            ' Restoring the fixed starting tables first makes the schedule independent of any
            ' earlier key.
            Call InitialTables()
            i = MAXROUNDS + 2
            j = 0
            k = 0
            '
            Do While (i > 0)
                lngBuff = 0
                For x = 0 To 3
                    ' ShiftLongLeft moves the word up one byte before the next key byte is ORed
                    ' in, so four bytes form one word with the first byte highest. j wraps at
                    ' nKeyBytes: a 3-byte key a, b, c gives the words abca, bcab, cabc.
                    lngBuff = ShiftLongLeft(lngBuff) Or aBytes(j)
                    j = j + 1
                    If j >= nKeyBytes Then j = 0
                Next x
                P_subkey(k) = P_subkey(k) Xor lngBuff
                i = i - 1
                k = k + 1

            Loop
            lngDataL = 0
            lngDataR = 0
            i = 0
            ' The 18 subkeys are replaced in nine steps of two. The pair carries over into the
            ' S-box loop below without being reset.
            Do While (i <= MAXROUNDS + 1)
                Call BFEncipher(lngDataL, lngDataR)
                P_subkey(i) = lngDataL
                P_subkey(i + 1) = lngDataR
                i = i + 2
            Loop
            '
            For i = 0 To 3
                ' Each box takes 128 encipherments of two entries each, 512 in total across the
                ' four boxes.
                For j = 0 To 255 Step 2
                    Call BFEncipher(lngDataL, lngDataR)
                    S_sbox(i, j) = lngDataL
                    S_sbox(i, j + 1) = lngDataR
                Next j
            Next i
        End Sub
        '
        '---------------------------------------------------
        Private Sub InitialTables()
            ' Resets the tables to their fixed starting values before each key schedule.
            Call InitPS()
        End Sub
        '
        Private Function InitializeHashTable(ByRef aBytes() As Byte) As Boolean
            ' Counts the key bytes and caps the count at MAXKEYBYTES, so a 60-byte key is digested
            ' as its first 56 bytes.
            Dim nKeyBytes As Long

            nKeyBytes = UBound(aBytes) - LBound(aBytes) + 1
            'The key is cut to MAXKEYBYTES bytes
            If nKeyBytes > MAXKEYBYTES Then nKeyBytes = MAXKEYBYTES
            If nKeyBytes < 0 Then
                InitializeHashTable = False
                Exit Function
            End If
            Call Digest(aBytes, nKeyBytes)
            InitializeHashTable = True
        End Function
        '
        ' For VB there are no unsigned longs, so the hex values
        ' above 7FFFFFFF are stored as negatives.
        '
        Private Sub InitPS()
            ' Fixed starting subkeys, one per P_subkey entry, copied in by the loop below.
            Dim initPValues() As Integer = {608135816, -2052912941, 320440878, 57701188, -1542899678, 698298832, _
                137296536, -330404727, 1160258022, 953160567, -1101764913, 887688300, -1062458953, -914599715, _
                1065670069, -1253635817, -1843997223, -1988494565}
            ' Fixed starting values for the four S-boxes, 256 per box, copied row by row into
            ' S_sbox.
            Dim initSValues(,) As Integer = { _
                {-785314906, -1730169428, 805139163, -803545161, -1193168915, 1780907670, -1166241723, -248741991, _
                614570311, -1282315017, 134345442, -2054226922, 1667834072, 1901547113, -1537671517, -191677058, _
                227898511, 1921955416, 1904987480, -2112533778, 2069144605, -1034266187, -1674521287, 720527379, _
                -976113629, 677414384, -901678824, -1193592593, -1904616272, 1614419982, 1822297739, -1340175810, _
                -686458943, -1120842969, 2024746970, 1432378464, -430627341, -1437226092, 1464375394, 1676153920, _
                1439316330, 715854006, -1261675468, 289532110, -1588296017, 2087905683, -1276242927, 1668267050, _
                732546397, 1947742710, -832815594, -1685613794, -1344882125, 1814351708, 2050118529, 680887927, _
                999245976, 1800124847, -994056165, 1713906067, 1641548236, -81679983, 1216130144, 1575780402, _
                -276538019, -377129551, -601480446, -345695352, 596196993, -745100091, 258830323, -2081144263, _
                772490370, -1534844924, 1774776394, -1642095778, 566650946, -152474470, 1728879713, -1412200208, _
                1783734482, -665571480, -1777359064, -1420741725, 1861159788, 326777828, -1170476976, 2130389656, _
                -1578015459, 967770486, 1724537150, -2109534584, -1930525159, 1164943284, 2105845187, 998989502, _
                -529566248, -2050940813, 1075463327, 1455516326, 1322494562, 910128902, 469688178, 1117454909, _
                936433444, -804646328, -619713837, 1240580251, 122909385, -2137449605, 634681816, -152510729, _
                -469872614, -1233564613, -1754472259, 79693498, -1045868618, 1084186820, 1583128258, 426386531, _
                1761308591, 1047286709, 322548459, 995290223, 1845252383, -1691314900, -863943356, -1352745719, _
                -1092366332, -567063811, 1712269319, 422464435, -1060394921, 1170764815, -771006663, -1177289765, _
                1434042557, 442511882, -694091578, 1076654713, 1738483198, -81812532, -1901729288, -617471240, _
                1014306527, -43947243, 793779912, -1392160085, 842905082, -48003232, 1395751752, 1040244610, _
                -1638115397, -898659168, 445077038, -552113701, -717051658, 679411651, -1402522938, -1940957837, _
                1767581616, -1144366904, -503340195, -1192226400, 284835224, -48135240, 1258075500, 768725851, _
                -1705778055, -1225243291, -762426948, 1274779536, -505548070, -1530167757, 1660621633, -823867672, _
                -283063590, 913787905, -797008130, 737222580, -1780753843, -1366257256, -357724559, 1804850592, _
                -795946544, -1345903136, -1908647121, -1904896841, -1879645445, -233690268, -2004305902, -1878134756, _
                1336762016, 1754252060, -774901359, -1280786003, 791618072, -1106372745, -361419266, -1962795103, _
                -442446833, -1250986776, 413987798, -829824359, -1264037920, -49028937, 2093235073, -760370983, _
                375366246, -2137688315, -1815317740, 555357303, -424861595, 2008414854, -950779147, -73583153, _
                -338841844, 2067696032, -700376109, -1373733303, 2428461, 544322398, 577241275, 1471733935, _
                610547355, -267798242, 1432588573, 1507829418, 2025931657, -648391809, 545086370, 48609733, _
                -2094660746, 1653985193, 298326376, 1316178497, -1287180854, 2064951626, 458293330, -1705826027, _
                -703637697, -1130641692, 727753846, -2115603456, 146436021, 1461446943, -224990101, 705550613, _
                -1235000031, -407242314, -13368018, -981117340, 1404054877, -1449160799, 146425753, 1854211946}, _
                {1266315497, -1246549692, -613086930, -1004984797, -1385257296, 1235738493, -1662099272, -1880247706, _
                -324367247, 1771706367, 1449415276, -1028546847, 422970021, 1963543593, -1604775104, -468174274, _
                1062508698, 1531092325, 1804592342, -1711849514, -1580033017, -269995787, 1294809318, -265986623, _
                1289560198, -2072974554, 1669523910, 35572830, 157838143, 1052438473, 1016535060, 1802137761, _
                1753167236, 1386275462, -1214491899, -1437595849, 1040679964, 2145300060, -1904392980, 1461121720, _
                -1338320329, -263189491, -266592508, 33600511, -1374882534, 1018524850, 629373528, -603381315, _
                -779021319, 2091462646, -1808644237, 586499841, 988145025, 935516892, -927631820, -1695294041, _
                -1455136442, 265290510, -322386114, -1535828415, -499593831, 1005194799, 847297441, 406762289, _
                1314163512, 1332590856, 1866599683, -167115585, 750260880, 613907577, 1450815602, -1129346641, _
                -560302305, -644675568, -1282691566, -590397650, 1427272223, 778793252, 1343938022, -1618686585, _
                2052605720, 1946737175, -1130390852, -380928628, -327488454, -612033030, 1661551462, -1000029230, _
                -283371449, 840292616, -582796489, 616741398, 312560963, 711312465, 1351876610, 322626781, _
                1910503582, 271666773, -2119403562, 1594956187, 70604529, -677132437, 1007753275, 1495573769, _
                -225450259, -1745748998, -1631928532, 504708206, -2031925904, -353800271, -2045878774, 1514023603, _
                1998579484, 1312622330, 694541497, -1712906993, -2143385130, 1382467621, 776784248, -1676627094, _
                -971698502, -1797068168, -1510196141, 503983604, -218673497, 907881277, 423175695, 432175456, _
                1378068232, -149744970, -340918674, -356311194, -474200683, -1501837181, -1317062703, 26017576, _
                -1020076561, -1100195163, 1700274565, 1756076034, -288447217, -617638597, 720338349, 1533947780, _
                354530856, 688349552, -321042571, 1637815568, 332179504, -345916010, 53804574, -1442618417, _
                -1250730864, 1282449977, -711025141, -877994476, -288586052, 1617046695, -1666491221, -1292663698, _
                1686838959, 431878346, -1608291911, 1700445008, 1080580658, 1009431731, 832498133, -1071531785, _
                -1688990951, -2023776103, -1778935426, 1648197032, -130578278, -1746719369, 300782431, 375919233, _
                238389289, -941219882, -1763778655, 2019080857, 1475708069, 455242339, -1685863425, 448939670, _
                -843904277, 1395535956, -1881585436, 1841049896, 1491858159, 885456874, -30872223, -293847949, _
                1565136089, -396052509, 1108368660, 540939232, 1173283510, -1549095958, -613658859, -87339056, _
                -951913406, -278217803, 1699691293, 1103962373, -669091426, -2038084153, -464828566, 1031889488, _
                -815619598, 1535977030, -58162272, -1043876189, 2132092099, 1774941330, 1199868427, 1452454533, _
                157007616, -1390851939, 342012276, 595725824, 1480756522, 206960106, 497939518, 591360097, _
                863170706, -1919713727, -698356495, 1814182875, 2094937945, -873565088, 1082520231, -831049106, _
                -1509457788, 435703966, -386934699, 1641649973, -1452693590, -989067582, 1510255612, -2146710820, _
                -1639679442, -1018874748, -36346107, 236887753, -613164077, 274041037, 1734335097, -479771840, _
                -976997275, 1899903192, 1026095262, -244449504, 356393447, -1884275382, -421290197, -612127241}, _
                {-381855128, -1803468553, -162781668, -1805047500, 1091903735, 1979897079, -1124832466, -727580568, _
                -737663887, 857797738, 1136121015, 1342202287, 507115054, -1759230650, 337727348, -1081374656, _
                1301675037, -1766485585, 1895095763, 1721773893, -1078195732, 62756741, 2142006736, 835421444, _
                -1762973773, 1442658625, -635090970, -1412822374, 676362277, 1392781812, 170690266, -373920261, _
                1759253602, -683120384, 1745797284, 664899054, 1329594018, -393761396, -1249058810, 2062866102, _
                -1429332356, -751345684, -830954599, 1080764994, 553557557, -638351943, -298199125, 991055499, _
                499776247, 1265440854, 648242737, -354183246, 980351604, -581221582, 1749149687, -898096901, _
                -83167922, -654396521, 1161844396, -1169648345, 1431517754, 545492359, -26498633, -795437749, _
                1437099964, -1592419752, -861329053, -1713251533, -1507177898, 1060185593, 1593081372, -1876348548, _
                -34019326, 69676912, -2135222948, 86519011, -1782508216, -456757982, 1220612927, -955283748, _
                133810670, 1090789135, 1078426020, 1569222167, 845107691, -711212847, -222510705, 1091646820, _
                628848692, 1613405280, -537335645, 526609435, 236106946, 48312990, -1352249391, -892239595, _
                1797494240, 859738849, 992217954, -289490654, -2051890674, -424014439, -562951028, 765654824, _
                -804095931, -1783130883, 1685915746, -405998096, 1414112111, -2021832454, -1013056217, -214004450, _
                172450625, -1724973196, 980381355, -185008841, -1475158944, -1578377736, -1726226100, -613520627, _
                -964995824, 1835478071, 660984891, -590288892, -248967737, -872349789, -1254551662, 1762651403, _
                1719377915, -824476260, -1601057013, -652910941, -1156370552, 1364962596, 2073328063, 1983633131, _
                926494387, -871278215, -2144935273, -198299347, 1749200295, -966120645, 309677260, 2016342300, _
                1779581495, -1215147545, 111262694, 1274766160, 443224088, 298511866, 1025883608, -488520759, _
                1145181785, 168956806, -653464466, -710153686, 1689216846, -628709281, -1094719096, 1692713982, _
                -1648590761, -252198778, 1618508792, 1610833997, -771914938, -164094032, 2001055236, -684262196, _
                -2092799181, -266425487, -1333771897, 1006657119, 2006996926, -1108824540, 1430667929, -1084739999, _
                1314452623, -220332638, -193663176, -2021016126, 1399257539, -927756684, -1267338667, 1190975929, _
                2062231137, -1960976508, -2073424263, -1856006686, 1181637006, 548689776, -1932175983, -922558900, _
                -1190417183, -1149106736, 296247880, 1970579870, -1216407114, -525738999, 1714227617, -1003338189, _
                -396747006, 166772364, 1251581989, 493813264, 448347421, 195405023, -1584991729, 677966185, _
                -591930749, 1463355134, -1578971493, 1338867538, 1343315457, -1492745222, -1610435132, 233230375, _
                -1694987225, 2000651841, -1017099258, 1638401717, -266896856, -1057650976, 6314154, 819756386, _
                300326615, 590932579, 1405279636, -1027467724, -1144263082, -1866680610, -335774303, -833020554, _
                1862657033, 1266418056, 963775037, 2089974820, -2031914401, 1917689273, 448879540, -744572676, _
                -313240200, 150775221, -667058989, 1303187396, 508620638, -1318983944, -1568336679, 1817252668, _
                1876281319, 1457606340, 908771278, -574175177, -677760460, -1838972398, 1729034894, 1080033504}, _
                {976866871, -738527793, -1413318857, 1522871579, 1555064734, 1336096578, -746444992, -1715692610, _
                -720269667, -1089506539, -701686658, -956251013, -1215554709, 564236357, -1301368386, 1781952180, _
                1464380207, -1131123079, -962365742, 1699332808, 1393555694, 1183702653, -713881059, 1288719814, _
                691649499, -1447410096, -1399511320, -1101077756, -1577396752, 1781354906, 1676643554, -1702433246, _
                -1064713544, 1126444790, -1524759638, -1661808476, -2084544070, -1679201715, -1880812208, -1167828010, _
                673620729, -1489356063, 1269405062, -279616791, -953159725, -145557542, 1057255273, 2012875353, _
                -2132498155, -2018474495, -1693849939, 993977747, -376373926, -1640704105, 753973209, 36408145, _
                -1764381638, 25011837, -774947114, 2088578344, 530523599, -1376601957, 1524020338, 1518925132, _
                -534139791, -535190042, 1202760957, -309069157, -388774771, 674977740, -120232407, 2031300136, _
                2019492241, -311074731, -141160892, -472686964, 352677332, -1997247046, 60907813, 90501309, _
                -1007968747, 1016092578, -1759044884, -1455814870, 457141659, 509813237, -174299397, 652014361, _
                1966332200, -1319764491, 55981186, -1967506245, 676427537, -1039476232, -1412673177, -861040033, _
                1307055953, 942726286, 933058658, -1826555503, -361066302, -79791154, 1361170020, 2001714738, _
                -1464409218, -1020707514, 1222529897, 1679025792, -1565652976, -580013532, 1770335741, 151462246, _
                -1281735158, 1682292957, 1483529935, 471910574, 1539241949, 458788160, -858652289, 1807016891, _
                -576558466, 978976581, 1043663428, -1129001515, 1927990952, -94075717, -1922690386, -1086558393, _
                -761535389, 1412390302, -1362987237, -162634896, 1947078029, -413461673, -126740879, -1353482915, _
                1077988104, 1320477388, 886195818, 18198404, -508558296, -1785185763, 112762804, -831610808, _
                1866414978, 891333506, 18488651, 661792760, 1628790961, -409780260, -1153795797, 876946877, _
                -1601685023, 1372485963, 791857591, -1608533303, -534984578, -1127755274, -822013501, -1578587449, _
                445679433, -732971622, -790962485, -720709064, 54117162, -963561881, -1913048708, -525259953, _
                -140617289, 1140177722, -220915201, 668550556, -1080614356, 367459370, 261225585, -1684794075, _
                -85617823, -826893077, -1029151655, 314222801, -1228863650, -486184436, 282218597, -888953790, _
                -521376242, 379116347, 1285071038, 846784868, -1625320142, -523005217, -744475605, -1989021154, _
                453669953, 1268987020, -977374944, -1015663912, -550133875, -1684459730, -435458233, 266596637, _
                -447948204, 517658769, -832407089, -851542417, 370717030, -47440635, -2070949179, -151313767, _
                -182193321, -1506642397, -1817692879, 1456262402, -1393524382, 1517677493, 1846949527, -1999473716, _
                -560569710, -2118563376, 1280348187, 1908823572, -423180355, 846861322, 1172426758, -1007518822, _
                -911584259, 1655181056, -1155153950, 901632758, 1897031941, -1308360158, -1228157060, -847864789, _
                1393639104, 373351379, 950779232, 625454576, -1170726756, -146354570, 2007998917, 544563296, _
                -2050228658, -1964470824, 2058025392, 1291430526, 424198748, 50039436, 29584100, -689184263, _
                -1865090967, -1503863136, 1057563949, -1039604065, -1219600078, -831004069, 1469046755, 985887462}}
            Dim i As Integer
            Dim j As Integer

            For i = 0 To MAXROUNDS + 1
                P_subkey(i) = initPValues(i)
            Next i

            For i = 0 To 3
                For j = 0 To 255
                    S_sbox(i, j) = initSValues(i, j)
                Next j
            Next i
        End Sub

        ''' <summary>
        ''' Shifts a 32-bit value left by 8 bits and drops the top byte: bits 0 to 22 are multiplied
        ''' by 256 and bit 23 becomes the sign bit. Example: &amp;HABCDEF gives &amp;H2BCDEF00 from
        ''' the masked multiply. Since bit 23 is set, the result becomes &amp;HABCDEF00, held as a
        ''' negative number.
        ''' </summary>
        Private Function ShiftLongLeft(ByRef wordX As Long) As Long
            Dim lngResult As Long
            lngResult = (wordX And &H7FFFFF) * 256
            If (wordX And &H800000) <> 0 Then
                lngResult = lngResult Or &H80000000
            End If
            ShiftLongLeft = lngResult
        End Function

        ''' <summary>
        ''' Round function: splits x into bytes a (highest) to d (lowest) and returns ((S0[a] +
        ''' S1[b]) Xor S2[c]) + S3[d], with both additions taken modulo 2^32 through UnsignedAdd.
        ''' </summary>
        Private Function F(ByRef x As Long) As Long
            Dim a As Byte
            Dim b As Byte
            Dim C As Byte
            Dim d As Byte
            Dim y As Long

            Call LongToWord4(x, a, b, C, d)
            y = UnsignedAdd(S_sbox(0, a), S_sbox(1, b))
            y = y Xor S_sbox(2, C)
            y = UnsignedAdd(y, S_sbox(3, d))
            F = y

        End Function
        '
        Private Sub LongToWord4(ByVal w As Long, ByRef a As Byte, ByRef b As Byte, ByRef C As Byte, ByRef d As Byte)
            ' Extracts the bytes from high to low. Masking before the division leaves the low bits
            ' zero, so the integer division is exact even for negative values. Example: &H12345678
            ' gives a = &H12, b = &H34, C = &H56, d = &H78.
            a = (w And &HFF000000) \ &H1000000 And &HFF
            b = (w And &HFF0000) \ &H10000 And &HFF
            C = (w And &HFFFFFF00) \ &H100 And &HFF
            d = (w And &HFF) And &HFF
        End Sub
        '
        Private Function UnsignedAdd(ByRef wordA As Long, ByRef wordB As Long) As Long
            ' Adds two 32-bit values as unsigned numbers through Double and wraps at 2^32.
            ' Example: -1 (unsigned 4294967295) plus 2 is 4294967297, and subtracting MODULUS
            ' gives 1.
            Dim dblSum As Double
            dblSum = LongToDouble(wordA) + LongToDouble(wordB)
            If dblSum >= MODULUS Then
                dblSum = dblSum - MODULUS
            End If
            UnsignedAdd = DoubleToLong(dblSum)
        End Function
        '
        Private Function LongToDouble(ByRef value As Long) As Double
            ' Negative values stand for the unsigned values from 2^31 upward; adding MODULUS gives
            ' that unsigned value, so -1 becomes 4294967295.
            If value < 0 Then
                LongToDouble = value + MODULUS
            Else
                LongToDouble = value
            End If
        End Function
        ''' <summary>
        ''' Inverse of LongToDouble for 0 up to 2^32 - 1: values above TOPLONG come back negative,
        ''' so 3000000000 gives -1294967296. Anything outside that range raises runtime error 6, the
        ''' VB Overflow error.
        ''' </summary>
        Private Function DoubleToLong(ByRef value As Double) As Long
            If value < 0 Or value >= MODULUS Then Error 6
            If value <= TOPLONG Then
                DoubleToLong = value
            Else
                DoubleToLong = value - MODULUS
            End If
        End Function
    End Class
End Namespace
