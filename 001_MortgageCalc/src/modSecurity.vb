Imports System.IO
Imports System.Security.Cryptography
Imports Microsoft.Win32
Imports Microsoft.WindowsMobile.Status

Module modSecurity

    Public keyEncryptionKey As New DESCryptoServiceProvider


    Public Sub DemoRegistry()
        On Error GoTo errHandler

        Call subUpdateRegistryKey("SOFTWARE\ObbeVik\")
        Call subUpdateRegistryKey("SOFTWARE\ObbeVik\" + frmMain.GetType.Assembly.GetName.Name)
        Call subUpdateRegistryKeyValue("SOFTWARE\ObbeVik\" + frmMain.GetType.Assembly.GetName.Name, "Code", "whateverthevalue")
        Dim msg As String = funGetRegistryKey("SOFTWARE\ObbeVik\" + frmMain.GetType.Assembly.GetName.Name, "Code")
        MsgBox(msg)
        Exit Sub

errHandler:
        MsgBox("Error:" + vbLf + Err.Description)
    End Sub

    Public Sub DemoEncryptionWithDES()
        On Error GoTo errHandler

        Call subInitSecurity()

        Dim DecryptedText As String
        Dim strOriginalText As String = "This is a text that will be encrypted... and then decrypted."
        Dim strEncryptedtext As String = funEncrypt(strOriginalText, keyEncryptionKey)

        MsgBox(strEncryptedtext)
        DecryptedText = funDecrypt(strEncryptedtext, keyEncryptionKey)
        MsgBox(DecryptedText)

        Exit Sub
errHandler:
        MsgBox("Error:" + vbLf + Err.Description)
    End Sub

    Public Sub subInitSecurity()
        On Error GoTo errHandler

        Dim strTmp As String
        strTmp = Format(1, "000") + Format(2, "000") + Format(3, "000") + _
            Format(4, "000") + Format(5, "000") + Format(6, "000") + _
            Format(7, "000") + Format(8, "000")
        keyEncryptionKey.Key = funStringToByteArray(strTmp)
        keyEncryptionKey.IV = funStringToByteArray(strTmp)


        'if software is not registered and trial period is expired
        If funIsRegistered() = False Then
            If funIsTrialPeriodActive() = False Then
                frmMain.pnlMain.Enabled = False
            End If
        Else
            frmMain.pnlMain.Enabled = True
        End If

        Exit Sub
errHandler:
        MsgBox("Error:" + vbLf + Err.Description)
    End Sub

    'Function encrypts a string using supplied key and return a string containing the encrypted variable.
    Public Function funEncrypt(ByVal strTextToEncrypt As String, _
        ByVal key As System.Security.Cryptography.SymmetricAlgorithm) As String
        On Error GoTo errHandler

        Dim strEncrypted As String
        Dim bytEncrypted As Byte()

        '(1). Encrypt the text using supplied key. Store te result into a byte array.
        bytEncrypted = funEncryptInternal(strTextToEncrypt, key)

        '(2). Convert the encrypted data from byte array to string (each BYTE taken up to 3 digits).
        strEncrypted = funByteArrayToString(bytEncrypted)

        Return strEncrypted

errHandler:
        MsgBox("Error:" + vbLf + Err.Description)
        Exit Function
    End Function

    'Function encrypts a string using supplied key and return the encrypted data as byte array.
    Public Function funEncryptInternal(ByVal PlainText As String, ByVal key As System.Security.Cryptography.SymmetricAlgorithm) As Byte()
        On Error GoTo errHandler

        'Create a memory stream.
        Dim stmMemoryStream As New System.IO.MemoryStream()
        'Create a CryptoStream using the memory stream and the 
        'CSP DESCryptoServiceProvider key. 
        Dim csEncryptor As New System.Security.Cryptography.CryptoStream( _
                                                        stmMemoryStream, _
                                                        key.CreateEncryptor(), _
                                                        System.Security.Cryptography.CryptoStreamMode.Write)
        'Create a StreamWriter.
        Dim swEncrypt As New System.IO.StreamWriter(csEncryptor)
        'Write all data to the crypto stream and flush it.
        swEncrypt.WriteLine(PlainText)
        swEncrypt.Close()
        csEncryptor.Close()
        'Get an array of bytes that represents 
        'the memory stream.
        Dim bytEncrypted() As Byte = stmMemoryStream.ToArray()
        'Close the memory stream.
        stmMemoryStream.Close()

        'Return encrypted data.
        Return bytEncrypted

errHandler:
        MsgBox("Error:" + vbLf + Err.Description)
        Exit Function
    End Function

    'Function decrypts data and returns decrypted text as string. 
    'The string is stored as byte array inside the function and is converted to string.
    Public Function funDecrypt(ByVal strTextToDecrypt As String, _
        ByVal key As System.Security.Cryptography.SymmetricAlgorithm) As String
        On Error GoTo errHandler

        Dim bytTextToDecrypt As Byte()
        Dim strDecrypted As String

        '(1). Convert the encrypted data from a string to a byte array (3 decimals per byte).
        bytTextToDecrypt = funStringToByteArray(strTextToDecrypt)

        '(2). Decrypt the byte array. 
        strDecrypted = funDecryptInternal(bytTextToDecrypt, key)

        Return strDecrypted

errHandler:
        MsgBox("Error:" + vbLf + Err.Description)
        Exit Function
    End Function

    'Function decrypts data and returns decrypted text as string. 
    Public Function funDecryptInternal(ByVal CypherText As Byte(), _
        ByVal key As System.Security.Cryptography.SymmetricAlgorithm) As String
        On Error GoTo errHandler

        'Create a new MemoryStream using the passed 
        'array of encrypted data. 
        Dim msDecrypt As New System.IO.MemoryStream(CypherText)
        'Create a CryptoStream using the MemoryStream 
        'and the CSP DESCryptoServiceProvider key. 
        Dim csDecrypt As New System.Security.Cryptography.CryptoStream( _
                                                          msDecrypt, _
                                                          key.CreateDecryptor(), _
                                                          System.Security.Cryptography.CryptoStreamMode.Read)
        'Create a StreamReader.
        Dim srDecrypt As New System.IO.StreamReader(csDecrypt)

        'Read the decrypted bytes from the decrypting stream and 
        'place them in a string.
        Dim tmpDecrytpedText As String = srDecrypt.ReadLine()
        srDecrypt.Close()
        csDecrypt.Close()
        msDecrypt.Close()

        Return tmpDecrytpedText

errHandler:
        MsgBox("Error:" + vbLf + Err.Description)
        Exit Function
    End Function

    'Function takes a byte array and returns its string representation. 
    'If string contents are 5ab56 the resulting array will be string '005'+'171'+'086'. 
    'This is very simple way to convert from bytes to string with very low speed. 
    'In case of encrypted data, for each 256 bits of encrypted data the resulting string will be 768 chars (3 for each byte). 
    Public Function funByteArrayToString(ByVal bytBuffer As Byte()) As String
        On Error GoTo errHandler

        Dim tmpByteArray As String = "", i As Long

        For i = LBound(bytBuffer) To UBound(bytBuffer)
            tmpByteArray = tmpByteArray + Format(bytBuffer(i), "000")
        Next

        Return tmpByteArray

errHandler:
        MsgBox("Error:" + vbLf + Err.Description)
        Exit Function
    End Function

    'Function takes a string and converts that string into bytes that are stored inside a byte array.
    Public Function funStringToByteArray(ByVal strString As String) As Byte()
        Dim bytArray() As Byte = Nothing
        On Error GoTo errHandler

        Dim i As Long

        For i = 0 To (Len(strString) / 3) - 1
            ReDim Preserve bytArray(i)
            If CInt(Mid(strString, i * 3 + 1, 3)) < 256 Then
                bytArray(i) = Byte.Parse(Mid(strString, i * 3 + 1, 3))
            End If
        Next

        Return bytArray

errHandler:
        MsgBox("Error:" + vbLf + Err.Description)
        Exit Function
    End Function

    Public Sub subUpdateRegistryKey(ByVal strKeyPath As String)
        On Error GoTo errHandler

        Registry.LocalMachine.CreateSubKey(strKeyPath)
        Registry.LocalMachine.Close()
        Registry.LocalMachine.Flush()

        Exit Sub
errHandler:
        MsgBox("Error:" + vbLf + Err.Description)
    End Sub

    Public Sub subUpdateRegistryKeyValue(ByVal strKeyPath As String, ByVal strKeyValueName As String, _
        ByVal strKeyValue As String)
        On Error GoTo errHandler

        Dim myKey As RegistryKey = Nothing

        myKey = Registry.LocalMachine.CreateSubKey(strKeyPath)
        myKey.SetValue(strKeyValueName, strKeyValue)
        myKey.Close()
        myKey.Flush()

        Exit Sub
errHandler:
        MsgBox("Error:" + vbLf + Err.Description)
    End Sub

    Public Function funGetRegistryKey(ByVal strKeyPath As String, ByVal strKeyValueName As String) As String
        On Error GoTo errHandler

        Dim myKey As RegistryKey = Nothing
        Dim key As String

        myKey = Registry.LocalMachine.OpenSubKey(strKeyPath)
        If myKey IsNot Nothing Then
            key = CStr(myKey.GetValue(strKeyValueName))
            myKey.Close()
            myKey.Flush()
        Else
            key = ""
        End If

        Return key

errHandler:
        MsgBox("Error:" + vbLf + Err.Description)
        Exit Function
    End Function


    Public Function funIsRegistered() As Boolean
        On Error GoTo errHandler

        'if software is not registered inside registry then ... leave
        Dim tmp As String = funGetRegistryKey("SOFTWARE\ObbeVik\" + _
                                                           frmMain.GetType.Assembly.GetName.Name, "RegistrationCode")
        If tmp = Nothing Or tmp = "" Then
            Return False
        End If

        'if software is registered then decrypt key and compare it with calculated RPN on decrypted key

        'decrypt key and extract key value
        Dim strDecrypt As String = funDecrypt(tmp, keyEncryptionKey)

        'compare real key to calculated RPN key
        If strDecrypt = funCalculateRPN(frmMain.GetType.Assembly.GetName.Name, _
                                               SystemState.OwnerName) Then
            Return True
        Else
            Return False
        End If

errHandler:
        MsgBox("Error:" + vbLf + Err.Description)
        Exit Function
    End Function


    'if written registration key is correct then register the software inside Win Mobile registry
    Public Sub subRegisterSoftware(ByVal strDecryptedRegistrationCode As String)
        On Error GoTo errHandler

        If strDecryptedRegistrationCode = "" Then
            MsgBox("Registration code cannot be empty!")
            Exit Sub
        End If

        If Not IsNumeric(strDecryptedRegistrationCode) Then
            MsgBox("Registration code has to be a numeric value!")
            Exit Sub
        End If

        If strDecryptedRegistrationCode = funCalculateRPN(frmMain.GetType.Assembly.GetName.Name, _
                                               SystemState.OwnerName) Then
            'register software
            Dim strEncrypt As String = funEncrypt(strDecryptedRegistrationCode, keyEncryptionKey)

            Call subUpdateRegistryKey("SOFTWARE\ObbeVik\")
            Call subUpdateRegistryKey("SOFTWARE\ObbeVik\" + frmMain.GetType.Assembly.GetName.Name)
            Call subUpdateRegistryKeyValue("SOFTWARE\ObbeVik\" + frmMain.GetType.Assembly.GetName.Name, _
                                          "RegistrationCode", strEncrypt)

            MsgBox("Thank you for registering " + frmMain.GetType.Assembly.GetName.Name)
        Else
            'software registration is not correct
            MsgBox("Registration code is invalid.")
        End If

        Exit Sub

errHandler:
        MsgBox("Error:" + vbLf + Err.Description)
        Exit Sub
    End Sub

    Public Function funIsTrialPeriodActive() As Boolean
        On Error GoTo errHandler

        'get software installation key if any
        'if there is no software installation in registry then set current date and time as installation date
        'if there is software installation date in registry then check if the trial period expired
        ''if the trial period is still active return true and 
        ''if trial period is expired then return false

        Dim strDecrypt As String
        Dim dateInstallation As DateTime

        Dim Key As String = funGetRegistryKey("SOFTWARE\ObbeVik\" + _
                                                           frmMain.GetType.Assembly.GetName.Name, "Run")

        'if the key is empty then there is no date in registry ... write current date into registry
        If Key = Nothing Or Key = "" Then
            Call subUpdateRegistryKey("SOFTWARE\ObbeVik\")
            Call subUpdateRegistryKey("SOFTWARE\ObbeVik\" + frmMain.GetType.Assembly.GetName.Name)

            strDecrypt = Format(Now, "yyyy/MM/dd HH:mm:ss")

            'encrypt current date
            Key = funEncrypt(strDecrypt, keyEncryptionKey)

            Call subUpdateRegistryKeyValue("SOFTWARE\ObbeVik\" + frmMain.GetType.Assembly.GetName.Name, _
                                           "Run", Key)

            'return true since the trial period just started
            Return True
        End If

        'if installation date is detected then check if trial period has expired
        'if the trial period is not expired then return true
        'if the trial period is expired then return false

        'decrypt installation date
        strDecrypt = funDecrypt(Key, keyEncryptionKey)
        'convert string date to datetime
        dateInstallation = CDate(strDecrypt)

        'if current date is lower than install date + trial period (60 days) then return true
        If DateAdd(DateInterval.Day, 60, dateInstallation) > Now Then
            Return True
        Else
            Return False
        End If

errHandler:
        MsgBox("Error:" + vbLf + Err.Description)
        Exit Function
    End Function

    'function takes the string value and returns the calculated value of string value
    Public Function funCalculateRPNKey(ByVal strValue As String) As Double
        On Error GoTo errHandler

        'whatever the string has Sum it considering each character to be numeric represantion based on Asc() 
        Dim dblResult As Double = 0

        'key can only contain max 10 characters (if string is greater than 10 only take first 5 chars adn last 5 chars)
        If strValue.Length > 10 Then
            strValue = Left(strValue, 5) + Right(strValue, 5)
        End If

        'get a sum on string that can be only 10 caracters long max
        For i As Long = 1 To strValue.Length
            dblResult += Asc(Mid(strValue, i, 1))
        Next

        Return dblResult

errHandler:
        MsgBox("Error:" + vbLf + Err.Description)
        Exit Function
    End Function

    'returns calculated RPN based on application name and ownername
    Public Function funCalculateRPN(ByVal strAppName As String, ByVal strOwnerName As String) As Double
        On Error GoTo errHandler

        Dim dblRPN As Double

        Dim dblRPNAppName As Double = funCalculateRPNKey(strAppName)
        Dim dblRPNOwnerName As Double = funCalculateRPNKey(strOwnerName)


        'Replace the internal multiplier with your own value if you feel it is necessary. Default is 4.
        dblRPN = dblRPNAppName + dblRPNOwnerName * 4

        Return dblRPN

errHandler:
        MsgBox("Error:" + vbLf + Err.Description)
        Exit Function
    End Function

End Module
