' The singletons (settings, error list, messages) are shared, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs the built program as a user does and reads what it makes with poppler's tools.
''' </summary>
Public Module Helpers
    Public Function NewFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "alvavio-test-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    ''' <summary>
    ''' A fresh copy of the program's folder, so Config.inf and ListFile.LST beside it are the test's own.
    ''' </summary>
    Public Function ProgramCopy(Optional folder As String = Nothing) As String
        Dim testbin As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        Dim root As DirectoryInfo = testbin
        While Not File.Exists(Path.Combine(root.FullName, "src", "AlvaVio.vbproj"))
            root = root.Parent
        End While
        Dim built As String = Path.Combine(root.FullName, "src", "bin", testbin.Parent.Name, testbin.Name)
        If folder Is Nothing Then folder = NewFolder()
        Directory.CreateDirectory(folder)
        For Each f As String In Directory.GetFiles(built)
            File.Copy(f, Path.Combine(folder, Path.GetFileName(f)), True)
        Next
        Return folder
    End Function

    Public Function Tool(name As String, args As String, Optional input As String = "") As String
        Dim start As New ProcessStartInfo(name, args) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardInput = True}
        start.EnvironmentVariables("MONO_IOMAP") = "all"
        Using p As Process = Process.Start(start)
            p.StandardInput.Write(input)
            p.StandardInput.Close()
            Dim output As String = p.StandardOutput.ReadToEnd()
            Assert.True(p.WaitForExit(180000), name & " did not finish")
            Return output
        End Using
    End Function

    ''' <summary>
    ''' Starts AlvaVio.exe in the program folder with one argument per option; a key is there to press.
    ''' </summary>
    Public Function Run(program As String, ParamArray args() As String) As String
        Dim line As String = """" & Path.Combine(program, "AlvaVio.exe") & """"
        For Each a As String In args
            line &= " """ & a & """"
        Next
        Return Tool("mono", line, vbLf & vbLf)
    End Function

    Public Function PdfText(file As String) As String
        Return Tool("pdftotext", """" & file & """ -")
    End Function

    Public Function PdfInfo(file As String, Optional page As Integer = 1) As String
        Return Tool("pdfinfo", "-box -f " & page & " -l " & page & " """ & file & """")
    End Function

    Public Function Pages(file As String) As Integer
        Return CInt(Text.RegularExpressions.Regex.Match(PdfInfo(file), "Pages:\s+(\d+)").Groups(1).Value)
    End Function

    Public Function Rotation(file As String, page As Integer) As Integer
        Return CInt(Text.RegularExpressions.Regex.Match(PdfInfo(file, page), "rot:\s+(\d+)").Groups(1).Value)
    End Function

    ''' <summary>
    ''' "left bottom right top" of a page's MediaBox, as pdfinfo shows it.
    ''' </summary>
    Public Function MediaBox(file As String, page As Integer) As String
        Dim m = Text.RegularExpressions.Regex.Match(PdfInfo(file, page), "MediaBox:\s+(\S+)\s+(\S+)\s+(\S+)\s+(\S+)")
        Return String.Join(" ", {1, 2, 3, 4}.Select(Function(i) CDbl(m.Groups(i).Value).ToString("0")))
    End Function

    Public Function Write(folder As String, name As String, text As String) As String
        Dim file As String = Path.Combine(folder, name)
        IO.File.WriteAllText(file, text)
        Return file
    End Function

    ''' <summary>
    ''' A binder list as ProcessXMLList reads it, one Document row for each path.
    ''' </summary>
    Public Function WriteList(folder As String, ParamArray rows() As String) As String
        Dim xml As String = "<TorneRa_Binder>"
        For Each row As String In rows
            xml &= "<Document>" & row & "</Document>"
        Next
        Return Write(folder, "list.xml", xml & "</TorneRa_Binder>")
    End Function

    ''' <summary>
    ''' A PDF of pages of the given size, with "Page i" at the top of each, made with the PDF library.
    ''' </summary>
    Public Function MakePdf(file As String, count As Integer, Optional width As Double = 612, Optional height As Double = 792) As String
        Dim d As New WebSupergoo.ABCpdf8.Doc
        d.MediaBox.Width = width
        d.MediaBox.Height = height
        d.SetInfo(d.Page, "/MediaBox:Rect", d.MediaBox.String)
        For i As Integer = 1 To count
            If i > 1 Then d.AddPage()
            d.Rect.String = d.MediaBox.String
            d.AddText("Page " & i)
        Next
        d.Save(file)
        Return file
    End Function

    ''' <summary>
    ''' A one-page PDF form with one text field, made with PDFsharp.
    ''' </summary>
    Public Function MakeForm(file As String, field As String, value As String) As String
        Dim doc As New PdfSharp.Pdf.PdfDocument
        Dim widget As New PdfSharp.Pdf.PdfDictionary(doc)
        widget.Elements.SetName("/Type", "/Annot")
        widget.Elements.SetName("/Subtype", "/Widget")
        widget.Elements.SetName("/FT", "/Tx")
        widget.Elements.SetString("/T", field)
        widget.Elements.SetString("/V", value)
        widget.Elements("/Rect") = New PdfSharp.Pdf.PdfRectangle(New PdfSharp.Drawing.XRect(100, 600, 200, 30))
        doc.Internals.AddObject(widget)
        doc.AddPage().Elements("/Annots") = New PdfSharp.Pdf.PdfArray(doc, widget.Reference)
        Dim form As New PdfSharp.Pdf.PdfDictionary(doc)
        form.Elements("/Fields") = New PdfSharp.Pdf.PdfArray(doc, widget.Reference)
        doc.Internals.Catalog.Elements("/AcroForm") = form
        doc.Save(file)
        Return file
    End Function

    Public ReadOnly Property PrinterOutput As String
        Get
            Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "PDF")
        End Get
    End Property

    Public Function PrintedJobs() As String()
        If Not Directory.Exists(PrinterOutput) Then Return {}
        Return Directory.GetFiles(PrinterOutput, "*.pdf")
    End Function

    ''' <summary>
    ''' Waits for the printer to write count PDFs that were not in before, and returns them.
    ''' </summary>
    Public Function NewJobs(before() As String, count As Integer) As String()
        Dim found() As String = {}
        For i As Integer = 1 To 120
            found = PrintedJobs().Except(before).ToArray()
            If found.Length >= count Then Exit For
            Threading.Thread.Sleep(500)
        Next
        Threading.Thread.Sleep(1000)
        Return found
    End Function

    ''' <summary>
    ''' Dark pixels in a part of a page, the part given as fractions of the page from its top left.
    ''' </summary>
    Public Function InkIn(file As String, left As Double, top As Double, width As Double, height As Double, Optional page As Integer = 1) As Integer
        Dim image As String = Path.Combine(NewFolder(), "page")
        Tool("pdftoppm", "-gray -r 36 -f " & page & " -l " & page & " -singlefile """ & file & """ """ & image & """")
        Dim bytes() As Byte = IO.File.ReadAllBytes(image & ".pgm")
        Dim header() As String = Text.Encoding.ASCII.GetString(bytes, 0, 20).Split({" "c, ChrW(10)}, StringSplitOptions.RemoveEmptyEntries)
        Dim w As Integer = CInt(header(1)), h As Integer = CInt(header(2))
        Dim start As Integer = bytes.Length - w * h
        Dim dark As Integer = 0
        For y As Integer = CInt(top * h) To CInt((top + height) * h) - 1
            For x As Integer = CInt(left * w) To CInt((left + width) * w) - 1
                If bytes(start + y * w + x) < 128 Then dark += 1
            Next
        Next
        Return dark
    End Function

    ''' <summary>
    ''' The shared printer settings, set as a test needs them.
    ''' </summary>
    Public Function UseSettings(duplex As Drawing.Printing.Duplex, punch As Boolean, newpage As Boolean) As UnifiedPrinterSettings
        Dim s As UnifiedPrinterSettings = UnifiedPrinterSettings.Instance
        s.Duplex = duplex
        s.ThreeHolePunch = punch
        s.ForceNewPage = newpage
        Return s
    End Function

    Public Function Control(form As Form, name As String) As Control
        Return form.Controls.Find(name, True).Single()
    End Function
End Module
