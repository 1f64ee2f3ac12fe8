Imports PdfSharp.Pdf

''' <summary>
''' The rules of the parts that the jobs rest on, driven the way Mainmodule drives them.
''' </summary>
Public Class PartRules
    Private Function Merge(ParamArray docs() As Tuple(Of String, String)) As String
        ' Each merge starts from a fresh PDF_Merge in a new folder but takes its duplex, punch and
        ' new-page rules from the shared printer settings, so callers set them with UseSettings
        ' first.
        Dim merger As New PDF_Merge(False)
        merger.Createmergedoc()
        For Each d In docs
            merger.Adddoc(d.Item1, d.Item2)
        Next
        Dim output As String = Path.Combine(NewFolder(), "binder.pdf")
        merger.savemergedpdf(output)
        Return output
    End Function

    <Fact>
    Public Sub Merge_HolePunchSideFollowsDuplex()
        Dim folder As String = NewFolder()
        Dim two As String = MakePdf(Path.Combine(folder, "two.pdf"), 2)
        UseSettings(Drawing.Printing.Duplex.Vertical, True, False)
        ' Vertical duplex with punching puts the 54-point margin at the top, so the height grows
        ' from 792 to 846.
        Assert.Equal("0 0 612 846", MediaBox(Merge(Tuple.Create(two, "")), 1))
        UseSettings(Drawing.Printing.Duplex.Horizontal, True, False)
        Dim turns As String = Merge(Tuple.Create(two, ""))
        ' Horizontal duplex alternates the margin: the first page grows 54 points to the left, the
        ' second 54 to the right, 612 + 54 = 666.
        Assert.Equal("-54 0 612 792", MediaBox(turns, 1))
        Assert.Equal("0 0 666 792", MediaBox(turns, 2))
    End Sub

    <Fact>
    Public Sub Merge_ForceNewPageAddsABlankPageAfterAnOddDocument()
        Dim folder As String = NewFolder()
        UseSettings(Drawing.Printing.Duplex.Simplex, False, True)
        Dim binder As String = Merge(Tuple.Create(MakePdf(Path.Combine(folder, "one.pdf"), 1), ""),
                                     Tuple.Create(MakePdf(Path.Combine(folder, "two.pdf"), 2), ""))
        Assert.Equal(4, Pages(binder))
        Assert.Equal(0, InkIn(binder, 0, 0, 1, 1, 2))
        Assert.True(InkIn(binder, 0, 0, 1, 1, 3) > 0)
    End Sub

    <Fact>
    Public Sub Merge_TurnedAndWidePagesComeOutUprightAndACropBoxIsRepaired()
        Dim folder As String = NewFolder()
        UseSettings(Drawing.Printing.Duplex.Simplex, False, False)
        Dim turned As String = MakePdf(Path.Combine(folder, "turned.pdf"), 1)
        Dim cropped As String = MakePdf(Path.Combine(folder, "cropped.pdf"), 2)
        Dim d As New WebSupergoo.ABCpdf8.Doc
        d.Read(turned)
        ' The first file gets a 90-degree /Rotate, and page 2 of the second file gets a CropBox
        ' over the left half of its top 400 points.
        d.SetInfo(d.Page, "/Rotate", 90)
        d.Save(turned)
        d.Read(cropped)
        d.PageNumber = 2
        d.SetInfo(d.Page, "/CropBox:Rect", "0 392 306 792")
        d.Save(cropped)
        Dim binder As String = Merge(Tuple.Create(turned, "H"), Tuple.Create(MakePdf(Path.Combine(folder, "wide.pdf"), 1, 792, 612), "H"),
                                     Tuple.Create(cropped, "H"))
        For page As Integer = 1 To 4
            ' Every page, whether turned, wide (792 by 612) or cropped, must end up 612 by 832
            ' with no rotation left.
            Assert.Equal("0 0 612 832", MediaBox(binder, page))
            Assert.Equal(0, Rotation(binder, page))
        Next
        ' The header band is 40 of 832 points, about 4.8% of the height, so this strip from 5% to
        ' 10% lies just below it, where the page's own text should begin.
        Assert.True(InkIn(binder, 0, 0.05, 0.2, 0.05, 1) > 0, "the turned page's text is not upright at the top left")
        ' Index 2 is the binder's third page, the first page of cropped.pdf; sorting its lines
        ' keeps the check free of the order in which pdftotext reads the header and the text.
        Dim repaired() As String = PdfText(binder).Split(ChrW(12))(2).Split({ChrW(10)}, StringSplitOptions.RemoveEmptyEntries)
        Assert.Equal({"H", "Page 1"}, repaired.OrderBy(Function(line) line))
    End Sub

    <Fact>
    Public Sub Merge_EncryptedPdfIsReplacedByAPlaceholder()
        Dim file As String = Path.Combine(NewFolder(), "locked.pdf")
        Dim locked As New PdfDocument
        locked.AddPage()
        ' Setting both passwords makes PDFsharp save the file encrypted; the merge puts in a page
        ' naming the file instead.
        locked.SecuritySettings.OwnerPassword = "owner"
        locked.SecuritySettings.UserPassword = "user"
        locked.Save(file)
        UseSettings(Drawing.Printing.Duplex.Simplex, False, False)
        Dim text As String = PdfText(Merge(Tuple.Create(file, "")))
        Assert.Contains("encrypted", text)
        Assert.Contains("locked.pdf", text)
    End Sub

    <Fact>
    Public Sub Errors_IgnoredFailureIsRecordedAndTheListIsPrinted()
        Dim bad As String = Write(NewFolder(), "bad.pdf", "not a pdf")
        Dim errors As ErrorFileList = ErrorFileList.Instance
        errors.clear()
        ' With ignoreall set, the failed print is recorded in the shared list as the path followed
        ' by ": "; the flag is reset in Finally so later tests are not affected.
        errors.ignoreall = True
        Try
            Dim printer As New PDF_Printer(False)
            printer.PrintFile(bad, "")
        Finally
            errors.ignoreall = False
        End Try
        Assert.StartsWith(bad & ": ", errors.ToString)
        ' Close appends the closing lines, stamped as year/month/day and time, which the pattern
        ' requires at the very end.
        errors.Close()
        Assert.Matches("End of Log\r?\nError log End: \d{4}/\d\d/\d\d \d\d:\d\d:\d\d\r?\n$", errors.ToString)
        Dim before() As String = PrintedJobs()
        Dim listprinter As New PDF_Printer(False)
        listprinter.PrintString(errors.ToString)
        Assert.Single(NewJobs(before, 1))
        ' The list is a singleton, so it is emptied to keep its text out of later tests.
        errors.clear()
    End Sub

    <Fact>
    Public Sub Messages_PostOnceAndDiagnosticsOnlyWhenAsked()
        Dim message As MessagePoster = MessagePoster.Instance
        Dim console As New StringWriter
        Dim original As TextWriter = System.Console.Out
        System.Console.SetOut(console)
        Try
            message.PostOnce("once-test", "first")
            ' A repeated key is posted only once, and diagnostics are dropped until
            ' diagnosticsmode is on; splitting on both CR and LF accepts either line ending.
            message.PostOnce("once-test", "second")
            message.postdiagmessage("hidden")
            message.diagnosticsmode = True
            message.postdiagmessage("shown")
        Finally
            message.diagnosticsmode = False
            System.Console.SetOut(original)
        End Try
        Assert.Equal({"first", "shown"}, console.ToString.Split({vbLf, vbCr}, StringSplitOptions.RemoveEmptyEntries))
    End Sub

    <Fact>
    Public Sub Memory_PurgesFirstThenEveryNthRecord()
        Dim message As MessagePoster = MessagePoster.Instance
        Dim log As String = Path.Combine(NewFolder(), "memory.log")
        Dim memory As MemoryManager = MemoryManager.Instance
        memory.PurgeatRecord = 3
        Try
            message.Log = True
            message.LogVerbose = True
            message.Filename = log
            For record As Integer = 1 To 6
                ' Six records with PurgeatRecord 3 must log exactly three purges, each marked by
                ' its Memory used before collection line.
                memory.Purge(record)
            Next
        Finally
            message.Log = False
            message.LogVerbose = False
        End Try
        Assert.Equal(3, File.ReadAllLines(log).Count(Function(l) l.StartsWith("Memory used before collection")))
    End Sub

    <Fact>
    Public Sub TempFiles_DeleteRemovesOnlyThoseNotKept()
        Dim tfc As tempfilecollection = tempfilecollection.Instance
        Dim dropped As String = tfc.AddExtension("PDF", False)
        Dim kept As String = tfc.AddExtension("PDF", True)
        Assert.StartsWith(tfc.TempDir, dropped)
        Assert.Matches("^[0-9a-f]{32}\.PDF$", Path.GetFileName(dropped))
        File.WriteAllText(dropped, "x")
        File.WriteAllText(kept, "x")
        ' Delete removes only files added with keep False; the kept file stays and the test
        ' removes it itself.
        tfc.Delete()
        Assert.False(File.Exists(dropped))
        Assert.True(File.Exists(kept))
        File.Delete(kept)
    End Sub

    <Fact>
    Public Sub Dialog_SingleAndRangePickTheRows()
        Dim settings As UnifiedPrinterSettings = UseSettings(Drawing.Printing.Duplex.Simplex, False, False)
        settings.FromPage = 1
        settings.ToPage = 5
        Using dialog As New PrintDlgV2
            dialog.Printersetting = settings
            dialog.Show()
            CType(Control(dialog, "RadioButton3"), RadioButton).Checked = True
            ' The dialog writes straight into the settings it was given, before OK: the
            ' single-page option with 3 sets FromPage and ToPage both to 3, and going back to the
            ' range restores 1 to 5.
            CType(Control(dialog, "NumericUpDown1"), NumericUpDown).Value = 3
            Assert.Equal({3, 3}, {settings.FromPage, settings.ToPage})
            CType(Control(dialog, "RadioButton2"), RadioButton).Checked = True
            Assert.Equal({1, 5}, {settings.FromPage, settings.ToPage})
        End Using
    End Sub
End Class
