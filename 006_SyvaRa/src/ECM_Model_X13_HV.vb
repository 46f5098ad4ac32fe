''' <summary>
''' Adapts the X13 motor model to report the X13HV product type and to use an X13 HV user memory,
''' either built from a map path or passed in.
''' </summary>
Public Class ECM_Model_X13_HV
	Inherits ECM_Model_X13
	Public Overrides ReadOnly Property MotorProductType As UserMemory.ProductTypes
		Get
			Return UserMemory.ProductTypes.X13HV
		End Get
	End Property
	Public Sub New(MapPath$)
		' The chained constructor already runs the loading check with an empty path and calls
		' InitFields, so the later lines repeat that work.
		MyClass.New(New UserMemoryX13_HV(MapPath))
		If Not m_mptsLoaded AndAlso Not m_groupsLoaded Then LoadMPTsAndGroups(MapPath)
		InitFields()
	End Sub
	Public Sub New(EE As UserMemoryX13_HV)
		If Not m_mptsLoaded AndAlso Not m_groupsLoaded Then LoadMPTsAndGroups("")
		Me.m_EE = EE
		InitFields()
	End Sub
End Class
