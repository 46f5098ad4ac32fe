Option Strict On
Imports System.Security.Cryptography
Imports System.Text
Imports System.IO
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Windows.Forms
''' <summary>
''' Class is used for Managing/Reading/Writing the Ecm Factory Tuning License
''' File (EcmFactoryData.flf), because storing the number of times the Distributor
''' Program has been used, a file must be designed that can never be modified
''' and so that it will always be in an integral (not corrupted) state.
''' </summary>
<Serializable()> _
Public Class License

    ''' <summary>
    ''' Each member is a position in the persisted arrays, and the same number selects a slot in
    ''' _Flags, _Values or _Logicals depending on the property that uses it. These numbers are
    ''' baked into license files already written, so renumbering or reusing a member makes
    ''' existing files grant a different feature. Positions 37, 38, 120 to 123, 138 to 142 and
    ''' 145 have no member. Every value stays below 301, the array length.
    ''' </summary>
    Private Enum FlagIndex As Integer
        AllowAirflow_5_0 = 0
        AllowAirflow_3_0 = 1
        AllowVDB_5_0 = 2
        AllowVDB_3_0 = 3
        AllowAirflow_CR51FP = 4
        AllowAirflow_CR59_ICE = 5
        AllowAppPgm_5_0 = 6
        AllowAppPgm_3_0 = 7
        AllowVDB_CR59_Lorrovex = 8
        AllowVDB_CR59_ICE = 9
        AllowAppPgm_CR59_Lorrovex = 10
        AllowVDB_X13 = 11
        AllowAppPgm_CR59_ICE = 12
        AllowVDB_142R = 13
        AllowAppPgm_X13 = 14
        AllowAppPgm_142R = 15
        AllowGroup_3_0 = 16
        AllowVDB_CR142_Lorrovex = 17
        AllowVDB_WD = 18
        AllowGroup_CR59_ICE = 19
        AllowVDB_SAMM = 20
        AllowAirflow_59_H = 21
        AllowAppPgm_59_H = 22
        AllowGroup_59_H = 23
        AllowProp_142R = 24
        AllowPWM_5_0 = 25
        AllowPWM_3_0 = 26
        AllowPWM_59_H = 27
        AllowVDB_59_H = 28
        AllowGroup_142R = 29
        AllowAppPgm_DSI_142R = 30
        AllowPWM_CR59_ICE = 31
        AllowPWM_HERO = 32
        AllowPWM_X13 = 33
        AllowPWM_142R = 34
        AllowGroupDSIDefault_CR59_ICE = 35
        AllowAppPgm_CR142_Lorrovex = 36
        AllowGroupDSIDefault_CR142_ICE = 39
        AllowAppPgm_WD = 40
        AllowGroup_WD = 41
        AllowDSISpa_WD = 42
        AllowAppPgm_X13_VSpd = 43
        AllowAppPgm_SAMM = 44
        AllowPWM_SAMM = 45
        AllowGroup_SAMM = 46
        AllowAppPgm_Dist_5_0 = 47
        AllowAppPgm_Dist_3_0 = 48
        AllowAppPgm_Dist_CR59_Lorrovex = 49
        AllowAppPgm_Dist_CR59_ICE = 50
        AllowAppPgm_Dist_X13 = 51
        AllowAppPgm_Dist_142R = 52
        AllowAppPgm_Dist_59_H = 53
        AllowAppPgm_Dist_CR142_Lorrovex = 54
        AllowAppPgm_Dist_WD = 55
        AllowAppPgm_Dist_SAMM = 56
        AllowAppPgm_Dist_2_3 = 57
        AllowPWM_CR142_ICE = 58
        AllowGroup_CR142_ICE = 59
        AllowAppPgm_DSI_CR142_ICE = 60
        AllowProp_CR142_ICE = 61
        AllowAppPgm_CR142_ICE = 62
        AllowVDB_CR142_ICE = 63
        AllowAppPgm_Dist_CR142_ICE = 64
        AllowAirflow_SAMM = 65
        AllowLowerMinRPMX13 = 66
        AllowAppPgm_42FR = 67
        AllowAppPgm_DSI_42FR = 68
        AllowAppPgm_Dist_42FR = 69
        AllowGroup_42FR = 70
        AllowPWM_42FR = 71
        AllowVDB_42FR = 72
        AllowAppPgm_Leapfrog = 73
        AllowAirflow_42fr = 74
        AllowHiLimitOscillation_5P0 = 75
        AllowAirflow_DEC_Star = 76
        AllowAppPgm_DEC_Star = 77
        AllowPWM_DEC_Star = 78
        AllowVDB_DEC_Star = 79
        AllowAppPgm_Dist_DEC_Star = 80
        AllowAppPgm_Endura_Pro = 81
        AllowPWM_Endura_Pro = 82
        AllowVDB_Endura_Pro = 83
        AllowAppPgm_Endura_Pro_VSpd = 84
        AllowAppPgm_Dist_Endura_Pro = 85
        AllowLowerMinRPM_Endura_Pro = 86
        AllowAppPgm_Endura = 87
        AllowPWM_Endura = 88
        AllowVDB_Endura = 89
        AllowAppPgm_Endura_VSpd = 90
        AllowAppPgm_Dist_Endura = 91
        AllowLowerMinRPM_Endura = 92
        AllowAppPgm_DEC_Star_DSI = 93
        AllowAppPgm_Dist_DEC_Star_DSI = 94
        AllowGroup_DEC_Star_DSI = 95
        AllowPWM_DEC_Star_DSI = 96
        AllowAppPgm_DEC_Star_DSI_VSpd = 97
        AllowVDB_DEC_Star_DSI = 98
        AllowAirflow_DEC_Star_DSI = 99
        AllowHighSpeed_5_0 = 100
        AllowAppPgm_SyMAX_i56 = 101
        AllowPWM_SyMAX_i56 = 102
        AllowVDB_SyMAX_i56 = 103
        AllowAppPgm_SyMAX_i56_VSpd = 104
        AllowAppPgm_Dist_SyMAX_i56 = 105
        AllowAppPgm_MPT_28 = 106
        AllowPWM_MPT_28 = 107
        AllowVDB_MPT_28 = 108
        AllowAppPgm_VSpd_MPT_28 = 109
        AllowAppPgm_Dist_MPT_28 = 110
        AllowLowerMinRPM_MPT_28 = 111
        AllowAppPgm_MPT_29 = 112
        AllowPWM_MPT_29 = 113
        AllowVDB_MPT_29 = 114
        AllowAppPgm_VSpd_MPT_29 = 115
        AllowAppPgm_Dist_MPT_29 = 116
        AllowProgramOutputBlink_MPT_29 = 117
        AllowProgramOutputRPM_MPT_29 = 118
        AllowAirflow_SyMAX_i56 = 119
        AllowAppPgm_Ensite = 124
        AllowPWM_Ensite = 125
        AllowVDB_Ensite = 126
        AllowAppPgm_VSpd_Ensite = 127
        AllowAppPgm_Dist_Ensite = 128
        AllowLowerMinRPM_Ensite = 129
        FiveDiscreteSpeeds_Ensite = 130
        NineDiscreteSpeeds_Ensite = 131
        AllowAppPgm_MPT_35 = 132
        AllowPWM_MPT_35 = 133
        AllowVDB_MPT_35 = 134
        AllowAppPgm_VSpd_MPT_35 = 135
        AllowAppPgm_Dist_MPT_35 = 136
        AllowAppPgm_UlteMAX = 137
        AllowAppPgm_MPT_32 = 143
        AllowAppPgm_Dist_MPT_32 = 144
        AllowPWM_MPT_32 = 146
        AllowAppPgm_MPT_32_VSpd = 147
        AllowVDB_MPT_32 = 148
        AllowAirflow_MPT_32 = 149
        AllowProgramOutputBlink_MPT_32 = 150
        AllowPWMFunctions_MPT_32 = 151
        SupportAdditionalHPsEnsite = 152
        AllowAppPgm_EnsiteAir = 153
        AllowPWM_EnsiteAir = 154
        AllowVDB_EnsiteAir = 155
        AllowAppPgm_VSpd_EnsiteAir = 156
        AllowAppPgm_Dist_EnsiteAir = 157
        AllowLowerMinRPM_EnsiteAir = 158
        FiveDiscreteSpeeds_EnsiteAir = 159
        NineDiscreteSpeeds_EnsiteAir = 160
        SupportExtendedOffDelaysEnsiteAir = 161
        AllowCCFM2_5_0 = 162
        AllowCCFM2_DEC_Star = 163
        SupportonDelaysEnsiteAir = 164
        SupportAdditionalHPsDecStar = 165
        AllowAppPgm_142RR = 166
        AllowPWM_142RR = 167
        AllowVDB_142RR = 168
        AllowAppPgm_VSpd_142RR = 169
        AllowAppPgm_Dist_142RR = 170
        AllowAppPgm_EonC = 171
        AllowPWM_EonC = 172
        AllowVDB_EonC = 173
        AllowAppPgm_VSpd_EonC = 174
        AllowAppPgm_Dist_EonC = 175
        AllowAirflow_EonC = 176
        AllowGroup_EonC = 177
        AllowOnDelay_Endura_Pro = 178
        AllowGroup_MPT_32 = 179
        AllowAirflow_MPT_29 = 180
        AllowPWMConstantSpeed_3_0 = 181
        AllowAppPgm_EnsiteAir460 = 182
        AllowPWM_EnsiteAir460 = 183
        AllowVDB_EnsiteAir460 = 184
        AllowAppPgm_VSpd_EnsiteAir460 = 185
        AllowAppPgm_Dist_EnsiteAir460 = 186
        AllowLowerMinRPM_EnsiteAir460 = 187
        FiveDiscreteSpeeds_EnsiteAir460 = 188
        NineDiscreteSpeeds_EnsiteAir460 = 189
        SupportExtendedOffDelaysEnsiteAir460 = 190
        SupportonDelaysEnsiteAir460 = 191
        AllowAppPgm_EnduraPro_II = 192
        AllowPWM_EnduraPro_II = 193
        AllowVDB_EnduraPro_II = 194
        AllowAppPgm_VSpd_EnduraPro_II = 195
        AllowAppPgm_Dist_EnduraPro_II = 196
        AllowLowerMinRPM_EnduraPro_II = 197
        FiveDiscreteSpeeds_EnduraPro_II = 198
        NineDiscreteSpeeds_EnduraPro_II = 199
        SupportExtendedOffDelaysEnduraPro_II = 200
        SupportonDelaysEnduraPro_II = 201
        AllowAppPgm_142R_II = 202
        AllowPWM_142R_II = 203
        AllowVDB_142R_II = 204
        AllowAppPgm_VSpd_142R_II = 205
        AllowAppPgm_Dist_142R_II = 206
        AllowLowerMinRPM_142R_II = 207
        FiveDiscreteSpeeds_142R_II = 208
        NineDiscreteSpeeds_142R_II = 209
        SupportExtendedOffDelays142R_II = 210
        SupportonDelays142R_II = 211
        AllowAppPgm_EonK_II = 212
        AllowPWM_EonK_II = 213
        AllowVDB_EonK_II = 214
        AllowAppPgm_VSpd_EonK_II = 215
        AllowAppPgm_Dist_EonK_II = 216
        AllowLowerMinRPM_EonK_II = 217
        FiveDiscreteSpeeds_EonK_II = 218
        NineDiscreteSpeeds_EonK_II = 219
        SupportExtendedOffDelaysEonK_II = 220
        SupportonDelaysEonK_II = 221
        Allow120_EnsiteAir = 222
        Allow230_EnsiteAir = 223
        AllowAppPgm_EnduraPro_II_460 = 224
        AllowPWM_EnduraPro_II_460 = 225
        AllowVDB_EnduraPro_II_460 = 226
        AllowAppPgm_VSpd_EnduraPro_II_460 = 227
        AllowAppPgm_Dist_EnduraPro_II_460 = 228
        AllowLowerMinRPM_EnduraPro_II_460 = 229
        FiveDiscreteSpeeds_EnduraPro_II_460 = 230
        NineDiscreteSpeeds_EnduraPro_II_460 = 231
        SupportExtendedOffDelaysEnduraPro_II_460 = 232
        SupportonDelaysEnduraPro_II_460 = 233
        AllowAppPgm_DSI_142R_II = 234

    End Enum
    ''' <summary>
    ''' These are positions in _Strings. RealCustomerName uses slot 0, which is independent of
    ''' the _CustName field behind CustomerName.
    ''' </summary>
    Private Enum StringsIndex As Integer
        RealCustomerName = 0
    End Enum
    ''' <summary>
    ''' Dim X(300) declares an upper bound of 300, so each array holds 301 elements, indices 0
    ''' to 300. The arrays are serialized as they stand, so a saved file carries whatever length
    ''' they had at save time.
    ''' </summary>
    Dim _Flags(300) As Char
    ''' <summary>
    ''' Each Integer slot is treated as a bitmask by the two additional-HP properties, at positions
    ''' 152 and 165. They combine bits with Or and remove them with And Not, so setting one option
    ''' never disturbs another. For example, a slot holding 1 that gets bit 2 added becomes 3, and
    ''' removing bit 1 from 3 leaves 2.
    ''' </summary>
    Dim _Values(300) As Integer

    ''' <summary>
    ''' The constructor stamps slots 0 to 299 with Date.Now. BinaryFormatter does not run the
    ''' constructor, so a loaded file brings back the times recorded when its instance was first
    ''' built, not the time of the load.
    ''' </summary>
    Dim _Dates(300) As Date
    ''' <summary>
    ''' These Boolean slots back the discrete-speed, 120/230, extended off-delay and on-delay
    ''' properties. They use the same FlagIndex numbers as _Flags, but the two arrays are
    ''' independent. For example, position 130 is read here as True or False, and _Flags(130) plays
    ''' no part in that result.
    ''' </summary>
    Dim _Logicals(300) As Boolean
    ''' <summary>
    ''' The constructor gives these String slots String.Empty. Slot 0 holds CustomerNameReal, read
    ''' through the StringsIndex member rather than a bare literal.
    ''' </summary>
    Dim _Strings(300) As String
    ''' <summary>
    ''' This array is reached through the default indexed property RelatedCustID, so callers can
    ''' write lic(i) for any index from 0 to 300. Each slot is a free-form String with no link to
    ''' CustomerID.
    ''' </summary>
    Dim _RelatedCustID(300) As String

    ''' <summary>
    ''' New instances, including the not-found licenses LoadFromFile returns, carry the placeholder
    ''' "_Default_" here. Testing CustomerName for Nothing or "" therefore never detects an unset
    ''' name on such an instance.
    ''' </summary>
    Dim _CustName As String = "_Default_"
    ''' <summary>
    ''' The ID is held as the String "-1", not as a number. Comparisons against it must be textual,
    ''' so an integer -1 converted with a different format would not match.
    ''' </summary>
    Dim _CustID As String = "-1"
    ''' <summary>
    ''' A new instance's expiry is one day before its construction time, so every new License,
    ''' including the not-found ones LoadFromFile returns, is already past its ExpirationDate.
    ''' </summary>
    Private _ExpirationDate As Date = Date.Now.AddDays(-1) 'note no license
    ''' <summary>
    ''' MaxUsageCount exposes this Long. The class only stores the limit; no member here counts
    ''' uses, compares against the limit or increments it.
    ''' </summary>
    Private _UseCount As Long = 0

    ''' <summary>
    ''' These F-numbered fields are settings that their matching properties store and return
    ''' unchanged. Their initial values apply only to instances built in code, because a loaded
    ''' license restores whatever was saved.
    ''' </summary>
    Private _F1_InternalUse As Boolean = False
    ''' <summary>
    ''' Both enforcement switches start True. A new instance therefore begins with enforcement on
    ''' and an ExpirationDate already a day in the past.
    ''' </summary>
    Private _F2_EnforceExpirationDate As Boolean = True
    Private _F3_EnforceUsageRestrictions As Boolean = True
    Private _F7_AccessForeignPrograms As Boolean = False
    ''' <summary>
    ''' NagDelay starts at 3600. This class stores the number and attaches no unit or range check to
    ''' it.
    ''' </summary>
    Private _F8_NagDelay As Integer = 3600
    Private _F9_UseNagWhenExpired As Boolean = False
    ''' <summary>
    ''' A new instance reports not found until a caller sets LicenseFileNotFound False. A loaded
    ''' instance carries whatever value was saved.
    ''' </summary>
    Private _F11_NotFound As Boolean = True
    ''' <summary>
    ''' The NDA and contact fields from here on are stored and returned exactly as set. No member
    ''' cross-checks duration, expiry year or signed date against each other.
    ''' </summary>
    Private _RAM_Email As String = ""
    ''' <summary>
    ''' The signed date defaults to construction time, so a new instance reads as signed at the
    ''' moment it was created.
    ''' </summary>
    Private _Signed_Date As Date = Date.Now
    Private _Signed_By As String = ""
    Private _Duration_Yrs_Num As Short = 0
    ''' <summary>
    ''' A Short holds this year with no range check, so 30 and 2030 are both stored as given.
    ''' </summary>
    Private _Yrs_Expiry_Num As Short = 0
    ''' <summary>
    ''' This initializer matches what LicenceVersion returns for Nothing. A new instance and a
    ''' deserialized one holding Nothing therefore both report "N/A".
    ''' </summary>
    Private _LicVersion As String = "N/A"
    ''' <summary>
    ''' The arrays have 301 elements, but the constructor loop stops at FlagCnt - 1.
    ''' </summary>
    Public Const FlagCnt As Short = 300

    ''' <summary>
    ''' This byte is written first in every saved file and compared with the first byte on load.
    ''' It is Shared and not Const, so changing it at run time changes both what SaveToFile
    ''' writes and what LoadFromFile treats as current.
    ''' </summary>
    Public Shared LicenseFormat As Byte = 6
    ''' <summary>
    ''' Holds the first byte of the file most recently read by LoadFromFile, shared across all
    ''' instances. It stays 0 until a load reads a byte, and a failed open leaves the earlier
    ''' value in place.
    ''' </summary>
    Public Shared CurrentLicenseFormat As Byte

    ''' <summary>
    ''' A single cipher instance serves every load and save in the process, so the IV and
    ''' Padding set by one call are still in place for the next.
    ''' </summary>
    Private Shared Rijndael As New RijndaelManaged

    ''' <summary>
    ''' These are bit values ORed into a single _Values slot. Because 1 and 2 are distinct bits,
    ''' one Integer can hold both: 1 Or 2 = 3.
    ''' </summary>
    Private Enum SupportAdditionalHPsEnum As Integer
        ''' <summary>
        ''' AllowFiveEightsHP_Ensite tests this bit in _Values(152). It is the lowest bit, so a
        ''' value of 1 or 3 has it set and 2 does not.
        ''' </summary>
        FiveEights = 1
        ''' <summary>
        ''' AllowThreeQuarterHD42HP_DecStar tests this bit in _Values(165). A further option would
        ''' need value 4, the next free bit, to stay independent of both 1 and 2 in an Or-combined
        ''' slot.
        ''' </summary>
        ThreeQuarterHD42 = 2
    End Enum

    ''' <summary>
    ''' BinaryFormatter does not run this constructor when deserializing. These defaults apply
    ''' only to instances created in code; a loaded license gets the contents stored in its
    ''' file.
    ''' </summary>
    Public Sub New()
        ' In VB the field initializers, including the 301-element array allocations, run right
        ' after this base call. The arrays therefore already exist when the loop below indexes
        ' them.
        MyBase.New()

        ' The loop covers indices 0 to 299. Index 300 keeps the type default: a NUL character,
        ' 0, Date.MinValue, False and Nothing.
        For i As Short = 0 To FlagCnt - 1
            ' Every flag getter tests only for "Y"c, so "N", the NUL left at index 300, or any
            ' other character all read as not granted.
            Me._Flags(i) = "N"c
            ' Every Values slot starts at 0, so both additional-HP bitmasks begin with no bits
            ' set. Both HP getters read False on a new instance even before the flag check.
            Me._Values(i) = 0
            ' Date slots start at the construction time, not Date.MinValue.
            Me._Dates(i) = Date.Now
            ' Every Logicals slot starts False, so all discrete-speed, voltage and delay options
            ' are off on a new instance.
            Me._Logicals(i) = False
            ' Strings start empty rather than Nothing, so CustomerNameReal reads "" on a new
            ' instance.
            Me._Strings(i) = String.Empty
            ' Related customer IDs also start as empty strings, so lic(i) returns "" for any index
            ' from 0 to 299 on a new instance.
            Me._RelatedCustID(i) = String.Empty
        Next
    End Sub

    ''' <summary>
    ''' Reads a file laid out as one format byte, then the cipher IV, then the encrypted
    ''' serialized License. A missing, unopenable or empty file, and any failure inside
    ''' Deserialize, returns a new License with LicenseFileNotFound True. Errors raised while
    ''' reading the IV or decrypting are not caught here and reach the caller.
    ''' </summary>
    Public Shared Function LoadFromFile(ByVal strFile As String) As License
        Dim enc As New ASCIIEncoding
        ' The stream is declared outside the first Try so that it stays in scope for the reads and
        ' the CryptoStream that follow.
        Dim fs As FileStream

        ' FileShare.Read lets other readers open the same file at the same time, but a concurrent
        ' writer is refused until fs.Close further down.
        Try
            fs = New IO.FileStream(strFile, FileMode.Open, FileAccess.Read, FileShare.Read)
        Catch ex As Exception
            ' The returned License is a fresh instance. Every flag is "N", ExpirationDate is a day
            ' in the past and IncorrectVersion is True, so callers see no grants at all.
            Dim l As New License
            l.LicenseFileNotFound = True
            Return l
        End Try
        ' This is True only when the file's first byte equals LicenseFormat. For example, a file
        ' starting with 6 while LicenseFormat is 6 gives True, and IncorrectVersion is later set
        ' False, leaving the stored arrays untouched.
        Dim bIsLicenseVer43 As Boolean

        Try
            ' On an empty file ReadByte returns -1, and Convert.ToByte(-1) throws
            ' OverflowException. The Catch below turns that into a not-found license, so an
            ' empty file and a missing file look the same to callers.
            CurrentLicenseFormat = Convert.ToByte(fs.ReadByte)
            ' A format byte that differs from LicenseFormat does not reject the file. The data
            ' is still decrypted and loaded, and only afterwards is IncorrectVersion set True,
            ' which rebuilds the arrays.
            If CurrentLicenseFormat <> LicenseFormat Then
                ' Any other byte, such as 5, still leads to a full decrypt and deserialize. This
                ' flag only decides whether the arrays are rebuilt afterwards.
                bIsLicenseVer43 = False
            Else
                bIsLicenseVer43 = True
            End If
        Catch ex As Exception
            Dim l As New License
            l.LicenseFileNotFound = True
            Return l
        End Try
        ' The upper bound (IV.Length - 1) - 1 + 1 works out to IV.Length - 1, so B has exactly
        ' IV.Length elements. With Rijndael's default 128-bit block that is Dim B(15), 16
        ' bytes, matching the IV that SaveToFile writes right after the format byte.
        Dim B((Rijndael.IV.Length - 1) - 1 + 1) As Byte
        ' Reading the IV moves fs.Position to 1 + IV.Length, for example 17 with a 16-byte IV.
        ' That is why the remainder computed next counts only the ciphertext.
        Dim bytesRead As Integer = fs.Read(B, 0, B.Length)
        ' This is the ciphertext length, meaning everything after the header. For example, a
        ' 1,041-byte file leaves 1041 - 1 - 16 = 1,024 bytes. Convert.ToInt32 throws
        ' OverflowException for a remainder beyond Int32.MaxValue.
        Dim curPos As Integer = Convert.ToInt32(fs.Length - fs.Position)
        ' With PaddingMode.None the decryptor returns every decrypted byte and strips nothing.
        ' It also requires the ciphertext to be a whole number of 16-byte blocks, or the read
        ' below throws CryptographicException. The setting stays on the shared instance, so
        ' every later SaveToFile in the process also encrypts without padding.
        Rijndael.Padding = PaddingMode.None
        ' The key must be the same one SaveToFile used. A different key is not detected at
        ' this step; with no padding check, the wrong plaintext simply reaches Deserialize.
        Dim decryptor As ICryptoTransform = _
            Rijndael.CreateDecryptor(ECM_Logger.Encryption.CryptoKey, B)
        ' In Read mode the CryptoStream pulls ciphertext from fs and hands back plaintext. The
        ' FileStream must therefore stay open until the Read below has returned.
        Dim csDecrypt As New CryptoStream(fs, decryptor, CryptoStreamMode.Read)
        ' The upper bound (curPos + 1) - 1 equals curPos, so bData has curPos + 1 elements,
        ' one more than is ever read. mData below is limited to numBytesRead, so that extra
        ' byte is never seen.
        Dim bData((curPos + 1) - 1) As Byte
        ' numBytesRead is the count this single Read call reports, and only that many bytes become
        ' mData. With no padding removal, a complete read of the 1,024-byte example yields 1,024
        ' plaintext bytes.
        Dim numBytesRead As Long = csDecrypt.Read(bData, 0, curPos)
        ' This MemoryStream wraps bData directly and limits reading to the first numBytesRead
        ' bytes, so BinaryFormatter never sees bytes beyond that count.
        Dim mData As New MemoryStream(bData, 0, Convert.ToInt32(numBytesRead))
        ' csDecrypt reads through fs, so all decrypted data must be in bData before this
        ' Close. Closing here also releases the FileShare.Read lock before deserialization
        ' starts.
        fs.Close()

        Try
            ' A new formatter is created for each load. Its Binder is assigned before Deserialize
            ' so that the type check applies while the object graph is being built.
            Dim bf As New BinaryFormatter()
            ' LicenseBinder throws SerializationException for any class name other than
            ' License. The Catch below turns that into a not-found license, after showing a
            ' message.
            bf.Binder = New LicenseBinder()
            ' Deserialize stops at the end of the serialized graph. Bytes after it in mData,
            ' such as the unused buffer tail that SaveToFile encrypts or leftover padding
            ' bytes, are not read.
            Dim lic As License = DirectCast(bf.Deserialize(mData), License)
            mData.Close()
            ' Setting True runs the IncorrectVersion setter, which reallocates all six
            ' persisted arrays at 301 elements. Setting False leaves the arrays exactly as
            ' stored in the file.
            lic.IncorrectVersion = Not bIsLicenseVer43

            Return lic
        Catch ex As Exception
            ' Only this failure path shows UI. The open and format-byte failures above return
            ' a not-found license silently.
            MessageBox.Show("Exception Loading License File" & ControlChars.CrLf & ex.Message)
            ' This fallback is the same fresh License with no grants that the two earlier failure
            ' paths return. The only difference is that a message box is shown first.
            Dim lic As New License
            lic.LicenseFileNotFound = True
            Return lic
        End Try
    End Function

    ''' <summary>
    ''' Writes the layout LoadFromFile reads: the format byte, a freshly generated IV, then this
    ''' object serialized by BinaryFormatter and encrypted. Any exception is shown in a message
    ''' box and not rethrown, so the caller cannot tell whether the save succeeded.
    ''' </summary>
    Public Sub SaveToFile(ByVal strFile As String)
        ' A fresh formatter is created per save. No binder is set because writing needs no type
        ' restriction.
        Dim bf As New BinaryFormatter()
        Dim enc As New ASCIIEncoding()
        ' The serialized License is collected in memory first and then encrypted to the file in a
        ' single Write, so serialization finishes before any ciphertext is produced.
        Dim mPlainData As New MemoryStream()
        Try
            ' A new random IV is generated on every save, so saving identical content twice
            ' produces different file bytes. GenerateIV must run before both the encryptor and
            ' the header write, so that both use the same IV.
            Rijndael.GenerateIV()

            ' The encryptor takes Rijndael.IV as it stands right after GenerateIV. Those are the
            ' same bytes written into the header two steps later, which is what lets LoadFromFile
            ' rebuild the decryptor from the file alone.
            Dim encryptor As ICryptoTransform = _
                Rijndael.CreateEncryptor(ECM_Logger.Encryption.CryptoKey, _
                                         Rijndael.IV)
            ' FileMode.Create truncates an existing file immediately, before anything is
            ' serialized. If Serialize or the encryption below throws, the file keeps only the
            ' bytes written up to that point.
            Dim fsOut As New FileStream(strFile, FileMode.Create)
            ' These two writes must match what LoadFromFile reads: exactly one format byte,
            ' then IV.Length IV bytes, with no length prefix.
            fsOut.WriteByte(LicenseFormat)
            fsOut.Write(Rijndael.IV, 0, Rijndael.IV.Length)

            ' Every instance field is written, including the private Boolean backing fields
            ' and all six arrays at their current length. Renaming or removing a field
            ' therefore changes what older files restore into.
            bf.Serialize(mPlainData, Me)

            ' In Write mode the CryptoStream encrypts what it receives and forwards the ciphertext
            ' to fsOut. fsOut already holds the format byte and IV, so the ciphertext starts
            ' immediately after the header.
            Dim cs As New CryptoStream(fsOut, encryptor, CryptoStreamMode.Write)

            ' GetBuffer returns the whole internal buffer, which can be longer than
            ' mPlainData.Length, so the unused zero tail is encrypted as well. When an earlier
            ' LoadFromFile has set Padding to None, this total must be a multiple of 16 bytes
            ' or FlushFinalBlock throws.
            cs.Write(mPlainData.GetBuffer, 0, mPlainData.GetBuffer.Length)

            ' FlushFinalBlock encrypts the last block; without it the final ciphertext never
            ' reaches the file. Closing the CryptoStream afterwards also closes fsOut.
            cs.FlushFinalBlock()
            cs.Close()

        Catch ex As Exception
            MessageBox.Show("Unable to save license file to disk." & ControlChars.Lf & _
                            ex.Message, "License File Save Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub


    ''' <summary>
    ''' The e-mail address is stored exactly as given. It starts as an empty string on a new
    ''' instance and is saved with the other fields.
    ''' </summary>
    Public Property RAM_EMail() As String
        Get
            Return Me._RAM_Email
        End Get
        Set(ByVal Value As String)
            Me._RAM_Email = Value
        End Set
    End Property

    ''' <summary>
    ''' Get the Date that the Tuning Tool NDA was signed by a customer representative.
    ''' </summary>
    ''' <value>DateTime</value>
    Public Property NDA_Agreement_Signed_On() As Date
        Get
            Return Me._Signed_Date
        End Get
        Set(ByVal Value As Date)
            Me._Signed_Date = Value
        End Set
    End Property


    ''' <summary>
    ''' Get the Person who signed the Tuning Tool NDA.
    ''' </summary>
    ''' <value>String</value>
    Public Property NDA_Agreement_Signed_By() As String
        Get
            Return Me._Signed_By
        End Get
        Set(ByVal Value As String)
            Me._Signed_By = Value
        End Set
    End Property


    ''' <summary>
    ''' Get the number for how many years the agreement lasts for.
    ''' </summary>
    ''' <value>Short</value>
    Public Property NDA_Agreement_Duration_In_Years() As Short
        Get
            Return Me._Duration_Yrs_Num
        End Get
        Set(ByVal Value As Short)
            Me._Duration_Yrs_Num = Value
        End Set
    End Property

    ''' <summary>
    ''' Get the year which the agreement expires in (2 digit).
    ''' </summary>
    ''' <value>Short</value>
    Public Property Year_NDA_Agreement_Expires() As Short
        Get
            Return Me._Yrs_Expiry_Num
        End Get
        Set(ByVal Value As Short)
            Me._Yrs_Expiry_Num = Value
        End Set
    End Property

    Public Property CustomerName() As String
        Get
            Return Me._CustName
        End Get
        Set(ByVal Value As String)
            Me._CustName = Value
        End Set
    End Property

    Public Property CustomerID() As String
        Get
            Return Me._CustID
        End Get
        Set(ByVal Value As String)
            Me._CustID = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or Set a value that provides an index into the RelatedCustID Array.
    ''' </summary>
    ''' <value>String</value>
    Default Public Property RelatedCustID(ByVal i As Short) As String
        Get
            ' Indexing the object directly, as lic(i), reaches this default property. Valid
            ' indices are 0 to 300; anything else throws IndexOutOfRangeException.
            Return Me._RelatedCustID(i)
        End Get
        Set(ByVal Value As String)
            ' Writing lic(i) = value replaces the string at slot i. Nothing checks that the ID is
            ' non-empty or distinct from the IDs in other slots.
            Me._RelatedCustID(i) = Value
        End Set
    End Property

    Public Property CustomerNameReal() As String
        Get
            ' Stored in _Strings slot 0. Setting it does not change CustomerName, and setting
            ' CustomerName does not change it.
            Return Strings(Convert.ToInt16(StringsIndex.RealCustomerName))
        End Get
        Set(ByVal Value As String)
            Strings(Convert.ToInt16(StringsIndex.RealCustomerName)) = Value
        End Set
    End Property

    ''' <summary>Always read the version of the library so that a distinction
    ''' can be made between releases.  This property will not be encrypted so
    ''' that customers can determine the current version store in the licefile</summary>
    Public Property LicenceVersion() As String
        Get
            ' This poperty was added AFTER the 4.2 release.  This required a kludge fix to the 
            ' system so that older library versions would return a value that could be understood
            If IsNothing(_LicVersion) Then
                ' A Nothing value reads as "N/A", the same as the initializer default. The
                ' value is serialized along with the other fields, inside the encrypted data.
                Return "N/A"
            Else
                ' Any non-Nothing value is returned unchanged, including an empty string. Only
                ' Nothing is replaced by "N/A".
                Return _LicVersion
            End If
        End Get
        Set(ByVal Value As String)
            ' Assigning Nothing is accepted and makes the getter report "N/A" again.
            _LicVersion = Value
        End Set
    End Property

    ''' <summary>
    ''' Grant properties reach _Flags either through this accessor with a FlagIndex member or, for
    ''' the MPT_29 and MPT_35 literals, by indexing _Flags directly. Both routes read and write the
    ''' same array.
    ''' </summary>
    Private Shadows Property Flags(ByVal i As Short) As Char
        Get
            ' Valid indices are 0 to 300; anything else throws IndexOutOfRangeException.
            ' FlagIndex values are converted with Convert.ToInt16 because the index parameter
            ' is Short.
            Return Me._Flags(i)
        End Get
        Set(ByVal Value As Char)
            Me._Flags(i) = Value
        End Set
    End Property

    ''' <summary>
    ''' Only AllowThreeQuarterHD42HP_DecStar and AllowFiveEightsHP_Ensite read or write through this
    ''' accessor, at positions 165 and 152.
    ''' </summary>
    Private Shadows Property Values(ByVal i As Short) As Integer
        Get
            Return Me._Values(i)
        End Get
        Set(ByVal Value As Integer)
            Me._Values(i) = Value
        End Set
    End Property

    Private Shadows Property Dates(ByVal i As Short) As Date
        Get
            Return Me._Dates(i)
        End Get
        Set(ByVal Value As Date)
            Me._Dates(i) = Value
        End Set
    End Property

    ''' <summary>
    ''' This accessor serves the discrete-speed, 120/230, extended off-delay and on-delay
    ''' properties. They store plain Booleans with no "Y"/"N" encoding.
    ''' </summary>
    Private Shadows Property Logicals(ByVal i As Short) As Boolean
        Get
            Return Me._Logicals(i)
        End Get
        Set(ByVal Value As Boolean)
            Me._Logicals(i) = Value
        End Set
    End Property


    ''' <summary>
    ''' Only CustomerNameReal uses this accessor, at slot 0.
    ''' </summary>
    Private Shadows Property Strings(ByVal i As Short) As String
        Get
            Return Me._Strings(i)
        End Get
        Set(ByVal Value As String)
            Me._Strings(i) = Value
        End Set
    End Property

    Public Property LicenseFileNotFound() As Boolean
        Get
            ' This is True for a new instance and for every failure path in LoadFromFile. A
            ' successfully loaded license returns the value that was saved.
            Return Me._F11_NotFound
        End Get
        Set(ByVal Value As Boolean)
            ' Each failure path of LoadFromFile sets this True. Because the value is serialized, a
            ' license built in code and saved without first setting this False will load back
            ' reporting not found.
            Me._F11_NotFound = Value
        End Set
    End Property

    ''' <summary>
    ''' The True initializer does not go through the setter, so a new instance reports
    ''' IncorrectVersion True without its arrays having been rebuilt.
    ''' </summary>
    Private _IncorrectVersion As Boolean = True
    Public Property IncorrectVersion() As Boolean
        Get
            ' After LoadFromFile this reports True when the file's format byte differed from
            ' LicenseFormat and False when it matched. On a new instance it reports the
            ' initializer's True.
            Return Me._IncorrectVersion
        End Get
        Set(ByVal Value As Boolean)
            ' The field is stored before the rebuild begins. If a CopyTo below throws,
            ' IncorrectVersion still reports the new value while some arrays keep their old
            ' length.
            Me._IncorrectVersion = Value
            ' Setting True rebuilds all six arrays with bounds 0 to 300 and copies the
            ' existing contents into the front. Setting False only stores the value. A stored
            ' array shorter than 301 keeps its missing tail at the type default, while a
            ' stored array longer than 301 makes CopyTo throw ArgumentException.
            If Value = True Then 'is new Version of License File Format so Init all
                ' The length is taken from _Flags alone and reused as the bound for the fill
                ' loops of all six arrays. For a 301-element _Flags, MaxIndexUsed is 300.
                Dim iLastIndex As Integer = Me._Flags.Length
                ' The fill loops run from MaxIndexUsed up to index 299. For a stored 301-element
                ' _Flags the range is 300 To 299, so no loop body runs and no stored value is
                ' overwritten.
                Dim MaxIndexUsed As Integer = iLastIndex - 1
                Dim TempArr_Flags(300) As Char
                ' CopyTo places the stored array at offset 0 of the 301-element temporary, so
                ' element k of the file's array lands at index k and each FlagIndex position keeps
                ' its meaning.
                Me._Flags.CopyTo(TempArr_Flags, 0)
                For iIndex As Integer = MaxIndexUsed To TempArr_Flags.Length - 2
                    TempArr_Flags.SetValue(CChar("N"c), iIndex)
                Next
                ' Because the field is replaced by a new 301-element array and filled from the
                ' temp copy, it ends with exactly 301 elements whatever length was stored in
                ' the file.
                Me._Flags = New Char(300) {}
                ' Copying back from the temporary array leaves every position at the same number
                ' it had before the rebuild. A "Y" at _Flags(162) in the file is still at 162
                ' afterwards.
                TempArr_Flags.CopyTo(Me._Flags, 0)


                Dim TempArr_RelatedCustID(300) As String
                ' Related customer IDs follow the same copy, fill and replace pattern as _Flags,
                ' using "" as the filler.
                Me._RelatedCustID.CopyTo(TempArr_RelatedCustID, 0)
                For iIndex As Integer = MaxIndexUsed To TempArr_RelatedCustID.Length - 2
                    TempArr_RelatedCustID.SetValue("", iIndex)
                Next
                Me._RelatedCustID = New String(300) {}
                TempArr_RelatedCustID.CopyTo(Me._RelatedCustID, 0)


                Dim TempArr_Dates(300) As Date
                Me._Dates.CopyTo(TempArr_Dates, 0)
                For iIndex As Integer = MaxIndexUsed To TempArr_Dates.Length - 2
                    ' Filled date slots take the value of _Dates(0), not Date.Now as in the
                    ' constructor.
                    TempArr_Dates.SetValue(Me._Dates(0), iIndex)
                Next
                Me._Dates = New Date(300) {}
                TempArr_Dates.CopyTo(Me._Dates, 0)

                Dim TempArr_Logicals(300) As Boolean
                ' Logicals are filled with False, which matches the constructor default for those
                ' slots.
                Me._Logicals.CopyTo(TempArr_Logicals, 0)
                For iIndex As Integer = MaxIndexUsed To TempArr_Logicals.Length - 2
                    TempArr_Logicals.SetValue(False, iIndex)
                Next
                Me._Logicals = New Boolean(300) {}
                TempArr_Logicals.CopyTo(Me._Logicals, 0)

                Dim TempArr_Strings(300) As String
                ' String slots are filled with "", which matches the constructor default used for
                ' CustomerNameReal.
                Me._Strings.CopyTo(TempArr_Strings, 0)
                For iIndex As Integer = MaxIndexUsed To TempArr_Strings.Length - 2
                    TempArr_Strings.SetValue("", iIndex)
                Next
                Me._Strings = New String(300) {}
                TempArr_Strings.CopyTo(Me._Strings, 0)

                Dim TempArr_Values(300) As Integer
                Me._Values.CopyTo(TempArr_Values, 0)
                For iIndex As Integer = MaxIndexUsed To TempArr_Values.Length - 2
                    TempArr_Values.SetValue(0, iIndex)
                Next
                ' After this line all six arrays have exactly 301 elements. Every index from 0 to
                ' 300 is then valid for the accessors, whatever length was stored in the file.
                Me._Values = New Integer(300) {} '301
                TempArr_Values.CopyTo(Me._Values, 0)
            End If
        End Set
    End Property

    ''' <summary>
    ''' InternalUse is stored and returned only. No member of this class branches on it.
    ''' </summary>
    Public Property InternalUse() As Boolean
        Get
            Return Me._F1_InternalUse
        End Get
        Set(ByVal Value As Boolean)
            Me._F1_InternalUse = Value
        End Set
    End Property

    ''' <summary>
    ''' This class stores the switch but never compares ExpirationDate with the clock itself. Any
    ''' enforcement belongs to the caller.
    ''' </summary>
    Public Property EnforceExpirationDate() As Boolean
        Get
            Return Me._F2_EnforceExpirationDate
        End Get
        Set(ByVal Value As Boolean)
            Me._F2_EnforceExpirationDate = Value
        End Set
    End Property

    ''' <summary>
    ''' A new License holds its construction time minus one day, so an instance built at noon has an
    ''' ExpirationDate of noon on the previous day.
    ''' </summary>
    Public Property ExpirationDate() As Date
        Get
            Return Me._ExpirationDate
        End Get
        Set(ByVal Value As Date)
            Me._ExpirationDate = Value
        End Set
    End Property

    ''' <summary>
    ''' This is a limit stored as a Long, not a running count. No member here increments or checks
    ''' it.
    ''' </summary>
    Public Property MaxUsageCount() As Long
        Get
            Return Me._UseCount
        End Get
        Set(ByVal Value As Long)
            Me._UseCount = Value
        End Set
    End Property

    ''' <summary>
    ''' The usage-restriction switch is stored only. The limit it governs is MaxUsageCount, which
    ''' this class also only stores.
    ''' </summary>
    Public Property EnforceUsageRestrictions() As Boolean
        Get
            Return Me._F3_EnforceUsageRestrictions
        End Get
        Set(ByVal Value As Boolean)
            Me._F3_EnforceUsageRestrictions = Value
        End Set
    End Property

    Public Property UseNagWhenExpired() As Boolean
        Get
            Return Me._F9_UseNagWhenExpired
        End Get
        Set(ByVal Value As Boolean)
            Me._F9_UseNagWhenExpired = Value
        End Set
    End Property

    ''' <summary>
    ''' The delay is stored and returned as set. The class applies no minimum or maximum to it.
    ''' </summary>
    Public Property NagDelay() As Integer
        Get
            Return Me._F8_NagDelay
        End Get
        Set(ByVal Value As Integer)
            Me._F8_NagDelay = Value
        End Set
    End Property

    ''' <summary>
    ''' This switch is stored only. AllowProgramDSI_42FR's summary uses similar wording, but that
    ''' property reads _Flags(68) and is independent of this field.
    ''' </summary>
    Public Property AccessForeignPrograms() As Boolean
        Get
            Return Me._F7_AccessForeignPrograms
        End Get
        Set(ByVal Value As Boolean)
            Me._F7_AccessForeignPrograms = Value
        End Set
    End Property

#Region "License Property Section 5.0"
    Private _AllowAirflow_5_0 As Boolean = False
    ''' <summary>
    ''' This property uses slot 0. On a new instance the flag is "N" and the private field is False,
    ''' so it reads False. Setting True writes "Y" to _Flags(0), after which AllowAirflowFunctions
    ''' also reads True.
    ''' </summary>
    Public Property AllowAirflowFunctions_5_0() As Boolean
        Get
            ' The getter grants if either the private _AllowAirflow_5_0 field or the flag slot
            ' holds True or "Y"c. The setter writes only the flag, so a True backing field
            ' restored from a file keeps granting even after this property is set False.
            If Me._AllowAirflow_5_0 OrElse Me.Flags(Convert.ToInt16(FlagIndex.AllowAirflow_5_0)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAirflow_5_0)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAirflow_5_0)) = "N"c
            End If
        End Set
    End Property

    ''' <summary>
    ''' This property uses slot 162. Setting False writes "N", and any other character a loaded file
    ''' might hold there, such as a space or NUL, also reads as False.
    ''' </summary>
    Public Property AllowCCFM2_5_0() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowCCFM2_5_0)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowCCFM2_5_0)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowCCFM2_5_0)) = "N"c
            End If
        End Set
    End Property

#End Region '5.0

#Region "License Property Section Dec Star"
    Private _AllowAirflow_DEC_Star As Boolean = False
    ''' <summary>
    ''' This property uses slot 76. The DEC Star airflow grant is independent of the DEC Star DSI
    ''' airflow grant at slot 99, so each must be set separately.
    ''' </summary>
    Public Property AllowAirflowFunctions_DEC_Star() As Boolean
        Get
            ' As with 5.0, a True _AllowAirflow_DEC_Star restored from a file grants
            ' regardless of the flag, and the setter never clears it.
            If Me._AllowAirflow_DEC_Star OrElse Me.Flags(Convert.ToInt16(FlagIndex.AllowAirflow_DEC_Star)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAirflow_DEC_Star)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAirflow_DEC_Star)) = "N"c
            End If
        End Set
    End Property

    ''' <summary>
    ''' This property uses slot 163. Like the 5.0 CCFM2 grant it is read only on its own, so no
    ''' aggregate property reflects it.
    ''' </summary>
    Public Property AllowCCFM2_DEC_Star() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowCCFM2_DEC_Star)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowCCFM2_DEC_Star)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowCCFM2_DEC_Star)) = "N"c
            End If
        End Set
    End Property
#End Region 'Dec Star

#Region "License Property Section MPT_32"
    Private _AllowAirflow_MPT_32 As Boolean
    ''' <summary>
    ''' This property uses slot 149. The private _AllowAirflow_MPT_32 field has no initializer and
    ''' therefore starts False, the same as the fields initialized explicitly.
    ''' </summary>
    Public Property AllowAirflowFunctions_MPT_32() As Boolean
        Get
            ' A True _AllowAirflow_MPT_32 restored from a file grants regardless of the flag.
            ' The setter changes only the flag.
            If Me._AllowAirflow_MPT_32 OrElse Me.Flags(Convert.ToInt16(FlagIndex.AllowAirflow_MPT_32)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAirflow_MPT_32)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAirflow_MPT_32)) = "N"c
            End If
        End Set
    End Property


#End Region 'MPT_32

#Region "License Property Section EON_C"
    ''' <summary>
    ''' This property uses slot 176 and depends on the flag alone. There is no private Boolean field
    ''' here that could also grant EonC airflow.
    ''' </summary>
    Public Property AllowAirflowFunctions_EON_C() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowAirflow_EonC)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAirflow_EonC)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAirflow_EonC)) = "N"c
            End If
        End Set
    End Property

#End Region 'EON_C


#Region "License Property Section 42fr"
    Private _AllowAirflow_42fr As Boolean = False
    ''' <summary>
    ''' This property uses slot 74. The enum member and the field are spelled with lower-case 42fr,
    ''' while the application and distributor 42FR members use upper case, so searches must cover
    ''' both spellings.
    ''' </summary>
    Public Property AllowAirflowFunctions_42fr() As Boolean
        Get
            ' A True _AllowAirflow_42fr restored from a file grants regardless of the flag.
            ' The setter changes only the flag.
            If Me._AllowAirflow_42fr OrElse Me.Flags(Convert.ToInt16(FlagIndex.AllowAirflow_42fr)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAirflow_42fr)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAirflow_42fr)) = "N"c
            End If
        End Set
    End Property
#End Region '42fr

#Region "License Property Section 3.0"
    Private _AllowAirflow_3_0 As Boolean = False
    ''' <summary>
    ''' This property uses slot 1. With the private field False, setting False writes "N" and the
    ''' getter then reads False.
    ''' </summary>
    Public Property AllowAirflowFunctions_3_0() As Boolean
        Get
            ' A True _AllowAirflow_3_0 restored from a file grants regardless of the flag. The
            ' setter changes only the flag.
            If Me._AllowAirflow_3_0 OrElse Me.Flags(Convert.ToInt16(FlagIndex.AllowAirflow_3_0)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAirflow_3_0)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAirflow_3_0)) = "N"c
            End If
        End Set
    End Property
#End Region '3.0

#Region "License Property Section MPT_35"
    Private _AllowAirflow_MPT_35 As Boolean
    ' there is no airflow icons for 3.5 but need this so compiler errors can be located and dealt with with out breaking builds
    Public ReadOnly Property AllowAirflowFunctions_MPT_35() As Boolean
        Get
            ' Always False. There is no flag slot for this property, and _AllowAirflow_MPT_35
            ' is never read.
            Return False
        End Get
    End Property

#End Region '

#Region "License Property Section 59DI"
    Private _AllowAirflow_59DI As Boolean = False
    ''' <summary>
    ''' The setter writes the Boolean field itself, so True and False round-trip through a save and
    ''' load without touching any array. The IncorrectVersion rebuild leaves this grant exactly as
    ''' stored.
    ''' </summary>
    Public Property AllowAirflowFunctions_59DI() As Boolean
        Get
            ' There is no flag slot for this grant. It exists only in the serialized
            ' _AllowAirflow_59DI field, so the IncorrectVersion array rebuild never touches
            ' it.
            If Me._AllowAirflow_59DI Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            Me._AllowAirflow_59DI = Value
        End Set
    End Property
#End Region '59DI

#Region "License Property Section 59HRV"
    Private _AllowAirflow_59HRV As Boolean = False
    ''' <summary>
    ''' As with 59DI, the getter and setter share one Boolean field, so the value set is exactly the
    ''' value returned.
    ''' </summary>
    Public Property AllowAirflowFunctions_59HRV() As Boolean
        Get
            ' This grant exists only in the serialized _AllowAirflow_59HRV field and has no
            ' flag slot.
            If Me._AllowAirflow_59HRV Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            Me._AllowAirflow_59HRV = Value
        End Set
    End Property
#End Region '59 HRV

#Region "License Property Section CR51FP"
    Private _AllowAirflow_CR51FP As Boolean = False
    ''' <summary>
    ''' This property uses slot 4. The CR51FP application and PWM grants have no slot and live only
    ''' in their own fields, so only airflow for CR51FP can come from _Flags.
    ''' </summary>
    Public Property AllowAirflowFunctions_CR51FP() As Boolean
        Get
            ' A True _AllowAirflow_CR51FP restored from a file grants regardless of the flag.
            ' The setter changes only the flag.
            If Me._AllowAirflow_CR51FP OrElse Me.Flags(Convert.ToInt16(FlagIndex.AllowAirflow_CR51FP)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAirflow_CR51FP)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAirflow_CR51FP)) = "N"c
            End If
        End Set
    End Property
#End Region '

#Region "License Property Section CR59 ICE"
    Private _AllowAirflow_CR59_ICE As Boolean = False
    ''' <summary>
    ''' This property uses slot 5. CR59_ICE airflow, PWM, group and application grants each have
    ''' their own slot and must be set separately.
    ''' </summary>
    Public Property AllowAirflowFunctions_CR59_ICE() As Boolean
        Get
            ' A True _AllowAirflow_CR59_ICE restored from a file grants regardless of the
            ' flag. The setter changes only the flag.
            If Me._AllowAirflow_CR59_ICE OrElse Me.Flags(Convert.ToInt16(FlagIndex.AllowAirflow_CR59_ICE)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAirflow_CR59_ICE)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAirflow_CR59_ICE)) = "N"c
            End If
        End Set
    End Property
#End Region 'CR59 ICE  

#Region "License Property Section 59H"
    ''' <summary>
    ''' This property uses slot 21. There is no private field here, so the flag alone decides, and
    ''' setting False reliably revokes the grant.
    ''' </summary>
    Public Property AllowAirflowFunctions_59_H() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowAirflow_59_H)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAirflow_59_H)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAirflow_59_H)) = "N"c
            End If
        End Set
    End Property

#End Region '59H

#Region "License Property Section SAMM"
    'Set the Airflow SAMM runtime property
    Public Property AllowAirflowFunctions_SAMM() As Boolean
        Get
            ' This property uses slot 65 and depends on the flag alone. It is one of the inputs of
            ' AllowAirflowFunctions.
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowAirflow_SAMM)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAirflow_SAMM)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAirflow_SAMM)) = "N"c
            End If
        End Set
    End Property
#End Region

#Region "License Property Section DEC_Star DSI"
    Public Property AllowAirflowFunctions_DEC_Star_DSI() As Boolean
        Get
            ' This property uses slot 99, which is separate from the plain DEC Star airflow slot
            ' at 76.
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowAirflow_DEC_Star_DSI)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAirflow_DEC_Star_DSI)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAirflow_DEC_Star_DSI)) = "N"c
            End If
        End Set
    End Property
#End Region

#Region "License Property Section SyMAX i56"
    Public Property AllowAirflowFunctions_SyMAX_i56() As Boolean
        Get
            ' This property uses slot 119, the last position before the gap from 120 to 123.
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowAirflow_SyMAX_i56)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAirflow_SyMAX_i56)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAirflow_SyMAX_i56)) = "N"c
            End If
        End Set
    End Property
#End Region

#Region "License Property Section MPT_29"
    'Set the Airflow MPT_29 runtime property
    Public Property AllowAirflowFunctions_MPT_29() As Boolean
        Get
            ' This property uses slot 180 and goes through the enum. The MPT_29 application, PWM,
            ' VDB, speed and distributor grants instead index _Flags with literals.
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowAirflow_MPT_29)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAirflow_MPT_29)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAirflow_MPT_29)) = "N"c
            End If
        End Set
    End Property
#End Region

#Region "License Property Section AllowAirflowFunctions"
    ''' <summary>
    ''' Each of the fourteen operands reads one property. With OrElse, a license granting only 42fr
    ''' airflow returns True after the first test, while one granting nothing evaluates all
    ''' fourteen. 59DI and 59HRV read only Boolean fields, so they can grant here with every flag at
    ''' "N".
    ''' </summary>
    Public ReadOnly Property AllowAirflowFunctions() As Boolean
        Get
            ' True if any listed family grants airflow. AllowAirflowFunctions_EON_C and
            ' AllowAirflowFunctions_MPT_35 are not in the list, so they never make this True
            ' on their own.
            If Me.AllowAirflowFunctions_42fr OrElse Me.AllowAirflowFunctions_5_0 OrElse Me.AllowAirflowFunctions_DEC_Star OrElse _
                Me.AllowAirflowFunctions_3_0 OrElse Me.AllowAirflowFunctions_59DI OrElse Me.AllowAirflowFunctions_59HRV OrElse _
                Me.AllowAirflowFunctions_CR51FP OrElse Me.AllowAirflowFunctions_CR59_ICE OrElse Me.AllowAirflowFunctions_59_H OrElse _
                Me.AllowAirflowFunctions_SAMM OrElse Me.AllowAirflowFunctions_DEC_Star_DSI OrElse Me.AllowAirflowFunctions_SyMAX_i56 OrElse _
               Me.AllowAirflowFunctions_MPT_29 OrElse Me.AllowAirflowFunctions_MPT_32 Then

                Return True
            End If
            Return False
        End Get
    End Property
#End Region 'AllowAirflowFunctions

#Region "License Property Section 2.3"
    ''' <summary>
    ''' This property uses slot 57. It is an input of
    ''' AllowApplicationAndProgramDistributorFunctions, so a "Y" here alone makes that aggregate
    ''' True.
    ''' </summary>
    Public Property AllowProgramDist_2_3() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_2_3)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_2_3)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_2_3)) = "N"c
            End If
        End Set
    End Property
#End Region '2.3

#Region "License Property Section 5.0"
    Private _AllowAppPgm_5_0 As Boolean = False
    ''' <summary>
    ''' This property uses slot 6, together with the private _AllowAppPgm_5_0 field.
    ''' </summary>
    Public Property AllowApplicationAndProgramFunctions_5_0() As Boolean
        Get
            ' The flag is compared with the String "Y" rather than "Y"c. The Char widens to
            ' String, so the result matches the other getters. A True _AllowAppPgm_5_0
            ' restored from a file also grants, and the setter never clears it.
            If Me._AllowAppPgm_5_0 OrElse Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_5_0)) = "Y" Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_5_0)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_5_0)) = "N"c
            End If
        End Set
    End Property
#End Region '

#Region "License Property Section DEC_STAR"
    Private _AllowAppPgm_DEC_Star As Boolean = False
    ''' <summary>
    ''' This property uses slot 77. It is the first input AllowApplicationAndProgramFunctions checks
    ''' after 5.0.
    ''' </summary>
    Public Property AllowApplicationAndProgramFunctions_DEC_Star() As Boolean
        Get
            ' A True _AllowAppPgm_DEC_Star restored from a file grants regardless of the flag.
            ' The setter changes only the flag.
            If Me._AllowAppPgm_DEC_Star OrElse Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_DEC_Star)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_DEC_Star)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_DEC_Star)) = "N"c
            End If
        End Set
    End Property
#End Region ' Dec Star

#Region "License Property Section 3.5"

    ''' <summary>
    ''' On a new instance _Flags(165) is "N" and _Values(165) is 0, so this reads False. Setting
    ''' True gives "Y" and 0 Or 2 = 2, which the getter checks as (2 And 2) = 2, so it reads True.
    ''' </summary>
    Public Property AllowThreeQuarterHD42HP_DecStar() As Boolean
        Get
            ' This is granted only when the flag slot is "Y"c and bit 2 is set in _Values at
            ' the same position. With the flag at "Y", a value of 1 gives False and a value of
            ' 3 gives True.
            Return Me.Flags(Convert.ToInt16(FlagIndex.SupportAdditionalHPsDecStar)) = "Y"c AndAlso ((Me.Values(Convert.ToInt16(FlagIndex.SupportAdditionalHPsDecStar)) And Convert.ToInt32(SupportAdditionalHPsEnum.ThreeQuarterHD42)) = Convert.ToInt32(SupportAdditionalHPsEnum.ThreeQuarterHD42))
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                ' Setting True leaves other bits in place, for example 1 Or 2 = 3.
                Me.Flags(Convert.ToInt16(FlagIndex.SupportAdditionalHPsDecStar)) = "Y"c
                Me.Values(Convert.ToInt16(FlagIndex.SupportAdditionalHPsDecStar)) = Me.Values(Convert.ToInt16(FlagIndex.SupportAdditionalHPsDecStar)) Or Convert.ToInt32(SupportAdditionalHPsEnum.ThreeQuarterHD42)
            Else
                ' Setting False clears only bit 2, for example 3 And Not 2 = 1. The flag also
                ' becomes "N", so any bit still left in the value no longer grants anything
                ' through a getter that checks the flag.
                Me.Flags(Convert.ToInt16(FlagIndex.SupportAdditionalHPsDecStar)) = "N"c
                Me.Values(Convert.ToInt16(FlagIndex.SupportAdditionalHPsDecStar)) = Me.Values(Convert.ToInt16(FlagIndex.SupportAdditionalHPsDecStar)) And Not SupportAdditionalHPsEnum.ThreeQuarterHD42
            End If
        End Set
    End Property

#End Region '


    ''' <summary>
    ''' This property uses slot 47, the first of the distributor block from 47 to 57.
    ''' </summary>
    Public Property AllowProgramDist_5_0() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_5_0)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_5_0)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_5_0)) = "N"c
            End If
        End Set
    End Property


    ''' <summary>
    ''' This property uses slot 80 and is an input of
    ''' AllowApplicationAndProgramDistributorFunctions.
    ''' </summary>
    Public Property AllowProgramDist_DEC_Star() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_DEC_Star)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_DEC_Star)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_DEC_Star)) = "N"c
            End If
        End Set
    End Property

    ''' <summary>
    ''' This property uses slot 150. The MPT_32 and MPT_29 output-blink grants sit in separate
    ''' slots, 150 and 117, and neither belongs to an aggregate.
    ''' </summary>
    Public Property AllowProgramOutputBlink_MPT_32() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowProgramOutputBlink_MPT_32)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowProgramOutputBlink_MPT_32)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowProgramOutputBlink_MPT_32)) = "N"c
            End If
        End Set
    End Property
#Region " High Speed 5.0 "

    Private _AllowHighSpeed_5_0 As Boolean

    ''' <summary>
    ''' This property uses slot 100. It is read only on its own and no aggregate includes it.
    ''' </summary>
    Public Property AllowHighSpeed_5_0() As Boolean
        Get
            ' Or evaluates both operands. Neither has side effects, so the result is the same
            ' as with OrElse. A True _AllowHighSpeed_5_0 restored from a file grants
            ' regardless of the flag.
            If Me._AllowHighSpeed_5_0 Or Me.Flags(Convert.ToInt16(FlagIndex.AllowHighSpeed_5_0)) = "Y"c Then
                Return True
            End If
            Return False

        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowHighSpeed_5_0)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowHighSpeed_5_0)) = "N"c
            End If
        End Set
    End Property

#End Region 'Allow HighSpeed 5.0


    ''' <summary>
    ''' This property uses slot 117 through the enum, unlike the MPT_29 grants that use literal
    ''' indices.
    ''' </summary>
    Public Property AllowProgramOutputBlink_MPT_29() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowProgramOutputBlink_MPT_29)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowProgramOutputBlink_MPT_29)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowProgramOutputBlink_MPT_29)) = "N"c
            End If
        End Set
    End Property

    ''' <summary>
    ''' This property uses slot 118, directly after the MPT_29 output-blink slot.
    ''' </summary>
    Public Property AllowProgramOutputRPM_MPT_29() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowProgramOutputRPM_MPT_29)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowProgramOutputRPM_MPT_29)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowProgramOutputRPM_MPT_29)) = "N"c
            End If
        End Set
    End Property

    Private _AllowAppPgm_3_0 As Boolean
    ''' <summary>
    ''' This property uses slot 7. The private _AllowAppPgm_3_0 field has no initializer and starts
    ''' False.
    ''' </summary>
    Public Property AllowApplicationAndProgramFunctions_3_0() As Boolean
        Get
            ' A True _AllowAppPgm_3_0 restored from a file grants regardless of the flag. The
            ' setter changes only the flag.
            If Me._AllowAppPgm_3_0 OrElse Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_3_0)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_3_0)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_3_0)) = "N"c
            End If
        End Set
    End Property

    ''' <summary>
    ''' This property uses slot 132 and depends on the flag alone.
    ''' </summary>
    Public Property AllowApplicationAndProgramFunctions_MPT_35() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_MPT_35)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_MPT_35)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_MPT_35)) = "N"c
            End If
        End Set
    End Property
    ''' <summary>
    ''' This property uses slot 124. The single comparison returns the same result as the If/Return
    ''' form used by the older properties.
    ''' </summary>
    Public Property AllowApplicationAndProgramFunctions_Ensite() As Boolean
        Get
            Return Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Ensite)) = "Y"c
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Ensite)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Ensite)) = "N"c
            End If
        End Set
    End Property

#Region "License Property Section MPT_32"
    Private _AllowAppPgm_MPT_32 As Boolean

    ''' <summary>
    ''' Setting True twice leaves _Values(152) at 1, since 1 Or 1 = 1. Setting False afterwards
    ''' gives 1 And Not 1 = 0 and writes "N".
    ''' </summary>
    Public Property AllowFiveEightsHP_Ensite() As Boolean
        Get
            ' Ensite uses bit 1 in slot 152, while DEC Star uses bit 2 in slot 165. The two
            ' grants live in separate slots and never affect each other.
            Return Me.Flags(Convert.ToInt16(FlagIndex.SupportAdditionalHPsEnsite)) = "Y"c AndAlso ((Me.Values(Convert.ToInt16(FlagIndex.SupportAdditionalHPsEnsite)) And Convert.ToInt32(SupportAdditionalHPsEnum.FiveEights)) = Convert.ToInt32(SupportAdditionalHPsEnum.FiveEights))
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.SupportAdditionalHPsEnsite)) = "Y"c
                Me.Values(Convert.ToInt16(FlagIndex.SupportAdditionalHPsEnsite)) = Me.Values(Convert.ToInt16(FlagIndex.SupportAdditionalHPsEnsite)) Or Convert.ToInt32(SupportAdditionalHPsEnum.FiveEights)
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.SupportAdditionalHPsEnsite)) = "N"c
                ' Clearing leaves the other bits, for example 3 And Not 1 = 2. The flag is set
                ' to "N" regardless, so the getter now returns False.
                Me.Values(Convert.ToInt16(FlagIndex.SupportAdditionalHPsEnsite)) = Me.Values(Convert.ToInt16(FlagIndex.SupportAdditionalHPsEnsite)) And Not SupportAdditionalHPsEnum.FiveEights
            End If
        End Set
    End Property

    ''' <summary>
    ''' This property uses slot 143. It is an input of AllowApplicationAndProgramFunctions.
    ''' </summary>
    Public Property AllowApplicationAndProgramFunctions_MPT_32() As Boolean
        Get
            Return Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_MPT_32)) = "Y"c
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_MPT_32)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_MPT_32)) = "N"c
            End If
        End Set
    End Property
#End Region '_AllowAppPgm_MPT_32

#Region "License Property Section EnsiteAir"
    ''' <summary>
    ''' This property uses slot 153, the first of the EnsiteAir block from 153 to 161.
    ''' </summary>
    Public Property AllowApplicationAndProgramFunctions_EnsiteAir() As Boolean
        Get
            Return Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_EnsiteAir)) = "Y"c
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_EnsiteAir)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_EnsiteAir)) = "N"c
            End If
        End Set
    End Property
#End Region

#Region "License Property Section EnsiteAir460"
    ''' <summary>
    ''' This property uses slot 182, the first of the EnsiteAir460 block from 182 to 191.
    ''' </summary>
    Public Property AllowApplicationAndProgramFunctions_EnsiteAir460() As Boolean
        Get
            Return Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_EnsiteAir460)) = "Y"c
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_EnsiteAir460)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_EnsiteAir460)) = "N"c
            End If
        End Set
    End Property
#End Region

#Region "License Property Section EnduraPro_II"
    ''' <summary>
    ''' This property uses slot 192, the first of the EnduraPro_II block from 192 to 201.
    ''' </summary>
    Public Property AllowApplicationAndProgramFunctions_EnduraPro_II() As Boolean
        Get
            Return Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_EnduraPro_II)) = "Y"c
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_EnduraPro_II)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_EnduraPro_II)) = "N"c
            End If
        End Set
    End Property
#End Region

#Region "License Property Section EnduraPro_II_460"
    ''' <summary>
    ''' This property uses slot 224, the first of the EnduraPro_II_460 block from 224 to 233.
    ''' </summary>
    Public Property AllowApplicationAndProgramFunctions_EnduraPro_II_460() As Boolean
        Get
            Return Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_EnduraPro_II_460)) = "Y"c
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_EnduraPro_II_460)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_EnduraPro_II_460)) = "N"c
            End If
        End Set
    End Property
#End Region

#Region "License Property Section 142R II"
    ''' <summary>
    ''' This property uses slot 202. It is an input of AllowApplicationAndProgramFunctions, unlike
    ''' the other "_II" application grants.
    ''' </summary>
    Public Property AllowApplicationAndProgramFunctions_142R_II() As Boolean
        Get
            Return Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_142R_II)) = "Y"c
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_142R_II)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_142R_II)) = "N"c
            End If
        End Set
    End Property
#End Region

#Region "License Property Section EonK_II"
    ''' <summary>
    ''' This property uses slot 212, the first of the EonK_II block from 212 to 221.
    ''' </summary>
    Public Property AllowApplicationAndProgramFunctions_EonK_II() As Boolean
        Get
            Return Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_EonK_II)) = "Y"c
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_EonK_II)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_EonK_II)) = "N"c
            End If
        End Set
    End Property
#End Region

#Region "License Property Section 142RR "
    ''' <summary>
    ''' This property uses slot 166, the first of the 142RR block from 166 to 170.
    ''' </summary>
    Public Property AllowApplicationAndProgramFunctions_142RR() As Boolean
        Get
            Return Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_142RR)) = "Y"c
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_142RR)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_142RR)) = "N"c
            End If
        End Set
    End Property

#End Region

#Region "License Property Section ECONC"
    ''' <summary>
    ''' This property uses slot 171, the first of the EonC block from 171 to 177.
    ''' </summary>
    Public Property AllowApplicationAndProgramFunctions_EonC() As Boolean
        Get
            Return Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_EonC)) = "Y"c
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_EonC)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_EonC)) = "N"c
            End If
        End Set
    End Property

#End Region

#Region "License Property Section 2"
    ''' <summary>
    ''' This property uses slot 48 and is an input of
    ''' AllowApplicationAndProgramDistributorFunctions.
    ''' </summary>
    Public Property AllowProgramDist_3_0() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_3_0)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_3_0)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_3_0)) = "N"c
            End If
        End Set
    End Property
#End Region '

#Region "License Property Section CR59_Lorrovex"
    Private _AllowAppPgm_CR59_A As Boolean = False
    ''' <summary>
    ''' This property uses slot 10. The private field is named _AllowAppPgm_CR59_A, not after
    ''' Lorrovex, so a search for the member name will not find the field.
    ''' </summary>
    Public Property AllowApplicationAndProgramFunctions_CR59_Lorrovex() As Boolean
        Get
            ' A True _AllowAppPgm_CR59_A restored from a file grants regardless of the flag.
            ' The setter changes only the flag.
            If Me._AllowAppPgm_CR59_A OrElse Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_CR59_Lorrovex)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_CR59_Lorrovex)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_CR59_Lorrovex)) = "N"c
            End If
        End Set
    End Property
#End Region 'Lorrovex

#Region "License Property Section CR59_Lorrovex"
    ''' <summary>
    ''' This property uses slot 49 and is an input of the distributor aggregate.
    ''' </summary>
    Public Property AllowProgramDist_CR59_Lorrovex() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_CR59_Lorrovex)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_CR59_Lorrovex)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_CR59_Lorrovex)) = "N"c
            End If
        End Set
    End Property
#End Region 'Lorrovex

#Region "License Property Section CR59_ICE"
    Private _AllowAppPgm_CR59_ICE As Boolean = False
    ''' <summary>
    ''' This property uses slot 12, together with the private _AllowAppPgm_CR59_ICE field.
    ''' </summary>
    Public Property AllowApplicationAndProgramFunctions_CR59_ICE() As Boolean
        Get
            ' A True _AllowAppPgm_CR59_ICE restored from a file grants regardless of the flag.
            ' The setter changes only the flag.
            If Me._AllowAppPgm_CR59_ICE OrElse Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_CR59_ICE)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_CR59_ICE)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_CR59_ICE)) = "N"c
            End If
        End Set
    End Property
#End Region '

#Region "License Property Section CR59_ICE"
    ''' <summary>
    ''' This property uses slot 50 and is an input of the distributor aggregate.
    ''' </summary>
    Public Property AllowProgramDist_CR59_ICE() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_CR59_ICE)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_CR59_ICE)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_CR59_ICE)) = "N"c
            End If
        End Set
    End Property
#End Region '

#Region "License Property Section X13"
    Private _AllowAppPgm_X13 As Boolean = False
    ''' <summary>
    ''' This property uses slot 14, together with the private _AllowAppPgm_X13 field.
    ''' </summary>
    Public Property AllowApplicationAndProgramFunctions_X13() As Boolean
        Get
            ' A True _AllowAppPgm_X13 restored from a file grants regardless of the flag. The
            ' setter changes only the flag.
            If Me._AllowAppPgm_X13 OrElse Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_X13)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_X13)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_X13)) = "N"c
            End If
        End Set
    End Property
#End Region 'X13

#Region "License Property Section X13_VSpd"
    ''' <summary>
    ''' This property uses slot 43. The X13 virtual-speed member sits among the WD and SAMM members
    ''' rather than in the later VSpd blocks, and no aggregate includes any virtual-speed grant.
    ''' </summary>
    Public Property AllowProgramVSpd_X13() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_X13_VSpd)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_X13_VSpd)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_X13_VSpd)) = "N"c
            End If
        End Set
    End Property

#End Region 'X13

#Region "License Property Section AllowProgramVSpd_DEC_Star_DSI"
    ' SRS Section 3.5.4.4.2
    Public Property AllowProgramVSpd_DEC_Star_DSI() As Boolean
        Get
            ' This property uses slot 97. The If/Else form returns the same result as a single
            ' comparison.
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_DEC_Star_DSI_VSpd)) = "Y"c Then
                Return True
            Else
                Return False
            End If

        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_DEC_Star_DSI_VSpd)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_DEC_Star_DSI_VSpd)) = "N"c
            End If
        End Set
    End Property 'AllowProgramVSpd_DEC_Star_DSI

#End Region 'AllowProgramVSpd_DEC_Star_DSI


#Region "License Property Section AllowProgramVSpd_MPT_32"
    ' SRS Section 3.5.4.6
    Public Property AllowProgramVSpd_MPT_32() As Boolean
        Get
            ' This property uses slot 147, inside the MPT_32 group from 143 to 151.
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_MPT_32_VSpd)) = "Y"c Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_MPT_32_VSpd)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_MPT_32_VSpd)) = "N"c
            End If
        End Set
    End Property 'AllowProgramVSpd_MPT_32

#End Region 'AllowProgramVSpd_MPT_32


#Region "License Property Section Allow Program Endura"
    ''' <summary>
    ''' This property uses slot 91 and is an input of the distributor aggregate.
    ''' </summary>
    Public Property AllowProgramDist_Endura() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_Endura)) = "Y"c Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_Endura)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_Endura)) = "N"c
            End If
        End Set
    End Property
#End Region 'Allow Program Endura

#Region "License Property Section CAllow Program Endura PRo"
    ''' <summary>
    ''' This property uses slot 85 and is an input of the distributor aggregate.
    ''' </summary>
    Public Property AllowProgramDist_Endura_Pro() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_Endura_Pro)) = "Y"c Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_Endura_Pro)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_Endura_Pro)) = "N"c
            End If
        End Set
    End Property
#End Region 'Allow Program Endura Pro

#Region "License Property Section Allow Program MPT_28"
    ''' <summary>
    ''' This property uses slot 110 and is an input of the distributor aggregate.
    ''' </summary>
    Public Property AllowProgramDist_MPT_28() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_MPT_28)) = "Y"c Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_MPT_28)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_MPT_28)) = "N"c
            End If
        End Set
    End Property 'AllowProgramDist_MPT_28

#End Region 'Allow Program MPT_28

#Region "Program Distributor MPT_29"
    Public Property AllowProgramDist_MPT_29() As Boolean
        Get
            ' The literal 116 equals FlagIndex.AllowAppPgm_Dist_MPT_29 and reads _Flags
            ' directly, skipping the Flags property. Renumbering that enum member would not
            ' move this index.
            Return Me._Flags(116) = "Y"c
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                ' This setter writes the same literal slot 116 that the getter reads, so the two
                ' stay paired even if FlagIndex changes.
                Me._Flags(116) = "Y"c
            Else
                Me._Flags(116) = "N"c
            End If
        End Set
    End Property 'AllowProgramDist_MPT_29
#End Region 'Allow Program MPT_29

#Region "Program Distributor MPT_35"
    Public Property AllowProgramDist_MPT_35() As Boolean
        Get
            ' The literal 136 equals FlagIndex.AllowAppPgm_Dist_MPT_35. It is a fixed slot in
            ' _Flags that does not follow the enum.
            Return Me._Flags(136) = "Y"c
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                ' The setter writes literal slot 136, matching its getter.
                Me._Flags(136) = "Y"c
            Else
                Me._Flags(136) = "N"c
            End If
        End Set
    End Property
#End Region 'Allow Program MPT_35

#Region "Program Distributor_Ensite"
    ''' <summary>
    ''' This property uses slot 128 and is an input of the distributor aggregate.
    ''' </summary>
    Public Property AllowProgramDist_Ensite() As Boolean
        Get
            Return Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_Ensite)) = "Y"c
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_Ensite)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_Ensite)) = "N"c
            End If
        End Set
    End Property
#End Region '

#Region "Program Distributor_EnsiteAir"
    ''' <summary>
    ''' This property uses slot 157 and is an input of the distributor aggregate.
    ''' </summary>
    Public Property AllowProgramDist_EnsiteAir() As Boolean
        Get
            Return Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_EnsiteAir)) = "Y"c
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_EnsiteAir)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_EnsiteAir)) = "N"c
            End If
        End Set
    End Property
#End Region

#Region "License Property Section EnsiteAir460"
    ''' <summary>
    ''' This property uses slot 186 and is an input of the distributor aggregate.
    ''' </summary>
    Public Property AllowProgramDist_EnsiteAir460() As Boolean
        Get
            Return Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_EnsiteAir460)) = "Y"c
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_EnsiteAir460)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_EnsiteAir460)) = "N"c
            End If
        End Set
    End Property
#End Region

#Region "Program Distributor_EnduraPro_II"
    ''' <summary>
    ''' This property uses slot 196. It depends on the flag alone.
    ''' </summary>
    Public Property AllowProgramDist_EnduraPro_II() As Boolean
        Get
            Return Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_EnduraPro_II)) = "Y"c
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_EnduraPro_II)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_EnduraPro_II)) = "N"c
            End If
        End Set
    End Property
#End Region

#Region "License Property Section EnduraPro_II_460"
    ''' <summary>
    ''' This property uses slot 228. It depends on the flag alone.
    ''' </summary>
    Public Property AllowProgramDist_EnduraPro_II_460() As Boolean
        Get
            Return Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_EnduraPro_II_460)) = "Y"c
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_EnduraPro_II_460)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_EnduraPro_II_460)) = "N"c
            End If
        End Set
    End Property
#End Region

#Region "Program Distributor_EonK_II"
    ''' <summary>
    ''' This property uses slot 216. It depends on the flag alone.
    ''' </summary>
    Public Property AllowProgramDist_EonK_II() As Boolean
        Get
            Return Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_EonK_II)) = "Y"c
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_EonK_II)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_EonK_II)) = "N"c
            End If
        End Set
    End Property
#End Region

#Region "Program Distributor_142RR"
    ''' <summary>
    ''' This property uses slot 170, the last position of the 142RR block.
    ''' </summary>
    Public Property AllowProgramDist_142RR() As Boolean
        Get
            Return Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_142RR)) = "Y"c
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_142RR)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_142RR)) = "N"c
            End If
        End Set
    End Property
#End Region

#Region "Program Distributor_EonC"
    ''' <summary>
    ''' This property uses slot 175, inside the EonC block from 171 to 177.
    ''' </summary>
    Public Property AllowProgramDist_EonC() As Boolean
        Get
            Return Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_EonC)) = "Y"c
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_EonC)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_EonC)) = "N"c
            End If
        End Set
    End Property
#End Region

#Region "Program Distributor SyMAX_i56"
    ''' <summary>
    ''' This property uses slot 105 and is an input of the distributor aggregate.
    ''' </summary>
    Public Property AllowProgramDist_SyMAX_i56() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_SyMAX_i56)) = "Y"c Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_SyMAX_i56)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_SyMAX_i56)) = "N"c
            End If
        End Set
    End Property
#End Region 'Program Distributor SyMAX_i56

#Region "Program Distributor_DEC_Star_DSI"
    ''' <summary>
    ''' This property uses slot 94 and is an input of the distributor aggregate.
    ''' </summary>
    Public Property AllowProgramDist_DEC_Star_DSI() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_DEC_Star_DSI)) = "Y"c Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_DEC_Star_DSI)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_DEC_Star_DSI)) = "N"c
            End If
        End Set
    End Property
#End Region 'Program Distributor DEC_Star_DSI

#Region "Program Distributor_MPT_32"
    ''' <summary>
    ''' This property uses slot 144 and is an input of the distributor aggregate.
    ''' </summary>
    Public Property AllowProgramDist_MPT_32() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_MPT_32)) = "Y"c Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_MPT_32)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_MPT_32)) = "N"c
            End If
        End Set
    End Property ' AllowProgramDist_MPT_32
#End Region 'Program Distributor MPT_32

#Region "Program Distributor Virtual Speed Endura"
    ''' <summary>
    ''' This property uses slot 90. No aggregate property includes any virtual-speed grant, so
    ''' callers must read each one directly.
    ''' </summary>
    Public Property AllowProgramVSpd_Endura() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Endura_VSpd)) = "Y"c Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Endura_VSpd)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Endura_VSpd)) = "N"c
            End If
        End Set
    End Property 'AllowProgramVSpd_Endura

#End Region 'AllowProgramVSpd_Endura

#Region "Program Distributor Virtual Speed Endura Pro"
    ''' <summary>
    ''' This property uses slot 84, the Endura Pro virtual-speed grant.
    ''' </summary>
    Public Property AllowProgramVSpd_Endura_Pro() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Endura_Pro_VSpd)) = "Y"c Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Endura_Pro_VSpd)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Endura_Pro_VSpd)) = "N"c
            End If
        End Set
    End Property 'AllowProgramVSpd_Endura Pro

#End Region 'AllowProgramVSpd_Endura Pro

#Region "Program Distributor Virtual Speed MPT_28"
    ''' <summary>
    ''' This property uses slot 109 and goes through the enum.
    ''' </summary>
    Public Property AllowProgramVSpd_MPT_28() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_VSpd_MPT_28)) = "Y"c Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_VSpd_MPT_28)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_VSpd_MPT_28)) = "N"c
            End If
        End Set
    End Property

#End Region 'AllowProgramVSpd_MPT_28

#Region "Program Distributor Virtual Speed MPT_29"
    Public Property AllowProgramVSpd_MPT_29() As Boolean
        Get
            ' The literal 115 equals FlagIndex.AllowAppPgm_VSpd_MPT_29. It is a fixed slot in
            ' _Flags that does not follow the enum.
            Return Me._Flags(115) = "Y"c
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                ' The setter writes literal slot 115, matching its getter.
                Me._Flags(115) = "Y"c
            Else
                Me._Flags(115) = "N"c
            End If
        End Set
    End Property
#End Region 'AllowProgramVSpd_MPT_29

#Region "Program Distributor Virtual Speed MPT_35"
    Public Property AllowProgramVSpd_MPT_35() As Boolean
        Get
            ' The literal 135 equals FlagIndex.AllowAppPgm_VSpd_MPT_35. It is a fixed slot in
            ' _Flags that does not follow the enum.
            Return Me._Flags(135) = "Y"c
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                ' The setter writes literal slot 135, matching its getter.
                Me._Flags(135) = "Y"c
            Else
                Me._Flags(135) = "N"c
            End If
        End Set
    End Property
#End Region 'AllowProgramVSpd_MPT_35

#Region "Program Distributor Virtual Speed_Ensite"
    ''' <summary>
    ''' This property uses slot 127. It depends on the flag alone.
    ''' </summary>
    Public Property AllowProgramVSpd_Ensite() As Boolean
        Get
            Return Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_VSpd_Ensite)) = "Y"c
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_VSpd_Ensite)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_VSpd_Ensite)) = "N"c
            End If
        End Set
    End Property
#End Region 'AllowProgramVSpd_Ensite

#Region "Program Distributor Virtual Speed_EnsiteAir"
    ''' <summary>
    ''' This property uses slot 156. It depends on the flag alone.
    ''' </summary>
    Public Property AllowProgramVSpd_EnsiteAir() As Boolean
        Get
            Return Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_VSpd_EnsiteAir)) = "Y"c
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_VSpd_EnsiteAir)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_VSpd_EnsiteAir)) = "N"c
            End If
        End Set
    End Property
#End Region

#Region "License Property Section EnsiteAir460"
    ''' <summary>
    ''' This property uses slot 185. It depends on the flag alone.
    ''' </summary>
    Public Property AllowProgramVSpd_EnsiteAir460() As Boolean
        Get
            Return Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_VSpd_EnsiteAir460)) = "Y"c
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_VSpd_EnsiteAir460)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_VSpd_EnsiteAir460)) = "N"c
            End If
        End Set
    End Property
#End Region

#Region "Program Distributor Virtual Speed_EnduraPro_II"
    ''' <summary>
    ''' This property uses slot 195. It depends on the flag alone.
    ''' </summary>
    Public Property AllowProgramVSpd_EnduraPro_II() As Boolean
        Get
            Return Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_VSpd_EnduraPro_II)) = "Y"c
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_VSpd_EnduraPro_II)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_VSpd_EnduraPro_II)) = "N"c
            End If
        End Set
    End Property
#End Region

#Region "License Property Section EnduraPro_II_460"
    ''' <summary>
    ''' This property uses slot 227. It depends on the flag alone.
    ''' </summary>
    Public Property AllowProgramVSpd_EnduraPro_II_460() As Boolean
        Get
            Return Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_VSpd_EnduraPro_II_460)) = "Y"c
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_VSpd_EnduraPro_II_460)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_VSpd_EnduraPro_II_460)) = "N"c
            End If
        End Set
    End Property
#End Region


#Region "Program Distributor Virtual Speed 142R_II"
    ''' <summary>
    ''' This property uses slot 205. It depends on the flag alone.
    ''' </summary>
    Public Property AllowProgramVSpd_142R_II() As Boolean
        Get
            Return Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_VSpd_142R_II)) = "Y"c
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_VSpd_142R_II)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_VSpd_142R_II)) = "N"c
            End If
        End Set
    End Property
#End Region

#Region "Program Distributor Virtual Speed_EonK_II"
    ''' <summary>
    ''' This property uses slot 215. It depends on the flag alone.
    ''' </summary>
    Public Property AllowProgramVSpd_EonK_II() As Boolean
        Get
            Return Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_VSpd_EonK_II)) = "Y"c
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_VSpd_EonK_II)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_VSpd_EonK_II)) = "N"c
            End If
        End Set
    End Property
#End Region

#Region "Program Distributor Virtual Speed_142RR"
    ''' <summary>
    ''' This property uses slot 169. It depends on the flag alone.
    ''' </summary>
    Public Property AllowProgramVSpd_142RR() As Boolean
        Get
            Return Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_VSpd_142RR)) = "Y"c
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_VSpd_142RR)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_VSpd_142RR)) = "N"c
            End If
        End Set
    End Property
#End Region

#Region "Program Distributor Virtual Speed_EonC"
    ''' <summary>
    ''' This property uses slot 174. It depends on the flag alone.
    ''' </summary>
    Public Property AllowProgramVSpd_EonC() As Boolean
        Get
            Return Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_VSpd_EonC)) = "Y"c
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_VSpd_EonC)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_VSpd_EonC)) = "N"c
            End If
        End Set
    End Property
#End Region

#Region "Program Distributor Virtual Speed SyMAX_i56"
    ''' <summary>
    ''' This property uses slot 104. The enum member places VSpd after SyMAX_i56, while the MPT
    ''' members place VSpd before the family name.
    ''' </summary>
    Public Property AllowProgramVSpd_SyMAX_i56() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_SyMAX_i56_VSpd)) = "Y"c Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_SyMAX_i56_VSpd)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_SyMAX_i56_VSpd)) = "N"c
            End If
        End Set
    End Property 'AllowProgramVSpd_Irrigation
#End Region 'AllowProgramVSpd_Irrigation

#Region "License Property Section AllowAppPgm_Dist_X13"
    ''' <summary>
    ''' This property uses slot 51 and is an input of the distributor aggregate.
    ''' </summary>
    Public Property AllowProgramDist_X13() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_X13)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_X13)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_X13)) = "N"c
            End If
        End Set
    End Property
#End Region


#Region "License Property Section 142R"
    Private _AllowAppPgm_142R As Boolean = False
    ''' <summary>
    ''' This property uses slot 15, together with the private _AllowAppPgm_142R field.
    ''' </summary>
    Public Property AllowApplicationAndProgramFunctions_142R() As Boolean
        Get
            ' A True _AllowAppPgm_142R restored from a file grants regardless of the flag. The
            ' setter changes only the flag.
            If Me._AllowAppPgm_142R OrElse Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_142R)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_142R)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_142R)) = "N"c
            End If
        End Set
    End Property
#End Region 'A142R

#Region "License Property Section 142R CR142_ICE"
    ''' <summary>
    ''' This property uses slot 62 and is an input of AllowApplicationAndProgramFunctions.
    ''' </summary>
    Public Property AllowApplicationAndProgramFunctions_CR142_ICE() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_CR142_ICE)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_CR142_ICE)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_CR142_ICE)) = "N"c
            End If
        End Set
    End Property
#End Region '

#Region "License Property Section 142R"
    ''' <summary>
    ''' This property uses slot 52 and is an input of the distributor aggregate.
    ''' </summary>
    Public Property AllowProgramDist_142R() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_142R)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_142R)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_142R)) = "N"c
            End If
        End Set
    End Property
#End Region 'A142R

#Region "License Property Section 142R"
    ''' <summary>
    ''' This property uses slot 206 and is an input of the distributor aggregate, unlike the other
    ''' "_II" distributor grants.
    ''' </summary>
    Public Property AllowProgramDist_142R_II() As Boolean
        Get
            Return Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_142R_II)) = "Y"c
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_142R_II)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_142R_II)) = "N"c
            End If
        End Set
    End Property
#End Region 'A142R

#Region "License Property Section 142R CR142_ICE"
    ''' <summary>
    ''' This property uses slot 64 and is an input of the distributor aggregate.
    ''' </summary>
    Public Property AllowProgramDist_CR142_ICE() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_CR142_ICE)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_CR142_ICE)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_CR142_ICE)) = "N"c
            End If
        End Set
    End Property
#End Region '

#Region "License Property Section 142R"
    ''' <summary>
    ''' This property uses slot 30. None of the AllowProgramDSI properties feeds an aggregate.
    ''' </summary>
    Public Property AllowProgramDSI_142R() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_DSI_142R)) = "Y"c Then
                Return True
            End If
            Return False
        End Get

        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_DSI_142R)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_DSI_142R)) = "N"c
            End If
        End Set
    End Property


#End Region

#Region "License Property Section 142R"
    ''' <summary>
    ''' This property uses slot 234, the highest FlagIndex value.
    ''' </summary>
    Public Property AllowProgramDSI_142R_II() As Boolean
        Get
            Return Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_DSI_142R_II)) = "Y"c
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_DSI_142R_II)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_DSI_142R_II)) = "N"c
            End If
        End Set
    End Property


#End Region

#Region "License Property Section 142R CR142_ICE"
    ''' <summary>
    ''' This property uses slot 60. The property name drops the underscore in CR142ICE, but the
    ''' member it reads is AllowAppPgm_DSI_CR142_ICE.
    ''' </summary>
    Public Property AllowProgramDSI_CR142ICE() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_DSI_CR142_ICE)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_DSI_CR142_ICE)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_DSI_CR142_ICE)) = "N"c
            End If
        End Set
    End Property
#End Region '

#Region "License Property Section CR142_Lorrovex"
    ''' <summary>
    ''' This property uses slot 36 and is an input of AllowApplicationAndProgramFunctions.
    ''' </summary>
    Public Property AllowApplicationAndProgramFunctions_CR142_Lorrovex() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_CR142_Lorrovex)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_CR142_Lorrovex)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_CR142_Lorrovex)) = "N"c
            End If
        End Set
    End Property
#End Region 'A142R

#Region "License Property Section CR142_Lorrovex"
    ''' <summary>
    ''' This property uses slot 54 and is an input of the distributor aggregate.
    ''' </summary>
    Public Property AllowProgramDist_CR142_Lorrovex() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_CR142_Lorrovex)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_CR142_Lorrovex)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_CR142_Lorrovex)) = "N"c
            End If
        End Set
    End Property


#End Region 'A142R

#Region "License Property Section SpaControl"
    ''' <summary>
    ''' This property uses slot 40 and is an input of AllowApplicationAndProgramFunctions.
    ''' </summary>
    Public Property AllowApplicationAndProgramFunctions_WD() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_WD)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_WD)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_WD)) = "N"c
            End If
        End Set
    End Property
#End Region '

#Region "License Property Section SpaControl"
    ''' <summary>
    ''' This property uses slot 55 and is an input of the distributor aggregate.
    ''' </summary>
    Public Property AllowProgramDist_WD() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_WD)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_WD)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_WD)) = "N"c
            End If
        End Set
    End Property
#End Region '

#Region "License Property Section SAMM"
    ''' <summary>
    ''' This property uses slot 44 and is an input of AllowApplicationAndProgramFunctions.
    ''' </summary>
    Public Property AllowApplicationAndProgramFunctions_SAMM() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_SAMM)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_SAMM)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_SAMM)) = "N"c
            End If
        End Set
    End Property
#End Region 'SAMM

#Region "License Property Section SAMM"
    ''' <summary>
    ''' This property uses slot 56 and is an input of the distributor aggregate.
    ''' </summary>
    Public Property AllowProgramDist_SAMM() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_SAMM)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_SAMM)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_SAMM)) = "N"c
            End If
        End Set
    End Property
#End Region 'SAMM

#Region "License Property Section 59-H"
    ''' <summary>
    ''' This property uses slot 22 and is an input of AllowApplicationAndProgramFunctions.
    ''' </summary>
    Public Property AllowApplicationAndProgramFunctions_59_H() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_59_H)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_59_H)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_59_H)) = "N"c
            End If
        End Set
    End Property
#End Region ' 59-H

#Region "Program Distributor Endura"
    ''' <summary>
    ''' This property uses slot 87 and is an input of AllowApplicationAndProgramFunctions.
    ''' </summary>
    Public Property AllowApplicationAndProgramFunctions_Endura() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Endura)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Endura)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Endura)) = "N"c
            End If
        End Set
    End Property
#End Region 'Program Endura

#Region "Program Distributor Endura Pro"
    ''' <summary>
    ''' This property uses slot 81 and is an input of AllowApplicationAndProgramFunctions.
    ''' </summary>
    Public Property AllowApplicationAndProgramFunctions_Endura_Pro() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Endura_Pro)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Endura_Pro)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Endura_Pro)) = "N"c
            End If
        End Set
    End Property
#End Region 'Program Endura Pro

#Region "Program Distributor MPT_28"
    ''' <summary>
    ''' This property uses slot 106 and is an input of AllowApplicationAndProgramFunctions.
    ''' </summary>
    Public Property AllowApplicationAndProgramFunctions_MPT_28() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_MPT_28)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_MPT_28)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_MPT_28)) = "N"c
            End If
        End Set
    End Property
#End Region 'Program MPT_28

#Region "Program Distributor MPT_29"
    Public Property AllowApplicationAndProgramFunctions_MPT_29() As Boolean
        Get
            ' The literal 112 equals FlagIndex.AllowAppPgm_MPT_29. It is a fixed slot in
            ' _Flags that does not follow the enum.
            Return Me._Flags(112) = "Y"c
        End Get
        Set(ByVal Value As Boolean)
            ' The setter writes literal slot 112, matching its getter.
            If Value Then
                Me._Flags(112) = "Y"c
            Else
                Me._Flags(112) = "N"c
            End If
        End Set
    End Property
#End Region '

#Region "Program Distributor SyMAX_i56"
    ''' <summary>
    ''' This property uses slot 101 and is an input of AllowApplicationAndProgramFunctions.
    ''' </summary>
    Public Property AllowApplicationAndProgramFunctions_SyMAX_i56() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_SyMAX_i56)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_SyMAX_i56)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_SyMAX_i56)) = "N"c
            End If
        End Set
    End Property
#End Region 'Program SyMAX_i56

#Region "Program Distributor DEC_Star_DSI"
    ''' <summary>
    ''' This property uses slot 93 and is an input of AllowApplicationAndProgramFunctions.
    ''' </summary>
    Public Property AllowApplicationAndProgramFunctions_DEC_Star_DSI() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_DEC_Star_DSI)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_DEC_Star_DSI)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_DEC_Star_DSI)) = "N"c
            End If
        End Set
    End Property
#End Region 'Program DEC STAR DSI

#Region "Program Distributor 59_H"
    ''' <summary>
    ''' This property uses slot 53 and is an input of the distributor aggregate.
    ''' </summary>
    Public Property AllowProgramDist_59_H() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_59_H)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_59_H)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_59_H)) = "N"c
            End If
        End Set
    End Property
#End Region ' Program Distributor 59_H


#Region "License Property Section AllowApplicationAndProgramFunctions"
    ''' <summary>
    ''' OrElse checks the list from left to right and stops at the first grant. 59DI, 59HRV, CR51FP
    ''' and HERO read only Boolean fields, so they can make this True even when every _Flags slot is
    ''' "N".
    ''' </summary>
    Public ReadOnly Property AllowApplicationAndProgramFunctions() As Boolean
        Get
            ' True if any listed family grants application and program functions. The
            ' EnduraPro_II, EnduraPro_II_460, EonK_II, 142RR, EonC, MPT_35, Leapfrog and
            ' UlteMAX properties are not in the list and never make this True on their own.
            If Me.AllowApplicationAndProgramFunctions_5_0 OrElse Me.AllowApplicationAndProgramFunctions_DEC_Star OrElse _
                Me.AllowApplicationAndProgramFunctions_3_0 OrElse Me.AllowApplicationAndProgramFunctions_59_H OrElse _
                Me.AllowApplicationAndProgramFunctions_59DI OrElse Me.AllowApplicationAndProgramFunctions_59HRV OrElse _
                Me.AllowApplicationAndProgramFunctions_CR59_Lorrovex OrElse Me.AllowApplicationAndProgramFunctions_CR51FP OrElse _
                Me.AllowApplicationAndProgramFunctions_CR59_ICE OrElse Me.AllowApplicationAndProgramFunctions_HERO OrElse _
                Me.AllowApplicationAndProgramFunctions_X13 OrElse Me.AllowApplicationAndProgramFunctions_142R OrElse _
                Me.AllowApplicationAndProgramFunctions_142R_II OrElse Me.AllowApplicationAndProgramFunctions_CR142_ICE OrElse _
                Me.AllowApplicationAndProgramFunctions_CR142_Lorrovex OrElse Me.AllowApplicationAndProgramFunctions_WD OrElse _
                Me.AllowApplicationAndProgramFunctions_SAMM OrElse Me.AllowApplicationAndProgramFunctions_42FR OrElse _
                Me.AllowApplicationAndProgramFunctions_Endura OrElse _
                Me.AllowApplicationAndProgramFunctions_Endura_Pro OrElse Me.AllowApplicationAndProgramFunctions_MPT_28 OrElse _
                Me.AllowApplicationAndProgramFunctions_MPT_29 OrElse _
                Me.AllowApplicationAndProgramFunctions_SyMAX_i56 OrElse _
                Me.AllowApplicationAndProgramFunctions_DEC_Star_DSI OrElse _
                Me.AllowApplicationAndProgramFunctions_MPT_32 OrElse Me.AllowApplicationAndProgramFunctions_Ensite OrElse _
                Me.AllowApplicationAndProgramFunctions_EnsiteAir OrElse _
                Me.AllowApplicationAndProgramFunctions_EnsiteAir460 Then
                Return True
            End If
            Return False
        End Get
    End Property
#End Region 'AllowApplicationAndProgramFunctions

#Region "License Property Section AllowApplicationAndProgramDistributorFunctions"
    ''' <summary>
    ''' Each of the twenty-five operands reads only _Flags, through the enum or literal 116. A
    ''' license whose flags are all "N" therefore reads False here, whatever its private Boolean
    ''' fields hold.
    ''' </summary>
    Public ReadOnly Property AllowApplicationAndProgramDistributorFunctions() As Boolean
        Get
            ' True if any listed family grants distributor programming. The EnduraPro_II,
            ' EnduraPro_II_460, EonK_II, 142RR, EonC and MPT_35 distributor properties are not
            ' in the list and never make this True on their own.
            If Me.AllowProgramDist_5_0 OrElse Me.AllowProgramDist_DEC_Star OrElse Me.AllowProgramDist_2_3 OrElse Me.AllowProgramDist_3_0 OrElse _
                Me.AllowProgramDist_59_H OrElse _
                Me.AllowProgramDist_CR59_Lorrovex OrElse Me.AllowProgramDist_CR59_ICE OrElse _
                Me.AllowProgramDist_X13 OrElse Me.AllowProgramDist_142R OrElse Me.AllowProgramDist_142R_II OrElse _
                Me.AllowProgramDist_CR142_ICE OrElse _
                Me.AllowProgramDist_CR142_Lorrovex OrElse Me.AllowProgramDist_WD OrElse Me.AllowProgramDist_SAMM OrElse _
                 Me.AllowProgramDist_42FR OrElse Me.AllowProgramDist_Endura OrElse Me.AllowProgramDist_Endura_Pro OrElse _
                 Me.AllowProgramDist_MPT_28 OrElse Me.AllowProgramDist_MPT_29 OrElse Me.AllowProgramDist_SyMAX_i56 OrElse _
                 Me.AllowProgramDist_DEC_Star_DSI OrElse Me.AllowProgramDist_MPT_32 OrElse Me.AllowProgramDist_Ensite OrElse _
                 Me.AllowProgramDist_EnsiteAir OrElse Me.AllowProgramDist_EnsiteAir460 Then
                Return True
            End If
            Return False
        End Get
    End Property
#End Region 'AllowApplicationAndProgramDistributorFunctions

#Region "License Property Section CR51FP"
    Private _AllowAppPgm_CR51FP As Boolean = False
    ''' <summary>
    ''' The getter and setter share the Boolean field, so the value set is the value returned.
    ''' </summary>
    Public Property AllowApplicationAndProgramFunctions_CR51FP() As Boolean
        Get
            ' This grant exists only in the serialized _AllowAppPgm_CR51FP field and has no
            ' flag slot.
            If Me._AllowAppPgm_CR51FP Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            Me._AllowAppPgm_CR51FP = Value
        End Set
    End Property
#End Region 'CR51FP

#Region "License Property Section 59DI"
    Private _AllowAppPgm_59DI As Boolean = False
    ''' <summary>
    ''' This grant is field-only, so its value survives an IncorrectVersion rebuild unchanged.
    ''' </summary>
    Public Property AllowApplicationAndProgramFunctions_59DI() As Boolean
        Get
            ' This grant exists only in the serialized _AllowAppPgm_59DI field and has no flag
            ' slot.
            If Me._AllowAppPgm_59DI Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            Me._AllowAppPgm_59DI = Value
        End Set
    End Property
#End Region 'A0

#Region "License Property Section 59HRV"
    Private _AllowAppPgm_59HRV As Boolean = False
    ''' <summary>
    ''' This grant is field-only, so setting False reliably revokes it.
    ''' </summary>
    Public Property AllowApplicationAndProgramFunctions_59HRV() As Boolean
        Get
            ' This grant exists only in the serialized _AllowAppPgm_59HRV field and has no
            ' flag slot.
            If Me._AllowAppPgm_59HRV Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            Me._AllowAppPgm_59HRV = Value
        End Set
    End Property
#End Region 'A0

#Region "License Property Section HERO not 10.0"
    Private _AllowAppPgm_HERO As Boolean = False
    ''' <summary>
    ''' The setter writes this field directly, so the value round-trips through save and load.
    ''' </summary>
    Public Property AllowApplicationAndProgramFunctions_HERO() As Boolean
        Get
            ' This grant exists only in the serialized _AllowAppPgm_HERO field and has no flag
            ' slot, even though FlagIndex has no AllowAppPgm_HERO member.
            Return Me._AllowAppPgm_HERO
        End Get
        Set(ByVal Value As Boolean)
            Me._AllowAppPgm_HERO = Value
        End Set
    End Property
#End Region 'HERO

#Region "Ability to use specified Min RPM"
    ''' <summary>
    ''' This property uses slot 66. No aggregate reads any LowerMinRPM grant, so callers must check
    ''' each one directly.
    ''' </summary>
    Public Property AllowLowerMinRPMX13() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowLowerMinRPMX13)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowLowerMinRPMX13)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowLowerMinRPMX13)) = "N"c
            End If
        End Set
    End Property
#End Region 'X13

    ''' <summary>
    ''' This property uses slot 86. It depends on the flag alone.
    ''' </summary>
    Public Property AllowLowerMinRPM_Endura_Pro() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowLowerMinRPM_Endura_Pro)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowLowerMinRPM_Endura_Pro)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowLowerMinRPM_Endura_Pro)) = "N"c
            End If
        End Set
    End Property

#Region "Ability to use specified Min RPM_MPT_28"
    ''' <summary>
    ''' This property uses slot 111. It depends on the flag alone.
    ''' </summary>
    Public Property AllowLowerMinRPM_MPT_28() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowLowerMinRPM_MPT_28)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowLowerMinRPM_MPT_28)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowLowerMinRPM_MPT_28)) = "N"c
            End If
        End Set
    End Property

#End Region 'MPT_28

    ''' <summary>
    ''' This property uses slot 92. It depends on the flag alone.
    ''' </summary>
    Public Property AllowLowerMinRPM_Endura() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowLowerMinRPM_Endura)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowLowerMinRPM_Endura)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowLowerMinRPM_Endura)) = "N"c
            End If
        End Set
    End Property
#Region "Ability to use specified Min RPM"
    ''' <summary>
    ''' This property uses slot 129. It depends on the flag alone.
    ''' </summary>
    Public Property AllowLowerMinRPM_Ensite() As Boolean
        Get
            Return Me.Flags(Convert.ToInt16(FlagIndex.AllowLowerMinRPM_Ensite)) = "Y"c
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowLowerMinRPM_Ensite)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowLowerMinRPM_Ensite)) = "N"c
            End If
        End Set
    End Property
#End Region 'Ensite

#Region "License Property Section AllowLowerMinRPM_EnsiteAir"
    ''' <summary>
    ''' This property uses slot 158. It depends on the flag alone.
    ''' </summary>
    Public Property AllowLowerMinRPM_EnsiteAir() As Boolean
        Get
            Return Me.Flags(Convert.ToInt16(FlagIndex.AllowLowerMinRPM_EnsiteAir)) = "Y"c
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowLowerMinRPM_EnsiteAir)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowLowerMinRPM_EnsiteAir)) = "N"c
            End If
        End Set
    End Property
#End Region

#Region "License Property Section AllowLowerMinRPM_EnsiteAir460"
    ''' <summary>
    ''' This property uses slot 187. It depends on the flag alone.
    ''' </summary>
    Public Property AllowLowerMinRPM_EnsiteAir460() As Boolean
        Get
            Return Me.Flags(Convert.ToInt16(FlagIndex.AllowLowerMinRPM_EnsiteAir460)) = "Y"c
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowLowerMinRPM_EnsiteAir460)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowLowerMinRPM_EnsiteAir460)) = "N"c
            End If
        End Set
    End Property
#End Region

#Region "License Property Section AllowLowerMinRPM_EnduraPro_II"
    ''' <summary>
    ''' This property uses slot 197. It depends on the flag alone.
    ''' </summary>
    Public Property AllowLowerMinRPM_EnduraPro_II() As Boolean
        Get
            Return Me.Flags(Convert.ToInt16(FlagIndex.AllowLowerMinRPM_EnduraPro_II)) = "Y"c
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowLowerMinRPM_EnduraPro_II)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowLowerMinRPM_EnduraPro_II)) = "N"c
            End If
        End Set
    End Property
#End Region

#Region "License Property Section AllowLowerMinRPM_EnduraPro_II_460"
    ''' <summary>
    ''' This property uses slot 229. It depends on the flag alone.
    ''' </summary>
    Public Property AllowLowerMinRPM_EnduraPro_II_460() As Boolean
        Get
            Return Me.Flags(Convert.ToInt16(FlagIndex.AllowLowerMinRPM_EnduraPro_II_460)) = "Y"c
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowLowerMinRPM_EnduraPro_II_460)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowLowerMinRPM_EnduraPro_II_460)) = "N"c
            End If
        End Set
    End Property
#End Region

#Region "Ability to Use On Delay for Endura Pro"

    ''' <summary>
    ''' This property uses slot 178. It is stored as a "Y"/"N" flag, whereas the later on-delay
    ''' options are Booleans in _Logicals.
    ''' </summary>
    Public Property AllowOnDelay_Endura_Pro() As Boolean
        Get
            Return Me.Flags(Convert.ToInt16(FlagIndex.AllowOnDelay_Endura_Pro)) = "Y"c
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowOnDelay_Endura_Pro)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowOnDelay_Endura_Pro)) = "N"c
            End If
        End Set

    End Property

#End Region

#Region "License Property Section 42FR"
    ''' <summary>
    ''' This property uses slot 67 and is an input of AllowApplicationAndProgramFunctions.
    ''' </summary>
    Public Property AllowApplicationAndProgramFunctions_42FR() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_42FR)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_42FR)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_42FR)) = "N"c
            End If
        End Set
    End Property
#End Region '42FR

    ''' <summary>
    ''' This property uses slot 73. It depends on the flag alone.
    ''' </summary>
    Public Property AllowApplicationAndProgramFunctions_Leapfrog() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Leapfrog)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Leapfrog)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Leapfrog)) = "N"c
            End If
        End Set
    End Property

#Region "License Property Section ULTEMAX"
    ''' <summary>
    ''' This property uses slot 137. It depends on the flag alone.
    ''' </summary>
    Public Property AllowApplicationAndProgramFunctions_UlteMAX() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_UlteMAX)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_UlteMAX)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_UlteMAX)) = "N"c
            End If
        End Set
    End Property
#End Region 'UlteMAX

#Region "License Property Section 42FR"
    ''' <summary>
    ''' This property uses slot 69 and is an input of the distributor aggregate.
    ''' </summary>
    Public Property AllowProgramDist_42FR() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_42FR)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_42FR)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_Dist_42FR)) = "N"c
            End If
        End Set
    End Property
#End Region 'A42FR

#Region "Cust Specific PW Support Section 42FR"
    ''' <summary>Check to see if user supports foreign customer programs</summary>
    Public Property AllowProgramDSI_42FR() As Boolean
        Get
            ' This property uses slot 68. It depends on the flag alone and does not read
            ' AccessForeignPrograms.
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_DSI_42FR)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_DSI_42FR)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowAppPgm_DSI_42FR)) = "N"c
            End If
        End Set
    End Property
#End Region '42FR


#Region "HiLimit Selection Oscillation Support per 5.0 SRS"

    ''' <summary>
    ''' This property uses slot 75. It depends on the flag alone.
    ''' </summary>
    Public Property AllowHiLimitOscillation_5P0() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowHiLimitOscillation_5P0)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowHiLimitOscillation_5P0)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowHiLimitOscillation_5P0)) = "N"c
            End If
        End Set
    End Property
#End Region

#Region "License Property Section AllowGroupAndMacroFunctions 3.0"
    Private _AllowGroup_3_0 As Boolean = False
    ''' <summary>
    ''' This property uses slot 16. It is the first input AllowGroupAndMacroFunctions checks.
    ''' </summary>
    Public Property AllowGroupAndMacroFunctions_3_0() As Boolean
        Get
            ' A True _AllowGroup_3_0 restored from a file grants regardless of the flag. The
            ' setter changes only the flag.
            If Me._AllowGroup_3_0 OrElse Me.Flags(Convert.ToInt16(FlagIndex.AllowGroup_3_0)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowGroup_3_0)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowGroup_3_0)) = "N"c
            End If
        End Set
    End Property
#End Region '

#Region "License Property Section AllowGroupAndMacroFunctions MPT_35"
    Private _AllowGroup_MPT_35 As Boolean
    ' there is no Group icons for 3.5 but need this so compiler errors can be located and dealt with with out breaking builds
    Public ReadOnly Property AllowGroupAndMacroFunctions_MPT_35() As Boolean
        Get
            ' Always False. There is no flag slot for this property, and _AllowGroup_MPT_35 is
            ' never read.
            Return False
        End Get
    End Property
#End Region '

#Region "License Property Section 59DI"
    Private _AllowGroup_59DI As Boolean = False
    ''' <summary>
    ''' The getter and setter share this Boolean field, and no array slot is involved.
    ''' </summary>
    Public Property AllowGroupAndMacroFunctions_59DI() As Boolean
        Get
            ' This grant exists only in the serialized _AllowGroup_59DI field and has no flag
            ' slot.
            If Me._AllowGroup_59DI Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            Me._AllowGroup_59DI = Value
        End Set
    End Property
#End Region 'A0

#Region "License Property Section 59HRV"
    Private _AllowGroup_59HRV As Boolean = False
    ''' <summary>
    ''' The getter and setter share this Boolean field, and no array slot is involved.
    ''' </summary>
    Public Property AllowGroupAndMacroFunctions_59HRV() As Boolean
        Get
            ' This grant exists only in the serialized _AllowGroup_59HRV field and has no flag
            ' slot.
            If Me._AllowGroup_59HRV Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            Me._AllowGroup_59HRV = Value
        End Set
    End Property
#End Region 'A0

#Region "License Property Section AllowGroupAndMacroFunctions CR59_ICE"
    Private _AllowGroup_CR59_ICE As Boolean = False
    ''' <summary>
    ''' This property uses slot 19, together with the private _AllowGroup_CR59_ICE field.
    ''' </summary>
    Public Property AllowGroupAndMacroFunctions_CR59_ICE() As Boolean
        Get
            ' A True _AllowGroup_CR59_ICE restored from a file grants regardless of the flag.
            ' The setter changes only the flag.
            If Me._AllowGroup_CR59_ICE OrElse Me.Flags(Convert.ToInt16(FlagIndex.AllowGroup_CR59_ICE)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowGroup_CR59_ICE)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowGroup_CR59_ICE)) = "N"c
            End If
        End Set
    End Property
#End Region '

#Region "License Property Section AllowGroupAndMacroFunctions CR59+ICE"
    ''' <summary>
    ''' This property uses slot 35. It depends on the flag alone.
    ''' </summary>
    Public Property AllowGroupAndMacroFunctionsDSIDefault_CR59_ICE() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowGroupDSIDefault_CR59_ICE)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowGroupDSIDefault_CR59_ICE)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowGroupDSIDefault_CR59_ICE)) = "N"c
            End If
        End Set
    End Property
#End Region '

#Region "License Property Section AllowGroupAndMacroFunctions HERO DSI"
    Private _AllowGroup_HERO_DSI As Boolean = False
    ''' <summary>
    ''' Setting False reliably revokes this grant because the field is its only source.
    ''' </summary>
    Public Property AllowGroupAndMacroFunctions_HERO_DSI() As Boolean
        Get
            ' This grant exists only in the serialized _AllowGroup_HERO_DSI field and has no
            ' flag slot.
            Return Me._AllowGroup_HERO_DSI
        End Get
        Set(ByVal Value As Boolean)
            Me._AllowGroup_HERO_DSI = Value
        End Set
    End Property
#End Region 'HERO DSI

#Region "License Property Section AllowGroupAndMacroFunctions 142R"
    ''' <summary>
    ''' This property uses slot 29. It depends on the flag alone.
    ''' </summary>
    Public Property AllowGroupAndMacroFunctions_142R() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowGroup_142R)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowGroup_142R)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowGroup_142R)) = "N"c
            End If
        End Set
    End Property
#End Region '142

#Region "License Property Section AllowGroupAndMacroFunctions 142R CR142_ICE"
    ''' <summary>
    ''' This property uses slot 59 and is an input of AllowGroupAndMacroFunctions.
    ''' </summary>
    Public Property AllowGroupAndMacroFunctions_CR142_ICE() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowGroup_CR142_ICE)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowGroup_CR142_ICE)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowGroup_CR142_ICE)) = "N"c
            End If
        End Set
    End Property
#End Region '142

#Region "License Property Section AllowGroupAndMacroFunctions DSIDefault CR142_ICE"
    ''' <summary>
    ''' This property uses slot 39, the first position after the gap at 37 and 38.
    ''' </summary>
    Public Property AllowGroupAndMacroFunctionsDSIDefault_CR142_ICE() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowGroupDSIDefault_CR142_ICE)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowGroupDSIDefault_CR142_ICE)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowGroupDSIDefault_CR142_ICE)) = "N"c
            End If
        End Set
    End Property
#End Region '142

#Region "License Property Section AllowGroupAndMacroFunctions WD"
    ''' <summary>
    ''' This property uses slot 41 and is an input of AllowGroupAndMacroFunctions.
    ''' </summary>
    Public Property AllowGroupAndMacroFunctions_WD() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowGroup_WD)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowGroup_WD)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowGroup_WD)) = "N"c
            End If
        End Set
    End Property
#End Region '

#Region "License Property Section AllowGroupAndMacroFunctions SAMM"
    ''' <summary>
    ''' This property uses slot 46 and is an input of AllowGroupAndMacroFunctions.
    ''' </summary>
    Public Property AllowGroupAndMacroFunctions_SAMM() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowGroup_SAMM)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowGroup_SAMM)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowGroup_SAMM)) = "N"c
            End If
        End Set
    End Property
#End Region 'SAMM


#Region "License Property Section AllowGroupAndMacroFunctions 59H"
    ''' <summary>
    ''' This property uses slot 23 and is an input of AllowGroupAndMacroFunctions.
    ''' </summary>
    Public Property AllowGroupAndMacroFunctions_59_H() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowGroup_59_H)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowGroup_59_H)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowGroup_59_H)) = "N"c
            End If
        End Set
    End Property ' Group 59_H

#End Region '59H

#Region "License Property Section AllowGroupAndMacroFunctions DEC_Star_DSI"
    ''' <summary>
    ''' This property uses slot 95 and is an input of AllowGroupAndMacroFunctions.
    ''' </summary>
    Public Property AllowGroupAndMacroFunctions_DEC_Star_DSI() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowGroup_DEC_Star_DSI)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowGroup_DEC_Star_DSI)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowGroup_DEC_Star_DSI)) = "N"c
            End If
        End Set
    End Property
#End Region 'DEC_Star_DSI

#Region "License Property Section AllowGroupAndMacroFunctions EON_C"
    ''' <summary>
    ''' This property uses slot 177, the last position of the EonC block, and is an input of
    ''' AllowGroupAndMacroFunctions.
    ''' </summary>
    Public Property AllowGroupAndMacroFunctions_EON_C() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowGroup_EonC)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowGroup_EonC)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowGroup_EonC)) = "N"c
            End If
        End Set
    End Property 'allow EON_C
#End Region '

#Region "License Property Section AllowGroupAndMacroFunctions MPT_32"
    ''' <summary>
    ''' This property uses slot 179 and is an input of AllowGroupAndMacroFunctions.
    ''' </summary>
    Public Property AllowGroupAndMacroFunctions_MPT_32() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowGroup_MPT_32)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowGroup_MPT_32)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowGroup_MPT_32)) = "N"c
            End If
        End Set
    End Property
#End Region 'MPT_32

#Region "License Property Section AllowGroupAndMacroFunctions"
    ''' <summary>
    ''' There are thirteen operands. 59DI, 59HRV and HERO_DSI come from Boolean fields only, so they
    ''' can grant here with every _Flags slot at "N".
    ''' </summary>
    Public ReadOnly Property AllowGroupAndMacroFunctions() As Boolean
        Get
            ' True if any listed family grants group and macro functions.
            ' AllowGroupAndMacroFunctions_142R and the two DSIDefault properties are not in
            ' the list and never make this True on their own.
            If Me.AllowGroupAndMacroFunctions_3_0 OrElse Me.AllowGroupAndMacroFunctions_59_H OrElse _
                Me.AllowGroupAndMacroFunctions_59DI OrElse Me.AllowGroupAndMacroFunctions_59HRV OrElse _
                Me.AllowGroupAndMacroFunctions_CR59_ICE OrElse Me.AllowGroupAndMacroFunctions_HERO_DSI OrElse _
                Me.AllowGroupAndMacroFunctions_CR142_ICE OrElse Me.AllowGroupAndMacroFunctions_WD OrElse _
                Me.AllowGroupAndMacroFunctions_SAMM OrElse Me.AllowGroupAndMacroFunctions_42FR OrElse _
                Me.AllowGroupAndMacroFunctions_DEC_Star_DSI OrElse Me.AllowGroupAndMacroFunctions_EON_C OrElse _
                Me.AllowGroupAndMacroFunctions_MPT_32 Then
                Return True
            End If
            Return False
        End Get
    End Property
#End Region 'AllowGroupAndMacroFunctions

#Region "License Property Section 42fr"
    ''' <summary>
    ''' This property uses slot 70 and is an input of AllowGroupAndMacroFunctions.
    ''' </summary>
    Public Property AllowGroupAndMacroFunctions_42FR() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowGroup_42FR)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowGroup_42FR)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowGroup_42FR)) = "N"c
            End If
        End Set
    End Property
#End Region '42fr


#Region "License Property Section AllowPropFunctions CR51FP"
    Private _AllowProp_CR51FP As Boolean = False
    ''' <summary>
    ''' This prop grant has only the Boolean field, so the value set is the value returned.
    ''' </summary>
    Public Property AllowPropFunctions_CR51FP() As Boolean
        Get
            ' This grant exists only in the serialized _AllowProp_CR51FP field and has no flag
            ' slot.
            Return Me._AllowProp_CR51FP
        End Get
        Set(ByVal Value As Boolean)
            Me._AllowProp_CR51FP = Value
        End Set
    End Property
#End Region 'CR51FP

#Region "License Property Section AllowPropFunctions HERO not 10.0"
    Private _AllowProp_HERO As Boolean = False
    Public Property AllowPropFunctions_HERO() As Boolean
        Get
            ' This grant exists only in the serialized _AllowProp_HERO field and has no flag
            ' slot.
            Return Me._AllowProp_HERO
        End Get
        Set(ByVal Value As Boolean)
            Me._AllowProp_HERO = Value
        End Set
    End Property
#End Region 'HERO

#Region "License Property Section AllowPropFunctions HERO DSI"
    Private _AllowProp_HERO_DSI As Boolean = False
    Public Property AllowPropFunctions_HERO_DSI() As Boolean
        Get
            ' This grant exists only in the serialized _AllowProp_HERO_DSI field and has no
            ' flag slot.
            Return Me._AllowProp_HERO_DSI
        End Get
        Set(ByVal Value As Boolean)
            Me._AllowProp_HERO_DSI = Value
        End Set
    End Property
#End Region 'HERO DSI

#Region "License Property Section AllowPropFunctions 142R"
    Private _AllowProp_142R As Boolean = False
    Private _AllowProp_142R_II As Boolean
    ''' <summary>
    ''' This property uses slot 24, together with the private _AllowProp_142R field.
    ''' </summary>
    Public Property AllowPropFunctions_142R() As Boolean
        Get
            ' A True _AllowProp_142R restored from a file grants regardless of the flag. The
            ' setter changes only the flag.
            If Me._AllowProp_142R OrElse Me.Flags(Convert.ToInt16(FlagIndex.AllowProp_142R)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowProp_142R)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowProp_142R)) = "N"c
            End If
        End Set
    End Property
#End Region 'A142R

#Region "License Property Section AllowPropFunctions"
    ''' <summary>
    ''' Three of the four operands read only Boolean fields. Only the 142R operand can be granted
    ''' through _Flags(24).
    ''' </summary>
    Public ReadOnly Property AllowPropFunctions() As Boolean
        Get
            ' Only these four families count. FlagIndex.AllowProp_CR142_ICE has no property
            ' here, so its slot never affects this result.
            If Me.AllowPropFunctions_CR51FP OrElse Me.AllowPropFunctions_HERO OrElse _
                Me.AllowPropFunctions_HERO_DSI OrElse Me.AllowPropFunctions_142R Then
                Return True
            End If
            Return False
        End Get
    End Property
#End Region 'AllowPropFunctions

#Region "License Property Section AllowPWMFunctions 5.0"
    Private _AllowPWM_5_0 As Boolean = False
    ''' <summary>
    ''' This property uses slot 25. It is the first input AllowPWMFunctions checks.
    ''' </summary>
    Public Property AllowPWMFunctions_5_0() As Boolean
        Get
            ' A True _AllowPWM_5_0 restored from a file grants regardless of the flag. The
            ' setter changes only the flag.
            If Me._AllowPWM_5_0 OrElse Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_5_0)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_5_0)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_5_0)) = "N"c
            End If
        End Set
    End Property
#End Region '5.0

#Region "License Property Section AllowPWMFunctions Dec Star"
    Private _AllowPWM_DEC_Star As Boolean = False
    ''' <summary>
    ''' This property uses slot 78, together with the private _AllowPWM_DEC_Star field.
    ''' </summary>
    Public Property AllowPWMFunctions_DEC_Star() As Boolean
        Get
            ' A True _AllowPWM_DEC_Star restored from a file grants regardless of the flag.
            ' The setter changes only the flag.
            If Me._AllowPWM_DEC_Star OrElse Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_DEC_Star)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_DEC_Star)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_DEC_Star)) = "N"c
            End If
        End Set
    End Property
#End Region 'Dec Star

#Region "License Property Section AllowPWMFunctions MPT_32"
    Private _AllowPWM_MPT_32 As Boolean
    ''' <summary>
    ''' This property uses slot 146, the first position after the gap at 145.
    ''' </summary>
    Public Property AllowPWMFunctions_MPT_32() As Boolean
        Get
            ' A True _AllowPWM_MPT_32 restored from a file grants regardless of the flag. The
            ' setter changes only the flag.
            If Me._AllowPWM_MPT_32 OrElse Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_MPT_32)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_MPT_32)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_MPT_32)) = "N"c
            End If
        End Set
    End Property
#End Region 'MPT_32

#Region "License Property Section AllowPWMFunctions 3.0"
    Private _AllowPWM_3_0 As Boolean = False
    ''' <summary>
    ''' This property uses slot 26, together with the private _AllowPWM_3_0 field.
    ''' </summary>
    Public Property AllowPWMFunctions_3_0() As Boolean
        Get
            ' A True _AllowPWM_3_0 restored from a file grants regardless of the flag. The
            ' setter changes only the flag.
            If Me._AllowPWM_3_0 OrElse Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_3_0)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_3_0)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_3_0)) = "N"c
            End If
        End Set
    End Property
#End Region '3.0


#Region "License Property Section AllowPWMFunctions MPT_35"
    Private _AllowPWM_MPT_35 As Boolean
    ''' <summary>
    ''' This property uses slot 133. The private field has no initializer and starts False.
    ''' </summary>
    Public Property AllowPWMFunctions_MPT_35() As Boolean
        Get
            ' A True _AllowPWM_MPT_35 restored from a file grants regardless of the flag. The
            ' setter changes only the flag.
            If Me._AllowPWM_MPT_35 OrElse Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_MPT_35)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_MPT_35)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_MPT_35)) = "N"c
            End If
        End Set
    End Property
#End Region 'MPT_35

#Region "License Property Section AllowPWMFunctions 59DI"
    Private _AllowPWM_59DI As Boolean = False
    Private _AllowPWM_59HRV As Boolean = False
    ''' <summary>
    ''' The getter and setter share this Boolean field, and no array slot is involved.
    ''' </summary>
    Public Property AllowPWMFunctions_59DI() As Boolean
        Get
            ' This grant exists only in the serialized _AllowPWM_59DI field and has no flag
            ' slot.
            Return Me._AllowPWM_59DI
        End Get
        Set(ByVal Value As Boolean)
            Me._AllowPWM_59DI = Value
        End Set
    End Property
#End Region 'Pwm59DI

#Region "License Property Section AllowPWMFunctions CR51"
    Private _AllowPWM_CR51 As Boolean = False
    ''' <summary>
    ''' The getter and setter share this Boolean field, and no array slot is involved.
    ''' </summary>
    Public Property AllowPWMFunctions_CR51() As Boolean
        Get
            ' This grant exists only in the serialized _AllowPWM_CR51 field and has no flag
            ' slot.
            Return Me._AllowPWM_CR51
        End Get
        Set(ByVal Value As Boolean)
            Me._AllowPWM_CR51 = Value
        End Set
    End Property
#End Region 'CR51

#Region "License Property Section AllowPWMFunctions CR51FP"
    Private _AllowPWM_CR51FP As Boolean = False
    ''' <summary>
    ''' The getter and setter share this Boolean field, and no array slot is involved.
    ''' </summary>
    Public Property AllowPWMFunctions_CR51FP() As Boolean
        Get
            ' This grant exists only in the serialized _AllowPWM_CR51FP field and has no flag
            ' slot.
            Return Me._AllowPWM_CR51FP
        End Get
        Set(ByVal Value As Boolean)
            Me._AllowPWM_CR51FP = Value
        End Set
    End Property
#End Region 'CR51FP

#Region "License Property Section AllowPWMFunctions CR59 _ICE"
    Private _AllowPWM_CR59_ICE As Boolean = False
    ''' <summary>
    ''' This property uses slot 31, together with the private _AllowPWM_CR59_ICE field.
    ''' </summary>
    Public Property AllowPWMFunctions_CR59_ICE() As Boolean
        Get
            ' A True _AllowPWM_CR59_ICE restored from a file grants regardless of the flag.
            ' The setter changes only the flag.
            If Me._AllowPWM_CR59_ICE OrElse Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_CR59_ICE)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_CR59_ICE)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_CR59_ICE)) = "N"c
            End If
        End Set
    End Property
#End Region 'CR59_ICE

#Region "License Property Section AllowPWMFunctions HERO not 10.0"
    Private _AllowPWM_HERO As Boolean = False
    ''' <summary>
    ''' This property uses slot 32, the only HERO grant with a flag slot.
    ''' </summary>
    Public Property AllowPWMFunctions_HERO() As Boolean
        Get
            ' A True _AllowPWM_HERO restored from a file grants regardless of the flag. The
            ' setter changes only the flag.
            If Me._AllowPWM_HERO OrElse Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_HERO)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_HERO)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_HERO)) = "N"c
            End If
        End Set
    End Property
#End Region 'A0 

#Region "License Property Section AllowPWMFunctions X13"
    Private _AllowPWM_X13 As Boolean = False
    ''' <summary>
    ''' This property uses slot 33, together with the private _AllowPWM_X13 field.
    ''' </summary>
    Public Property AllowPWMFunctions_X13() As Boolean
        Get
            ' A True _AllowPWM_X13 restored from a file grants regardless of the flag. The
            ' setter changes only the flag.
            If Me._AllowPWM_X13 OrElse Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_X13)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_X13)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_X13)) = "N"c
            End If
        End Set
    End Property
#End Region 'X13

#Region "License Property Section AllowPWMFunctions 142R"
    Private _AllowPWM_142R As Boolean = False
    ''' <summary>
    ''' This property uses slot 34, together with the private _AllowPWM_142R field.
    ''' </summary>
    Public Property AllowPWMFunctions_142R() As Boolean
        Get
            ' A True _AllowPWM_142R restored from a file grants regardless of the flag. The
            ' setter changes only the flag.
            If Me._AllowPWM_142R OrElse Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_142R)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_142R)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_142R)) = "N"c
            End If
        End Set
    End Property
#End Region '142R

#Region "License Property Section AllowPWMFunctions 142R CR142_ICE"
    ''' <summary>
    ''' This property uses slot 58 and is an input of AllowPWMFunctions.
    ''' </summary>
    Public Property AllowPWMFunctions_CR142_ICE() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_CR142_ICE)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_CR142_ICE)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_CR142_ICE)) = "N"c
            End If
        End Set
    End Property
#End Region '142R

#Region "License Property Section AllowPWMFunctions 42FR"
    Private _AllowPWM_42fr As Boolean = False
    ''' <summary>
    ''' This property uses slot 71. The private field is spelled _AllowPWM_42fr, while the enum
    ''' member is AllowPWM_42FR.
    ''' </summary>
    Public Property AllowPWMFunctions_42FR() As Boolean
        Get
            ' A True _AllowPWM_42fr restored from a file grants regardless of the flag. The
            ' setter changes only the flag.
            If Me._AllowPWM_42fr OrElse Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_42FR)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_42FR)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_42FR)) = "N"c
            End If
        End Set
    End Property
#End Region '42FR

#Region "License Property Section AllowPWMFunctions SAMM"
    ''' <summary>
    ''' This property uses slot 45 and is an input of AllowPWMFunctions.
    ''' </summary>
    Public Property AllowPWMFunctions_SAMM() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_SAMM)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_SAMM)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_SAMM)) = "N"c
            End If
        End Set
    End Property
#End Region 'SAMM

#Region "License Property Section AllowPWMFunctions 59H"
    ''' <summary>
    ''' This property uses slot 27 and is an input of AllowPWMFunctions.
    ''' </summary>
    Public Property AllowPWMFunctions_59_H() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_59_H)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_59_H)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_59_H)) = "N"c
            End If
        End Set
    End Property
#End Region ' Pwm59_H

#Region "License Property Section AllowPWMFunctions Endura"
    ''' <summary>
    ''' This property uses slot 88 and is an input of AllowPWMFunctions.
    ''' </summary>
    Public Property AllowPWMFunctions_Endura() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_Endura)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_Endura)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_Endura)) = "N"c
            End If
        End Set
    End Property
#End Region ' Endura

#Region "License Property Section AllowPWMFunctions Endura Pro"
    ''' <summary>
    ''' This property uses slot 82 and is an input of AllowPWMFunctions.
    ''' </summary>
    Public Property AllowPWMFunctions_Endura_Pro() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_Endura_Pro)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_Endura_Pro)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_Endura_Pro)) = "N"c
            End If
        End Set
    End Property
#End Region ' Endura Pro

#Region "License Property Section AllowPWMFunctions MPT_28"
    ''' <summary>
    ''' This property uses slot 107 and is an input of AllowPWMFunctions.
    ''' </summary>
    Public Property AllowPWMFunctions_MPT_28() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_MPT_28)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_MPT_28)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_MPT_28)) = "N"c
            End If
        End Set
    End Property
#End Region

#Region "License Property Section AllowPWMFunctions MPT_29"
    Public Property AllowPWMFunctions_MPT_29() As Boolean
        Get
            ' The literal 113 equals FlagIndex.AllowPWM_MPT_29. It is a fixed slot in _Flags
            ' that does not follow the enum.
            Return Me._Flags(113) = "Y"c
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                ' The setter writes literal slot 113, matching its getter.
                Me._Flags(113) = "Y"c
            Else
                Me._Flags(113) = "N"c
            End If
        End Set
    End Property
#End Region

#Region "License Property Section AllowPWMFunctions SyMAX_i56"
    ''' <summary>
    ''' This property uses slot 102 and is an input of AllowPWMFunctions.
    ''' </summary>
    Public Property AllowPWMFunctions_SyMAX_i56() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_SyMAX_i56)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_SyMAX_i56)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_SyMAX_i56)) = "N"c
            End If
        End Set
    End Property
#End Region '

#Region "License Property Section AllowPWMFunctions DEC_Star_DSI"
    ''' <summary>
    ''' This property uses slot 96 and is an input of AllowPWMFunctions.
    ''' </summary>
    Public Property AllowPWMFunctions_DEC_Star_DSI() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_DEC_Star_DSI)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_DEC_Star_DSI)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_DEC_Star_DSI)) = "N"c
            End If
        End Set
    End Property
#End Region '

#Region "License Property Section AllowPWMFunctions_Ensite"
    ''' <summary>
    ''' This property uses slot 125 and is an input of AllowPWMFunctions.
    ''' </summary>
    Public Property AllowPWMFunctions_Ensite() As Boolean
        Get
            Return Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_Ensite)) = "Y"c
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_Ensite)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_Ensite)) = "N"c
            End If
        End Set
    End Property
#End Region

#Region "License Property Section AllowPWMFunctions EnsiteAir"
    ''' <summary>
    ''' This property uses slot 154 and is an input of AllowPWMFunctions.
    ''' </summary>
    Public Property AllowPWMFunctions_EnsiteAir() As Boolean
        Get
            Return Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_EnsiteAir)) = "Y"c
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_EnsiteAir)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_EnsiteAir)) = "N"c
            End If
        End Set
    End Property
#End Region 'EnsiteAir

#Region "License Property Section AllowPWMFunctions EnsiteAir460"
    ''' <summary>
    ''' This property uses slot 183. It depends on the flag alone.
    ''' </summary>
    Public Property AllowPWMFunctions_EnsiteAir460() As Boolean
        Get
            Return Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_EnsiteAir460)) = "Y"c
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_EnsiteAir460)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_EnsiteAir460)) = "N"c
            End If
        End Set
    End Property
#End Region 'EnsiteAir460

#Region "License Property Section AllowPWMFunctions EnduraPro_II"
    ''' <summary>
    ''' This property uses slot 193. It depends on the flag alone.
    ''' </summary>
    Public Property AllowPWMFunctions_EnduraPro_II() As Boolean
        Get
            Return Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_EnduraPro_II)) = "Y"c
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_EnduraPro_II)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_EnduraPro_II)) = "N"c
            End If
        End Set
    End Property
#End Region

#Region "License Property Section AllowPWMFunctions_EnduraPro_II_460"
    ''' <summary>
    ''' This property uses slot 225. It depends on the flag alone.
    ''' </summary>
    Public Property AllowPWMFunctions_EnduraPro_II_460() As Boolean
        Get
            Return Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_EnduraPro_II_460)) = "Y"c
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_EnduraPro_II_460)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_EnduraPro_II_460)) = "N"c
            End If
        End Set
    End Property
#End Region

#Region "License Property Section AllowPWMFunctions_142R_II"
    Private _AllowPWM_142R_II As Boolean
    ''' <summary>
    ''' This property uses slot 203. The getter reads only the flag.
    ''' </summary>
    Public Property AllowPWMFunctions_142R_II() As Boolean
        Get
            Return Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_142R_II)) = "Y"c
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_142R_II)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_142R_II)) = "N"c
            End If
        End Set
    End Property
#End Region

#Region "License Property Section AllowPWMFunctions EonK_II"
    ''' <summary>
    ''' This property uses slot 213. It depends on the flag alone.
    ''' </summary>
    Public Property AllowPWMFunctions_EonK_II() As Boolean
        Get
            Return Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_EonK_II)) = "Y"c
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_EonK_II)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_EonK_II)) = "N"c
            End If
        End Set
    End Property
#End Region

#Region "License Property Section AllowPWMFunctions 142RR"
    ''' <summary>
    ''' This property uses slot 167. It depends on the flag alone.
    ''' </summary>
    Public Property AllowPWMFunctions_142RR() As Boolean
        Get
            Return Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_142RR)) = "Y"c
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_142RR)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_142RR)) = "N"c
            End If
        End Set
    End Property
#End Region '142RR

#Region "License Property Section AllowPWMFunctions EonC"
    ''' <summary>
    ''' This property uses slot 172. It depends on the flag alone.
    ''' </summary>
    Public Property AllowPWMFunctions_EonC() As Boolean
        Get
            Return Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_EonC)) = "Y"c
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_EonC)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowPWM_EonC)) = "N"c
            End If
        End Set
    End Property
#End Region 'EonC

#Region "License Property Section AllowPWMFunctions"
    ''' <summary>
    ''' Several operands, such as 59DI, CR51 and CR51FP, read only private Boolean fields. They can
    ''' make this True even when every _Flags slot is "N".
    ''' </summary>
    Public ReadOnly Property AllowPWMFunctions() As Boolean
        Get
            ' True if any listed family grants PWM. The MPT_32, 142R, 142R_II, EnsiteAir460,
            ' EnduraPro_II, EnduraPro_II_460, EonK_II, 142RR and EonC PWM properties are not
            ' in the list and never make this True on their own.
            If Me.AllowPWMFunctions_5_0 OrElse Me.AllowPWMFunctions_DEC_Star OrElse Me.AllowPWMFunctions_3_0 OrElse _
                Me.AllowPWMFunctions_MPT_35 OrElse Me.AllowPWMFunctions_59_H OrElse _
                Me.AllowPWMFunctions_59DI OrElse Me.AllowPWMFunctions_CR51 OrElse Me.AllowPWMFunctions_CR51FP OrElse _
                Me.AllowPWMFunctions_CR59_ICE OrElse Me.AllowPWMFunctions_HERO OrElse Me.AllowPWMFunctions_X13 OrElse Me.AllowPWMFunctions_X13 OrElse _
                Me.AllowPWMFunctions_CR142_ICE OrElse Me.AllowPWMFunctions_SAMM OrElse Me.AllowPWMFunctions_42FR OrElse Me.AllowPWMFunctions_Endura OrElse Me.AllowPWMFunctions_Endura_Pro OrElse Me.AllowPWMFunctions_MPT_28 OrElse Me.AllowPWMFunctions_MPT_29 OrElse _
                Me.AllowPWMFunctions_SyMAX_i56 OrElse Me.AllowPWMFunctions_DEC_Star_DSI OrElse Me.AllowPWMFunctions_Ensite OrElse Me.AllowPWMFunctions_EnsiteAir Then
                Return True
            End If
            Return False
        End Get
    End Property
#End Region 'AllowPWMFunctions

#Region "License Property Section AllowPWMConstantSpeedFunctions 3.0"
    Private _AllowPWMConstantSpeed_3_0 As Boolean
    ''' <summary>
    ''' This property uses slot 181, together with the private _AllowPWMConstantSpeed_3_0 field,
    ''' which starts False.
    ''' </summary>
    Public Property AllowPWMConstantSpeedFunctions_3_0() As Boolean
        Get
            ' A True _AllowPWMConstantSpeed_3_0 restored from a file grants regardless of the
            ' flag. The setter changes only the flag.
            If Me._AllowPWMConstantSpeed_3_0 OrElse Me.Flags(Convert.ToInt16(FlagIndex.AllowPWMConstantSpeed_3_0)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowPWMConstantSpeed_3_0)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowPWMConstantSpeed_3_0)) = "N"c
            End If
        End Set
    End Property
#End Region '3.0

#Region "License Property Section AllowPWMConstantSpeedFunctions "
    Public ReadOnly Property AllowPWMConstantSpeedFunctions() As Boolean
        Get
            ' Only the 3.0 family counts toward this result.
            If Me.AllowPWMConstantSpeedFunctions_3_0 Then
                Return True
            End If
            Return False
        End Get
    End Property
#End Region 'AllowPWMConstantSpeedFunctions

#Region "License Property Section AllowDSISpaFunctions WD"
    ''' <summary>
    ''' This property uses slot 42. It is the only input of AllowDSISpaFunctions.
    ''' </summary>
    Public Property AllowDSISpaFunctions_WD() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowDSISpa_WD)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowDSISpa_WD)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowDSISpa_WD)) = "N"c
            End If
        End Set
    End Property
#End Region 'AllowDSISpaFunctions

#Region "License Property Section AllowDSISpaFunctions"
    Public ReadOnly Property AllowDSISpaFunctions() As Boolean
        Get
            ' Only the WD family counts toward this result.
            If Me.AllowDSISpaFunctions_WD Then
                Return True
            End If
            Return False
        End Get
    End Property
#End Region 'AllowDSISpaFunctions

#Region "License Property Section AllowVirtualDevelopmentFunctions 5.0"
    ''' <summary>
    ''' This property uses slot 2. It is the first input AllowVirtualDevelopmentFunctions checks.
    ''' </summary>
    Public Property AllowVirtualDevelopmentFunctions_5_0() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_5_0)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_5_0)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_5_0)) = "N"c
            End If
        End Set
    End Property
#End Region '5.0

#Region "License Property Section AllowVirtualDevelopmentFunctions Dec Star"
    ''' <summary>
    ''' This property uses slot 79 and is an input of the VDB aggregate.
    ''' </summary>
    Public Property AllowVirtualDevelopmentFunctions_DEC_Star() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_DEC_Star)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_DEC_Star)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_DEC_Star)) = "N"c
            End If
        End Set
    End Property
#End Region 'Dec Star

#Region "License Property Section AllowVirtualDevelopmentFunctions MPT_32"
    ''' <summary>
    ''' This property uses slot 148. It depends on the flag alone.
    ''' </summary>
    Public Property AllowVirtualDevelopmentFunctions_MPT_32() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_MPT_32)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_MPT_32)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_MPT_32)) = "N"c
            End If
        End Set
    End Property
#End Region 'MPT_32

#Region "License Property Section AllowVirtualDevelopmentFunctions 3.0"
    ''' <summary>
    ''' This property uses slot 3 and is an input of the VDB aggregate.
    ''' </summary>
    Public Property AllowVirtualDevelopmentFunctions_3_0() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_3_0)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_3_0)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_3_0)) = "N"c
            End If
        End Set
    End Property
#End Region '3.0

#Region "License Property Section AllowVirtualDevelopmentFunctions MPT_35"
    ''' <summary>
    ''' This property uses slot 134. It depends on the flag alone.
    ''' </summary>
    Public Property AllowVirtualDevelopmentFunctions_MPT_35() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_MPT_35)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_MPT_35)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_MPT_35)) = "N"c
            End If
        End Set
    End Property
#End Region '_VDB_MPT_35

#Region "License Property Section AllowVirtualDevelopmentFunctions 59H"
    ''' <summary>
    ''' This property uses slot 28 and is an input of the VDB aggregate.
    ''' </summary>
    Public Property AllowVirtualDevelopmentFunctions_59_H() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_59_H)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_59_H)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_59_H)) = "N"c
            End If
        End Set
    End Property
#End Region '59H

#Region "License Property Section AllowVirtualDevelopmentFunctions CR59_Lorrovex"
    ''' <summary>
    ''' This property uses slot 8 and is an input of the VDB aggregate.
    ''' </summary>
    Public Property AllowVirtualDevelopmentFunctions_CR59_Lorrovex() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_CR59_Lorrovex)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_CR59_Lorrovex)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_CR59_Lorrovex)) = "N"c
            End If
        End Set
    End Property
#End Region 'arctic

#Region "License Property Section AllowVirtualDevelopmentFunctions CR59_ICE"
    ''' <summary>
    ''' This property uses slot 9 and is an input of the VDB aggregate.
    ''' </summary>
    Public Property AllowVirtualDevelopmentFunctions_CR59_ICE() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_CR59_ICE)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_CR59_ICE)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_CR59_ICE)) = "N"c
            End If
        End Set
    End Property
#End Region '

#Region "License Property Section AllowVirtualDevelopmentFunctions X13"
    ''' <summary>
    ''' This property uses slot 11 and is an input of the VDB aggregate.
    ''' </summary>
    Public Property AllowVirtualDevelopmentFunctions_X13() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_X13)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_X13)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_X13)) = "N"c
            End If
        End Set
    End Property
#End Region 'X13

#Region "License Property Section AllowVirtualDevelopmentFunctions 142R"
    ''' <summary>
    ''' This property uses slot 13 and is an input of the VDB aggregate.
    ''' </summary>
    Public Property AllowVirtualDevelopmentFunctions_142R() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_142R)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_142R)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_142R)) = "N"c
            End If
        End Set
    End Property
#End Region ' 142R

#Region "License Property Section AllowVirtualDevelopmentFunctions 142R CR142_ICE"
    ''' <summary>
    ''' This property uses slot 63 and is an input of the VDB aggregate.
    ''' </summary>
    Public Property AllowVirtualDevelopmentFunctions_CR142_ICE() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_CR142_ICE)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_CR142_ICE)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_CR142_ICE)) = "N"c
            End If
        End Set
    End Property
#End Region ' 142R

#Region "License Property Section AllowVirtualDevelopmentFunctions CR142_Lorrovex"
    ''' <summary>
    ''' This property uses slot 17 and is an input of the VDB aggregate.
    ''' </summary>
    Public Property AllowVirtualDevelopmentFunctions_CR142_Lorrovex() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_CR142_Lorrovex)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_CR142_Lorrovex)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_CR142_Lorrovex)) = "N"c
            End If
        End Set
    End Property
#End Region '

#Region "License Property Section AllowVirtualDevelopmentFunctions WD"
    ''' <summary>
    ''' This property uses slot 18 and is an input of the VDB aggregate.
    ''' </summary>
    Public Property AllowVirtualDevelopmentFunctions_WD() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_WD)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_WD)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_WD)) = "N"c
            End If
        End Set
    End Property
#End Region '

#Region "License Property Section AllowVirtualDevelopmentFunctions SAMM"
    ''' <summary>
    ''' This property uses slot 20 and is an input of the VDB aggregate.
    ''' </summary>
    Public Property AllowVirtualDevelopmentFunctions_SAMM() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_SAMM)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_SAMM)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_SAMM)) = "N"c
            End If
        End Set
    End Property
#End Region '

#Region "License Property Section AllowVirtualDevelopmentFunctions"
    ''' <summary>
    ''' Each of the twenty-four operands reads only _Flags, through the enum or literal 114. A
    ''' license whose flags are all "N" therefore reads False here.
    ''' </summary>
    Public ReadOnly Property AllowVirtualDevelopmentFunctions() As Boolean
        Get
            ' True if any listed family grants virtual development. The MPT_32, MPT_35,
            ' EnsiteAir460, EnduraPro_II, EnduraPro_II_460 and EonK_II properties are not in
            ' the list and never make this True on their own.
            If Me.AllowVirtualDevelopmentFunctions_5_0 OrElse Me.AllowVirtualDevelopmentFunctions_DEC_Star OrElse Me.AllowVirtualDevelopmentFunctions_3_0 OrElse _
                Me.AllowVirtualDevelopmentFunctions_CR59_Lorrovex OrElse Me.AllowVirtualDevelopmentFunctions_CR59_ICE OrElse Me.AllowVirtualDevelopmentFunctions_59_H OrElse _
                Me.AllowVirtualDevelopmentFunctions_X13 OrElse Me.AllowVirtualDevelopmentFunctions_142R OrElse Me.AllowVirtualDevelopmentFunctions_142R_II OrElse Me.AllowVirtualDevelopmentFunctions_CR142_ICE OrElse _
                Me.AllowVirtualDevelopmentFunctions_CR142_Lorrovex OrElse Me.AllowVirtualDevelopmentFunctions_WD OrElse Me.AllowVirtualDevelopmentFunctions_SAMM OrElse _
                 Me.AllowVirtualDevelopmentFunctions_42FR OrElse Me.AllowVirtualDevelopmentFunctions_Endura OrElse Me.AllowVirtualDevelopmentFunctions_Endura_Pro OrElse _
                 Me.AllowVirtualDevelopmentFunctions_MPT_28 OrElse Me.AllowVirtualDevelopmentFunctions_MPT_29 OrElse Me.AllowVirtualDevelopmentFunctions_SyMAX_i56 OrElse _
                 Me.AllowVirtualDevelopmentFunctions_DEC_Star_DSI OrElse Me.AllowVirtualDevelopmentFunctions_Ensite OrElse Me.AllowVirtualDevelopmentFunctions_EnsiteAir OrElse Me.AllowVirtualDevelopmentFunctions_142RR OrElse Me.AllowVirtualDevelopmentFunctions_EonC Then
                Return True
            End If
            Return False
        End Get
    End Property
#End Region 'AllowVirtualDevelopmentFunctions

#Region "License Property Section AllowVirtualDevelopmentFunctions 42FR"
    ''' <summary>
    ''' This property uses slot 72 and is an input of the VDB aggregate.
    ''' </summary>
    Public Property AllowVirtualDevelopmentFunctions_42FR() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_42FR)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_42FR)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_42FR)) = "N"c
            End If
        End Set
    End Property
#End Region '42FR

#Region "License Property Section Allow Virtual Development Endura"
    ''' <summary>
    ''' This property uses slot 89 and is an input of the VDB aggregate.
    ''' </summary>
    Public Property AllowVirtualDevelopmentFunctions_Endura() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_Endura)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_Endura)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_Endura)) = "N"c
            End If
        End Set
    End Property
#End Region 'Endura

#Region "License Property Section Allow Virtual Development_Endura_Pro"
    ''' <summary>
    ''' This property uses slot 83 and is an input of the VDB aggregate.
    ''' </summary>
    Public Property AllowVirtualDevelopmentFunctions_Endura_Pro() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_Endura_Pro)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_Endura_Pro)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_Endura_Pro)) = "N"c
            End If
        End Set
    End Property
#End Region 'Endura Pro

#Region "License Property Section Allow Virtual Development_Endura_MPT_28"
    ''' <summary>
    ''' This property uses slot 108 and is an input of the VDB aggregate.
    ''' </summary>
    Public Property AllowVirtualDevelopmentFunctions_MPT_28()  As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_MPT_28)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_MPT_28)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_MPT_28)) = "N"c
            End If
        End Set
    End Property
#End Region 'MPT_28

#Region "License Property Section AllowVirtualDevelopmentFunctions MPT_29"
    Public Property AllowVirtualDevelopmentFunctions_MPT_29() As Boolean
        Get
            ' The literal 114 equals FlagIndex.AllowVDB_MPT_29. It is a fixed slot in _Flags
            ' that does not follow the enum.
            Return Me._Flags(114) = "Y"c
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                ' The setter writes literal slot 114, matching its getter.
                Me._Flags(114) = "Y"c
            Else
                Me._Flags(114) = "N"c
            End If
        End Set
    End Property
#End Region '_VDB_MPT_29

#Region "License Property Section AllowVirtualDevelopmentFunctions DecStar"
    ''' <summary>
    ''' This property uses slot 98 and is an input of the VDB aggregate.
    ''' </summary>
    Public Property AllowVirtualDevelopmentFunctions_DEC_Star_DSI() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_DEC_Star_DSI)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_DEC_Star_DSI)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_DEC_Star_DSI)) = "N"c
            End If
        End Set
    End Property


    ''' <summary>
    ''' This property uses slot 103 and is an input of the VDB aggregate.
    ''' </summary>
    Public Property AllowVirtualDevelopmentFunctions_SyMAX_i56() As Boolean
        Get
            If Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_SyMAX_i56)) = "Y"c Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_SyMAX_i56)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_SyMAX_i56)) = "N"c
            End If
        End Set
    End Property


    ''' <summary>
    ''' This property uses slot 126 and is an input of the VDB aggregate.
    ''' </summary>
    Public Property AllowVirtualDevelopmentFunctions_Ensite() As Boolean
        Get
            Return Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_Ensite)) = "Y"c
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_Ensite)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_Ensite)) = "N"c
            End If
        End Set
    End Property


#End Region

#Region "License Property Section AllowVirtualDevelopmentFunctions EnsiteAir"
    ''' <summary>
    ''' This property uses slot 155 and is an input of the VDB aggregate.
    ''' </summary>
    Public Property AllowVirtualDevelopmentFunctions_EnsiteAir() As Boolean
        Get
            Return Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_EnsiteAir)) = "Y"c
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_EnsiteAir)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_EnsiteAir)) = "N"c
            End If
        End Set
    End Property

    ''' <summary>
    ''' This property uses slot 168 and is an input of the VDB aggregate.
    ''' </summary>
    Public Property AllowVirtualDevelopmentFunctions_142RR() As Boolean
        Get
            Return Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_142RR)) = "Y"c
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_142RR)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_142RR)) = "N"c
            End If
        End Set
    End Property


    ''' <summary>
    ''' This property uses slot 173 and is an input of the VDB aggregate.
    ''' </summary>
    Public Property AllowVirtualDevelopmentFunctions_EonC() As Boolean
        Get
            Return Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_EonC)) = "Y"c
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_EonC)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_EonC)) = "N"c
            End If
        End Set
    End Property


    ''' <summary>
    ''' This option uses position 130 in _Logicals. It reads False on a new instance and returns
    ''' whatever Boolean a loaded file stored there.
    ''' </summary>
    Public Property FiveDiscreteSpeeds_Ensite() As Boolean
        Get
            ' The discrete-speed options are stored in _Logicals at the FlagIndex position,
            ' not in _Flags. A "Y" in _Flags at that position has no effect here. New
            ' instances start False.
            Return Me.Logicals(Convert.ToInt16(FlagIndex.FiveDiscreteSpeeds_Ensite))
        End Get
        Set(ByVal Value As Boolean)
            Me.Logicals(Convert.ToInt16(FlagIndex.FiveDiscreteSpeeds_Ensite)) = Value
        End Set
    End Property


    ''' <summary>
    ''' This option uses position 131 in _Logicals. It is independent of the five-speed option at
    ''' 130, so both can be True at once.
    ''' </summary>
    Public Property NineDiscreteSpeeds_Ensite() As Boolean
        Get
            Return Me.Logicals(Convert.ToInt16(FlagIndex.NineDiscreteSpeeds_Ensite))
        End Get
        Set(ByVal Value As Boolean)
            Me.Logicals(Convert.ToInt16(FlagIndex.NineDiscreteSpeeds_Ensite)) = Value
        End Set
    End Property


    ''' <summary>
    ''' This option uses position 159 in _Logicals.
    ''' </summary>
    Public Property FiveDiscreteSpeeds_EnsiteAir() As Boolean
        Get
            Return Me.Logicals(Convert.ToInt16(FlagIndex.FiveDiscreteSpeeds_EnsiteAir))
        End Get
        Set(ByVal Value As Boolean)
            Me.Logicals(Convert.ToInt16(FlagIndex.FiveDiscreteSpeeds_EnsiteAir)) = Value
        End Set
    End Property

    ''' <summary>
    ''' This option uses position 222 in _Logicals. It is independent of the 230 option at 223.
    ''' </summary>
    Public Property Allow120_EnsiteAir() As Boolean
        Get
            ' Stored in _Logicals at position 222. This property is a plain Boolean with no
            ' "Y"/"N" character.
            Return Me.Logicals(Convert.ToInt16(FlagIndex.Allow120_EnsiteAir))
        End Get
        Set(ByVal Value As Boolean)
            Me.Logicals(Convert.ToInt16(FlagIndex.Allow120_EnsiteAir)) = Value
        End Set
    End Property
    ''' <summary>
    ''' This option uses position 223 in _Logicals.
    ''' </summary>
    Public Property Allow230_EnsiteAir() As Boolean
        Get
            Return Me.Logicals(Convert.ToInt16(FlagIndex.Allow230_EnsiteAir))
        End Get
        Set(ByVal Value As Boolean)
            Me.Logicals(Convert.ToInt16(FlagIndex.Allow230_EnsiteAir)) = Value
        End Set
    End Property

    ''' <summary>
    ''' This option uses position 188 in _Logicals.
    ''' </summary>
    Public Property FiveDiscreteSpeeds_EnsiteAir460() As Boolean
        Get
            Return Me.Logicals(Convert.ToInt16(FlagIndex.FiveDiscreteSpeeds_EnsiteAir460))
        End Get
        Set(ByVal Value As Boolean)
            Me.Logicals(Convert.ToInt16(FlagIndex.FiveDiscreteSpeeds_EnsiteAir460)) = Value
        End Set
    End Property

    ''' <summary>
    ''' This option uses position 198 in _Logicals.
    ''' </summary>
    Public Property FiveDiscreteSpeeds_EnduraPro_II() As Boolean
        Get
            Return Me.Logicals(Convert.ToInt16(FlagIndex.FiveDiscreteSpeeds_EnduraPro_II))
        End Get
        Set(ByVal Value As Boolean)
            Me.Logicals(Convert.ToInt16(FlagIndex.FiveDiscreteSpeeds_EnduraPro_II)) = Value
        End Set
    End Property

    ''' <summary>
    ''' This option uses position 230 in _Logicals.
    ''' </summary>
    Public Property FiveDiscreteSpeeds_EnduraPro_II_460() As Boolean
        Get
            Return Me.Logicals(Convert.ToInt16(FlagIndex.FiveDiscreteSpeeds_EnduraPro_II_460))
        End Get
        Set(ByVal Value As Boolean)
            Me.Logicals(Convert.ToInt16(FlagIndex.FiveDiscreteSpeeds_EnduraPro_II_460)) = Value
        End Set
    End Property


    ''' <summary>
    ''' This option uses position 218 in _Logicals.
    ''' </summary>
    Public Property FiveDiscreteSpeeds_EonK_II() As Boolean
        Get
            Return Me.Logicals(Convert.ToInt16(FlagIndex.FiveDiscreteSpeeds_EonK_II))
        End Get
        Set(ByVal Value As Boolean)
            Me.Logicals(Convert.ToInt16(FlagIndex.FiveDiscreteSpeeds_EonK_II)) = Value
        End Set
    End Property


    ''' <summary>
    ''' This option uses position 208 in _Logicals.
    ''' </summary>
    Public Property FiveDiscreteSpeeds_142R_II() As Boolean
        Get
            Return Me.Logicals(Convert.ToInt16(FlagIndex.FiveDiscreteSpeeds_142R_II))
        End Get
        Set(ByVal Value As Boolean)
            Me.Logicals(Convert.ToInt16(FlagIndex.FiveDiscreteSpeeds_142R_II)) = Value
        End Set
    End Property


    ''' <summary>
    ''' This option uses position 160 in _Logicals.
    ''' </summary>
    Public Property NineDiscreteSpeeds_EnsiteAir() As Boolean
        Get
            Return Me.Logicals(Convert.ToInt16(FlagIndex.NineDiscreteSpeeds_EnsiteAir))
        End Get
        Set(ByVal Value As Boolean)
            Me.Logicals(Convert.ToInt16(FlagIndex.NineDiscreteSpeeds_EnsiteAir)) = Value
        End Set
    End Property

    ''' <summary>
    ''' This option uses position 189 in _Logicals.
    ''' </summary>
    Public Property NineDiscreteSpeeds_EnsiteAir460() As Boolean
        Get
            Return Me.Logicals(Convert.ToInt16(FlagIndex.NineDiscreteSpeeds_EnsiteAir460))
        End Get
        Set(ByVal Value As Boolean)
            Me.Logicals(Convert.ToInt16(FlagIndex.NineDiscreteSpeeds_EnsiteAir460)) = Value
        End Set
    End Property

    ''' <summary>
    ''' This option uses position 199 in _Logicals.
    ''' </summary>
    Public Property NineDiscreteSpeeds_EnduraPro_II() As Boolean
        Get
            Return Me.Logicals(Convert.ToInt16(FlagIndex.NineDiscreteSpeeds_EnduraPro_II))
        End Get
        Set(ByVal Value As Boolean)
            Me.Logicals(Convert.ToInt16(FlagIndex.NineDiscreteSpeeds_EnduraPro_II)) = Value
        End Set
    End Property

    ''' <summary>
    ''' This option uses position 231 in _Logicals.
    ''' </summary>
    Public Property NineDiscreteSpeeds_EnduraPro_II_460() As Boolean
        Get
            Return Me.Logicals(Convert.ToInt16(FlagIndex.NineDiscreteSpeeds_EnduraPro_II_460))
        End Get
        Set(ByVal Value As Boolean)
            Me.Logicals(Convert.ToInt16(FlagIndex.NineDiscreteSpeeds_EnduraPro_II_460)) = Value
        End Set
    End Property

    ''' <summary>
    ''' This option uses position 219 in _Logicals.
    ''' </summary>
    Public Property NineDiscreteSpeeds_EonK_II() As Boolean
        Get
            Return Me.Logicals(Convert.ToInt16(FlagIndex.NineDiscreteSpeeds_EonK_II))
        End Get
        Set(ByVal Value As Boolean)
            Me.Logicals(Convert.ToInt16(FlagIndex.NineDiscreteSpeeds_EonK_II)) = Value
        End Set
    End Property


    ''' <summary>
    ''' This option uses position 209 in _Logicals.
    ''' </summary>
    Public Property NineDiscreteSpeeds_142R_II() As Boolean
        Get
            Return Me.Logicals(Convert.ToInt16(FlagIndex.NineDiscreteSpeeds_142R_II))
        End Get
        Set(ByVal Value As Boolean)
            Me.Logicals(Convert.ToInt16(FlagIndex.NineDiscreteSpeeds_142R_II)) = Value
        End Set
    End Property


    ''' <summary>
    ''' This option uses position 161 in _Logicals.
    ''' </summary>
    Public Property AllowExtendedDelays_EnsiteAir() As Boolean
        Get
            ' The extended off-delay options use _Logicals at their FlagIndex position, as the
            ' discrete-speed options do. New instances start False.
            Return Me.Logicals(Convert.ToInt16(FlagIndex.SupportExtendedOffDelaysEnsiteAir))
        End Get
        Set(ByVal Value As Boolean)
            Me.Logicals(Convert.ToInt16(FlagIndex.SupportExtendedOffDelaysEnsiteAir)) = Value
        End Set
    End Property

    ''' <summary>
    ''' This option uses position 190 in _Logicals.
    ''' </summary>
    Public Property AllowExtendedDelays_EnsiteAir460() As Boolean
        Get
            Return Me.Logicals(Convert.ToInt16(FlagIndex.SupportExtendedOffDelaysEnsiteAir460))
        End Get
        Set(ByVal Value As Boolean)
            Me.Logicals(Convert.ToInt16(FlagIndex.SupportExtendedOffDelaysEnsiteAir460)) = Value
        End Set
    End Property

    ''' <summary>
    ''' This option uses position 200 in _Logicals.
    ''' </summary>
    Public Property AllowExtendedDelays_EnduraPro_II() As Boolean
        Get
            Return Me.Logicals(Convert.ToInt16(FlagIndex.SupportExtendedOffDelaysEnduraPro_II))
        End Get
        Set(ByVal Value As Boolean)
            Me.Logicals(Convert.ToInt16(FlagIndex.SupportExtendedOffDelaysEnduraPro_II)) = Value
        End Set
    End Property

    ''' <summary>
    ''' This option uses position 232 in _Logicals.
    ''' </summary>
    Public Property AllowExtendedDelays_EnduraPro_II_460() As Boolean
        Get
            Return Me.Logicals(Convert.ToInt16(FlagIndex.SupportExtendedOffDelaysEnduraPro_II_460))
        End Get
        Set(ByVal Value As Boolean)
            Me.Logicals(Convert.ToInt16(FlagIndex.SupportExtendedOffDelaysEnduraPro_II_460)) = Value
        End Set
    End Property

    ''' <summary>
    ''' This option uses position 220 in _Logicals.
    ''' </summary>
    Public Property AllowExtendedDelays_EonK_II() As Boolean
        Get
            Return Me.Logicals(Convert.ToInt16(FlagIndex.SupportExtendedOffDelaysEonK_II))
        End Get
        Set(ByVal Value As Boolean)
            Me.Logicals(Convert.ToInt16(FlagIndex.SupportExtendedOffDelaysEonK_II)) = Value
        End Set
    End Property

    ''' <summary>
    ''' This option uses position 210 in _Logicals.
    ''' </summary>
    Public Property AllowExtendedDelays_142R_II() As Boolean
        Get
            Return Me.Logicals(Convert.ToInt16(FlagIndex.SupportExtendedOffDelays142R_II))
        End Get
        Set(ByVal Value As Boolean)
            Me.Logicals(Convert.ToInt16(FlagIndex.SupportExtendedOffDelays142R_II)) = Value
        End Set
    End Property
    ''' <summary>
    ''' This option uses position 164 in _Logicals.
    ''' </summary>
    Public Property AllowOnDelays_EnsiteAir() As Boolean
        Get
            ' The on-delay options use _Logicals at their FlagIndex position and are
            ' independent of the _Flags slot with the same number.
            Return Me.Logicals(Convert.ToInt16(FlagIndex.SupportonDelaysEnsiteAir))
        End Get
        Set(ByVal Value As Boolean)
            Me.Logicals(Convert.ToInt16(FlagIndex.SupportonDelaysEnsiteAir)) = Value
        End Set
    End Property

    ''' <summary>
    ''' This option uses position 191 in _Logicals.
    ''' </summary>
    Public Property AllowOnDelays_EnsiteAir460() As Boolean
        Get
            Return Me.Logicals(Convert.ToInt16(FlagIndex.SupportonDelaysEnsiteAir460))
        End Get
        Set(ByVal Value As Boolean)
            Me.Logicals(Convert.ToInt16(FlagIndex.SupportonDelaysEnsiteAir460)) = Value
        End Set
    End Property

    ''' <summary>
    ''' This option uses position 201 in _Logicals.
    ''' </summary>
    Public Property AllowOnDelays_EnduraPro_II() As Boolean
        Get
            Return Me.Logicals(Convert.ToInt16(FlagIndex.SupportonDelaysEnduraPro_II))
        End Get
        Set(ByVal Value As Boolean)
            Me.Logicals(Convert.ToInt16(FlagIndex.SupportonDelaysEnduraPro_II)) = Value
        End Set
    End Property

    ''' <summary>
    ''' This option uses position 233 in _Logicals.
    ''' </summary>
    Public Property AllowOnDelays_EnduraPro_II_460() As Boolean
        Get
            Return Me.Logicals(Convert.ToInt16(FlagIndex.SupportonDelaysEnduraPro_II_460))
        End Get
        Set(ByVal Value As Boolean)
            Me.Logicals(Convert.ToInt16(FlagIndex.SupportonDelaysEnduraPro_II_460)) = Value
        End Set
    End Property

    ''' <summary>
    ''' This option uses position 221 in _Logicals.
    ''' </summary>
    Public Property AllowOnDelays_EonK_II() As Boolean
        Get
            Return Me.Logicals(Convert.ToInt16(FlagIndex.SupportonDelaysEonK_II))
        End Get
        Set(ByVal Value As Boolean)
            Me.Logicals(Convert.ToInt16(FlagIndex.SupportonDelaysEonK_II)) = Value
        End Set
    End Property

    ''' <summary>
    ''' This option uses position 211 in _Logicals.
    ''' </summary>
    Public Property AllowOnDelays_142R_II() As Boolean
        Get
            Return Me.Logicals(Convert.ToInt16(FlagIndex.SupportonDelays142R_II))
        End Get
        Set(ByVal Value As Boolean)
            Me.Logicals(Convert.ToInt16(FlagIndex.SupportonDelays142R_II)) = Value
        End Set
    End Property


    ''' <summary>
    ''' This property uses slot 184. It depends on the flag alone.
    ''' </summary>
    Public Property AllowVirtualDevelopmentFunctions_EnsiteAir460() As Boolean
        Get
            Return Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_EnsiteAir460)) = "Y"c
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_EnsiteAir460)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_EnsiteAir460)) = "N"c
            End If
        End Set
    End Property
    
    ''' <summary>
    ''' This property uses slot 194. It depends on the flag alone.
    ''' </summary>
    Public Property AllowVirtualDevelopmentFunctions_EnduraPro_II() As Boolean
        Get
            Return Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_EnduraPro_II)) = "Y"c
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_EnduraPro_II)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_EnduraPro_II)) = "N"c
            End If
        End Set
    End Property

    ''' <summary>
    ''' This property uses slot 226. It depends on the flag alone.
    ''' </summary>
    Public Property AllowVirtualDevelopmentFunctions_EnduraPro_II_460() As Boolean
        Get
            Return Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_EnduraPro_II_460)) = "Y"c
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_EnduraPro_II_460)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_EnduraPro_II_460)) = "N"c
            End If
        End Set
    End Property

    ''' <summary>
    ''' This property uses slot 204 and is an input of the VDB aggregate.
    ''' </summary>
    Public Property AllowVirtualDevelopmentFunctions_142R_II() As Boolean
        Get
            Return Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_142R_II)) = "Y"c
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_142R_II)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_142R_II)) = "N"c
            End If
        End Set
    End Property

    ''' <summary>
    ''' This property uses slot 214. It depends on the flag alone.
    ''' </summary>
    Public Property AllowVirtualDevelopmentFunctions_EonK_II() As Boolean
        Get
            Return Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_EonK_II)) = "Y"c
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_EonK_II)) = "Y"c
            Else
                Me.Flags(Convert.ToInt16(FlagIndex.AllowVDB_EonK_II)) = "N"c
            End If
        End Set
    End Property

#End Region 'AllowVirtualDevelopmentFunctions

    ''' <summary>
    ''' Only lets the license type itself be created while reading a license file.
    ''' </summary>
    Private NotInheritable Class LicenseBinder
        Inherits SerializationBinder

        Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
            ' assemblyName is ignored, so a License written by another build or assembly
            ' version still binds to the current type. The full type name must match exactly,
            ' so renaming the class or its namespace makes every existing file fail to load.
            If typeName = GetType(License).FullName Then
                ' Returning the current License type makes BinaryFormatter rebuild the object into
                ' this class's present field layout.
                Return GetType(License)
            End If
            ' The SerializationException propagates out of Deserialize into LoadFromFile's Catch.
            ' That Catch shows the message, including this type name, and then returns a not-found
            ' license.
            Throw New SerializationException("Unexpected type in license file: " & typeName)
        End Function
    End Class

End Class
