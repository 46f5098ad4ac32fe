' Holds one profile's name, number, two checksum bytes, notes, preload flag and command list, and
' moves them to and from an XML file. GetXML writes the fields and then asks each command for its
' own XML. SaveData puts an XML declaration in front of schema 7 output and writes it to disk.
' LoadData reads the same element names back through UserMemory.Decode and appends the rebuilt
' commands to the same collection. Size estimates a byte length from the command sizes.
Imports System.IO
Imports System.Xml

Public Class ProfileSpa
    Inherits Profile

#Region " PRIVATE "
    Private m_notes As String = ""
    Private m_nbr As Byte
    Private m_csl As Byte
    Private m_csh As Byte
    ''' <summary>
    ''' Created once and only exposed read-only through Commands, so the constructor, LoadData and
    ''' callers all add to this one collection rather than replacing it.
    ''' </summary>
    Private m_cmds As New ProfileCommandCollection
    Private m_preload As Boolean = False
#End Region


#Region " BEGIN PUBLIC INTERFACE "

    Public Overrides Property Notes() As String
        Get
            Return m_notes
        End Get
        Set(ByVal Value As String)
            m_notes = Value
        End Set
    End Property

    Public Overrides Property PreLoad() As Boolean
        Get
            Return m_preload
        End Get
        Set(ByVal Value As Boolean)
            m_preload = Value
        End Set
    End Property

    Public Overrides Property Number() As Byte
        Get
            Return m_nbr
        End Get
        Set(ByVal Value As Byte)
            m_nbr = Value
        End Set
    End Property

    Public Overrides Property CheckSumLow() As Byte
        Get
            Return m_csl
        End Get
        Set(ByVal Value As Byte)
            m_csl = Value
        End Set
    End Property

    Public Overrides Property CheckSumHigh() As Byte
        Get
            Return m_csh
        End Get
        Set(ByVal Value As Byte)
            m_csh = Value
        End Set
    End Property

    Public Overrides ReadOnly Property Commands() As ProfileCommandCollection
        Get
            Return Me.m_cmds
        End Get
    End Property
    Public Overrides ReadOnly Property Size() As Long
        Get
            Dim l_length_of_profile As Long = 0
            Dim l_command_length As Long = 0
            Dim l_command As ProfileCommand
            For Each l_command In Me.Commands
                l_length_of_profile += l_command.Size
            Next
            ' The "/" gives a Double, and CLng rounds it to the nearest whole number (ties to
            ' even). For example, command sizes summing to 22 give 22 / 15 = 1.47, rounded to 1,
            ' so Size is 1 + 18 + 22 = 41; a sum of 30 gives 2 + 18 + 30 = 50.
            l_command_length = CLng(l_length_of_profile / 15)
            Return l_command_length + 18 + l_length_of_profile
        End Get
    End Property

    ''' <summary>
    ''' Copies the scalar fields through the property setters, then fills the command list from
    ''' Cmds. PreLoad and Notes are always reset to False and "" here, whatever the caller holds.
    ''' </summary>
    Public Sub New(ByVal Name As String, ByVal Number As Byte, ByVal CSLow As Byte, ByVal CSHigh As Byte, ByVal Cmds As ProfileCommandCollection)
        Dim l_cmd_length As Int64 = 0
        For Each l_command As ProfileCommand In Cmds
            l_cmd_length += l_command.Size
        Next
        Me.Name = Name
        Me.Number = Number
        Me.CheckSumLow = CSLow
        Me.CheckSumHigh = CSHigh

        ' The same ProfileCommand objects are added, not copies, so changing a command through
        ' Cmds also changes it in this profile. Adding through the collection does not raise its
        ' DataChanged event.
        For Each l_command As ProfileCommand In Cmds
            Me.Commands.Add(l_command)
        Next

        PreLoad = False
        Notes = ""
    End Sub

    ''' <summary>
    ''' An empty profile: no name, number 0, no commands. The caller fills it in.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Overrides Function GetXML(Optional ByVal SchemaVer As Integer = 7, Optional ByVal IndentSpaces As Short = 0) As String
        Dim XML As String = String.Empty
        Dim Indent1 As String = String.Empty
        Dim i As Int16
        ' Builds the outer indent one space per IndentSpaces. For example, IndentSpaces 2 gives "
        ' <profile>", the field lines are asked for at 4, and the commands are asked for at 6.
        For i = 0 To IndentSpaces - 1
            Indent1 = Indent1 & " "
        Next
        XML = XML & Indent1 & "<profile>" & vbCrLf
        Dim Indent2 As String = Indent1 & "  "

        ' Schemas below 7 write raw values. From 7 on, each value first goes through
        ' UserMemory.Encode. LoadData always calls Decode, so files written by this class's own
        ' SaveData are always schema 7.
        If (SchemaVer < 7) Then
            UserMemory.XMLLine(XML, "name", Me.Name, IndentSpaces + 2)
            UserMemory.XMLLine(XML, "number", Me.Number.ToString, IndentSpaces + 2)
            UserMemory.XMLLine(XML, "notes", Me.Notes, IndentSpaces + 2)
            UserMemory.XMLLine(XML, "csl", Me.CheckSumLow.ToString, IndentSpaces + 2)
            UserMemory.XMLLine(XML, "csh", Me.CheckSumHigh.ToString, IndentSpaces + 2)
            UserMemory.XMLLine(XML, "pld", Me.PreLoad.ToString, IndentSpaces + 2)
        Else
            UserMemory.XMLLine(XML, "name", UserMemory.Encode(Me.Name), IndentSpaces + 2)
            UserMemory.XMLLine(XML, "number", UserMemory.Encode(Me.Number.ToString), IndentSpaces + 2)
            UserMemory.XMLLine(XML, "notes", UserMemory.Encode(Me.Notes), IndentSpaces + 2)
            UserMemory.XMLLine(XML, "csl", UserMemory.Encode(Me.CheckSumLow.ToString), IndentSpaces + 2)
            UserMemory.XMLLine(XML, "csh", UserMemory.Encode(Me.CheckSumHigh.ToString), IndentSpaces + 2)
            UserMemory.XMLLine(XML, "pld", UserMemory.Encode(Me.PreLoad.ToString), IndentSpaces + 2)
        End If


        ' The commands wrapper is indented two spaces more than the profile tag. Each command's
        ' XML is nested two levels below the profile, and an empty list still writes an empty
        ' commands pair.
        XML = XML & Indent2 & "<commands>" & vbCrLf
        For Each C As ProfileCommand In Commands
            XML = XML & C.GetXML(SchemaVer, IndentSpaces + 4)
        Next
        XML = XML & Indent2 & "</commands>" & vbCrLf
        XML = XML & Indent1 & "</profile>" & vbCrLf

        Return XML
    End Function

    'Save all the data for this profile.
    Public Overrides Sub SaveData(ByVal PathAndFileName As String)
        Try
            Dim XML As String = String.Empty
            ' The profile file extension is added only when missing, so "abc" and "abc" plus the
            ' extension both save to the same file.
            If Not (PathAndFileName.EndsWith("." & ProfileFileType)) Then
                PathAndFileName = PathAndFileName & "." & ProfileFileType
            End If
            Using strmWriteTo As New StreamWriter(PathAndFileName)
            XML = XML & "<?xml version=""1.0""?>" & vbCrLf
            ' Always writes schema 7, which matches the Decode step in LoadData.
            XML = XML & GetXML(7)
            strmWriteTo.Write(XML)
            strmWriteTo.Close()
            End Using
        Catch ex As Exception
            ' Any failure, whether in opening, writing or building the XML, surfaces as a plain
            ' Exception. Its message carries the inner message and stack trace, but the original
            ' exception object is not kept.
            Throw New Exception("Save failed. " & vbCrLf & ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Sub

    Public Overrides Function LoadData(ByVal PathAndFileName As String) As Boolean
        Dim XmlDoc As New XmlDocument
        ' Same extension rule as SaveData, so callers can pass the name with or without it.
        If Not (PathAndFileName.EndsWith("." & ProfileFileType)) Then
            PathAndFileName = PathAndFileName & "." & ProfileFileType
        End If
        XmlDoc.Load(PathAndFileName)
        Dim XmlRoot As XmlElement = XmlDoc.DocumentElement
        Dim n As Short, c As Short, p As Short, sp As Short
        For n = 0 To XmlRoot.ChildNodes.Count - 1
            ' Elements with no children, such as an empty notes tag, are skipped, so the current
            ' value of that field stays. Unknown names fall through the Select Case, and matching
            ' ignores case.
            If XmlRoot.ChildNodes(n).HasChildNodes Then
                Select Case XmlRoot.ChildNodes(n).Name.ToLower
                    Case "name"
                        Me.Name = UserMemory.Decode(XmlRoot.ChildNodes(n).FirstChild.Value)
                    Case "number"
                        Me.Number = CByte(UserMemory.Decode(XmlRoot.ChildNodes(n).FirstChild.Value))
                    Case "notes"
                        Me.Notes = UserMemory.Decode(XmlRoot.ChildNodes(n).FirstChild.Value)
                    Case "csl"
                        Me.CheckSumLow = CByte(UserMemory.Decode(XmlRoot.ChildNodes(n).FirstChild.Value))
                    Case "csh"
                        Me.CheckSumHigh = CByte(UserMemory.Decode(XmlRoot.ChildNodes(n).FirstChild.Value))
                    Case "pld"
                        Me.PreLoad = CBool(UserMemory.Decode(XmlRoot.ChildNodes(n).FirstChild.Value))
                    ' Rebuilt commands are appended after any already present, so loading into a
                    ' profile that already has commands adds to them.
                    Case "commands"
                        Dim pp As XmlElement = CType(XmlRoot.ChildNodes(n), XmlElement)
                        If pp.HasChildNodes Then
                            For c = 0 To pp.ChildNodes.Count - 1
                                ' Each child of commands is cast to XmlElement. A non-element node
                                ' there, such as a comment, throws InvalidCastException, and
                                ' nothing catches it here.
                                Dim ip As XmlElement = CType(pp.ChildNodes(c), XmlElement)
                                If ip.HasChildNodes Then
                                    Dim cc As Short = CShort(ip.ChildNodes.Count)
                                    Dim newCommand As New ProfileCommand
                                    For p = 0 To cc - 1
                                        Select Case ip.ChildNodes(p).Name.ToLower
                                            Case "cmd"
                                                ' CByte throws when the decoded text is not a number
                                                ' or lies outside 0 to 255. Such an error propagates
                                                ' out of LoadData instead of returning False.
                                                newCommand.Command = CByte(UserMemory.Decode(ip.ChildNodes(p).FirstChild.Value))
                                            Case "pre"
                                                newCommand.Preamble = CByte(UserMemory.Decode(ip.ChildNodes(p).FirstChild.Value))
                                            Case "len"
                                                newCommand.SerialLength = CByte(UserMemory.Decode(ip.ChildNodes(p).FirstChild.Value))
                                            Case "pv"
                                                newCommand.ProtocolVersion = CByte(UserMemory.Decode(ip.ChildNodes(p).FirstChild.Value))
                                            ' Parameter bytes are appended in document order. A
                                            ' parameter element with no text has no FirstChild, so
                                            ' reading its Value fails.
                                            Case "parameters"
                                                Dim sl As XmlElement = CType(ip.ChildNodes(p), XmlElement)
                                                Dim sc As Int16 = CShort(sl.ChildNodes.Count)
                                                For sp = 0 To sc - 1
                                                    newCommand.Parameters.Add(CByte(UserMemory.Decode(sl.ChildNodes(sp).FirstChild.Value)))
                                                Next
                                        End Select
                                    Next
                                    Me.Commands.Add(newCommand)
                                End If
                            Next
                        End If
                End Select
            End If
        Next
        XmlDoc.RemoveAll()
        ' Only reached when every step succeeded, so True here means the whole file was read. Any
        ' failure leaves the exception to the caller, with fields and commands read up to that
        ' point already applied.
        Return True
    End Function
#End Region

End Class
