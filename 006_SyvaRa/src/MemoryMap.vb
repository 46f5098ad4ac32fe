' Loads an encrypted XML memory-map definition for one product type into this DataSet and answers
' lookups on its vEEDef table. The constructor maps the product type to a file base name and looks
' for "<name>.bin1" in the given folder or the executable's folder, then the fallback folders. It
' takes the leading IV from the file, decrypts the rest with Rijndael and the shared CryptoKey,
' and reads the XML. It then ensures a primary key and a unique Parameter column and adds an
' override flag per row. Name lookups filter on Parameter, ID lookups use the primary key, and
' offset lookups scan the rows.
Imports ECM_Toolbox_Exception_Lib

Imports System.Security.Cryptography
Imports System.Text
Imports System.Windows.Forms
Imports System.IO

Public Class MemoryMap
    Inherits DataSet
    ''' <summary>
    ''' Its IV length sizes the IV read from the file; with Rijndael's default 128-bit block this is
    ''' 16 bytes.
    ''' </summary>
    Private Rijndael As New RijndaelManaged
    ''' <summary>
    ''' Each map reads its own decrypted stream, so maps built at the same time do not mix.
    ''' </summary>
    Private DecryptedXML As MemoryStream
    ''' <summary>
    ''' Searched in this order only when the file is not in the primary folder; the constructor
    ''' inserts the primary folder at the front.
    ''' </summary>
    Private lstBaseDirectories As New System.Collections.Generic.List(Of String) From
    {
        AppDomain.CurrentDomain.BaseDirectory,
        IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "bin")
    }

    ''' <summary>
    ''' Path is the folder of the map files. For example, "C:\maps" with ENDURA_PRO reads
    ''' "C:\maps\vEEenduraProDef.bin1".
    ''' </summary>
    Public Sub New(Optional ByVal MotorProductType As UserMemory.ProductTypes = UserMemory.ProductTypes.ENDURA_PRO, Optional ByVal Path As String = "")
        Dim plaintext() As Byte
        Dim BinaryDirectory As String = ""
        ' Unlisted product types give Nothing, and concatenation then makes the searched name just
        ' ".bin1".
        Dim DestFile As String = GetFileName(MotorProductType)

        If Path = "" Then
            Try
                ' If reading the executable path throws, the app domain base directory is used
                ' instead.
                BinaryDirectory = IO.Path.GetDirectoryName(Application.ExecutablePath)
            Catch ex As System.Exception
                BinaryDirectory = AppDomain.CurrentDomain.BaseDirectory
            End Try
        Else
            BinaryDirectory = Path
        End If

        If Not IO.File.Exists(IO.Path.Combine(BinaryDirectory, DestFile & ".bin1")) Then
            Dim bFound As Boolean = False
            ' The first folder holding the file wins.
            lstBaseDirectories.Insert(0, BinaryDirectory)
            For Each directory As String In lstBaseDirectories
                If IO.File.Exists(IO.Path.Combine(directory, DestFile & ".bin1")) Then
                    BinaryDirectory = directory
                    bFound = True
                    Exit For
                End If
            Next
            If bFound = False Then
                ' BinaryDirectory is unchanged when nothing is found, so the message names the
                ' primary folder's path.
                Throw New UserMemoryException("Primary Memory Map Bin 1 file not found." & vbLf & IO.Path.Combine(BinaryDirectory, DestFile & ".bin1"))
            End If
        End If

        Try
            Using fsrRead As New FileStream(IO.Path.Combine(BinaryDirectory, DestFile & ".bin1"), FileMode.Open, FileAccess.Read, FileShare.Read)
            ' The file is laid out as IV then ciphertext. For example, a 1040-byte file with a
            ' 16-byte IV leaves numBytesToRead = 1024.
            Dim ivByteArray(0 To Rijndael.IV.Length - 1) As Byte
            Dim numBytesIV As Integer = fsrRead.Read(ivByteArray, 0, ivByteArray.Length)
            Dim numBytesToRead As Integer = Convert.ToInt32(fsrRead.Length - fsrRead.Position)

            ' The key and the IV read from the file must match those used to encrypt the map, or
            ' decryption fails and the catch below wraps the error.
            Dim DecryptorFromInterface As ICryptoTransform = Rijndael.CreateDecryptor(CryptoKey, ivByteArray)

            Dim myDecryptor As New CryptoStream(fsrRead, DecryptorFromInterface, CryptoStreamMode.Read)

            ' Decrypted output is never longer than the ciphertext, so this buffer holds it all.
            ' BytesRead is smaller once padding is stripped.
            plaintext = New Byte(0 To numBytesToRead) {}

            Dim BytesRead As Long = myDecryptor.Read(plaintext, 0, numBytesToRead)
            ' Wraps only the bytes actually read, so ReadXml never sees the unused tail of the
            ' buffer.
            DecryptedXML = New MemoryStream(plaintext, 0, CInt(BytesRead))

            fsrRead.Close()
            End Using

        Catch ex As System.Exception
            Throw New UserMemoryException("Unable to decrypt Memory Map Definition File", ex)
        End Try
        Try
            DecryptedXML.Position = 0
            MyBase.ReadXml(DecryptedXML)

            Dim dt As DataTable
            ' If the XML gave no key, the first column becomes the key so Rows.Find in GetRowForID
            ' can work.
            If Me.Tables("vEEDef").PrimaryKey.Length = 0 Then
                Dim PrimaryKeyColumns(1) As DataColumn
                PrimaryKeyColumns(0) = Me.Tables("vEEDef").Columns(0)  'ECM Number

                Me.Tables("vEEDef").PrimaryKey = PrimaryKeyColumns
            End If
            ' Makes name lookups match at most one row. Duplicate names in the file throw here and
            ' surface as the "Unable to locate" exception.
            Me.Tables("vEEDef").Columns("Parameter").Unique = True

            dt = Me.Tables("vEEDef")

            'Add override column
            dt.Columns.Add("override", GetType(Boolean))
            ' The override column is not in the file; it is added on each load and starts False
            ' for every row.
            For i As Integer = 0 To dt.Rows.Count - 1
                'Initialize to false
                dt.Rows(i).Item("override") = False
            Next
        Catch ex As System.Exception
            Throw New UserMemoryException("Unable to locate Memory Map Definition File", ex)
        End Try

    End Sub

    Public Shared ReadOnly Property ParameterPrefix() As String
        Get
            Return "_nv"
        End Get
    End Property

    Public ReadOnly Property EETable() As DataTable
        Get
            Return Tables("vEEDef")
        End Get
    End Property

    ''' <summary>
    ''' Default property, so map("name") returns the decimal offset, or -1 when no row has that
    ''' name. A nonzero match count converts to True.
    ''' </summary>
    Default Public ReadOnly Property OffsetOfParameter(ByVal strParameterName As String) As Short
        Get
            Dim rowArray() As DataRow = Tables("vEEDef").Select("Parameter = '" & strParameterName & "'")
            If rowArray.GetLength(0) Then
                Return rowArray(0).Item("Offset_Dec")
            End If
            Return -1
        End Get
    End Property

    ''' <summary>
    ''' Uses Offset_Hex when present, otherwise formats Offset_Dec in hex. It strips "; " and "h"
    ''' and puts a colon before the last two digits. For example, Offset_Dec 300 gives "12C", then
    ''' "1:2C", and Offset_Hex "012Ch" gives "01:2C". With no matching row, -1 converts to the
    ''' string "-1".
    ''' </summary>
    Public ReadOnly Property OffsetOfParameterHex(ByVal strParameterName As String) As String
        Get
            With Tables("vEEDef")
                Dim rowArray() As DataRow = .Select("Parameter = '" & strParameterName & "'")
                If rowArray.GetLength(0) Then
                    Dim offset As String = Nothing

                    If .Columns.Contains("Offset_Hex") Then
                        offset = rowArray(0).Item("Offset_Hex")
                    ElseIf .Columns.Contains("Offset_Dec") Then
                        offset = Hex(Convert.ToInt16(rowArray(0).Item("Offset_Dec")))

                    Else
                        Throw New Exception("Offset parameter not found in memory map.")
                    End If

                    offset = offset.Replace("; ", "")
                    offset = offset.Replace("h", "") 'Remove the "h".. just incase it already exists
                    If offset.Length > 2 Then
                        offset = offset.Insert(offset.Length - 2, ":")
                    End If

                    Return offset

                End If
            End With

            Return -1
        End Get
    End Property


    ''' <summary>
    ''' Returns 0 when the name is absent, which a caller cannot tell apart from a stored default of
    ''' 0.
    ''' </summary>
    Public ReadOnly Property ParameterDefault(ByVal strParameterName As String) As Short
        Get
            Dim rowArray() As DataRow = EETable.Select("Parameter = '" & strParameterName & "'")
            If rowArray.GetLength(0) Then
                Return rowArray(0).Item("Parameter_Default")
            End If
            Return 0
        End Get
    End Property

    Public ReadOnly Property ParameterDefaultHex(ByVal strParameterName As String) As Short
        Get
            Dim rowArray() As DataRow = EETable.Select("Parameter = '" & strParameterName & "'")
            If rowArray.GetLength(0) Then
                Return Convert.ToInt16(rowArray(0).Item("Parameter_Default_Hex"))
            End If
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' Returns "B" when the name is absent. GetParameterForOffset treats B, W and L as covering 1,
    ''' 2 and 4 consecutive offsets.
    ''' </summary>
    Public ReadOnly Property SizeOfParameter(ByVal strParameterName As String) As String
        Get
            Dim rowArray() As DataRow = EETable.Select("Parameter = '" & strParameterName & "'")
            If rowArray.GetLength(0) Then
                Return rowArray(0).Item("Parameter_Size")
            End If
            Return "B"
        End Get
    End Property

    ''' <summary>
    ''' "Y" when Tester_Final_Write is replace or conditional in any letter case; otherwise, or with
    ''' no matching row, "N".
    ''' </summary>
    Public ReadOnly Property isCustomerEditable(ByVal strParameterName As String) As String
        Get
            Dim rowArray() As DataRow = EETable.Select("Parameter = '" & strParameterName & "'")
            If rowArray.GetLength(0) Then
                Select Case CStr(rowArray(0).Item("Tester_Final_Write")).ToLower
                    Case "replace", "conditional"
                        Return "Y"
                    Case Else
                        Return "N"
                End Select
            End If
            Return "N"
        End Get
    End Property

    'Returns the EEDef row identified by ID
    Public Function GetRowForID(ByVal id As String) As DataRow
        ' With more than two tables in the DataSet, IDs are taken as one above the key; for
        ' example, id "10" looks up key 9. A parse or lookup exception shows a message box and
        ' returns Nothing, and an ID with no matching key also gives Nothing.
        Try
            If Tables.Count <= 2 Then
                Return EETable.Rows.Find(Long.Parse(id))
            Else
                Return EETable.Rows.Find(Long.Parse(id) - 1)
            End If
        Catch ex As Exception
            MsgBox("Error reading default memory map data. Could not locate element ID.", vbOKOnly, "Element ID Error")
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Parameter names in table row order.
    ''' </summary>
    Public Function GetFields() As List(Of String)
        Dim lField As New List(Of String)
        For Each dr As DataRow In EETable.Rows
            lField.Add(dr.Item("Parameter"))
        Next
        Return lField
    End Function

    'Given an offset, Return the first parameter whose offset matches
    Public Function GetParameterForOffset(ByVal offset As Short) As String
        ' Rows are checked in table order, and the first whose span covers the offset wins. For
        ' example, a W row at 10 matches 10 and 11, and an L row at 20 matches 20 to 23. Other
        ' size codes match only their start offset. Nothing is returned when no row covers the
        ' offset.
        Dim j As Integer
        For j = 0 To EETable.Rows.Count - 1
            With EETable.Rows(j)
                Dim thisOffset As Short
                thisOffset = CType(.Item("Offset_Dec"), Short)
                Dim parameterSize As String = CStr(.Item("Parameter_Size"))

                Select Case parameterSize
                    Case "B"
                        If offset = thisOffset Then
                            Return .Item("Parameter")
                        End If
                    Case "W"
                        If offset = thisOffset OrElse _
                           offset = thisOffset + 1 _
                        Then
                            Return .Item("Parameter")
                        End If
                    Case "L"
                        If offset = thisOffset OrElse offset = thisOffset + 1 _
                           OrElse offset = thisOffset + 2 OrElse offset = thisOffset + 3 _
                        Then
                            Return .Item("Parameter")
                        End If
                    Case Else
                        If offset = thisOffset Then
                            Return .Item("Parameter")
                        End If
                End Select
            End With
        Next
        Return Nothing
    End Function

    'Given an ID, Return the Parameter in the EEDef table row identified by ID
    Public Function GetParameterForID(ByVal id As String) As String
        ' Depends on GetRowForID returning a row for this ID.
        Return GetRowForID(id).Item("Parameter")
    End Function

    ''' <summary>
    ''' The setter throws when no row has the name or when the write fails, and its message shows
    ''' the name passed through UserMemory.Decode.
    ''' </summary>
    Public Property Override(ByVal strParameterName As String) As Boolean
        Get
            Return CType(Me.GetRowForParameter(strParameterName).Item("override"), Boolean)
        End Get
        Set(ByVal Value As Boolean)
            Dim dr As DataRow = GetRowForParameter(strParameterName)
            If dr IsNot Nothing Then
                Try
                    dr.Item("override") = Value
                Catch ex As Exception
                    Throw New Exception("Error setting Override """ & UserMemory.Decode(strParameterName) &
                                        """." & vbCr & "Message: " & ex.Message, ex)
                End Try
            Else
                Throw New Exception("Error setting Override. Could not find """ & UserMemory.Decode(strParameterName) &
                                        """ in the NV data table.")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Sets every row's override flag back to False, the value the constructor gave it.
    ''' </summary>
    Public Sub ClearOverrides()
        Dim i As Short
        For i = 0 To EETable.Rows.Count - 1
            EETable.Rows(i).Item("override") = False
        Next
    End Sub

    'Given a Parameter name, Return the row from the EEDef table
    Public Function GetRowForParameter(ByVal strParameterName As String) As DataRow
        Dim rowArray() As DataRow = EETable.Select("Parameter='" & strParameterName & "'")
        If rowArray.GetLength(0) Then
            Return rowArray(0)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' True only when GUI_Customer is exactly "Y"; a null cell gives False. ShowInLabGUI follows
    ''' the same rule for GUI_Lab.
    ''' </summary>
    Function ShowInCustomerGUI(ByVal id As String) As Boolean
        If GetRowForID(id).IsNull("GUI_Customer") Then
            Return False
        Else
            Return GetRowForID(id).Item("GUI_Customer") = "Y"
        End If
    End Function

    Function ShowInLabGUI(ByVal id As String) As Boolean
        If GetRowForID(id).IsNull("GUI_Lab") Then
            Return False
        Else
            Return GetRowForID(id).Item("GUI_Lab") = "Y"
        End If
    End Function

    ''' <summary>
    ''' Several product types share one map file, and any type not listed gives Nothing.
    ''' </summary>
    Private Function GetFileName(ByVal MotorProductType As UserMemory.ProductTypes) As String

        Select Case MotorProductType
            Case UserMemory.ProductTypes.ECM_5_0
                Return "vEE5P0Def"
            Case UserMemory.ProductTypes.ECM_3_0
                Return "vEE3P0Def"
            Case UserMemory.ProductTypes.ECM_CR59_ICE
                Return "vEE59Def"
            Case UserMemory.ProductTypes.ECM_CR59_Lorrovex
                Return "vEE59Def"
            Case UserMemory.ProductTypes.ECM_CR142_Lorrovex
                Return "vEECR142Def"
            Case UserMemory.ProductTypes.ECM_CR142_ICE
                Return "vEECR142Def"
            Case UserMemory.ProductTypes.X13
                Return "vEEDef"
            Case UserMemory.ProductTypes.X13HV
                Return "vEEX13HVDef"
            Case UserMemory.ProductTypes.ECM_142R
                Return "vEE-MPT10-Def"
            Case UserMemory.ProductTypes.ECM_WD
                Return "vEESpaECMDef"
            Case UserMemory.ProductTypes.SAMM
                Return "vEESAMMDef"
            Case UserMemory.ProductTypes.ECM_59
                Return "vEE59Def"
            Case UserMemory.ProductTypes.ECM_42fr
                Return "vEE42frDef"
            Case UserMemory.ProductTypes.LEAPFROG
                Return "vEELeapfrogDef"
            Case UserMemory.ProductTypes.ENDURA
                Return "vEEEnduraDef"
            Case UserMemory.ProductTypes.DEC_Star
                Return "vEE5P0Def"
            Case UserMemory.ProductTypes.ENDURA_PRO
                Return "vEEenduraProDef"
            Case UserMemory.ProductTypes.SYMAX_I56
                Return "vEESyMAXi56Def"
            Case UserMemory.ProductTypes.DEC_Star_DSI
                Return "vEEDECStarDSIDef"
            Case UserMemory.ProductTypes.MPT_28
                Return "vEE-MPT28-Def"
            Case UserMemory.ProductTypes.MPT_29
                Return "vEE-MPT29-Def"
            Case UserMemory.ProductTypes.MPT_35
                Return "vEE-MPT35-Def"
            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' 32-byte key shared by every instance and passed to CreateDecryptor with each file's IV.
    ''' </summary>
    Public Shared CryptoKey() As Byte = {&H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, _
                &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, _
                &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, _
                &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0}
End Class
