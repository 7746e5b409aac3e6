Imports System.Security.Cryptography
Imports System.IO

Module Licencijavimas
#Region "1b - Crypto Code"
    ''' <summary>
    ''' Encrypts the text as UTF-8 through a CryptoStream using the given key and IV, and returns
    ''' the ciphertext as space-separated hex. The decrypt function reverses this when given the
    ''' same key and IV.
    ''' </summary>
    Function encrypt(ByVal plainText As String, ByVal Key() As Byte, ByVal IV() As Byte) As String
        Dim memoryStream As MemoryStream = Nothing
        Dim cryptoStream As CryptoStream = Nothing
        Dim streamWriter As StreamWriter = Nothing
        Dim rijndaelManaged As RijndaelManaged = Nothing
        Try
            rijndaelManaged = New RijndaelManaged()
            rijndaelManaged.Key = Key
            rijndaelManaged.IV = IV

            Dim encryptor As ICryptoTransform = rijndaelManaged.CreateEncryptor(rijndaelManaged.Key, rijndaelManaged.IV)
            memoryStream = New MemoryStream
            cryptoStream = New CryptoStream(memoryStream, encryptor, CryptoStreamMode.Write)
            streamWriter = New StreamWriter(cryptoStream)
            streamWriter.Write(plainText)
        Finally
            ' Closing the writer first flushes it into the crypto stream, which then writes the
            ' final padded block. The bytes are read only after all of this has run.
            If Not streamWriter Is Nothing Then
                streamWriter.Close()
            End If

            If Not cryptoStream Is Nothing Then
                cryptoStream.Close()
            End If

            If Not memoryStream Is Nothing Then
                memoryStream.Close()
            End If

            If Not rijndaelManaged Is Nothing Then
                rijndaelManaged.Clear()
            End If

        End Try
        ' MemoryStream.ToArray still works after Close, so the complete ciphertext, including the
        ' last block, is returned.
        Return ByteArrayToString(memoryStream.ToArray)
    End Function

    ''' <summary>
    ''' Each byte becomes uppercase hex with no leading zero, so {10, 255} gives "A FF". An empty
    ''' array gives an empty string, because UBound is -1 and the loop never runs.
    ''' </summary>
    Function ByteArrayToString(ByVal ByteArray() As Byte) As String
        Dim tempStr As String = ""

        For i As Integer = 0 To UBound(ByteArray)
            If i = 0 Then
                tempStr = Hex(ByteArray(i))
            Else
                tempStr = tempStr & " " & Hex(ByteArray(i))
            End If
        Next
        Return tempStr
    End Function
    ''' <summary>
    ''' Reverses ByteArrayToString by splitting on single spaces and parsing each piece as base 16,
    ''' so "A FF" gives {10, 255}. Any piece that is empty or not hex makes Convert.ToByte throw.
    ''' </summary>
    Function StringToByteArray(ByVal InString As String) As Byte()
        Dim sArr() As String = InString.Split(" "c)

        Dim tempByte(UBound(sArr)) As Byte

        For i As Integer = 0 To UBound(sArr)
            tempByte(i) = Convert.ToByte(sArr(i), 16)
        Next
        Return tempByte
    End Function

    ''' <summary>
    ''' Feeds the parsed bytes through a decrypting CryptoStream and reads all the text back. A
    ''' wrong key, wrong IV or damaged input normally surfaces as an exception from ReadToEnd or
    ''' from parsing, which InputLicenceKey catches.
    ''' </summary>
    Function decrypt(ByVal encrString As String, ByVal Key() As Byte, ByVal IV() As Byte) As String
        Dim memoryStream As MemoryStream = Nothing
        Dim cryptoStream As CryptoStream = Nothing
        Dim streamReader As StreamReader = Nothing
        Dim rijndaelManaged As RijndaelManaged = Nothing
        Dim plainText As String = Nothing

        Try
            rijndaelManaged = New RijndaelManaged()
            rijndaelManaged.Key = Key
            rijndaelManaged.IV = IV

            Dim decryptor As ICryptoTransform = rijndaelManaged.CreateDecryptor(rijndaelManaged.Key, rijndaelManaged.IV)
            Dim encrBytes As Byte() = StringToByteArray(encrString)

            memoryStream = New MemoryStream(encrBytes)
            cryptoStream = New CryptoStream(memoryStream, decryptor, CryptoStreamMode.Read)
            streamReader = New StreamReader(cryptoStream)

            plainText = streamReader.ReadToEnd()

        Finally
            If Not streamReader Is Nothing Then
                streamReader.Close()
            End If

            If Not cryptoStream Is Nothing Then
                cryptoStream.Close()
            End If

            If Not memoryStream Is Nothing Then
                memoryStream.Close()
            End If

            If Not rijndaelManaged Is Nothing Then
                rijndaelManaged.Clear()
            End If
        End Try

        Return plainText
    End Function

    ''' <summary>
    ''' TrialKey/TrialIV and MKey/MIV return arrays sized for a 256-bit key and a 128-bit IV, which
    ''' matches RijndaelManaged's default 128-bit block size.
    ''' </summary>
    Function TrialKey() As Byte()
        ' Placeholder: supply the 32-byte trial key
        Dim rkey(31) As Byte

        Return rkey
    End Function
    Function TrialIV() As Byte()
        ' Placeholder: supply the 16-byte trial IV
        Dim rIV(15) As Byte

        Return rIV
    End Function

    Function MKey() As Byte()
        ' Placeholder: supply the 32-byte licence key
        Dim rkey(31) As Byte

        Return rkey
    End Function
    Function MIV() As Byte()
        ' Placeholder: supply the 16-byte licence IV
        Dim rIV(15) As Byte

        Return rIV
    End Function

    ''' <summary>
    ''' Joins a number from 1 to 999, the fixed marker and a number from 1 to 9999, so 42 and 1234
    ''' give "42_vrixce1234".
    ''' </summary>
    Function GetSerialKey() As String
        Dim rGen As New Random
        Dim p1 As Integer = rGen.Next(1, 1000)
        Dim p2 As Integer = rGen.Next(1, 10000)
        Return p1.ToString & "_vrixce" & p2.ToString
    End Function

    Sub InputLicenceKey(ByVal kompoID As String)

        Dim isActivated As Boolean = False
        Dim lKey As String

        ' InputBox returns an empty string on Cancel, and the length check below treats that as no
        ' entry, so no message is shown.
        lKey = InputBox(myCommands.sAppName + " trial has expired, enter your Licence Key", myCommands.sAppName, "")

        If lKey.Length > 0 Then
            Dim r_licenceNum As String = ""
            Try
                r_licenceNum = decrypt(lKey, MKey, MIV)
            Catch
                ' Input that fails to decrypt jumps straight to the result message with
                ' isActivated still False.
                GoTo lEnd
            End Try
            'patikrinam ar tas pats reestras
            Dim p As Integer = InStr(r_licenceNum, "_", vbTextCompare)
            ' Takes the six characters after the first underscore, so "42_AB12CD..." gives p = 3
            ' and "AB12CD". With no underscore, InStr gives 0 and the first six characters are
            ' used. The result must then equal kompoID exactly.
            r_licenceNum = Mid(r_licenceNum, p + 1, 6)
            If r_licenceNum = kompoID Then
                'jeigu viskas kerai tai isivedam i reestra raktazodi
                Dim regForKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True).OpenSubKey(myCommands.programKey)
                Dim s() As String = regForKey.GetSubKeyNames()
                For Each subkey As String In s
                    If subkey.Equals(myCommands.sAppName, StringComparison.OrdinalIgnoreCase) Then
                        regForKey.OpenSubKey(myCommands.sAppName, True).SetValue("P3", lKey, Microsoft.Win32.RegistryValueKind.String)
                        isActivated = True
                        myCommands.ProgramActive = True
                    End If
                Next

            End If
lEnd:
            ' Reached both after a normal check and after a failed decrypt, so either way the user
            ' sees exactly one result message.
            If isActivated Then
                MsgBox(myCommands.sAppName + " successfuly activated", , myCommands.sAppName)
            Else
                MsgBox("Invalid License Key", , myCommands.sAppName)
            End If
        End If

    End Sub

#End Region

End Module
