Public Class Smoke
    <Fact>
    Public Sub FileTyper()
        Assert.Equal(File_Typer.DocType.HTML, File_Typer.Instance.GetFileType("a.htm"))
        Dim d As New PDF_Merge(False)
        Assert.Equal(1, d.PageCount)
    End Sub
End Class
