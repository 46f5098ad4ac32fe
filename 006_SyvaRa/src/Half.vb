''' <summary>
''' IEEE 754 binary16 value, as the 5.0 image stores its K constants (HalfValueAt). Held as the raw
''' 16-bit pattern; conversions round to nearest even and keep infinities, NaN and subnormals.
''' </summary>
<Serializable()>
Public Structure Half

    Private ReadOnly m_bits As UShort

    Private Sub New(ByVal bits As UShort)
        m_bits = bits
    End Sub

    ''' <summary>
    ''' The stored bit pattern, low byte first in memory.
    ''' </summary>
    Public ReadOnly Property Bits() As UShort
        Get
            Return m_bits
        End Get
    End Property

    Public Shared Function FromBits(ByVal bits As UShort) As Half
        Return New Half(bits)
    End Function

    Public Shared Widening Operator CType(ByVal value As Half) As Double
        Dim sign As Double = If((value.m_bits And &H8000US) <> 0, -1.0, 1.0)
        Dim exponent As Integer = (value.m_bits >> 10) And &H1F
        Dim mantissa As Integer = value.m_bits And &H3FF
        If exponent = 0 Then
            Return sign * mantissa * 2.0 ^ -24
        ElseIf exponent = &H1F Then
            If mantissa = 0 Then Return sign * Double.PositiveInfinity
            Return Double.NaN
        End If
        Return sign * (1.0 + mantissa / 1024.0) * 2.0 ^ (exponent - 15)
    End Operator

    Public Shared Narrowing Operator CType(ByVal value As Double) As Half
        If Double.IsNaN(value) Then Return New Half(&H7E00US)
        Dim sign As Integer = If(value < 0 OrElse (value = 0 AndAlso 1 / value < 0), &H8000, 0)
        Dim a As Double = Math.Abs(value)
        If a >= 65520.0 Then Return New Half(CUShort(sign Or &H7C00))
        If a < 2.0 ^ -24 * 0.5 Then Return New Half(CUShort(sign))
        Dim exponent As Integer = CInt(Math.Floor(Math.Log(a, 2)))
        If 2.0 ^ exponent > a Then exponent -= 1
        If 2.0 ^ (exponent + 1) <= a Then exponent += 1
        Dim bits As Integer
        If exponent < -14 Then
            ' Subnormal: steps of 2^-24.
            bits = CInt(Math.Round(a / 2.0 ^ -24, MidpointRounding.ToEven))
        Else
            Dim mantissa As Integer = CInt(Math.Round((a / 2.0 ^ exponent - 1.0) * 1024.0, MidpointRounding.ToEven))
            ' A mantissa rounded up to 1024 carries into the exponent; the sum does it.
            bits = ((exponent + 15) << 10) + mantissa
        End If
        Return New Half(CUShort(sign Or bits))
    End Operator

End Structure
