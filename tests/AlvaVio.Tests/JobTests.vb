''' <summary>
''' One test for each of the program's jobs, started as a user starts it where it shows no dialog.
''' </summary>
Public Class JobTests
    <Fact>
    Public Sub ConvertsATextFileToPdf()
        Dim program As String = ProgramCopy()
        Write(program, "notes.txt", "Hello binder" & vbLf & "second line")
        ' Bare file names are found in and written to the program's folder, as the next line shows
        ' by reading notes.pdf from there.
        Run(program, "I:notes.txt", "O:notes.pdf")
        Dim text As String = PdfText(Path.Combine(program, "notes.pdf"))
        Assert.Contains("Hello binder", text)
        Assert.Contains("second line", text)
    End Sub

    <Fact>
    Public Sub ConvertsEachRowOfAListWithinTheCount()
        Dim program As String = ProgramCopy()
        Dim a As String = Write(program, "a.txt", "alpha")
        Dim b As String = Write(program, "b.txt", "bravo")
        Dim c As String = Write(program, "c.txt", "charlie")
        Dim list As String = WriteList(program, "<Path>" & a & "</Path><Header /><OutFile>" & a & ".out.pdf</OutFile>",
                                       "<Path>" & b & "</Path><Header /><OutFile>" & b & ".out.pdf</OutFile>",
                                       "<Path>" & c & "</Path><Header /><OutFile>" & c & ".out.pdf</OutFile>")
        ' With N:2x the third row is left alone: the run reports the second of two files, and
        ' c.txt gets no output PDF.
        Dim output As String = Run(program, "C", "F:" & list, "N:2x")
        Assert.Contains("Converting File 2 of 2", output)
        ' pdftotext ends each page with a form feed and a line feed, so trimming both leaves only
        ' the row's own text.
        Assert.Equal("alpha", PdfText(a & ".out.pdf").Trim(ChrW(12), ChrW(10)))
        Assert.Equal("bravo", PdfText(b & ".out.pdf").Trim(ChrW(12), ChrW(10)))
        Assert.False(File.Exists(c & ".out.pdf"))
    End Sub

    <Fact>
    Public Sub PrintsOneFileWithItsHeader()
        Dim program As String = ProgramCopy()
        Dim pdf As String = MakePdf(Path.Combine(program, "a.pdf"), 1)
        Dim before() As String = PrintedJobs()
        Run(program, "P", "I:" & pdf, "H:Tab 1")
        ' NewJobs compares against the listing taken before the run, so PDFs left in the printer's
        ' folder by earlier tests are not counted.
        Dim jobs() As String = NewJobs(before, 1)
        Assert.Single(jobs)
        Assert.Equal(1, Pages(jobs(0)))
        Assert.True(InkIn(jobs(0), 0.6, 0, 0.4, 0.04) > 0, "no header at the top right")
    End Sub

    <Fact>
    Public Sub PrintsEachRowOfABinderList()
        Dim program As String = ProgramCopy()
        Dim list As String = WriteList(program, "<Path>" & MakePdf(Path.Combine(program, "a.pdf"), 1) & "</Path><Header>A</Header>",
                                       "<Path>" & Write(program, "b.txt", "bravo") & "</Path><Header>B</Header>")
        Dim before() As String = PrintedJobs()
        ' Given only F and N, the rows of this list are printed, each as a separate job, rather
        ' than converted.
        Dim output As String = Run(program, "F:" & list, "N:2")
        Assert.Contains("Printing File 1 of 2", output)
        Assert.Contains("Printing File 2 of 2", output)
        Assert.Equal(2, NewJobs(before, 2).Length)
    End Sub

    <Fact>
    Public Sub MergesABinderWithHeadersIntoOnePdf()
        Dim folder As String = NewFolder()
        UseSettings(Drawing.Printing.Duplex.Simplex, False, False)
        Dim merger As New PDF_Merge(False)
        merger.Createmergedoc()
        ' Four documents of 2, 1, 1 and 1 pages give the five pages checked below; the two forms
        ' share the field name Name.
        merger.Adddoc(MakePdf(Path.Combine(folder, "a.pdf"), 2), "Tab 1")
        merger.Adddoc(Write(folder, "b.txt", "bravo text"), "Tab 2")
        merger.Adddoc(MakeForm(Path.Combine(folder, "form1.pdf"), "Name", "Ann"), "")
        merger.Adddoc(MakeForm(Path.Combine(folder, "form2.pdf"), "Name", "Bob"), "")
        Dim output As String = Path.Combine(folder, "binder.pdf")
        merger.savemergedpdf(output)
        Assert.Equal(5, Pages(output))
        ' The second form's field is renamed Name_2, so both fields survive in one AcroForm.
        Assert.Equal({"Name", "Name_2"}, PdfSharp.Pdf.IO.PdfReader.Open(output).AcroForm.Fields.Names)
        ' A header adds 40 points to the page height: 792 becomes 832, while the width stays 612.
        Assert.Equal("0 0 612 832", MediaBox(output, 1))
        Dim text As String = PdfText(output)
        ' The order of the text shows that Tab 1's header comes before the first document's second
        ' page and that Tab 2 comes after it.
        Assert.True(text.IndexOf("Tab 1") < text.IndexOf("Page 2") AndAlso text.IndexOf("Page 2") < text.IndexOf("Tab 2"), text)
        Assert.Contains("bravo text", text)
    End Sub

    <Fact>
    Public Sub SettingsDialogCarriesSimplexAndPunchToTheMerge()
        Dim settings As UnifiedPrinterSettings = UseSettings(Drawing.Printing.Duplex.Vertical, False, False)
        settings.ToPage = 2
        Using dialog As New PrintDlgV2
            dialog.Printersetting = settings
            dialog.Show()
            Assert.Contains("PDF", CType(Control(dialog, "Printlist"), ComboBox).Items.Cast(Of String))
            ' Unchecking duplex turns the settings, which began as Vertical, into Simplex once OK
            ' is clicked.
            CType(Control(dialog, "Duplexchk"), CheckBox).Checked = False
            CType(Control(dialog, "threeholechk"), CheckBox).Checked = True
            CType(Control(dialog, "OK_Button"), Button).PerformClick()
            Assert.Equal(DialogResult.OK, dialog.DialogResult)
        End Using
        Assert.Equal(Drawing.Printing.Duplex.Simplex, settings.Duplex)
        Dim folder As String = NewFolder()
        Dim merger As New PDF_Merge(False)
        merger.Createmergedoc()
        merger.Adddoc(MakePdf(Path.Combine(folder, "a.pdf"), 1), "")
        merger.savemergedpdf(Path.Combine(folder, "binder.pdf"))
        ' Simplex with punching widens the page by 54 points on the left, so the MediaBox starts
        ' at -54; with no header the height stays 792.
        Assert.Equal("-54 0 612 792", MediaBox(Path.Combine(folder, "binder.pdf"), 1))
    End Sub

    <Fact>
    Public Sub PlacesSvgDrawingsOnPages()
        Dim program As String = ProgramCopy()
        Dim svg As String = Write(program, "box.svg", "<svg xmlns=""http://www.w3.org/2000/svg"" width=""200"" height=""200""><rect width=""200"" height=""200"" fill=""black""/></svg>")
        Dim output As String = Path.Combine(program, "drawing.pdf")
        ' PageW and PageH of 850 and 1100 come out as a 612 by 792 point page, a factor of 0.72,
        ' and PageNumber 2 makes the output two pages long.
        Write(program, "svg.xml", "<Svgs><Svg><Path>" & svg & "</Path><Outfile>" & output & "</Outfile><Rotate>FALSE</Rotate>" &
              "<offsetL>100</offsetL><OffsetT>100</OffsetT><Width>200</Width><Height>200</Height><PageW>850</PageW><PageH>1100</PageH>" &
              "<PageNumber>2</PageNumber><ImageW>200</ImageW><ImageH>200</ImageH></Svg></Svgs>")
        Run(program, "V", "F:svg.xml")
        Assert.Equal(2, Pages(output))
        Assert.Equal("0 0 612 792", MediaBox(output, 2))
        ' On the 8.5 by 11 inch page the inked region spans about 1.7 to 3 inches across and 1.65
        ' to 2.75 inches down; the empty one lies to the right of and below it.
        Assert.True(InkIn(output, 0.2, 0.15, 0.15, 0.1, 2) > 0, "no drawing an inch and a half from the top left")
        Assert.Equal(0, InkIn(output, 0.6, 0.5, 0.3, 0.3, 2))
    End Sub

    <Fact>
    Public Sub ChecksAPdf()
        Dim program As String = ProgramCopy()
        ' A readable two-page PDF is reported with the words Scann good, while a text file named
        ' .pdf makes the check print Error.
        Assert.Contains("Scann good", Run(program, "T:" & MakePdf(Path.Combine(program, "a.pdf"), 2)))
        Assert.Contains("Error", Run(program, "T:" & Write(program, "bad.pdf", "not a pdf")))
    End Sub

    <Fact>
    Public Sub ConfigInfTakesThePlaceOfTheCommandLine()
        Dim program As String = ProgramCopy()
        Write(program, "notes.txt", "from config")
        Write(program, "Config.inf", "I:notes.txt" & vbCrLf & vbCrLf & "O:config.pdf" & vbCrLf)
        Run(program, "I:notes.txt", "O:arguments.pdf")
        Assert.Contains("from config", PdfText(Path.Combine(program, "config.pdf")))
        Assert.False(File.Exists(Path.Combine(program, "arguments.pdf")))
        ' A list in Config.inf without P or C converts each row to its own PDF.
        Dim a As String = Write(program, "a.txt", "alpha")
        Dim b As String = Write(program, "b.txt", "bravo")
        WriteList(program, "<Path>" & a & "</Path><Header />", "<Path>" & b & "</Path><Header />")
        Write(program, "Config.inf", "F:list.xml" & vbCrLf & "N:2" & vbCrLf)
        Run(program)
        ' Each row converted this way is written beside its source, with .PDF appended to the full
        ' name.
        Assert.Contains("alpha", PdfText(a & ".PDF"))
        Assert.Contains("bravo", PdfText(b & ".PDF"))
    End Sub

    <Fact>
    Public Sub LogsTheRunToAFile()
        Dim message As MessagePoster = MessagePoster.Instance
        Dim log As String = Path.Combine(NewFolder(), "run.log")
        Try
            message.Log = True
            message.LogVerbose = True
            message.Filename = log
            message.postmessage("Printing Documents")
            ' The number follows the text with nothing between, and is written only while
            ' LogVerbose is on, so the quiet figure never reaches the file.
            message.postdiagmessage("Memory used: ", 1234)
            message.LogVerbose = False
            message.postdiagmessage("Quiet figure: ", 5)
        Finally
            ' The poster is a shared singleton, so logging is turned off again even if a step
            ' fails, before later tests post messages.
            message.Log = False
            message.LogVerbose = False
        End Try
        Assert.Equal({"Printing Documents", "Memory used: 1234"}, File.ReadAllLines(log))
    End Sub

    <Fact>
    Public Sub DiagnosticsShowAndWaitAtTheEnd()
        Dim program As String = ProgramCopy()
        Write(program, "notes.txt", "notes")
        ' Run feeds two line feeds on standard input; they answer the closing prompt that W brings
        ' up, so the program can exit.
        Dim output As String = Run(program, "W", "I:notes.txt", "O:notes.pdf")
        Assert.Contains("process", output)
        Assert.Contains("Press any Key to Exit", output)
    End Sub
End Class
