''' <summary>
''' The rules that the program's start and its conversions rest on, run as a user runs them.
''' </summary>
Public Class ProgramRules
    <Fact>
    Public Sub Conversions_HtmlNumbersPagesLongTextRunsOnPdfIsCopiedOverMissingInputIsSaid()
        ' Each check below runs the copied program as a user would, then reads back the files it
        ' wrote.
        Dim program As String = ProgramCopy()
        Write(program, "a.html", "<html><head><style>p{}</style></head><body><h1>Title &amp; More</h1><p>one</p></body></html>")
        ' The PDF text must show the decoded entity, a page footer for a one-page result, and none
        ' of the style block's content.
        Run(program, "I:a.html", "O:a.pdf", "D")
        Dim html As String = PdfText(Path.Combine(program, "a.pdf"))
        Assert.Contains("Title & More", html)
        Assert.Contains("Page 1 of 1", html)
        Assert.DoesNotContain("p{}", html)

        ' The 150 lines are joined with line feeds, so the text must flow onto more than one page
        ' without losing the last line.
        Write(program, "long.txt", String.Join(vbLf, Enumerable.Range(1, 150).Select(Function(i) "line " & i)))
        Run(program, "I:long.txt", "O:long.pdf")
        Assert.True(Pages(Path.Combine(program, "long.pdf")) > 1)
        Assert.Contains("line 150", PdfText(Path.Combine(program, "long.pdf")))

        ' The two source PDFs have 1 and 2 pages, so the copies can be told apart by their page
        ' count.
        MakePdf(Path.Combine(program, "one.pdf"), 1)
        MakePdf(Path.Combine(program, "two.pdf"), 2)
        Run(program, "I:one.pdf", "O:copy.pdf")
        ' This writes over the same output; 2 pages rather than 1 + 2 = 3 shows that the second
        ' copy replaces the first instead of appending.
        Run(program, "I:two.pdf", "O:copy.pdf")
        Assert.Equal(2, Pages(Path.Combine(program, "copy.pdf")))

        ' The message is checked in the text that Run returns, so no output file is needed for
        ' this case.
        Assert.Contains("The source file does not exist.", Run(program, "I:missing.txt", "O:missing.pdf"))
    End Sub

    <Fact>
    Public Sub Options_PrintWinsOverConvertAndAnInputAloneIsPrinted()
        Dim program As String = ProgramCopy()
        Write(program, "notes.txt", "notes")
        ' Print jobs are counted against this snapshot, so jobs from earlier runs do not affect
        ' the count.
        Dim before() As String = PrintedJobs()
        ' With both P and C given, the program prints and writes no PDF.
        Assert.Contains("Printing Documents", Run(program, "P", "C", "I:notes.txt", "O:notes.pdf"))
        Assert.False(File.Exists(Path.Combine(program, "notes.pdf")))
        Assert.Contains("Printing Documents", Run(program, "I:notes.txt"))
        ' One job is expected from each of the two runs above.
        Assert.Equal(2, NewJobs(before, 2).Length)
    End Sub

    <Fact>
    Public Sub Paths_EachLeadingDotDotClimbsOneFolder()
        Dim folder As String = NewFolder()
        ' The program sits in folder\bin, so one leading ..\ resolves to folder, the parent of
        ' data.
        Dim program As String = ProgramCopy(Path.Combine(folder, "bin"))
        Directory.CreateDirectory(Path.Combine(folder, "data"))
        Write(Path.Combine(folder, "data"), "notes.txt", "climbed")
        Run(program, "I:..\data\notes.txt", "O:..\data\notes.pdf")
        Assert.Contains("climbed", PdfText(Path.Combine(folder, "data", "notes.pdf")))
        ' An output path with no extension is still written, here as folder\n.
        Run(program, "I:..\data\notes.txt", "O:..\n")
        Assert.Contains("climbed", PdfText(Path.Combine(folder, "n")))
    End Sub

    <Fact>
    Public Sub NoArguments_PrintsListFileLstOrSaysItIsMissing()
        Dim program As String = ProgramCopy()
        ' With no arguments and no ListFile.LST present, the program reports the missing list.
        Assert.Contains("Unable to find list file", Run(program))
        Dim list As String = WriteList(program, "<Path>" & Write(program, "a.txt", "alpha") & "</Path><Header>A</Header>")
        File.Move(list, Path.Combine(program, "ListFile.LST"))
        Dim before() As String = PrintedJobs()
        ' The list names one file, so exactly one print job is expected.
        Assert.Contains("Printing File 1 of", Run(program))
        Assert.Single(NewJobs(before, 1))
    End Sub

    <Fact>
    Public Sub Svg_RotateTurnsThePages()
        Dim program As String = ProgramCopy()
        Dim svg As String = Write(program, "box.svg", "<svg xmlns=""http://www.w3.org/2000/svg"" width=""100"" height=""50""><rect width=""100"" height=""50""/></svg>")
        Dim output As String = Path.Combine(program, "turned.pdf")
        Write(program, "svg.xml", "<Svgs><Svg><Path>" & svg & "</Path><Outfile>" & output & "</Outfile><Rotate>TRUE</Rotate>" &
              "<offsetL>100</offsetL><OffsetT>100</OffsetT><Width>200</Width><Height>400</Height><PageW>850</PageW><PageH>1100</PageH>" &
              "<PageNumber>1</PageNumber><ImageW>400</ImageW><ImageH>200</ImageH></Svg></Svgs>")
        Run(program, "V", "F:svg.xml")
        ' With Rotate set to TRUE, page 1 of the output must carry a rotation of 270.
        Assert.Equal(270, Rotation(output, 1))
    End Sub

    <Theory>
    <InlineData("a.htm", File_Typer.DocType.HTML)>
    <InlineData("A.HTML", File_Typer.DocType.HTML)>
    <InlineData("a.Pdf", File_Typer.DocType.PDF)>
    <InlineData("a.txt", File_Typer.DocType.Text)>
    <InlineData("a.svg", File_Typer.DocType.SVG)>
    <InlineData("a.doc", File_Typer.DocType.NOT_SUPPORTED)>
    <InlineData("README", File_Typer.DocType.NOT_SUPPORTED)>
    Public Sub FileTyper_ReadsTheExtension(name As String, expected As File_Typer.DocType)
        ' Extensions are matched regardless of case, .htm and .html both map to HTML, and a name
        ' with no extension is NOT_SUPPORTED.
        Assert.Equal(expected, File_Typer.Instance.GetFileType(name))
    End Sub
End Class
