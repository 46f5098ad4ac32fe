' What the tests that begin behind the licence check share: an ECMApplication made without its
' constructor (whose licence search would prompt) and given what a passed check leaves it, a blank
' licence included (no licence file is made), and reflection on the program's own members.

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

    Friend Function CallMember(ByVal obj As Object, ByVal name As String, ParamArray args() As Object) As Object
        Return obj.GetType().GetMethod(name, ANY).Invoke(obj, args)
    End Function

End Module
