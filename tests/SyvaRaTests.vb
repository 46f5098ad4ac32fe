Imports System.IO
Imports SyvaRa
Imports Xunit

''' <summary>Distributor labels and flattened text files of SyvaRa.</summary>
Public Class SyvaRaTests

    <Fact>
    Public Sub DistributorLabelTakesItsTextsFromAFileWithPictures()
        ' The label takes its key=value lines from LabelInfo.txt in LabelInfoFilePath; logo.bmp is
        ' never created, so the text value must load even when the named picture file is absent.
        Dim folder As String = ModelTests.NewFolder()
        File.WriteAllLines(Path.Combine(folder, "LabelInfo.txt"), {"TextFromFile1=Blower", "PictureFromFile1=logo.bmp"})
        Dim label As New LabelInfo(True) With {.LabelInfoFilePath = folder}

        Assert.Equal("Blower", label.CalcValuesTable.Rows(0)("TextFromFile1"))
    End Sub

    <Fact>
    Public Sub FlattenedFileIsWrittenBackUnchanged()
        Dim file As String = Path.Combine(ModelTests.NewFolder(), "a.txt")
        Dim err As String = ""
        IO.File.WriteAllLines(file, {"a", "", "b$c"})

        ' The empty line and the $ inside a line must both survive flattening and writing back.
        Assert.True(FileUtility.Line2File(file, FileUtility.File2Line(file, err), err))

        Assert.Equal({"a", "", "b$c"}, IO.File.ReadAllLines(file))
    End Sub

End Class
