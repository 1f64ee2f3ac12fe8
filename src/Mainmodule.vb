' Entry point of a tool that prints files, merges them into one PDF, converts files to PDF, or
' assembles SVG pages into one output, all driven by single-letter options. Main reads options
' from Config.inf in the startup folder, or from the command line when that file yields no
' setting, into module-level fields that every method below reads and changes. It then builds the
' converters, may show a print dialog, and runs the job once per copy. Each run calls ProcessFile
' for one input or ProcessXMLList for a list file, and ProcessXMLList calls ProcessFile for each
' row in range. Options must be parsed before the converters are constructed, and with PrinttoPDF
' each copy opens a merge document before files are added and saves it after.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Drawing.Printing

Module Mainmodule
    ''' <summary>
    ''' Main pairs these, opening a console at start so messages have a window and releasing it at
    ''' the normal end.
    ''' </summary>
    Public Declare Function AllocConsole Lib "kernel32" () As Integer
    Public Declare Function FreeConsole Lib "kernel32" () As Integer
    ''' <summary>
    ''' Set by holding Ctrl+Alt at launch or by the W option, then copied into Message, Memory and
    ''' each converter's constructor.
    ''' </summary>
    Dim diagnosticsmode As Boolean = False
    Dim Forcelog As Boolean = False
    Dim licenes As ABCPDFLicenser = ABCPDFLicenser.Instance
    ''' <summary>
    ''' Set by F or L. A non-empty value routes each copy through ProcessXMLList instead of
    ''' ProcessFile.
    ''' </summary>
    Dim ListFile As String = ""
    ''' <summary>
    ''' Print mode versus convert mode. P sets it and clears Convert, and C is ignored once it is
    ''' set, so P wins in any order.
    ''' </summary>
    Dim Printopt As Boolean = False
    Dim Convert As Boolean = False
    Dim InFile As String = ""
    Dim OutFile As String = ""
    Dim PrintSettings As Boolean = False
    ''' <summary>
    ''' From N. Besides the progress text, a value above 100 makes Main offer printing to PDF first.
    ''' </summary>
    Dim RecordstoPrint As Integer = 0
    Dim Header As String = ""
    Dim Log As Boolean = False
    Dim LogVerbose As Boolean = False
    Dim TestFile As Boolean = False
    Dim XMLFILE As Boolean = False
    Dim Waitatend As Boolean = False
    Private svgconvert As Boolean = False
    Dim SVGconverter As SVG_converter
    Dim PDFMerger As PDF_Merge
    Dim PDFprinter As PDF_Printer
    Dim PDFConverter As PDF_Converter
    ''' <summary>
    ''' Main gives it the temp path only if it is not already initialised, and deletes its files at
    ''' the normal end.
    ''' </summary>
    Dim tfc As tempfilecollection = tempfilecollection.Instance
    Dim tmppath As String = Path.Combine(System.IO.Path.GetTempPath, "EllaLixBindertmp")
    Dim Errorlst As ErrorFileList = ErrorFileList.Instance
    '' Working Values
    Dim hassetting As Boolean = False
    ''' <summary>
    ''' Passed to Memory.PurgeatRecord. ProcessXMLList calls Memory.Purge with the record number
    ''' after each processed row.
    ''' </summary>
    Dim gccollectint As Long = 10
    ''' <summary>
    ''' One-based count of list rows. It counts every row, processed or skipped, across all tables.
    ''' </summary>
    Dim currentrecord As Integer = 0
    ''' <summary>
    ''' Set once a list is processed and never cleared, so later progress messages use the "File n
    ''' of N" form.
    ''' </summary>
    Dim proclist As Boolean = False
    ''' <summary>
    ''' Shared settings object, which the print dialog may replace with the one it returns.
    ''' </summary>
    Dim CurrentPrintersettings As UnifiedPrinterSettings = UnifiedPrinterSettings.Instance
    Dim Message As MessagePoster = MessagePoster.Instance
    Dim Memory As MemoryManager = MemoryManager.Instance
    <STAThread()> Sub Main()
        ' Taken before any other work so the end report spans the whole run.
        Dim StartTime As String = System.DateTime.Now.ToString("HH:mm")
        AllocConsole()
        Dim currentDomain As AppDomain = AppDomain.CurrentDomain
        ' Registered before options are parsed so failures there are still reported by
        ' MyExceptionHandler.
        AddHandler currentDomain.UnhandledException, AddressOf MyExceptionHandler
        ' Holding Ctrl+Alt at launch forces diagnostics and verbose logging before any option is
        ' read.
        If My.Computer.Keyboard.CtrlKeyDown And My.Computer.Keyboard.AltKeyDown Then
            Forcelog = True
            diagnosticsmode = True
        End If
        Message.diagnosticsmode = diagnosticsmode

        ' Forced logging asks for a log file through a save dialog, then records the OS and
        ' runtime versions.
        If Forcelog Then
            Message.Log = True
            Message.LogVerbose = True
            Message.Filename = GetFileName("Log")
            Message.postmessage("OS Version: " & System.Environment.OSVersion.VersionString)
            Message.postmessage(".Net Version: " & System.Environment.Version.ToString)
            Message.pauseDiag()
        End If
        Message.postdiagmessage("Get Command line")
        Dim MergeFileName As String = ""
        ' Settings in Config.inf take priority. The command line is read only when the file is
        ' missing or sets no option, because ProcessINIFIle returns hassetting. Both are read
        ' before the converters below are built, since W sets the diagnosticsmode they take.
        If ProcessINIFIle() = False Then
            If Processcommandline() = False Then errorexit()
        End If
        If tfc.Iniatalized = False Then tfc.SetPath(tmppath)
        Message.postdiagmessage("Init PDF")
        SVGconverter = New SVG_converter(diagnosticsmode)
        PDFMerger = New PDF_Merge(diagnosticsmode)
        PDFprinter = New PDF_Printer(diagnosticsmode)
        PDFConverter = New PDF_Converter(diagnosticsmode)
        Memory.DiagnosticsMode = diagnosticsmode
        Memory.PurgeatRecord = gccollectint

        ' The T option only scans the pages of InFile and returns, so the temp files are not
        ' deleted and the console is not freed on this path.
        If TestFile Then
            If PDFMerger.scannpages(InFile, False) Then
                Message.waitmsg("Scann good")
            Else
                Message.waitmsg("Error")
            End If
            Exit Sub
        End If
        Message.postdiagmessage("Print Settings")
        ' For example, N:150 brings up the prompt while N:100 does not. Answering Yes turns on
        ' PrinttoPDF for every copy.
        If RecordstoPrint > 100 Then
            If MessageBox.Show("Binders Containg large Numbers of documents should be printed to PDF prior to printing. Print to PDF?", "Print to PDF", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
                CurrentPrintersettings.PrinttoPDF = True
            End If
        End If

        ' Set by S. The dialog's settings replace the current ones only on OK, and Cancel keeps
        ' them.
        If PrintSettings Then
            Dim prtsettings As New PrintDlgV2
            prtsettings.Printersetting = CurrentPrintersettings
            If prtsettings.ShowDialog = DialogResult.OK Then
                CurrentPrintersettings = prtsettings.Printersetting
            End If
        End If

        Message.postdiagmessage("process")
        ' Each copy repeats the whole job. With PrinttoPDF each copy asks for its own file name
        ' and saves a separate merged PDF. A Copies value below 1 runs nothing.
        For i = 1 To CurrentPrintersettings.Copies
            If CurrentPrintersettings.PrinttoPDF Then
                ' The merge document must exist before ProcessFile adds documents to it through
                ' Adddoc, and it is saved only after all inputs of this copy are added.
                PDFMerger.Createmergedoc()
                MergeFileName = GetFileName("PDF")
            End If
            If ListFile = "" Then
                ProcessFile()
            Else
                Message.postdiagmessage("XML List")
                ProcessXMLList()
            End If
            If CurrentPrintersettings.PrinttoPDF Then
                Message.postmessage("Saving May Take a Few Minutes")
                PDFMerger.savemergedpdf(MergeFileName)
            End If
        Next
        Message.postdiagmessage("Start: " & StartTime)
        Message.postdiagmessage("End: " & System.DateTime.Now.ToString("HH:mm"))
        Message.waitdiagmsg("Press any Key to Exit")
        tfc.Delete()
        FreeConsole()
End Sub

    ''' <summary>
    ''' Reads the list file as a DataSet and walks every row of every table, either building one SVG
    ''' output from all rows or printing or converting each row's file.
    ''' </summary>
    Private Sub ProcessXMLList()
        proclist = True
        currentrecord = 0
        Message.postdiagmessage("XML List: " & ListFile)
        ListFile = GetPath(ListFile)
        Message.postdiagmessage("XML List: " & ListFile)
        ' Cleared so that a name from the command line or an earlier copy is not reused for the
        ' rows.
        OutFile = ""
        If File.Exists(ListFile) Then
            Dim TorneRa_Binder As New DataSet("TorneRa_Binder")
            Message.postdiagmessage("Read XML: " & ListFile)
            TorneRa_Binder.ReadXml(ListFile)
            Message.postdiagmessage("Done Read XML: " & ListFile)

            ' In SVG mode every row's geometry columns go to ConvertSVG100 and the pages build up
            ' in one output, saved once after the loop. Because concat_pdf stays True, the last
            ' row's Outfile names the file, and the last row's rotate flag goes to SaveSVG.
            If svgconvert Then
                Dim concat_pdf As Boolean = True
                Dim concat_outfile As String = ""
                Dim rotate As Boolean = False
                Message.postdiagmessage("start loop")
                For Each dt As DataTable In TorneRa_Binder.Tables
                        For Each records As DataRow In dt.Rows
                            InFile = records("Path")
                        If concat_pdf Then concat_outfile = records("Outfile")
                        Dim Rotstring As String = records("Rotate")
                        ' Compared without case, so "True" or "true" rotates the page and any
                        ' other text does not.
                        If Rotstring.ToUpper = "TRUE" Then
                            rotate = True
                        Else
                            rotate = False
                        End If
                        Message.postdiagmessage("start convert")
                        SVGconverter.ConvertSVG100(records("Path"), records("offsetL"), records("OffsetT"), records("Width"), records("Height"), rotate, records("PageW"), records("PageH"), records("PageNumber"), records("ImageW"), records("ImageH"))

                        Next
                    Next
                Message.postdiagmessage("Save Output: " & concat_outfile)
                SVGconverter.SaveSVG(concat_outfile, rotate)
            Else

                Message.postdiagmessage("Init DT")
                ' Each row must carry Path and Header columns, and they overwrite the module
                ' fields that ProcessFile reads.
                For Each dt As DataTable In TorneRa_Binder.Tables
                    For Each records As DataRow In dt.Rows
                        InFile = records("Path")
                        Header = records("Header")
                        ' An OutFile column in the list takes priority. Without it, a run that does
                        ' not print derives the name from the input, so no row keeps an earlier
                        ' row's name. Printing keeps the OutFile from before the loop.
                        If records.Table.Columns.Contains("OutFile") Then
                            OutFile = records("OutFile")
                        ElseIf Not Printopt Then
                            OutFile = InFile + ".PDF"
                        End If
                        currentrecord += 1
                        ' Rows are filtered by their running count. With FromPage 3 and ToPage 5,
                        ' only rows 3, 4 and 5 are handled, counting across all tables.
                        If currentrecord >= CurrentPrintersettings.FromPage And currentrecord <= CurrentPrintersettings.ToPage Then
                            Message.postdiagmessage("Process record: " & InFile)
                            ProcessFile()
                            Memory.Purge(currentrecord)
                        End If


                    Next
                Next
                ' The error list is offered for printing only when it has content. It is closed
                ' before its text is read and cleared after printing.
                If Errorlst.ToString <> "" Then
                    Dim printerrorlist As DialogResult = MessageBox.Show("Print Error List?", "Print?", MessageBoxButtons.YesNo)
                    If printerrorlist = Windows.Forms.DialogResult.Yes Then
                        Errorlst.Close()
                        PDFprinter.PrintString(Errorlst.ToString)
                        Errorlst.clear()
                    End If
                End If
            End If
        Else
            Message.postmessage("List File Does not exist: " & ListFile)
        End If

    End Sub

    ''' <summary>
    ''' Acts on the InFile, OutFile and Header fields set by the caller, either printing or merging
    ''' the file, or converting it to PDF.
    ''' </summary>
    Private Sub ProcessFile()
        ' Resolves relative names against the startup folder via GetPath.
        InFile = GetPath(InFile)

        If OutFile <> "" Then OutFile = GetPath(OutFile)
        ' With a list file set, an empty InFile passes this check, and then the print branch does
        ' nothing because InFile is empty.
        If InFile = "" And ListFile = "" Then
            MessageBox.Show("You must supply the input file")
        Else
            If Printopt Then
                If proclist Then
                    Message.postmessage("Printing File " & currentrecord.ToString & " of " & RecordstoPrint.ToString)
                Else
                    Message.postmessage("Printing " & InFile)
                End If
                If InFile <> "" Then
                    ' Rechecks the file on each Retry. Abort ends the whole process at once.
                    ' Ignore skips this file and can also skip every later missing file. Closing
                    ' the dialog any other way skips the file.
                    Do
                        If File.Exists(InFile) Then
                            ' When printing to PDF, the file is added to the open merge document
                            ' instead of being sent to the printer.
                            If CurrentPrintersettings.PrinttoPDF Then
                                PDFMerger.Adddoc(InFile, Header)
                            Else
                                PDFprinter.PrintFile(InFile, Header)
                            End If
                            Exit Do
                        Else
                            If IgnorenotexistsError Then Exit Sub
                            Dim Retryresult As DialogResult = MessageBox.Show("File does not exist: " & InFile, "ERROR", MessageBoxButtons.AbortRetryIgnore, MessageBoxIcon.Stop)
                            If Retryresult = Windows.Forms.DialogResult.Abort Then
                                End
                                Exit Sub
                            ElseIf Retryresult = Windows.Forms.DialogResult.Ignore Then
                                Dim Ignorerestresult As DialogResult = MessageBox.Show("Ignore Future errors of this type?", "Ignore?", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                                If Ignorerestresult = Windows.Forms.DialogResult.Yes Then
                                    IgnorenotexistsError = True
                                End If
                                Exit Sub
                            ElseIf Retryresult = Windows.Forms.DialogResult.Retry Then
                            Else
                                Exit Sub
                            End If
                        End If
                    Loop

                End If
            Else
                ' Default output name adds ".PDF" to the input, so "C:\a.doc" becomes
                ' "C:\a.doc.PDF".
                If OutFile = "" Then
                    OutFile = InFile & ".PDF"
                End If
                If proclist Then
                    Message.postmessage("Converting File " & currentrecord.ToString & " of " & RecordstoPrint.ToString)
                Else
                    Message.postmessage("Converint " & InFile & " to " & OutFile)
                End If
                PDFConverter.Convert(InFile, OutFile)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Skips the first argument, which is the program path, and parses every other argument like a
    ''' line of Config.inf. It returns True when any argument was given.
    ''' </summary>
    Private Function Processcommandline() As Boolean
        Dim isprogrampath As Boolean = True
        Dim hasinput As Boolean
        For Each line As String In Environment.GetCommandLineArgs()
            If isprogrampath Then isprogrampath = False Else Processcommandlinestring(line) : hasinput = True
        Next
        ' With no arguments, it prints every record from ListFile.LST in the program's base folder
        ' and reports input only if that file exists, so otherwise Main calls errorexit.
        If Environment.GetCommandLineArgs().Length = 1 Then
            Printopt = True
            ListFile = AppDomain.CurrentDomain.BaseDirectory() & "ListFile.LST"
            CurrentPrintersettings.ToPage = CurrentPrintersettings.MaximumPage
            If File.Exists(ListFile) Then
                hasinput = True
            Else
                hasinput = False
            End If
        Else
            ' When neither P nor C chose a mode, it infers one. A list file means print, an input
            ' without an output means print, and both together mean convert. For example,
            ' "I:a.doc" "O:a.pdf" converts.
            If Printopt = False And Convert = False Then
                If ListFile <> "" Then
                    Printopt = True
                ElseIf InFile = "" Then
                    MessageBox.Show("You myst supply a listfile or source file")
                ElseIf OutFile = "" Then
                    Printopt = True
                Else
                    Convert = True
                End If
            End If
        End If
        If Printopt Then
            Message.postmessage("Printing Documents")
        Else
            Message.postmessage("Converting To PDF")
        End If
        Return hasinput
    End Function
    ''' <summary>
    ''' Looks for Config.inf in the startup folder, parses each line as an option, and returns
    ''' whether any option set hassetting. The StreamReader detects the encoding from a byte order
    ''' mark, and its name is posted.
    ''' </summary>
    Private Function ProcessINIFIle() As Boolean
        Dim FileName As String = GetPath("Config")
        If File.Exists(FileName & ".inf") Then
            ' Create an instance of StreamReader to read from a file.
            Using sr As StreamReader = New StreamReader(FileName & ".inf", True)
                Dim line As String
                line = sr.ReadLine
                Dim encoding As System.Text.Encoding = sr.CurrentEncoding
                Message.postmessage(encoding.EncodingName)
                Do While Not line Is Nothing
                    Processcommandlinestring(line)
                    line = sr.ReadLine
                Loop
            End Using
            Return hassetting
        Else
            Return False
        End If
    End Function
    Private Sub Processcommandlinestring(ByVal line As String)
        ' Strips CR, LF and NUL characters so lines from files and arguments compare alike.
        line = line.Replace(Chr(13), "")
        line = line.Replace(Chr(10), "")
        line = line.Replace(Chr(0), "")
        line = line.Replace(Chr(0), "")
        Dim element As String
        ' The first character picks the option, and its value starts at index 2. For example
        ' "I:C:\a.pdf" sets InFile to "C:\a.pdf". An empty line picks no option.
        element = Left(line, 1).ToUpper
        ' Most values are taken after the two-character prefix. N uses Val, so text that is not
        ' numeric gives 0. L takes a value only when the line is longer than two characters. G
        ' never sets hassetting, so a Config.inf holding only G lines returns False. It asks for a
        ' log file at once, and "G:V" in any case turns on verbose logging. T strips quotes from
        ' the path.
        Select Case element
            Case "F"
                ListFile = line.Substring(2)
                ListFile = ListFile.Replace(Chr(34), "")
                hassetting = True
            Case "C"
                If Printopt = False Then
                    Convert = True
                    hassetting = True
                End If
            Case "P"
                Convert = False
                Printopt = True
                hassetting = True
            Case "I"
                InFile = line.Substring(2)
                hassetting = True
            Case "O"
                OutFile = line.Substring(2)
                hassetting = True
            Case "S"
                PrintSettings = True
                hassetting = True
            Case "N"
                RecordstoPrint = Val(line.Substring(2))
                CurrentPrintersettings.ToPage = RecordstoPrint
                CurrentPrintersettings.MaximumPage = RecordstoPrint
                hassetting = True
            Case "H"
                Header = line.Substring(2)
                hassetting = True
            Case "X"
                CurrentPrintersettings.PrinttoPDF = True
                hassetting = True
            Case "D"
                CurrentPrintersettings.AddPageNumber = True
                hassetting = True
            Case "L"
                XMLFILE = True
                hassetting = True
                If line.Length > 2 Then ListFile = line.Substring(2)
            Case "W"
                Waitatend = True
                diagnosticsmode = True
                Message.diagnosticsmode = True
                hassetting = True
            Case "V"
                hassetting = True
                Convert = True
                svgconvert = True
            Case "G"
                Log = True
                Message.Log = True
                If line.ToUpper = "G:V" Then
                    Message.LogVerbose = True
                    LogVerbose = True
                End If
                Message.Filename = GetFileName("Log")
            Case "T"
                InFile = line.Substring(2)
                InFile = InFile.Replace(Chr(34), "")
                hassetting = True
                TestFile = True
        End Select
    End Sub

    ''' <summary>
    ''' Removes quotes, CR, LF and tabs. It returns drive paths ("C:..."), UNC paths, and names
    ''' starting with "file:" or "http:" unchanged, and an empty name as empty. Other names are
    ''' joined to the startup folder, and each leading "..\" moves up one folder. For example, from
    ''' C:\App\Bin, "..\data\x.lst" becomes C:\App\data\x.lst.
    ''' </summary>
    Private Function GetPath(ByVal FileName As String) As String
        FileName = FileName.Replace(Chr(34), "")
        FileName = FileName.Replace(Chr(13), "")
        FileName = FileName.Replace(Chr(10), "")
        FileName = FileName.Replace(Chr(9), "")
        If FileName = "" Then
        ElseIf Mid(FileName, 2, 1) = ":" Then
            Return FileName
        ElseIf Left(FileName, 2) = "\\" Then
            Return FileName
        ElseIf Left(FileName, 5).ToUpper = "FILE:" Then
            Return FileName
        ElseIf Left(FileName, 5).ToUpper = "HTTP:" Then
            Return FileName
        Else
            Dim Dir As String = System.Windows.Forms.Application.StartupPath
            Dim directory As New DirectoryInfo(Dir)
            While Left(FileName, 3) = "..\"
                FileName = FileName.Substring(3)
                Dir = directory.Parent.FullName()
                directory = New DirectoryInfo(Dir)
            End While
            FileName = Path.Combine(Dir, FileName)
        End If
        Return FileName
    End Function
    ''' <summary>
    ''' Replaces all shown messages with an explanation that no list file was found, waits for a
    ''' key, then ends the process immediately.
    ''' </summary>
    Private Sub errorexit()
        Message.clear()
        Message.postmessage("")
        Message.postmessage("Error")
        Message.postmessage("Unable to find list file for processing")
        Message.postmessage("If you are running the printer from Firefox you will recieve this error")
        Message.postmessage("Open the binder folder in explorer, browse to the binder sub folder")
        Message.postmessage("and run the AlvaVio.exe file manualy.")
        Message.waitmsg("press any key to exit")

        End
    End Sub
    ''' <summary>
    ''' Shows a save dialog filtered to the given extension, which is also added to names typed
    ''' without one. It returns the dialog's FileName, which is empty when the user cancels. Main
    ''' uses it for log files and merged PDF names.
    ''' </summary>
    Public Function GetFileName(ByVal extension As String) As String
        Dim SaveFileDialog As New SaveFileDialog()
        SaveFileDialog.DefaultExt = extension
        SaveFileDialog.Filter = extension & " files (*." & extension & ")|*." & extension
        SaveFileDialog.ShowDialog()
        Return SaveFileDialog.FileName
    End Function
    ''' <summary>
    ''' Writes the exception's message, source, stack and target to the message output, then pauses
    ''' so the details can be read before the runtime ends.
    ''' </summary>
    Public Sub MyExceptionHandler(ByVal sender As Object, ByVal args As UnhandledExceptionEventArgs)
        Dim exception As System.Exception
        exception = DirectCast(args.ExceptionObject, System.Exception)
        Message.postmessage("Exception: " & exception.Message)
        Message.postmessage("Runtime terminating: ", args.IsTerminating)
        Message.postmessage("Source: " & exception.Source)
        Message.postmessage("Stack Trace: " & exception.StackTrace)
        Message.postmessage("Target: " & exception.TargetSite.Name)
        Message.pauseDiag()
    End Sub
    ''' <summary>
    ''' Set when the user chooses to ignore future missing-file errors, and kept for the rest of the
    ''' run, including later copies.
    ''' </summary>
    Private IgnorenotexistsError As Boolean = False
End Module
