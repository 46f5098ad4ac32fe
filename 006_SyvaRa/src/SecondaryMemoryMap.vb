Imports ECM_Toolbox_Exception_Lib

''' <summary>
''' Dataset built from the decrypted memory map definition. Table sEEDef has one row per parameter,
''' with lookups by ID through the primary key and by the unique Parameter name.
''' </summary>
Public Class SecondaryMemoryMap
    Inherits DataSet

    ' VARIABLES ==============================================================

    ' Encryption settings
    Private Rijndael As New System.Security.Cryptography.RijndaelManaged()
    ' Key placeholder (32 bytes)
    Public Shared CryptoKey As Byte() = { _
                            &H0, &H0, &H0, &H0, _
                            &H0, &H0, &H0, &H0, _
                            &H0, &H0, &H0, &H0, _
                            &H0, &H0, &H0, &H0, _
                            &H0, &H0, &H0, &H0, _
                            &H0, &H0, &H0, &H0, _
                            &H0, &H0, &H0, &H0, _
                            &H0, &H0, &H0, &H0}

    ' One static copy of the decrypted XML String that's accessible to
    ' anyone who instantiates this class.  Price we pay for speed.
    ' The buffer size is 2MB.
    Public Shared CryptoBufferSize As Integer = 2000000
    ''' <summary>
    ''' Each map reads its own decrypted stream, so maps built at the same time do not mix.
    ''' </summary>
    Private DecryptedXML As System.IO.MemoryStream

    ' Setup array(s) that will hold the base directory(ies) to search
    Private lstBaseDirectories As New List(Of String) From _
        {AppDomain.CurrentDomain.BaseDirectory, System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "bin"), _
         "C:\hgroot\ECM Toolbox\ECM_Toolbox\", "R:\hgroot\ECM Toolbox\ECM_Toolbox\", _
         "C:\hgroot\ECM Reference\MemoryMapBinaries\"}

    ' METHODS ================================================================
    Public Sub New(Optional ByVal MotorProductType As UserMemory.ProductTypes = UserMemory.ProductTypes.ECM_3_0, Optional ByVal Path As String = "")
        Dim DataArray() As Byte
        Dim encryptedFile As String
        Dim fileFound As Boolean
        Dim strBinName As String

        ' Based on the settings of the memory, determine the proper NVM file.
        strBinName = GetFileName(MotorProductType)

        ' If the path was blank then use the current directory, otherwise use the specified path.
        If Path = "" Then
            ' If a directory was not specified, assume the current directory
            Try
                ' strBinName has no extension; ".bin1" is appended wherever the file is checked or
                ' opened.
                encryptedFile = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(System.Windows.Forms.Application.ExecutablePath), strBinName)
            Catch ex As Exception
                encryptedFile = System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, strBinName)
            End Try
        Else
            ' An explicit Path is taken as the full file path without ".bin1", not as a folder.
            encryptedFile = Path
        End If

        ' Check to see if the file does NOT exist
        If (Not (System.IO.File.Exists(encryptedFile & ".bin1"))) Then

            ' Search order is the path built above first, then the base directory, its bin folder
            ' and the fixed folders; the first folder holding the .bin1 file wins.
            fileFound = False
            'make default file location the first directory in the list to search
            lstBaseDirectories.Insert(0, encryptedFile)

            For Each BaseDirectory As String In lstBaseDirectories
                encryptedFile = System.IO.Path.Combine(BaseDirectory, strBinName)
                If System.IO.File.Exists(encryptedFile & ".bin1") Then
                    fileFound = True
                    Exit For
                End If
            Next

            If (Not (fileFound)) Then
                ' The message shows only the last path tried.
                Throw New UserMemoryException("Secondary Memory Map Bin 1 file not found." & vbLf & encryptedFile & ".bin1")
            End If

        End If

        ' Attempt to decrypt the XML for our memory map into a usable DataTable
        Try
            ' Create file stream from encrypted XML
            Using xmlStream As New System.IO.FileStream(encryptedFile & ".bin1", System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.Read)

            ' Read IV array from beginning of file
            Dim IV(Rijndael.IV.Length - 1) As Byte
            ' The file starts with the IV, one cipher block long, and the cipher text follows it.
            xmlStream.Read(IV, 0, IV.Length)

            ' Create decryption object
            Dim decryptor As System.Security.Cryptography.ICryptoTransform = Rijndael.CreateDecryptor(CryptoKey, IV)

            ' Create Crypto stream that transforms file stream using decryption
            Dim csDecryptedXML As New System.Security.Cryptography.CryptoStream(xmlStream, decryptor, System.Security.Cryptography.CryptoStreamMode.Read)

            ' Read decrypted bytes from the Crypto stream
            ReDim DataArray(CryptoBufferSize)
            ' At most CryptoBufferSize bytes (2,000,000) of plain text are taken. ReDim gives the
            ' array one spare element because VB array bounds are inclusive.
            Dim lngBytesRead As Long = csDecryptedXML.Read(DataArray, 0, CryptoBufferSize)

            ' Unfortunately, we need to copy these bytes to a new stream because when the CryptoStream closes,
            ' it automatically closes the underlying stream (and we'd throw an exception every time we closed it!)
            DecryptedXML = New System.IO.MemoryStream(DataArray, 0, CInt(lngBytesRead))

            ' Close the file stream
            xmlStream.Close()
            End Using

        Catch ex As Exception
            ' Handle exception here
            Throw New UserMemoryException("Unable to decrypt Secondary Memory Map Definition File", ex)

        End Try

        ' Try to reassemble the dataset using the decrypted xml.
        Try
            DecryptedXML.Position = 0 'reset the position pointer to beginning of stream
            ' Tables and columns come from the XML itself. The lookups below convert values with
            ' CShort and Convert, so they do not rely on column types.
            ReadXml(DecryptedXML)

            ' Bind the id column as the Primary Key so that we can use the find method
            Dim columns(1) As System.Data.DataColumn
            ' Column 0 is used as the ID key that GetRowForID's Rows.Find depends on. The Unique
            ' flag set next throws on duplicate parameter names, and that surfaces as the
            ' exception below.
            columns(0) = Me.Tables("sEEDef").Columns(0)
            Me.Tables("sEEDef").PrimaryKey = columns

            'Bind parameter column as a Constraint so that we can use find of names
            Me.Tables("sEEDef").Columns("Parameter").Unique = True

        Catch ex As Exception
            ' Handle exception here
            Throw New UserMemoryException("Unable to locate Secondary Memory Map Definition File", ex)

        End Try

    End Sub


    ' Expose the Table
    Public ReadOnly Property EETable() As DataTable
        Get
            ' Returns Nothing if the XML had no sEEDef table.
            EETable = Me.Tables("sEEDef")
        End Get
    End Property

    ' Set up an index that fetches the Offset for the specified parameter
    Default Public ReadOnly Property OffsetOfParameter(ByVal strParameterName As String) As Int16
        Get
            ' fetches the running offset for the parameter given the parameter name
            Dim foundRows() As Global.System.Data.DataRow
            ' Apostrophes are doubled so that a name containing one matches literally in the
            ' Select filter. An unknown name returns -1.
            foundRows = Me.EETable.Select("Parameter = '" & Replace(strParameterName, "'", "''") & "'")
            If (foundRows.GetLength(0) > 0) Then
                OffsetOfParameter = CShort(foundRows(0)("Offset_Dec"))
            Else
                ' Something went terribly wrong, we should never have
                ' to handle an error like this.
                OffsetOfParameter = -1
            End If
        End Get
    End Property

    ''' <summary>
    ''' An unknown name returns 0, which looks the same as a real default of 0.
    ''' </summary>
    Public ReadOnly Property ParameterDefault(ByVal strParameterName As String) As Int16
        Get
            Dim foundRows() As Global.System.Data.DataRow
            foundRows = Me.EETable.Select("Parameter = '" & Replace(strParameterName, "'", "''") & "'")
            If (foundRows.GetLength(0) > 0) Then
                ParameterDefault = CShort(foundRows(0)("Parameter_Default"))
            Else
                ' Something went terribly wrong, we should never have
                ' to handle an error like this.
                ParameterDefault = 0
            End If
        End Get
    End Property

    ''' <summary>
    ''' For this and the other min and max lookups, an unknown name gives no row and throws, and an
    ''' empty cell makes Convert throw InvalidCastException.
    ''' </summary>
    Public ReadOnly Property ParameterValidMinShort(ByVal strParameterName As String) As Int16
        Get
            Return Convert.ToInt16(GetRowForParameter(strParameterName)("Parameter_Min"))
        End Get
    End Property

    Public ReadOnly Property ParameterValidMinWord(ByVal strParameterName As String) As Int32
        Get
            Return Convert.ToInt32(GetRowForParameter(strParameterName)("Parameter_Min"))
        End Get
    End Property

    Public ReadOnly Property ParameterValidMinLWord(ByVal strParameterName As String) As Int64
        Get
            Return Convert.ToInt64(GetRowForParameter(strParameterName)("Parameter_Min"))
        End Get
    End Property

    Public ReadOnly Property ParameterValidMaxShort(ByVal strParameterName As String) As Int16
        Get
            Return Convert.ToInt16(GetRowForParameter(strParameterName)("Parameter_Max"))
        End Get
    End Property

    Public ReadOnly Property ParameterValidMaxWord(ByVal strParameterName As String) As Int32
        Get
            Return Convert.ToInt32(GetRowForParameter(strParameterName)("Parameter_Max"))
        End Get
    End Property

    Public ReadOnly Property ParameterValidMaxLWord(ByVal strParameterName As String) As Int64
        Get
            Return Convert.ToInt64(GetRowForParameter(strParameterName)("Parameter_Max"))
        End Get
    End Property

    ''' <summary>
    ''' An empty cell returns an empty string here, but an unknown name still throws.
    ''' </summary>
    Public ReadOnly Property ParameterValidMinText(ByVal strParameterName As String) As String
        Get
            Return Convert.ToString(GetRowForParameter(strParameterName)("Parameter_Min_Text"))
        End Get
    End Property

    Public ReadOnly Property ParameterValidMaxText(ByVal strParameterName As String) As String
        Get
            Return Convert.ToString(GetRowForParameter(strParameterName)("Parameter_Max_Text"))
        End Get
    End Property

    ''' <summary>
    ''' The only name lookup that returns a value, an empty string, for an unknown name instead of
    ''' throwing.
    ''' </summary>
    Public ReadOnly Property ParameterHelpText(ByVal strParameterName As String) As String
        Get
            Dim row As DataRow = GetRowForParameter(strParameterName)
            If row IsNot Nothing Then
                Return Convert.ToString(row("Parameter_Help"))
            Else
                Return String.Empty
            End If
        End Get
    End Property

    ''' <summary>
    ''' True only when GUI_Customer equals "Y". An unknown or non-numeric id throws.
    ''' </summary>
    Public ReadOnly Property ShowInCustomerDiagnosticGUI(ByVal id As String) As Boolean
        Get
            If (GetRowForID(id).IsNull("GUI_Customer")) Then
                Return False
            Else
                Return (GetRowForID(id)("GUI_Customer") = "Y")
            End If
        End Get
    End Property

    ''' <summary>
    ''' True whenever GUI_Customer holds any value at all.
    ''' </summary>
    Public ReadOnly Property ShowInLabDiagnosticGUI(ByVal id As String) As Boolean
        Get
            If (GetRowForID(id).IsNull("GUI_Customer")) Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property

    Public ReadOnly Property AllowCustomerReset(ByVal id As String) As Boolean
        Get
            If (GetRowForID(id).IsNull("Reset_Customer")) Then
                Return False
            Else
                Return (GetRowForID(id)("Reset_Customer") = "Y")
            End If
        End Get
    End Property

    Public ReadOnly Property AllowLabReset(ByVal id As String) As Boolean
        Get
            If (GetRowForID(id).IsNull("Reset_Lab")) Then
                Return False
            Else
                Return (GetRowForID(id)("Reset_Lab") = "Y")
            End If
        End Get
    End Property

    ' Set up a method that returns the parameter row for the specified id
    Public Function GetRowForID(ByVal id As String) As DataRow
        ' The id must parse as a Long, otherwise this throws FormatException; an id with no row
        ' returns Nothing.
        Return EETable.Rows.Find(Long.Parse(id))
    End Function

    ''' <summary>
    ''' Rows are scanned in table order and the first one covering the offset wins. A W row covers
    ''' its offset and the next byte, an L row covers four bytes, so an L at 10 answers for 10 to
    ''' 13. No match returns Nothing.
    ''' </summary>
    Public Function GetParameterForOffset(ByVal offset As Int16) As String
        ' Setup a counter local to our function
        Dim intRowCounter As Integer

        ' Iterate through this table until we find that the 
        For intRowCounter = 0 To Me.EETable.Rows.Count - 1
            With Me.EETable.Rows(intRowCounter)
                Dim intOffsetInList As Int16 = CType(.Item("Offset_Dec"), Int16)
                ' DirectCast throws if Parameter_Size is empty. Any size other than B, W or L
                ' counts as one byte.
                Select Case DirectCast(.Item("Parameter_Size"), String)
                    Case "B" ' For byte parameters, return the first match only
                        If offset = intOffsetInList Then
                            GetParameterForOffset = CType(.Item("Parameter"), String)
                            Exit Function
                        End If
                    Case "W" ' For word parameters, we have to handle the SELECT query for the most 
                        If offset = intOffsetInList Then
                            GetParameterForOffset = CType(.Item("Parameter"), String)
                            Exit Function
                        ElseIf offset = intOffsetInList + 1 Then
                            GetParameterForOffset = CType(.Item("Parameter"), String)
                            Exit Function
                        End If
                    Case "L"
                        If offset = intOffsetInList Then
                            GetParameterForOffset = CType(.Item("Parameter"), String)
                            Exit Function
                        ElseIf offset = intOffsetInList + 1 Then
                            GetParameterForOffset = CType(.Item("Parameter"), String)
                            Exit Function
                        ElseIf offset = intOffsetInList + 2 Then
                            GetParameterForOffset = CType(.Item("Parameter"), String)
                            Exit Function
                        ElseIf offset = intOffsetInList + 3 Then
                            GetParameterForOffset = CType(.Item("Parameter"), String)
                            Exit Function
                        End If
                    Case Else ' When we're confused, just look at the one byte
                        If offset = intOffsetInList Then
                            GetParameterForOffset = CType(.Item("Parameter"), String)
                            Exit Function
                        End If
                End Select
            End With
        Next

        ' Let the caller know that we didn't find anything
        GetParameterForOffset = Nothing
    End Function

    ' plus a method to find and return a parameter name for a given ID
    Public Function GetParameterForID(ByVal id As String) As String
        ' Throws when the id has no row.
        Return CStr(GetRowForID(id)("Parameter"))
    End Function


    'set up a method that returns the ID for the specified parameter
    Public Function GetIDForParameter(ByVal strParameterName As String) As String
        ' Throws when the name has no row.
        Return CStr(GetRowForParameter(strParameterName)("ID"))
    End Function

    ' set up a method that returns the parameter row for the specified name
    Public Function GetRowForParameter(ByVal strParameterName As String) As DataRow
        Dim foundRows() As DataRow
        ' The Unique constraint on Parameter means at most one row can match.
        foundRows = Me.EETable.Select("Parameter='" & Replace(strParameterName, "'", "''") & "'")
        If (foundRows.GetLength(0) > 0) Then
            GetRowForParameter = foundRows(0)
        Else
            GetRowForParameter = Nothing
        End If
    End Function

    ''' <summary>
    ''' An unknown product type returns Nothing, which joins as an empty string, so the paths built
    ''' from it have no file name before ".bin1".
    ''' </summary>
    Private Function GetFileName(ByVal MotorProductType As UserMemory.ProductTypes) As String
        If (Globals.MotorFamily_3P0.Contains(MotorProductType)) Then
            GetFileName = "sEE_Type0_3P0_Def"
        ElseIf (Globals.MotorFamily_5P0.Contains(MotorProductType)) Then
            GetFileName = "sEE_Type1_5P0_Def"
        ElseIf (Globals.MotorFamily_Endura.Contains(MotorProductType)) Then
            GetFileName = "sEE_Type2_Endura_Def"
        Else
            GetFileName = Nothing
        End If
    End Function

End Class

' Structure to hold memory block definitions
Public Structure SecondaryMemoryBlock
    Dim Offset As Short
    Dim Length As Short
    Public Sub New(ByVal newOffset As Int16, ByVal newLength As Int16)
        Offset = newOffset
        Length = newLength
    End Sub
End Structure
