' Stand-in for the TIB and motor: reads a Motorola S-record (.mot) file into the motor's
' data flash image, so the stand-in can start with a given memory image.

Imports System.IO

Friend Module MotorolaFile

    ''' <summary>
    ''' Copies the data of every S1, S2 and S3 record to image at the record's address. Header,
    ''' count and start records (S0, S5, S7-S9) carry no data and are passed over.
    ''' </summary>
    Public Sub Load(ByVal path As String, ByVal image() As Byte)
        Dim lineNo As Integer = 0
        For Each raw As String In File.ReadAllLines(path)
            lineNo += 1
            Dim line As String = raw.Trim()
            If line.Length = 0 Then Continue For
            If line.Length < 4 OrElse Char.ToUpperInvariant(line(0)) <> "S"c OrElse (line.Length Mod 2) <> 0 Then
                Throw New InvalidDataException(path & ":" & lineNo & ": not an S-record")
            End If
            Dim rec(((line.Length - 2) \ 2) - 1) As Byte
            For i As Integer = 0 To rec.Length - 1
                rec(i) = Convert.ToByte(line.Substring(2 + i * 2, 2), 16)
            Next
            If rec(0) <> rec.Length - 1 Then Throw New InvalidDataException(path & ":" & lineNo & ": wrong byte count")
            Dim sum As Integer = 0
            For i As Integer = 0 To rec.Length - 2
                sum += rec(i)
            Next
            If ((sum + rec(rec.Length - 1)) And &HFF) <> &HFF Then
                Throw New InvalidDataException(path & ":" & lineNo & ": checksum error")
            End If

            Dim addressBytes As Integer
            Select Case line(1)
                Case "1"c : addressBytes = 2
                Case "2"c : addressBytes = 3
                Case "3"c : addressBytes = 4
                Case Else : Continue For
            End Select
            Dim address As Long = 0
            For i As Integer = 1 To addressBytes
                address = (address << 8) Or rec(i)
            Next
            For i As Integer = 1 + addressBytes To rec.Length - 2
                If address >= image.Length Then Throw New InvalidDataException(path & ":" & lineNo & ": address beyond the data flash")
                image(CInt(address)) = rec(i)
                address += 1
            Next
        Next
    End Sub

End Module
