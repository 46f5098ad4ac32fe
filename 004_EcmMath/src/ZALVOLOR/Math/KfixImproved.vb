Option Explicit On

Imports System.Text

Namespace ZALVOLOR.Math
    ''' <summary>
    ''' This class is a rewrite of the KfixCurveFit.class from the original ECMWorkBench code.  It moves the previously
    ''' statically stored K Value limit constants into dynamic properties.  It moves some methods into their own classes or into
    ''' the LinearRegression1 class.
    ''' </summary>
    Partial Public Class KfixImproved

        '''''''''''''''''''''''''''''''''''''''''''''''''''''''
        '''''''''' The Big 4 Constants Definition ''''''''''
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

        Private Const CLIPCONSTANTS As Boolean = True
        Private Const CLAMPCONSTANTS As Boolean = True
        Private Const UIFORMATCONSTANTS As Boolean = False

        Public BestFitType As FitTypeOptions = FitTypeOptions.LeastErrorR2Residual

        ''' <summary>
        ''' K(2) is coded in 255 steps, so one step is 1/255, about 0.0039.
        ''' </summary>
        Private Const A2STEPRESOLUTION As Integer = 255
        Private Const LOGRESULTS As Boolean = False

#Region "Logging Properties"

        Private sbSummary As StringBuilder
        Private sbDetail As StringBuilder

        Public summaryFileName As String = "C:\KFI_summary.csv"
        Public detailFileName As String = "C:\KFI_detail.csv"

        Public Event Progress(ByVal sender As KfixImproved, ByVal completeUnits As Integer, ByVal totalUnits As Integer, ByVal progressUnit As String)

#End Region


#Region "Variable Types"

        ''' <summary>
        ''' KfixTest.SetConstants sets Old and NewK from the same constants. Index 0 of
        ''' CoefficientLimits and Abtemp is unused.
        ''' </summary>
        Structure Kvars
            '******************************************************
            '* Kfix Variables
            '*    Fmode  - 1=Torque, 2=Airflow, 3=Quadratic, 4=Exp
            '*    DataSet- Date of Kfix points starting January 1977
            '*      Y4 Y3 Y2 Y1 D2 D1 M4 M3 M2 M1 (Quaterly year alias)
            '*             Ie: Last day of 1985 is 3A5 so 1/1/77=1
            '*    NumPts - Number of test points
            '*    Fit    - Extrapolation multiple (default=1.00)
            '*    RpmPt  - Array of rpm points
            '*    TrqPt  - Array of Torque points
            '*    ActCFM - Array of airflow points (1 to 5 if quadratic)
            '*    ColPt  - Array of color points (stable, unstable...)
            '*    ErrMsg - Error message for reporting regression problems
            '*    MinK   - Minimum criteria for NewK values (in vsubs)
            '*    MaxK   - Maximum criteria for NewK values (in vsubs)
            '*

            Dim Old As Double
            Dim NewK As Double
            Dim Def As Double       'Default value
            Dim Min As Double       'Min Criteria
            Dim Max As Double       'Max Criteria
        End Structure

        Public Enum FitTypeOptions
            LeastErrorPercentage = 0
            LeastErrorR2Residual = 1
        End Enum
#End Region

        Public Det As Double
        Public Determinant11 As Double
        Public RegressErr As String
        Public ClipErr As String

        'only used in UI to get user to enter A4 within limits specified by client.
        Public A4Limit As Boolean = False

        'Hard limits
        Public NumPts As Integer
        Public MaxCFM As Integer
        Public RPM As Double
        Public Q As Double
        Public Fit As Double
        Public CoefficientLimits(4) As Kvars

        ''' <summary>
        ''' Arrays declared with upper bound MaxPts have MaxPts + 1 slots, and points use indices 1
        ''' to MaxPts.
        ''' </summary>
        Public Const MaxPts As Integer = 120
        Public PredQ(MaxPts) As Double
        Public PredErrs(MaxPts) As Double
        Public RpmPt(MaxPts) As Double
        Public TrqPt(MaxPts) As Double
        Public ActCFM(MaxPts) As Double
        Public ColrPt(MaxPts) As Integer
        Public WeightPts(MaxPts) As Double

        Public ErrArry(255) As Double

        Public Pcfm() As Double
        Public Torque() As Double
        Public LPcfm() As Double
        Public Lrpm() As Double

        Public Abtemp(4) As Kvars
        Public MaxAf As Integer
        Public UsingTQ As Integer
        Public ErrMsg As String
        Public Clip As String
        Public OldK(4) As Double
        Public NewK(4) As Double

        Public QIN As Integer
        Public N As Integer
        Public Ne As Integer
        Public NumEvalPts As Integer
        Public SquaredRpm As Double
        Public MeasuredTorque As Double
        Public G As Double
        Public ERPeak As Double
        Public BestFitR2 As Double
        Public ERResidual As Double
        Public ERSum As Double
        Public Errs As Double
        Public Zrms As Double
        Public Rrms As Double
        Public NewK2B As Double
        Public NewK2M As Double
        Public EstimatedTorque As Double
        Public SecondKIndex As Integer
        Public Ndim As Integer
        Public PointIndex As Integer
        Public j As Integer
        Public K As Integer
        Public Ier As Integer
        Public Cfm As Integer
        Public Mif As String
        Public Mim As String
        Public Delta As Double

        Public A(,) As Double
        Public B(,) As Double
        Public F(,) As Double
        Public C(,) As Double
        Public D(,) As Double
        Public E() As Double
        Public Ainv(,) As Double
        Public Ap(,) As Double
        Public NewTorque() As Double
        Public PointLinearError() As Double
        Public PointR2Error() As Double


        Public Sub New()
            'Set Kfix testing related constants
            ClearArrays()
            InitConst()
        End Sub

#Region "Rewrite"
        ''' <summary>
        ''' Index 0 is never a point. Weights start at 1 so each point counts fully.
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
            'K(1) - Minimum value 1.0, Max value 2.0   
            CoefficientLimits(1).Min = 1.0
            CoefficientLimits(1).Max = 2.0

            'K(2) - Minimum value 0.0, Max value 1.0 
            CoefficientLimits(2).Min = 0.0
            CoefficientLimits(2).Max = 1.0

            'K(3) - Minimum value 2.34E-10, Max value 1.0E-3 
            CoefficientLimits(3).Min = 2.34E-10 'Minimum value
            CoefficientLimits(3).Max = 0.001 'Max Value

            'K(4) - Minimum value 0.01, Max value 1.082 or 2.0
            CoefficientLimits(4).Min = 0.01
            ' InitConst runs from the constructor after the field initializer has set A4Limit to
            ' False, so Max is 2.0 at construction. Changing A4Limit later leaves it as is.
            If A4Limit Then
                CoefficientLimits(4).Max = 1.082
            Else
                CoefficientLimits(4).Max = 2.0
            End If

            'Default K values
            CoefficientLimits(1).Def = 0.0
            CoefficientLimits(2).Def = 0.0
            CoefficientLimits(3).Def = 0.0
            CoefficientLimits(4).Def = 0.0
        End Sub


        ''' <summary>
        ''' Round to nearest byte
        ''' </summary>
        Public Function ByteRound(ByVal number As Integer, ByVal byteMask As Integer) As Integer
            Dim gran As Integer = 16
            Do While gran < byteMask
                gran = gran * 16
            Loop

            Dim remain As Integer = gran - byteMask
            Return (CInt(number + remain / 2) And byteMask)
        End Function


#End Region


#Region "Old Stuff"


        ''' <summary>
        ''' Passes this instance's coefficient limits, point arrays and Fit to the full RegressKs
        ''' overload.
        ''' </summary>
        Public Sub RegressKs(Optional ByVal calculateTorqueOnly As Boolean = False)
            RegressKs(CoefficientLimits, RpmPt, TrqPt, ActCFM, ColrPt, Fit, calculateTorqueOnly)
        End Sub

        ''' <summary>
        ''' Ndim is fixed at 2, so Ap and B need bounds of at least (2,2) and C and D at least
        ''' (2,1), all indexed from 1.
        ''' </summary>
        Private Sub Regress2()
            Ndim = 2
            Inverse(Ndim, Ap, B, Ier)
            If Ier = 1 Then
                ErrMsg = "Singular Matrix or Factorization not possible"
            Else
                Matxmat(B, C, D, Ndim, Ndim, 1)
            End If
            ' On failure both scores are set 100 above ERPeak and D keeps its previous contents.
            If Ier = 1 Then
                ERSum = ERPeak + 100
                ERResidual = ERPeak + 100
            End If
        End Sub


        ''' <summary>
        ''' Same 1-based product as in Kfix: row and column 0 are ignored and C must already be
        ''' allocated. Example: [[1,2],[3,4]] times [5,6] gives [17,39].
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
