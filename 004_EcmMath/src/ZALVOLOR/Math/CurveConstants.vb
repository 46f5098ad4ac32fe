Namespace ZALVOLOR.Math
    ''' <summary>
    ''' The four blower constants of an airflow curve, torque = A2*N + A3*N^A4*Q^A1 (see
    ''' AirflowHelper), with the error of the fit that produced them.
    ''' </summary>
    <Serializable()>
    Public Class CurveConstants
        Public A1 As Double
        Public A2 As Double
        Public A3 As Double
        Public A4 As Double
        Public ErrorValue As Double
        ''' <summary>
        ''' True for the working set a regression clones from its input and solves into.
        ''' </summary>
        Public WorkingSet As Boolean
        ''' <summary>
        ''' True while the values may still be adjusted (limits, re-solves) by the regression.
        ''' </summary>
        Public Adjustable As Boolean

        Public Sub New(ByVal A1 As Double, ByVal A2 As Double, ByVal A3 As Double, ByVal A4 As Double, _
                       ByVal errorValue As Double, ByVal workingSet As Boolean, ByVal adjustable As Boolean)
            Me.A1 = A1
            Me.A2 = A2
            Me.A3 = A3
            Me.A4 = A4
            Me.ErrorValue = errorValue
            Me.WorkingSet = workingSet
            Me.Adjustable = adjustable
        End Sub

        Public Function Copy(ByVal workingSet As Boolean, ByVal adjustable As Boolean) As CurveConstants
            Return New CurveConstants(A1, A2, A3, A4, ErrorValue, workingSet, adjustable)
        End Function
    End Class
End Namespace
