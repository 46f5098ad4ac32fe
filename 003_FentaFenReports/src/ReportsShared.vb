''' <summary>
''' State shared by the designer and the property grid editors.
''' </summary>
Public Module ReportsShared

    ''' <summary>
    ''' The kind of label being designed. For a distributor label the barcode and image content
    ''' lists leave out the content types read from file.
    ''' </summary>
    Public CurrentLabelType As ReportDesigner.Label_Type = ReportDesigner.Label_Type.Label

End Module
