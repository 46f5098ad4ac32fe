' Stand-in for the TIB and motor: the motor product types the stand-in can play, each with
' what its motor reports about itself and how its memory is laid out.

Friend Class Product

    ''' <summary>Name as the program's product type enum spells it.</summary>
    Public Name As String
    ''' <summary>
    ''' Product type code the motor reports (Request Control Rev, bytes 4-5); the defaults below
    ''' follow the program's product type enum (SyvaRa UserMemory.ProductTypes); --mpt overrides.
    ''' </summary>
    Public Code As Integer
    Public ControlRev As Byte
    Public ControlType As Byte
    Public BootLoaderRev As Byte
    ''' <summary>Memory-map type (Request BootLoader Type, byte 3). Types 4 and 5 hold an extended section.</summary>
    Public MapType As Byte
    ''' <summary>BlakBox (secondary memory) layout type, byte 4 of the same reply; -1 when the motor has none.</summary>
    Public BlakBoxType As Integer
    Public SecondarySize As Integer
    ''' <summary>The user (primary) memory the program reads and writes: start address and size in data flash.</summary>
    Public UserStart As Integer
    Public UserSize As Integer
    ''' <summary>Six characters, reported as "ab.cd.ef".</summary>
    Public Firmware As String
    ''' <summary>
    ''' Checksummed sections, by section number (0 motor, 1 application, 2 production, 3 extended):
    ''' first address of the block and address of its two stored check bytes, which follow the block.
    ''' </summary>
    Public Sections As New Dictionary(Of Byte, Integer())

    Private Sub New(ByVal name As String, ByVal code As Integer, ByVal rev As Byte, ByVal mapType As Byte,
                    ByVal blakBox As Integer, ByVal start As Integer, ByVal size As Integer, ByVal firmware As String)
        Me.Name = name
        Me.Code = code
        ControlRev = rev
        ControlType = 1
        BootLoaderRev = 2
        Me.MapType = mapType
        BlakBoxType = blakBox
        SecondarySize = If(blakBox < 0, 0, 2048)
        UserStart = start
        UserSize = size
        Me.Firmware = firmware
        If size = 262 Then
            ' 3.0-family layout: motor, application and production blocks in the 262-byte user area.
            AddSection(0, &H0, &H40)
            AddSection(1, &H42, &HE0)
            AddSection(2, &HE2, &H104)
        Else
            ' 5.0-family layout: the same three blocks and an extended one in the 438-byte user area.
            AddSection(0, &H0, &H80)
            AddSection(1, &H82, &H160)
            AddSection(2, &H162, &H1A0)
            AddSection(3, &H1A2, &H1B4)
        End If
    End Sub

    Private Sub AddSection(ByVal number As Byte, ByVal first As Integer, ByVal checkBytes As Integer)
        Sections.Add(number, New Integer() {UserStart + first, UserStart + checkBytes})
    End Sub

    Public Shared ReadOnly Property All As Product()
        Get
            Return New Product() {
                New Product("X13", 26, 12, 2, 0, &H2800, 262, "010500"),
                New Product("ECM_3_0", 106, 13, 3, 0, &H2800, 262, "030102"),
                New Product("ECM_WD", 115, 14, 2, -1, &H2800, 262, "020001"),
                New Product("ECM_5_0", 107, 50, 5, 1, &H0, 438, "050203"),
                New Product("SYMAX_I56", 124, 56, 4, 3, &H0, 438, "060100")}
        End Get
    End Property

    Public Shared Function Find(ByVal name As String) As Product
        For Each p As Product In All
            If String.Equals(p.Name, name, StringComparison.OrdinalIgnoreCase) Then Return p
        Next
        Return Nothing
    End Function

End Class
