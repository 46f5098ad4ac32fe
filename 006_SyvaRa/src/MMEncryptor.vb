Imports System.IO
Imports ECM_Logger

''' <summary>
''' Command-line tool that encrypts or decrypts one model file. The option comes first, then the
''' file path in double quotes.
''' </summary>
Module MMEncryptor

    'This program encrypts or decrypts Motor Model files by entering at the command line the file to convert and the -e or -d switch to indicate
    ' an encryption or decryption operation.  The resulting file's name is the name of the input file, less any file type extension, but with
    ' the bin1 file extension.  For example, if the input file is FCFrontDoor.1.txt the output file will be FCFrontDoor.1.bin1  The -e (encrypt)
    ' option takes a plain text file and creates an encrypted file.  The -d (decrypt) option takes an encrypted file and creates a plain text file.

    Sub Main()


        'Get the command line arguments using a development environment friendly (VB 2008) version

        Dim args As String() = MMEncryptor.GetCommandLineArgs()

        ' Fewer than two arguments (option and path) ends here.
        If (args.GetLength(0) < 2) Then
            Console.WriteLine("Missing name of input file as argument")
            ' Waits for Enter so the message stays visible before the console closes.
            Console.ReadLine()
            Return
        End If

        Dim inputFileStr As String
        Dim outputFileStr As String
        Dim optionStr As String

        Try
            ' Lowercased and trimmed, so "-E " matches "-e".
            optionStr = args(0).ToLower().Trim()

            If (optionStr.StartsWith("-")) Then
                If (optionStr <> "-d" AndAlso optionStr <> "-e") Then
                    Console.WriteLine("Must use -e or -d option to specify encryption or decryption mode as first argument.")
                    Return

                End If
            Else
                Console.WriteLine("Missing -e or -d option to specify encryption or decryption mode.")
                Return
            End If


        Catch ex As Exception
            Console.WriteLine(ex.Message)
            Console.ReadLine()
            Return
        End Try

        Try

            inputFileStr = args(1).Trim()
            ' A bare file name has an empty directory part, so the output name has no folder and
            ' resolves against the working directory.
            outputFileStr = Path.Combine(Path.GetDirectoryName(inputFileStr), Path.GetFileNameWithoutExtension(inputFileStr) & ".bin1")

        Catch ex As Exception
            Console.WriteLine(ex.Message)
            Console.ReadLine()
            Return
        End Try

        ' Only "-e" or "-d" can reach this point; every other option returned above.
        If (optionStr = "-e") Then

            Try

                'Encrypt the file
                Encryption.EncryptTextFile(inputFileStr, outputFileStr)

                Console.WriteLine("Encrypted file saved to " & outputFileStr)

            Catch ex As Exception
                Console.WriteLine(ex.Message)
                Console.ReadLine()
            End Try

        ElseIf (optionStr = "-d") Then

            ' Decryption reads the .bin1 name derived from the input and writes that name plus
            ' ".txt", e.g. FCFrontDoor.1.bin1.txt.
            Try

                'Decrypt the file
                Encryption.DecryptTextFile(outputFileStr, outputFileStr & ".txt")

                Console.WriteLine("Decrypted file saved to " & outputFileStr & ".txt")

            Catch ex As Exception
                Console.WriteLine(ex.Message)
                Console.ReadLine()
            End Try

        End If
    End Sub
    ''' <summary>
    ''' The arguments after the program name, a quoted path kept whole, e.g. -e
    ''' "C:\My Files\a.txt" gives {"-e", "C:\My Files\a.txt"}.
    ''' </summary>
    Function GetCommandLineArgs() As String()
        Return Environment.GetCommandLineArgs().Skip(1).ToArray()
    End Function

End Module
