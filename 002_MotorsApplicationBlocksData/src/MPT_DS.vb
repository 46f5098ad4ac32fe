Partial Public Class MPT_DS
	Partial Public Class ECM_MOTOR_PRODUCT_TYPEDataTable
	End Class
End Class
