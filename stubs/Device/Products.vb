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
    ''' Sections 0-2 are the blocks of the program's memory map for the product (_nvChecksum0..2).
    ''' </summary>
    Public Sections As New Dictionary(Of Byte, Integer())

    Private Sub New(ByVal name As String, ByVal code As Integer, ByVal rev As Byte, ByVal mapType As Byte,
                    ByVal blakBox As Integer, ByVal start As Integer, ByVal size As Integer, ByVal firmware As String,
                    ByVal checks As Integer())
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
        ' Motor, application and production blocks: each runs from the end of the one before up to
        ' its check bytes at the map's _nvChecksum offset.
        Dim first As Integer = 0
        For i As Integer = 0 To checks.Length - 1
            AddSection(CByte(i), first, checks(i))
            first = checks(i) + 2
        Next
        ' 5.0 family (438-byte user area): the extended section as well; the map has no block of its
        ' own for it, so it is checked over the production block.
        If size <> 262 Then Sections.Add(3, Sections(2))
    End Sub

    Private Sub AddSection(ByVal number As Byte, ByVal first As Integer, ByVal checkBytes As Integer)
        Sections.Add(number, New Integer() {UserStart + first, UserStart + checkBytes})
    End Sub

    Public Shared ReadOnly Property All As Product()
        Get
            Return New Product() {
                New Product("X13", 26, 12, 2, 0, &H2800, 262, "010500", {37, 73, 260}),
                New Product("ECM_3_0", 106, 13, 3, 0, &H2800, 262, "030102", {47, 90, 260}),
                New Product("ECM_WD", 115, 14, 2, -1, &H2800, 262, "020001", {37, 74, 260}),
                New Product("ECM_5_0", 107, 50, 5, 1, &H0, 438, "050203", {59, 114, 436}),
                New Product("SYMAX_I56", 124, 56, 4, 3, &H0, 438, "060100", {49, 86, 436})}
        End Get
    End Property

    Public Shared Function Find(ByVal name As String) As Product
        For Each p As Product In All
            If String.Equals(p.Name, name, StringComparison.OrdinalIgnoreCase) Then Return p
        Next
        Return Nothing
    End Function

End Class
