' Defines secondary user-memory images for the Endura and SyMax products, each built on a
' different secondary memory base class. Both constructors follow the same order. They zero the
' m_vEE byte buffer, pick the byte count and low/high start offsets from the ReadType, and attach
' a SecondaryMemoryMap for the product and optional map path. Only then do they call InitDefaults,
' so defaults are set against the finished map and read window. The classes differ in their time
' scaling constant, black-box type, Endura's named time fields and SyMax's temperature conversion.
Option Strict On
Option Explicit On
Option Infer Off

Imports SyvaRa.SecondaryUserMemory
Imports ECM_Logger.Log_Interface
Imports ECM_Logger.Logger
Public Class SecondaryUserMemoryEndura
    Inherits SecondaryUserMemory3P0

    Public Sub New()
        ' Defaults to a full read with an empty map path.
        Me.New(ReadType.Full, "")
    End Sub

    Public Sub New(ReadMode As ReadType, Optional Path As String = "")
        ' Clears every element across the buffer's actual bounds so no stale bytes carry into a
        ' new image.
        For i As Integer = m_vEE.GetLowerBound(0) To m_vEE.GetUpperBound(0)
            m_vEE(i) = 0
        Next

        ' A ReadMode not listed here leaves the byte count and offsets as the base class left
        ' them.
        Select Case ReadMode
            Case ReadType.DiagnosticInfo
                UserMemoryBytesToReadWrite = BytesToReadWriteDiagnostic
                UserMemoryStartingOffsetLow = AddressOffSetLowDiagnostic
                UserMemoryStartingOffsetHigh = AddressOffSetHighDiagnostic
            Case ReadType.Full
                ' CShort raises OverflowException if szEE exceeds 32767.
                UserMemoryBytesToReadWrite = CShort(szEE)
                UserMemoryStartingOffsetLow = AddressOffSetLowFull
                UserMemoryStartingOffsetHigh = AddressOffSetHighFull
            Case ReadType.UserArea
                UserMemoryBytesToReadWrite = BytesToReadWriteUserArea
                UserMemoryStartingOffsetLow = AddressOffSetLowUserArea
                UserMemoryStartingOffsetHigh = AddressOffSetHighUserArea
            Case ReadType.SmallChip
                ' Small-chip reads start at the full-read address but transfer a shorter byte
                ' count; the user-area small-chip case below does the same for the user area.
                UserMemoryBytesToReadWrite = BytesToReadWriteFullShort
                UserMemoryStartingOffsetLow = AddressOffSetLowFull
                UserMemoryStartingOffsetHigh = AddressOffSetHighFull
            Case ReadType.UserAreaSmallChip
                UserMemoryBytesToReadWrite = BytesToReadWriteUserAreaShort
                UserMemoryStartingOffsetLow = AddressOffSetLowUserArea
                UserMemoryStartingOffsetHigh = AddressOffSetHighUserArea
        End Select

        Map = New SecondaryMemoryMap(UserMemory.ProductTypes.ENDURA, Path)
        InitDefaults()
    End Sub

    Protected Overrides ReadOnly Property TIME_FACTOR As Double
        Get
            ' Endura's value for the overridable time scaling constant; SyMax supplies 25.6.
            Return 26.84355
        End Get
    End Property

    Public Overrides ReadOnly Property BlakBoxType() As Byte
        Get
            'per Blackbox document attached to CQ-36316
            Return 2
        End Get
    End Property

    Public Overrides ReadOnly Property Slot0DataPointTimestamp() As String
        Get
            ' Each slot timestamp and time-in-band property passes a fixed map field name to the
            ' inherited Time helper and returns its string.
            Return Time("eeLast_time0")
        End Get
    End Property

    Public Overrides ReadOnly Property Slot1DataPointTimestamp() As String
        Get
            Return Time("eeLast_time1")
        End Get
    End Property

    Public Overrides ReadOnly Property Slot2DataPointTimestamp() As String
        Get
            Return Time("eeLast_time2")
        End Get
    End Property

    Public Overrides ReadOnly Property Slot3DataPointTimestamp() As String
        Get
            Return Time("eeLast_time3")
        End Get
    End Property

    Public Overrides ReadOnly Property TotalTimeOver100PctPower() As String
        Get
            Return Time("eeTiminband1")
        End Get
    End Property


    Public Overrides ReadOnly Property TotalTimeOver60PctPower() As String
        Get
            Return Time("eeTiminband2")
        End Get
    End Property

End Class


Public Class SecondaryUserMemorySyMax
    Inherits SecondaryUserMemory5P0

    Public Sub New()
        Me.New(ReadType.Full, "")
    End Sub

    Public Sub New(ReadMode As ReadType, Optional Path As String = "")
        For i As Integer = m_vEE.GetLowerBound(0) To m_vEE.GetUpperBound(0)
            m_vEE(i) = 0
        Next

        Select Case ReadMode
            Case ReadType.DiagnosticInfo
                UserMemoryBytesToReadWrite = BytesToReadWriteDiagnostic
                UserMemoryStartingOffsetLow = AddressOffSetLowDiagnostic
                UserMemoryStartingOffsetHigh = AddressOffSetHighDiagnostic
            Case ReadType.Full
                UserMemoryBytesToReadWrite = CShort(szEE)
                UserMemoryStartingOffsetLow = AddressOffSetLowFull
                UserMemoryStartingOffsetHigh = AddressOffSetHighFull
            Case ReadType.UserArea
                UserMemoryBytesToReadWrite = BytesToReadWriteUserArea
                UserMemoryStartingOffsetLow = AddressOffSetLowUserArea
                UserMemoryStartingOffsetHigh = AddressOffSetHighUserArea
            Case ReadType.SmallChip
                UserMemoryBytesToReadWrite = BytesToReadWriteFullShort
                UserMemoryStartingOffsetLow = AddressOffSetLowFull
                UserMemoryStartingOffsetHigh = AddressOffSetHighFull
            Case ReadType.UserAreaSmallChip
                UserMemoryBytesToReadWrite = BytesToReadWriteUserAreaShort
                UserMemoryStartingOffsetLow = AddressOffSetLowUserArea
                UserMemoryStartingOffsetHigh = AddressOffSetHighUserArea
        End Select

        ' Same read-window selection as the Endura class; only the base class and the product type
        ' passed to the map differ.
        Map = New SecondaryMemoryMap(UserMemory.ProductTypes.SYMAX_I56, Path)
        InitDefaults()
    End Sub

    Protected Overrides ReadOnly Property TIME_FACTOR As Double
        Get
            Return 25.6
        End Get
    End Property

    Public Overrides Function TemperatureInCelsius(Temp As Long) As Integer
        ' Linear conversion rounded to the nearest integer, ties to even: Temp 10000 gives 26 -
        ' 4.2489 = 21.7511, so 22; Temp 2000 gives 0.9511, so 1.
        Return Convert.ToInt32(Math.Round(Temp * 0.0026 - 4.2489))
    End Function

    Public Overrides ReadOnly Property BlakBoxType() As Byte
        Get
            'per Blackbox document attached to CQ-36316
            Return 3
        End Get
    End Property


End Class
