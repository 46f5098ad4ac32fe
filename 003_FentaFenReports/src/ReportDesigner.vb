''' <summary>
''' The label designer. Label_Type names the kinds of label a design is made for: the motor label,
''' the distributor label and the replacement label.
''' </summary>
Public Class ReportDesigner

    Public Enum Label_Type
        Label
        Distributor
        Replacement
    End Enum

End Class
