' Stand-in for the TIB and motor: the motor behind the programming interface. Outside test mode
' it only acts on the X13 test-mode entry (a protocol-2 frame); in test mode it answers the X13
' test-mode commands from its own state: its data flash image, its BlakBox (secondary) memory,
' its modes and whether it runs.

''' <summary>One reply: bytes to send after waiting Delay milliseconds.</summary>
Friend Class Reply
    Public Delay As Integer
    Public Bytes As Byte()
    Public Sub New(ByVal delay As Integer, ByVal bytes As Byte())
        Me.Delay = delay
        Me.Bytes = bytes
    End Sub
End Class

Friend Class Motor

    ' X13 test-mode commands
    Private Const CMD_STOP As Byte = &H51            ' Q
    Private Const CMD_EXIT_TEST As Byte = &H58       ' X
    Private Const CMD_ENTER_FLASH As Byte = &H45     ' E
    Private Const CMD_ERASE As Byte = &H65           ' e
    Private Const CMD_WRITE As Byte = &H77           ' w
    Private Const CMD_EXIT_FLASH As Byte = &H78      ' x
    Private Const CMD_READ As Byte = &H57            ' W
    Private Const CMD_READ_SEC As Byte = &H4D        ' M
    Private Const CMD_WRITE_SEC As Byte = &H4E       ' N
    Private Const CMD_MAP_TYPE As Byte = &H4A        ' J
    Private Const CMD_CHECKSUM As Byte = &H4B        ' K
    Private Const CMD_CONTROL_REV As Byte = &H49     ' I
    Private Const CMD_FIRMWARE As Byte = &H56        ' V
    Private Const CMD_ROTATION As Byte = &H52        ' R
    Private Const CMD_GO As Byte = &H47              ' G
    Private Const CMD_SPEED As Byte = &H53           ' S
    Private Const CMD_TEST_FLAG As Byte = &H44       ' D

    Private Const EXCEPTION_REPLY As Byte = &H21
    Private Const ACK As Byte = &H6B
    Private Const ERR_NAK As Byte = &H3F
    Private Const ERR_RNG As Byte = &H5E
    Private Const ERR_WAIT As Byte = &H57
    Private Const ERR_CMDX As Byte = &H2D

    ' Protocol-2 framing of the test-mode entry
    Private Const V2_DEVICE_BLOWER As Byte = 6
    Private Const V2_DEVICE_ALL As Byte = 7
    Private Const V2_CATEGORY_COMMAND As Byte = 1
    Private Const V2_CATEGORY_REPLY As Byte = 4
    Private Const V2_ENTER_TEST_MODE As Byte = &HA1

    Private Const FULL_SPEED_RPM As Integer = 1200

    Private ReadOnly m_product As Product
    Private ReadOnly m_flash(&HFFFF) As Byte
    Private ReadOnly m_blakBox() As Byte

    Public TestMode As Boolean
    Public FlashMode As Boolean
    Public Running As Boolean
    Private m_torque As Integer
    Private m_rotation As Byte
    Private m_testModeFlag As Byte = 1

    Public Sub New(ByVal product As Product, ByVal motFile As String)
        m_product = product
        For i As Integer = 0 To m_flash.Length - 1
            m_flash(i) = &HFF
        Next
        If motFile Is Nothing Then
            ' A programmed motor: the user area holds data and every section its valid checksum.
            For i As Integer = 0 To product.UserSize - 1
                m_flash(product.UserStart + i) = CByte((i * 37 + product.Code * 11 + 5) And &HFF)
            Next
            For Each section As Integer() In product.Sections.Values
                Dim c As Byte() = SectionChecksum(section)
                m_flash(section(1)) = c(0)
                m_flash(section(1) + 1) = c(1)
            Next
        Else
            MotorolaFile.Load(motFile, m_flash)
        End If
        If product.BlakBoxType >= 0 Then
            ReDim m_blakBox(product.SecondarySize - 1)
            For i As Integer = 0 To m_blakBox.Length - 1
                m_blakBox(i) = &HFF
            Next
        End If
    End Sub

    ''' <summary>
    ''' Length of the frame at the start of buffer: -1 while more bytes are needed, 0 when the
    ''' first byte cannot start a frame.
    ''' </summary>
    Public Function FrameLength(ByVal buffer As List(Of Byte)) As Integer
        If buffer.Count < 2 Then Return -1
        Dim cmd As Byte = buffer(0)
        Dim total As Integer = buffer(1)
        If total < 4 Then Return 0
        If TestMode AndAlso (cmd = CMD_WRITE OrElse cmd = CMD_WRITE_SEC) AndAlso total = 8 Then
            ' Flash writes carry 8 in the length byte; the data count follows the offset.
            If buffer.Count < 6 Then Return -1
            total = 8 + buffer(4) + buffer(5) * 256
        End If
        Return If(buffer.Count >= total, total, -1)
    End Function

    Public Function Handle(ByVal msg() As Byte) As List(Of Reply)
        Dim replies As New List(Of Reply)
        If Not TestMode Then
            If IsTestModeEntry(msg) Then
                TestMode = True
                FlashMode = False
                Running = False
                Dim r() As Byte = {CByte((V2_DEVICE_BLOWER << 4) Or V2_CATEGORY_REPLY), 8, 2, msg(3), V2_ENTER_TEST_MODE, 0, 0, &HD}
                Fletcher(r, 4, r(5), r(6))
                replies.Add(New Reply(0, r))
            End If
            ' Anything else is protocol-2 traffic the stand-in does not serve: no answer.
            Return replies
        End If

        Dim n As Integer = msg.Length
        Dim c1, c2 As Byte
        Fletcher(msg, n - 3, c1, c2)
        If msg(n - 2) <> c1 OrElse msg(n - 1) <> c2 Then
            replies.Add(New Reply(0, Failure(ERR_NAK)))
            Return replies
        End If
        Dim data(n - 5) As Byte
        Array.Copy(msg, 2, data, 0, data.Length)
        Dim cmd As Byte = msg(0)

        Select Case cmd
            Case CMD_STOP
                If data.Length <> 0 Then Return Fail(replies, ERR_RNG)
                Running = False
                replies.Add(New Reply(0, Frame(cmd, {})))

            Case CMD_EXIT_TEST
                TestMode = False
                FlashMode = False
                Running = False
                replies.Add(New Reply(0, Frame(cmd, {})))

            Case CMD_ENTER_FLASH
                If data.Length <> 2 OrElse data(0) <> &HB9 OrElse data(1) <> &HA Then Return Fail(replies, ERR_RNG)
                If Running Then Return Fail(replies, ERR_WAIT)
                FlashMode = True
                replies.Add(New Reply(0, Frame(cmd, {})))

            Case CMD_ERASE
                If Not FlashMode Then Return Fail(replies, ERR_WAIT)
                If data.Length <> 1 OrElse (data(0) <> Asc("A") AndAlso data(0) <> Asc("B")) Then Return Fail(replies, ERR_RNG)
                replies.Add(New Reply(0, Frame(cmd, {})))
                If data(0) = Asc("B") Then
                    ' Block B is the EE data block: the user area.
                    For i As Integer = 0 To m_product.UserSize - 1
                        m_flash(m_product.UserStart + i) = &HFF
                    Next
                End If
                replies.Add(New Reply(150, Frame(cmd, {0})))

            Case CMD_WRITE
                If Not FlashMode Then Return Fail(replies, ERR_WAIT)
                Return Write(replies, cmd, data, m_flash)

            Case CMD_EXIT_FLASH
                FlashMode = False
                replies.Add(New Reply(0, Frame(cmd, {})))

            Case CMD_READ
                replies.Add(New Reply(0, ReadReply(cmd, data, m_flash)))

            Case CMD_READ_SEC
                If m_blakBox Is Nothing Then Return Fail(replies, ERR_CMDX)
                replies.Add(New Reply(0, ReadReply(cmd, data, m_blakBox)))

            Case CMD_WRITE_SEC
                If m_blakBox Is Nothing Then Return Fail(replies, ERR_CMDX)
                Return Write(replies, cmd, data, m_blakBox)

            Case CMD_MAP_TYPE
                Dim blakBox As Byte = If(m_product.BlakBoxType < 0, CByte(0), CByte(m_product.BlakBoxType))
                replies.Add(New Reply(0, Frame(cmd, {m_product.BootLoaderRev, m_product.MapType, blakBox, 0})))

            Case CMD_CHECKSUM
                If data.Length <> 1 Then Return Fail(replies, ERR_RNG)
                If Not m_product.Sections.ContainsKey(data(0)) Then Return Fail(replies, ERR_CMDX)
                Dim section As Integer() = m_product.Sections(data(0))
                Dim stored() As Byte = {m_flash(section(1)), m_flash(section(1) + 1)}
                Dim calc() As Byte = SectionChecksum(section)
                Dim ok As Boolean = stored(0) = calc(0) AndAlso stored(1) = calc(1) AndAlso Not Blank(section)
                replies.Add(New Reply(0, Frame(cmd, {data(0), If(ok, ACK, ERR_NAK), stored(0), stored(1), calc(0), calc(1)})))

            Case CMD_CONTROL_REV
                replies.Add(New Reply(0, Frame(cmd, {m_product.ControlRev, m_product.ControlType,
                                                      CByte(m_product.Code And &HFF), CByte((m_product.Code >> 8) And &HFF)})))

            Case CMD_FIRMWARE
                replies.Add(New Reply(0, Frame(cmd, Text.Encoding.ASCII.GetBytes(m_product.Firmware))))

            Case CMD_ROTATION
                If data.Length <> 1 OrElse data(0) > 1 Then Return Fail(replies, ERR_RNG)
                m_rotation = data(0)
                replies.Add(New Reply(0, Frame(cmd, {m_rotation})))

            Case CMD_GO
                If data.Length <> 2 Then Return Fail(replies, ERR_RNG)
                If FlashMode Then Return Fail(replies, ERR_WAIT)
                m_torque = data(0) Or (CInt(data(1)) << 8)
                Running = m_torque > 0
                replies.Add(New Reply(0, Frame(cmd, {data(0), data(1)})))

            Case CMD_SPEED
                Dim raw As Integer = If(Running, CInt(FULL_SPEED_RPM * 22L * m_torque \ 65535), 0)
                replies.Add(New Reply(0, Frame(cmd, {CByte(raw And &HFF), CByte((raw >> 8) And &HFF)})))

            Case CMD_TEST_FLAG
                If data.Length <> 1 Then Return Fail(replies, ERR_RNG)
                m_testModeFlag = data(0)
                replies.Add(New Reply(0, Frame(cmd, {m_testModeFlag})))

            Case Else
                ' Includes the test-mode entry sent again while in test mode: the X13 framing
                ' gives it another length and checksum place, so it ends above as a NAK.
                Return Fail(replies, ERR_CMDX)
        End Select
        Return replies
    End Function

    Private Function IsTestModeEntry(ByVal msg() As Byte) As Boolean
        Dim n As Integer = msg.Length
        If n <> 10 OrElse msg(n - 1) <> &HD Then Return False
        Dim device As Integer = msg(0) >> 4
        If (msg(0) And &HF) <> V2_CATEGORY_COMMAND OrElse (device <> V2_DEVICE_BLOWER AndAlso device <> V2_DEVICE_ALL) Then Return False
        If msg(2) <> 2 OrElse msg(4) <> V2_ENTER_TEST_MODE OrElse msg(5) <> &H53 OrElse msg(6) <> &HB8 Then Return False
        Dim c1, c2 As Byte
        Fletcher(msg, n - 4, c1, c2)
        Return msg(n - 3) = c1 AndAlso msg(n - 2) = c2
    End Function

    ''' <summary>Address and count of a read or write request (offset low, high, count low, high).</summary>
    Private Shared Function Span(ByVal data() As Byte, ByVal size As Integer, ByRef address As Integer, ByRef count As Integer) As Boolean
        If data.Length < 4 Then Return False
        address = data(0) Or (CInt(data(1)) << 8)
        count = data(2) Or (CInt(data(3)) << 8)
        Return count > 0 AndAlso address + count <= size
    End Function

    Private Function ReadReply(ByVal cmd As Byte, ByVal data() As Byte, ByVal memory() As Byte) As Byte()
        Dim address, count As Integer
        If data.Length <> 4 OrElse Not Span(data, memory.Length, address, count) Then Return Failure(ERR_RNG)
        Dim body(3 + count) As Byte
        Array.Copy(data, body, 4)
        Array.Copy(memory, address, body, 4, count)
        ' Reads carry 8 in the length byte; the data count is in bytes 4-5.
        Return Frame(cmd, body, 8)
    End Function

    ''' <summary>
    ''' Writes a request's data into memory: an acknowledgement at once, then the offset and count
    ''' once the flash has had the time it takes to program them.
    ''' </summary>
    Private Function Write(ByVal replies As List(Of Reply), ByVal cmd As Byte, ByVal data() As Byte, ByVal memory() As Byte) As List(Of Reply)
        Dim address, count As Integer
        If Not Span(data, memory.Length, address, count) OrElse data.Length <> 4 + count Then Return Fail(replies, ERR_RNG)
        Array.Copy(data, 4, memory, address, count)
        replies.Add(New Reply(0, Frame(cmd, {})))
        replies.Add(New Reply(50 + count \ 8, Frame(cmd, {data(0), data(1), data(2), data(3)})))
        Return replies
    End Function

    Private Function SectionChecksum(ByVal section As Integer()) As Byte()
        Dim c1, c2 As Byte
        ' The block runs from its first address up to the byte before its stored check bytes.
        Dim block(section(1) - section(0) - 1) As Byte
        Array.Copy(m_flash, section(0), block, 0, block.Length)
        Fletcher(block, block.Length - 1, c1, c2)
        Return New Byte() {c1, c2}
    End Function

    ''' <summary>A block that is all 0x00 or all 0xFF holds no data and never counts as valid.</summary>
    Private Function Blank(ByVal section As Integer()) As Boolean
        Dim first As Byte = m_flash(section(0))
        If first <> 0 AndAlso first <> &HFF Then Return False
        For i As Integer = section(0) To section(1) - 1
            If m_flash(i) <> first Then Return False
        Next
        Return True
    End Function

    Private Function Fail(ByVal replies As List(Of Reply), ByVal code As Byte) As List(Of Reply)
        replies.Add(New Reply(0, Failure(code)))
        Return replies
    End Function

    Private Shared Function Failure(ByVal code As Byte) As Byte()
        Return Frame(EXCEPTION_REPLY, {code})
    End Function

    ''' <summary>[cmd][length][data][c1][c2]; the length byte is the frame length unless given.</summary>
    Private Shared Function Frame(ByVal cmd As Byte, ByVal data() As Byte, Optional ByVal lengthByte As Integer = -1) As Byte()
        Dim f(data.Length + 3) As Byte
        f(0) = cmd
        f(1) = CByte(If(lengthByte < 0, f.Length, lengthByte))
        Array.Copy(data, 0, f, 2, data.Length)
        Fletcher(f, f.Length - 3, f(f.Length - 2), f(f.Length - 1))
        Return f
    End Function

    ''' <summary>
    ''' The check pair of the motor protocols: running sums mod 255 over bytes 0..last, with the
    ''' pair chosen so that both sums over the bytes and the pair come to 0.
    ''' </summary>
    Public Shared Sub Fletcher(ByVal bytes() As Byte, ByVal last As Integer, ByRef c1 As Byte, ByRef c2 As Byte)
        Dim s1 As Integer = 0
        Dim s2 As Integer = 0
        For i As Integer = 0 To last
            s1 = (s1 + bytes(i)) Mod 255
            s2 = (s1 + s2) Mod 255
        Next
        c1 = CByte(255 - (s1 + s2) Mod 255)
        c2 = CByte(255 - (s1 + c1) Mod 255)
    End Sub

End Class
