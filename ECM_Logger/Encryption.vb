''' <summary>
''' Symmetric encryption shared by the tools: the licence file (Motors.LicenseManager.License),
''' the serial-traffic log (ECM_ComPort_IO_Lib.SerialPort) and the model/map files (MMEncryptor).
''' Rijndael with the default 128-bit block, CBC and PKCS7 padding; every cipher text starts
''' with its IV, the same layout that SyvaRa.MemoryMap and SecondaryMemoryMap read.
''' </summary>
Public Class Encryption

    ''' <summary>
    ''' Key placeholder (32 bytes, a 256-bit Rijndael key).
    ''' </summary>
    Public Shared CryptoKey As Byte() = { _
                            &H0, &H0, &H0, &H0, _
                            &H0, &H0, &H0, &H0, _
                            &H0, &H0, &H0, &H0, _
                            &H0, &H0, &H0, &H0, _
                            &H0, &H0, &H0, &H0, _
                            &H0, &H0, &H0, &H0, _
                            &H0, &H0, &H0, &H0, _
                            &H0, &H0, &H0, &H0}

    ''' <summary>
    ''' Encrypts the bytes with a fresh IV and returns IV followed by the cipher text.
    ''' </summary>
    Private Shared Function EncryptBytes(ByVal plain As Byte()) As Byte()
        Using Rijndael As New RijndaelManaged()
            Using encryptor As ICryptoTransform = Rijndael.CreateEncryptor(CryptoKey, Rijndael.IV)
                Return Rijndael.IV.Concat(encryptor.TransformFinalBlock(plain, 0, plain.Length)).ToArray()
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Reverses EncryptBytes: the first block is the IV, the rest the cipher text.
    ''' </summary>
    Private Shared Function DecryptBytes(ByVal cipher As Byte()) As Byte()
        Using Rijndael As New RijndaelManaged()
            Dim IV(Rijndael.IV.Length - 1) As Byte
            Array.Copy(cipher, IV, IV.Length)
            Using decryptor As ICryptoTransform = Rijndael.CreateDecryptor(CryptoKey, IV)
                Return decryptor.TransformFinalBlock(cipher, IV.Length, cipher.Length - IV.Length)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Encrypts a string (UTF-8) and returns the IV and cipher text as Base64, one log line.
    ''' </summary>
    Public Shared Function EncryptString(ByVal plainText As String) As String
        Return Convert.ToBase64String(EncryptBytes(Encoding.UTF8.GetBytes(plainText)))
    End Function

    ''' <summary>
    ''' Reverses EncryptString: Base64 of IV and cipher text back to the string (UTF-8).
    ''' </summary>
    Public Shared Function DecryptString(ByVal cipherText As String) As String
        Return Encoding.UTF8.GetString(DecryptBytes(Convert.FromBase64String(cipherText)))
    End Function

    ''' <summary>
    ''' Encrypts a plain text file into a binary file (IV, then cipher text), e.g. a model or
    ''' map definition into its .bin1 file.
    ''' </summary>
    Public Shared Sub EncryptTextFile(ByVal inputFile As String, ByVal outputFile As String)
        File.WriteAllBytes(outputFile, EncryptBytes(File.ReadAllBytes(inputFile)))
    End Sub

    ''' <summary>
    ''' Decrypts a file written by EncryptTextFile back into the plain text file.
    ''' </summary>
    Public Shared Sub DecryptTextFile(ByVal inputFile As String, ByVal outputFile As String)
        File.WriteAllBytes(outputFile, DecryptBytes(File.ReadAllBytes(inputFile)))
    End Sub

End Class
