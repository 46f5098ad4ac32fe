' Stores macros, protocols and groups as XML files, one per object, each named after the object's
' Name plus a fixed extension. Macros and groups live under UserFilesPath and protocols under
' ProtocolFilesPath, so the matching path must be set before saving or loading. Saving writes
' through XmlSerializer, and loading reads every matching file in a folder back through the
' private deserializers. GetMacros passes each loaded macro to a MacroCollection, which assigns
' new IDs and rejects duplicate names.
Imports System.xml.serialization
Imports System.IO

Public Class MacroFileManager
    Private _userFilesPath As String
    Private _protocolFilesPath As String
    Public Const MacroExtension As String = ".ECM_Macro"
    Public Const ProtocolExtension As String = ".ECM_Protocol"
    Public Const GroupExtension As String = ".ECM_Group"

    Public Enum ExtensionOptions
        MacroExtension
        ProtocolExtension
        GroupExtension
    End Enum

    Public Enum MacroTypeOptions
        Macro
        Protocol
    End Enum

    Public Property UserFilesPath() As String
        Get
            Return _userFilesPath
        End Get
        Set(ByVal Value As String)
            _userFilesPath = Value
        End Set
    End Property
    Public Property ProtocolFilesPath() As String
        Get
            Return _protocolFilesPath
        End Get
        Set(ByVal Value As String)
            _protocolFilesPath = Value
        End Set
    End Property
    Public Function DeleteGroupFile(ByVal GroupName As String) As Boolean
        ' The file name comes from the group name, e.g. "Setup" becomes
        ' UserFilesPath\Setup.ECM_Group; False means no such file existed.
        Dim fio As New IO.FileInfo(Path.Combine(Me.UserFilesPath, GroupName & MacroFileManager.GroupExtension))
        If fio.Exists Then
            fio.Delete()
            Return True
        Else
            Return False
        End If
    End Function

    Public Function DeleteMacroFile(ByVal MacroName As String) As Boolean
        ' An unset UserFilesPath falls back to an empty string, so the file is then looked up
        ' relative to the current working directory.
        Dim fio As New IO.FileInfo(Path.Combine(If(Me.UserFilesPath, String.Empty), MacroName & MacroFileManager.MacroExtension))
        If fio.Exists Then
            fio.Delete()
            Return True
        Else
            Return False
        End If
    End Function
    Public Sub SaveGroups(ByVal grpcol As GroupCollection)
        For Each g As Group In grpcol
            SaveGroup(g)
        Next
    End Sub

    Public Sub SaveGroup(ByVal grp As Group)
        Try
            ' File.CreateText replaces any existing file of the same name; the catch only
            ' rethrows, keeping the original exception and stack.
            Using sw As StreamWriter = File.CreateText(Path.Combine(Me.UserFilesPath, grp.Name & MacroFileManager.GroupExtension))
            Dim xmlSer As New XmlSerializer(grp.GetType())
            xmlSer.Serialize(sw, grp)
            End Using
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Sub SaveMacros(ByVal mcol As MacroCollection, ByVal ExtensionOption As MacroFileManager.ExtensionOptions)
        For Each m As Macro In mcol
            SaveMacro(m, ExtensionOption)
        Next
    End Sub

    Public Sub SaveMacro(ByVal mc As Macro, ByVal ExtensionOption As MacroFileManager.ExtensionOptions)
        Dim fpath As String = ""
        Dim fext As String = ""
        ' GroupExtension matches neither case, which leaves both path and extension empty, so the
        ' file is written as the bare macro name in the current directory. Example: "Init" with
        ' MacroExtension is saved as UserFilesPath\Init.ECM_Macro.
        Select Case ExtensionOption
            Case MacroFileManager.ExtensionOptions.MacroExtension
                fext = MacroExtension
                fpath = Me.UserFilesPath
            Case MacroFileManager.ExtensionOptions.ProtocolExtension
                fext = ProtocolExtension
                fpath = Me.ProtocolFilesPath
        End Select
        Using sw As StreamWriter = File.CreateText(Path.Combine(fpath, mc.Name & fext))
        Dim xmlSer As New XmlSerializer(mc.GetType())
        xmlSer.Serialize(sw, mc)
        End Using
    End Sub

    Public Function GetGroups() As GroupCollection
        Dim dirinfo As New DirectoryInfo(Me.UserFilesPath)
        ' Only the folder's top level is searched; an unset path makes DirectoryInfo throw, and a
        ' missing folder makes GetFiles throw.
        Dim oFiles As Array = dirinfo.GetFiles("*" & MacroFileManager.GroupExtension)
        Dim groups As New GroupCollection

        For Each fio As FileInfo In oFiles
            groups.Add(DeserializeGroup(Path.Combine(Me.UserFilesPath, fio.Name)))
        Next
        Return groups
    End Function

    Public Function GetMacros(ByVal MacroType As MacroFileManager.MacroTypeOptions, Optional ByVal MotorProductType As SyvaRa.UserMemory.ProductTypes = 9) As MacroCollection
        Dim lpath As String = ""
        Select Case MacroType
            Case MacroFileManager.MacroTypeOptions.Macro
                lpath = Me.UserFilesPath
            Case MacroFileManager.MacroTypeOptions.Protocol
                lpath = Me.ProtocolFilesPath
        End Select
        Dim dirinfo As New DirectoryInfo(lpath)
        Dim oFiles As Array
        Select Case MacroType
            Case MacroFileManager.MacroTypeOptions.Macro
                oFiles = dirinfo.GetFiles("*" & MacroFileManager.MacroExtension)
            Case MacroFileManager.MacroTypeOptions.Protocol
                oFiles = dirinfo.GetFiles("*" & MacroFileManager.ProtocolExtension)
            Case Else
                oFiles = dirinfo.GetFiles("*" & MacroFileManager.MacroExtension)
        End Select

        Dim mac As New MacroCollection
        For Each fio As FileInfo In oFiles
            Dim oMacro As Macro = DeserializeMacro(Path.Combine(lpath, fio.Name))
            If MacroType = MacroFileManager.MacroTypeOptions.Protocol Then
                For Each cmd As Command In oMacro.Commands
                    ' Each command gets the file name up to its first dot as its protocol version:
                    ' "V2.ECM_Protocol" gives "V2", and "V2.1.ECM_Protocol" also gives "V2".
                    cmd.ProtocolVersion = fio.Name.Substring(0, fio.Name.IndexOf("."))
                Next
            End If
            ' A macro with no product type (Nothing or an empty string) is always kept. Otherwise
            ' the stored text is converted with CDbl, which throws on non-numeric text, and is
            ' compared with the numeric value of the requested enum member.
            If (oMacro.MotorProductType = Nothing OrElse CDbl(oMacro.MotorProductType) = MotorProductType) Then
                ' Add overwrites the ID read from the file with a new GUID. It throws
                ' ApplicationException when two files hold macros of the same name, which aborts
                ' the whole load.
                mac.Add(oMacro)
            End If
        Next
        Return mac
    End Function

    Public Function GetMacro(ByVal fname As String) As Macro
        Return DeserializeMacro(fname)
    End Function

    Private Function DeserializeMacro(ByVal fname As String) As Macro
        Dim serializer As New XmlSerializer(GetType(Macro))
        Using fs As New IO.FileStream(fname, FileMode.Open, FileAccess.Read, FileShare.Read)
        fs.Position = 0
        Dim macrdr As New Xml.XmlTextReader(fs)
        ' Clearing the resolver stops the reader from fetching any external DTD or entity the file
        ' refers to.
        macrdr.XmlResolver = Nothing
        Dim mc As Macro = CType(serializer.Deserialize(macrdr), Macro)
        macrdr.Close()
        ' Returning inside the Using block still disposes the file stream.
        Return mc
        End Using
    End Function

    Public Function GetGroup(ByVal fname As String) As Group
        Return DeserializeGroup(fname)
    End Function

    Private Function DeserializeGroup(ByVal fname As String) As Group
        Dim serializer As New XmlSerializer(GetType(Group))
        Using fs As New IO.FileStream(fname, FileMode.Open, FileAccess.Read, FileShare.Read)
        fs.Position = 0
        Dim macrdr As New Xml.XmlTextReader(fs)
        macrdr.XmlResolver = Nothing
        Dim grp As Group = CType(serializer.Deserialize(macrdr), Group)
        macrdr.Close()
        Return grp
        End Using
    End Function

End Class
