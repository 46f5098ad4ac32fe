' What the tests that begin behind the licence check share: an ECMApplication made without its
' constructor (whose licence search would prompt) and given what a passed check leaves it, a blank
' licence included (no licence file is made), reflection on the program's own members, and a UI
' thread for the program's forms.

Imports System.Reflection
Imports System.Resources
Imports System.Runtime.Serialization
Imports ECM_ComPort_IO_Lib
Imports ECM_Toolbox_Application

Friend Module BehindTheLicenceCheck

    Friend Const ANY As BindingFlags = BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic

    ''' <summary>ECMApplication after a passed check: its strings, its features and a port (the one given).</summary>
    Friend Function AppBehindLicenceCheck(Optional ByVal port As CommManager = Nothing) As ECMApplication
        Dim app As ECMApplication = CType(FormatterServices.GetUninitializedObject(GetType(ECMApplication)), ECMApplication)
        SetMember(app, "resManager", New ResourceManager("ECM_Toolbox_Application.strRosettaStone", GetType(ECMApplication).Assembly))
        SetMember(app, "m_features", New Features(New InstallData()))
        SetMember(app, "m_ComPort", If(port, New CommManager()))
        Return app
    End Function

    Friend Function Member(Of T)(ByVal obj As Object, ByVal name As String) As T
        Dim type As Type = obj.GetType()
        Do
            Dim f As FieldInfo = type.GetField(name, ANY)
            If f IsNot Nothing Then Return CType(f.GetValue(obj), T)
            Dim p As PropertyInfo = type.GetProperty(name, ANY)
            If p IsNot Nothing Then Return CType(p.GetValue(obj, Nothing), T)
            type = type.BaseType
        Loop
    End Function

    Friend Sub SetMember(ByVal obj As Object, ByVal name As String, ByVal value As Object)
        Dim p As PropertyInfo = obj.GetType().GetProperty(name, ANY)
        If p IsNot Nothing AndAlso p.CanWrite Then
            p.SetValue(obj, value, Nothing)
        Else
            obj.GetType().GetField(name, ANY).SetValue(obj, value)
        End If
    End Sub

    ''' <summary>Runs the job on an STA thread of its own, as the program's UI thread, and throws what it threw.</summary>
    Friend Sub OnStaThread(ByVal job As Action)
        Dim failure As Runtime.ExceptionServices.ExceptionDispatchInfo = Nothing
        Dim ui As New Threading.Thread(Sub()
                                           Try
                                               job()
                                           Catch ex As Exception
                                               failure = Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(ex)
                                           End Try
                                       End Sub)
        ui.SetApartmentState(Threading.ApartmentState.STA)
        ui.Start()
        ui.Join()
        If failure IsNot Nothing Then failure.Throw()
    End Sub

    Friend Function CallMember(ByVal obj As Object, ByVal name As String, ParamArray args() As Object) As Object
        Return obj.GetType().GetMethod(name, ANY).Invoke(obj, args)
    End Function

End Module
