Option Explicit On

Imports System.Text

Namespace ZALVOLOR.Math

    ''' <summary>
    ''' This class is a rewrite of the Kfix VB6 code.
    ''' This rewrite is an attempt to clarify the Kfix regression algorithm and to document it properly.
    ''' </summary>
    Partial Public Class Kfix

        '''''''''''''''''''''''''''''''''''''''''''''''''''''''
        '''''''''''' The Big 4 Constants Definition ''''''''''
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''
        '****************************************************
        '* 
        '* Typical Kfix input value ranges:
        '* K(1)   1+((0-255))/255     ...or 1-2
        '* K(2)   (0-255))/255        ...or 0-1
        '* K(3)   1/(2^(((0-65519)/4095)/2))
        '*       65519->4096 vs 65279->5120 ...or 2.340000E-10 to 1.0E-3
        '* K(4)   (0-255)/255*2        ...or 0-2
        '*         Note: Asym Must be 1.027394 or less (per motor department)
        '*               or Tach/Tachmax must be 138 or less
        '*
        '****************************************************

        Private Const LOGRESULTS As Boolean = False

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        '''''''''' Logging Parameters '''''''''''''''''''''''''
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Private sbSummary As StringBuilder
        Private sbDetail As StringBuilder

        Public summaryFileName As String = "C:\KFix Summary.csv"
        Public detailFileName As String = "C:\KFix Detail.csv"

        Public Event Progress(ByVal sender As Kfix, ByVal completeUnits As Integer, ByVal totalUnits As Integer, ByVal progressUnit As String)

        Structure Kvars
            Dim Old As Single
            Dim NewK As Single
            Dim Def As Single
            Dim Min As Single
            Dim Max As Single
        End Structure

        Public Structure Mflags
            Dim InData As Char
            Dim Present As Char
        End Structure


        Public Det As Double
        Public Determinant11 As Double
        Public RegressErr As String
        Public ClipErr As String

        'Hard limits
        Public A4Limit As Boolean
        Public DataFile As String
        Public Fheader As String
        Public FilesPath As String
        Public LastFiles As String
        Public NumPts As Integer
        Public MaxCFM As Integer
        Public Item As Integer
        Public VspdMIN As Integer
        Public VspdMAX As Integer
        Public FileLoaded As Boolean
        Public FileEdited As Boolean
        Public Pivot As Integer
        Public Qpiv As Single
        Public Torqpiv As Single
        Public RpmPiv As Single
        Public RPM As Single
        Public Q As Single
        Public Fit As Single
        Public Tmode As String
        Public Cmode As String
        Public HelpFile As String
        Public Xsiz As Integer
        Public Ysiz As Integer
        Public ScrBuf As Integer()
        Public CoefficientLimits(4) As Kvars
        Public Const MaxPts As Integer = 120
        Public PredQ(MaxPts) As Single
        Public PredErrs(MaxPts) As Single
        Public RpmPt(MaxPts) As Single
        Public TrqPt(MaxPts) As Single
        Public ActCFM(MaxPts) As Single
        Public ColrPt(MaxPts) As Integer
        Public WeightPts(MaxPts) As Double
        Public NewDataSheet As Boolean
        Public FirstTime As Boolean
        Public Fmode As Mflags
        Public gfBright As Boolean
        Public ShowErsum As Integer
        Public ErrArry(255) As Double

        Public Pcfm() As Single
        Public Torque() As Long
        Public LPcfm() As Double
        Public Lrpm() As Double

        Public Abtemp(4) As Kvars
        Public MaxAf As Integer
        Public UsingTQ As Integer
        Public ErrMsg As String
        Public Clip As String
        Public OldK(4) As Single
        Public NewK(4) As Single

        Public QIN As Integer
        Public N As Integer
        Public Ne As Integer
        Public NumEvalPts As Integer
        Public SquaredRpm As Double
        Public MeasuredTorque As Double
        Public Qpct As Single
        Public G As Double
        Public ERPeak As Single
        Public BestFitR2 As Single
        Public ERSum As Single
        Public Errs As Single
        Public Zrms As Single
        Public Rrms As Single
        Public NewK2B As Single
        Public NewK2M As Single
        Public EstimatedTorque As Single
        Public SecondKIndex As Integer
        Public Ndim As Integer
        Public PointIndex As Integer
        Public j As Integer
        Public K As Integer
        Public Ier As Integer
        Public Cfm As Integer
        Public Mif As String
        Public Mim As String
        Public Delta As Single

        Public NewTorque() As Double
        Public PointLinearError() As Double
        Public PointR2Error() As Double

        Public A(,) As Double
        Public B(,) As Double
        Public F(,) As Double
        Public C(,) As Double
        Public D(,) As Double
        Public E() As Double
        Public Ainv(,) As Double
        Public Ap(,) As Double


        Public Sub New()
            'Set Kfix testing related constants
            ClearArrays()
            InitConst()
        End Sub

#Region "Rewrite"
        ''' <summary>
        ''' Points occupy indices 1 to NumPts. Weights start at 1 so each point counts fully in the
        ''' error sum.
        ''' </summary>
        Private Sub ClearArrays()
            For index As Integer = 0 To MaxPts
                RpmPt(index) = 0.0
                ActCFM(index) = 0.0
                TrqPt(index) = 0.0
                ColrPt(index) = 0
                WeightPts(index) = 1
            Next
        End Sub
        Private Sub InitConst()
            'Kvar Limits
            'K(1)   
            CoefficientLimits(1).Min = 1.0 'Minimum value
            CoefficientLimits(2).Min = 0.0 'Minimum value
            CoefficientLimits(3).Min = 2.34E-10 'Minimum value
            CoefficientLimits(4).Min = 0.01 'Minimum value
            CoefficientLimits(1).Max = 2.0 'Max value
            CoefficientLimits(2).Max = 1.0 'Max Value
            CoefficientLimits(3).Max = 0.001 'Max Value
            ' InitConst runs in the constructor, before any caller can set A4Limit, so Max is 2.0
            ' at construction. Setting A4Limit later does not change it.
            If A4Limit Then
                CoefficientLimits(4).Max = 1.082
            Else
                CoefficientLimits(4).Max = 2.0 'Max value
            End If

            'Default K values
            CoefficientLimits(1).Def = 0.0
            CoefficientLimits(2).Def = 0.0
            CoefficientLimits(3).Def = 0.0
            CoefficientLimits(4).Def = 0.0
        End Sub



        ''' <summary>
        ''' Encodes each coefficient to the byte or word form the controller memory stores, clamps
        ''' the codes, then decodes them so Ka holds only storable values. Ka is an array, so these
        ''' changes reach the caller even though it is passed ByVal.
        ''' </summary>
        Private Sub ClipKs(ByVal Ka() As Single, ByRef Clip As String)
            Dim Ka1new As Integer
            Dim Ka2new As Integer
            Dim Ka3new As Long
            Dim Ka4new As Integer
            Dim I As Integer

            'Clip values to absolute max/min
            Clip = ""
            For I = 1 To 4
                If Ka(I) > CoefficientLimits(I).Max Then
                    Ka(I) = CoefficientLimits(I).Max
                    Clip = Clip & LTrim(Str(I))
                End If
                If Ka(I) < CoefficientLimits(I).Min Then
                    Ka(I) = CoefficientLimits(I).Min
                    Clip = Clip & LTrim(Str(I))
                End If
            Next I

            'Clip values to eprom max/min    ''''Next try min of 1
            Ka1new = Int((Ka(1) - 1) * 255 + 0.5)
            Ka2new = Int(Ka(2) * 255 + 0.5)
            ' Larger K(3) gives a smaller code: code = log2(1/K3)/2*4096, rounded, then And 65520
            ' clears the low four bits. Example: K3 = 0.001 gives 20410.4, which rounds to 20410
            ' and masks to 20400.
            Ka3new = Int(System.Math.Log(1 / Ka(3)) / System.Math.Log(2) / 2 * 4096 + 0.5) And 65520
            ' K(4) is coded in half steps. Example: 0.87*255/2 + 0.5 = 111.4, so code 111. It
            ' decodes to 111*2/255 = 0.8706 and is truncated to 0.870.
            Ka4new = Int(Ka(4) * 255 / 2 + 0.5)

            ' A4Limit is read here at call time. CoefficientLimits(4).Max is fixed when InitConst
            ' runs.
            Dim A4_LimitAsInt As Integer = If(A4Limit, 138, 255)

            If Ka1new > 255 Then
                Ka1new = 255
                Clip = Clip & "1"
            End If
            If Ka1new < 0 Then
                Ka1new = 0
                Clip = Clip & "1"
            End If

            If Ka2new > 255 Then
                Ka2new = 255
                Clip = Clip & "2"
            End If
            If Ka2new < 0 Then
                Ka2new = 0
                Clip = Clip & "2"
            End If

            ' Code 20409 decodes to about 1.0E-3, the largest K(3). Code 65521 below decodes to
            ' about 2.34E-10, the smallest.
            If Ka3new < 20409 Then
                Ka3new = 20409 'Ka3Min=2.34E-10 / Ka3MinOut=1.000114
                Clip = Clip & "3"
            End If

            If Ka3new > 65521 Then
                Ka3new = 65521
                Clip = Clip & "3"
            End If

            'Temporary limiting of kab4 to 138(or 1.08) for tach fix note, have since been told can put up to 255 back in my opinion this allows for possibility of 510(or 2.0)
            If Ka4new > A4_LimitAsInt Then
                Ka4new = 138
                Clip = Clip & "4"
            End If

            'Note min of 1% i.e. 33, becomes .125803 vs max of 198 gets 1.552764
            If Ka4new < 0 Then 'was 33 now 0 temp to imply range
                Ka4new = 0 'was 33 now 0 temp to imply range
                Clip = Clip & "4"
            End If

            'Converge Ak values
            Ka(1) = Ka1new / 255.0F + 1
            Ka(2) = Ka2new / 255.0F  'A 1% change in k2 now corresponds to a change in the rotational offset fit.
            Ka(3) = 1 / System.Math.Exp(Ka3new / 4096 * 2 * System.Math.Log(2))
            Ka(4) = Ka4new * 2 / 255

            'Limit resolution to that of the eprom
            'could account for the use of 4 bytes rather than 3 for Ka1. (Rounding Errors)
            Ka(1) = Int(Ka(1) * 1000) / 1000
            Ka(2) = Int(Ka(2) * 1000) / 1000


            'Since digits interfere with numbers very close to zero, need to force format K3 into 3 significant digits.
            Dim i2 As Integer
            ' Scales K(3) by powers of ten until it reaches 1, keeps three decimals, then scales
            ' back. Example: 3.5347E-7 gives i2 = 7 and a result of 3.534E-7. Ka(3) is always
            ' positive after decoding, so the loop ends; at 2.34E-10 it stops at i2 = 10.
            Dim Ka3Temp As Double = 0
            i2 = -1
            Do While Ka3Temp < 1
                i2 = i2 + 1
                Ka3Temp = Ka(3) * (10 ^ i2)
            Loop
            Ka3Temp = Int(Ka3Temp * 1000) / 1000
            Ka(3) = Ka3Temp * (10 ^ -i2)

            'Limit resolution to that of the eprom
            'could account for the use of 4 bytes rather than 3 for Ka1. (Rounding Errors)
            Ka(4) = Int(Ka(4) * 1000) / 1000
        End Sub


        ''' <summary>
        ''' Model torque for one point: K2*(22*RPM) + K3*(22*RPM)^K4*(655.35*Q)^K1, using the NewK
        ''' fields. The result is capped at 65535, the top of the unsigned 16-bit range. At must
        ''' have indices 1 to 4.
        ''' </summary>
        Public Function QfnNew(ByVal RPM As Single, ByVal Q As Single, ByVal At() As Kvars) As Single
            Dim qfnTemp As Single

            qfnTemp = _
                At(2).NewK * RPM * 22 _
            + At(3).NewK * ((RPM * 22) ^ At(4).NewK) * ((Q * 655.35) ^ At(1).NewK)

            If qfnTemp > 65535 Then qfnTemp = 65535

            QfnNew = qfnTemp
        End Function


        ''' <summary>
        ''' Same model as QfnNew but evaluated with the Old fields, so the old and new coefficient
        ''' sets can be compared point by point.
        ''' </summary>
        Private Function QfnOld(ByVal RPM As Single, ByVal Q As Single, ByVal At() As Kvars) As Single
            Dim qfnTemp As Single
            qfnTemp = At(2).Old * RPM * 22 _
                 + At(3).Old * ((RPM * 22) ^ At(4).Old) * ((Q * 655.35F) ^ At(1).Old)
            If qfnTemp > 65535 Then
                qfnTemp = 65535
            End If
            QfnOld = qfnTemp
        End Function

#End Region

#Region "Old Stuff to delete"


        ''' <summary>
        ''' Passes this instance's coefficient limits, point arrays and Fit to the full RegressKs
        ''' overload.
        ''' </summary>
        Public Sub RegressKs(Optional ByVal calculateTorqueOnly As Boolean = False)
            RegressKs(CoefficientLimits, RpmPt, TrqPt, ActCFM, ColrPt, Fit, calculateTorqueOnly)
        End Sub

        ''' <summary>
        ''' Scores the Abtemp coefficients against points whose ColrPt is nonzero. It reads Torque
        ''' and Pcfm, not TrqPt and ActCFM. Torque, Pcfm, NewTorque, PointLinearError and
        ''' PointR2Error must all reach index NumPts. Index 0 is never read.
        ''' </summary>
        Private Sub DetermineErrorInFit()
            NumEvalPts = 0
            ERSum = 0
            For PointIndex = 1 To NumPts
                'Added equal zero check because Kfix was curve fitting off of points at wrong airflow
                If ColrPt(PointIndex) <> 0 Then
                    NumEvalPts += 1
                    MeasuredTorque = Torque(PointIndex)
                    RPM = RpmPt(PointIndex)
                    Q = Pcfm(PointIndex)
                    EstimatedTorque = QfnNew(RPM, Q, Abtemp)
                    ' Weighted percent error. Example: an estimate of 2200 against a measured 2000
                    ' with weight 1 gives 10.
                    Errs = 100 * (EstimatedTorque / MeasuredTorque - 1) * WeightPts(PointIndex)
                    ERSum = System.Math.Abs(Errs) + ERSum
                    NewTorque(PointIndex) = EstimatedTorque
                    PointLinearError(PointIndex) = System.Math.Abs(Errs)
                    'setting R2 error to 0
                    PointR2Error(PointIndex) = 0
                End If
            Next
            ' Mean absolute error over the evaluated points. With no evaluated points this is 0/0,
            ' which gives NaN, and the cap below leaves NaN unchanged.
            ERSum = ERSum / (NumEvalPts)
            ' A measured torque of zero makes Errs infinite; this cap turns such a mean into
            ' 99999.
            If System.Math.Abs(ERSum) > 99999 Then
                ERSum = 99999 * System.Math.Sign(ERSum)
            End If
        End Sub



        ''' <summary>
        ''' The caller must set Ndim; it sizes both the inverse and the product.
        ''' </summary>
        Private Sub Regress2()
            Inverse(Ndim, Ap, B, Ier)
            If Ier = 1 Then
                ErrMsg = "Singular Matrix or Factorization not possible"
            Else
                ' D = B times C, with B taken as Ndim by Ndim and C as Ndim by 1.
                Matxmat(B, C, D, Ndim, Ndim, 1)
            End If
            ' On failure D keeps its previous contents and ERSum is set 100 above ERPeak.
            If Ier = 1 Then
                ERSum = ERPeak + 100
            End If
        End Sub


        ''' <summary>
        ''' Indices run from 1, so row and column 0 are ignored and every array needs upper bounds
        ''' of at least L, M and N. C must already be allocated; the writes reach the caller through
        ''' the array reference. Example: [[1,2],[3,4]] times [5,6] gives [17,39].
        ''' </summary>
        Private Shared Sub Matxmat(ByVal A(,) As Double, ByVal B(,) As Double, ByVal C(,) As Double, ByVal L As Integer, ByVal M As Integer, ByVal N As Integer)
            'C             COMPUTES THE MATRIX PRODUCT OF TWO MATRICES.
            '
            'C             A(L,M)  - ARRAY CONTAINING L BY M MATRIX.              *IN*
            'C             B(M,N)  - ARRAY CONTAINING M BY N MATRIX.              *IN*
            'C             C(L,N)  - ARRAY CONTAINING L BY N PRODUCT MATRIX.     *OUT*
            '
            'C             L  - ACTUAL ROW DIMENSION OF L BY N PRODUCT MATRIX     *IN*
            'C             M  - NUMBER OF COLUMNS OF A, ROWS OF B                 *IN*
            'C             N  - NUMBER OF COLUMNS OF B, C                         *IN*
            Dim J As Integer
            Dim K As Integer
            Dim I As Integer
            Dim SUM As Double
            '
            For I = 1 To L
                For J = 1 To N
                    SUM = 0.0
                    For K = 1 To M
                        SUM = SUM + A(I, K) * B(K, J)
                    Next K
                    C(I, J) = SUM
                Next J
            Next I
        End Sub

#End Region

    End Class
End Namespace
