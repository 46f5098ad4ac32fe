''' <summary>
''' Tests, sets and clears bits of Byte and Short values with flag enums whose members each hold one
''' bit, plus a demo Main and binary printers. SetBit and ResetBit take the value by value and
''' return the changed copy, so callers must keep the result. The bit checks compare the masked
''' value with the whole mask, so a multi-bit mask counts as set only if all its bits are set. Enum
''' overloads first compare the mask with the OR of all enum members; the raw Byte overloads skip
''' that check.
''' </summary>
Module bs


    ''' <summary>
    ''' Each member is one bit of a Byte, so the OR of all members is 255.
    ''' </summary>
    Enum bBitFlags As Byte
        Bit0 = &H1
        Bit1 = &H2
        Bit2 = &H4
        Bit3 = &H8
        Bit4 = &H10
        Bit5 = &H20
        Bit6 = &H40
        Bit7 = &H80
    End Enum


    ''' <summary>
    ''' Members cover bits 0 to 14, so their OR is &amp;H7FFF (32767); bit 15, the sign bit of a
    ''' Short, has no member.
    ''' </summary>
    Enum sBitFlags As Short
        Bit0 = &H1
        Bit1 = &H2
        Bit2 = &H4
        Bit3 = &H8
        Bit4 = &H10
        Bit5 = &H20
        Bit6 = &H40
        Bit7 = &H80
        Bit8 = &H100
        Bit9 = &H200
        Bit10 = &H400
        Bit11 = &H800
        Bit12 = &H1000
        Bit13 = &H2000
        Bit14 = &H4000
    End Enum

    Sub Main()
        Dim myUInt As Byte = 12
        Dim mySInt As Short = 1027

        ' 12 is 0000 1100, so 12 And 4 = 4 and the check gives True.
        IsBitSet(myUInt, bBitFlags.Bit2)
        ' The combined mask is 12, and 12 And 12 = 12, so both bits count as set.
        IsBitSet(myUInt, bBitFlags.Bit2 Or bBitFlags.Bit3)

        IsBitSet(mySInt, sBitFlags.Bit2)

        '---Operate directly
        SetBit(myUInt, bBitFlags.Bit1)
        ' 1027 Or 11 gives 1035: bit 3 becomes set, and bits 0 and 1 were already set.
        SetBit(mySInt, sBitFlags.Bit0 Or sBitFlags.Bit1 Or sBitFlags.Bit3)

        ResetBit(myUInt, bBitFlags.Bit2)
        ResetBit(mySInt, sBitFlags.Bit2)
    End Sub

    Function IsBitReset(myValue As Byte, myBit As bBitFlags) As Boolean
        ' The limit is the OR of every bBitFlags member; a mask above it gives False without
        ' testing any bits.
        If myBit > [Enum].GetValues(GetType(bBitFlags)).Cast(Of bBitFlags).Aggregate(Function(a, b) a Or b) Then Return False
        ' True only when no bit of the mask is set in the value.
        Return (myValue And myBit) = 0
    End Function

    Function IsBitReset(myValue As Byte, myBit As Byte) As Boolean
        Return (myValue And myBit) = 0
    End Function

    Function IsBitSet(myValue As Byte, myBit As bBitFlags) As Boolean
        If myBit > [Enum].GetValues(GetType(bBitFlags)).Cast(Of bBitFlags).Aggregate(Function(a, b) a Or b) Then Return False
        Return (myValue And myBit) = myBit
    End Function

    Function IsBitSet(myValue As Byte, myBit As Byte) As Boolean
        Return (myValue And myBit) = myBit
    End Function

    Function IsBitSet(myValue As Short, myBit As sBitFlags) As Boolean
        If myBit > 2 ^ 15 Then Return False
        Return (myValue And myBit) = myBit
    End Function

    Function SetBit(myValue As Byte, myBit As bBitFlags) As Byte
        Dim numberBits As Integer = CInt(Math.Log(System.[Byte].MaxValue, 2))
        ' Here a mask above the limit throws, where IsBitSet returns False.
        If myBit > [Enum].GetValues(GetType(bBitFlags)).Cast(Of bBitFlags).Aggregate(Function(a, b) a Or b) Then Throw New ArgumentOutOfRangeException("myBit", myBit, "Value greater than maximum")
        myValue = CByte(myValue Or myBit)
        Return myValue
    End Function

    Function SetBit(myValue As Short, myBit As sBitFlags) As Short
        Dim numberBits As Integer = CInt(Math.Log(System.[Byte].MaxValue, 2))
        If myBit > [Enum].GetValues(GetType(sBitFlags)).Cast(Of sBitFlags).Aggregate(Function(a, b) a Or b) Then Throw New ArgumentOutOfRangeException("myBit", myBit, "Value greater than maximum")
        myValue = myValue Or myBit
        Return myValue
    End Function

    Function ResetBit(myValue As Byte, myBit As bBitFlags) As Byte
        ' Xor runs only when all bits of the mask are set, so it clears them. If only some are
        ' set, the value comes back unchanged. Example: 12 with Bit2 gives 12 Xor 4 = 8.
        If (myValue And myBit) = myBit Then
            myValue = CByte(myValue Xor myBit)
        End If
        Return myValue
    End Function

    Function ResetBit(myValue As Short, myBit As sBitFlags) As Short
        If (myValue And myBit) = myBit Then
            myValue = myValue Xor myBit
        End If
        Return myValue
    End Function


    Sub PrintBinary(number As Byte)
        'Print the bits that correspond to each unit
        For i As Integer = CInt(Math.Log(System.[Byte].MaxValue, 2)) - 1 To 0 Step -1
            Dim t As Char
            If (CULng(number) And CLng(Math.Pow(2, i))) > 0 Then
                t = "1"c
            Else
                t = "0"c
            End If
            Console.Write("{0}", t)
            If i > 0 And i Mod 4 = 0 Then
                Console.Write(" ")
            End If
        Next
        Console.WriteLine()
    End Sub

    Sub PrintBinary(number As Short)
        'Print the bits that correspond to each unit
        For i As Integer = CInt(Math.Log(Short.MaxValue, 2)) To 0 Step -1
            Dim t As Char
            If (number And CLng(Math.Pow(2, i))) > 0 Then
                t = "1"c
            Else
                t = "0"c
            End If
            Console.Write("{0}", t)
            If i > 0 And i Mod 4 = 0 Then
                Console.Write(" ")
            End If
        Next
        Console.WriteLine()
    End Sub

End Module
