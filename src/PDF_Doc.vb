Imports WebSupergoo.ABCpdf8

''' <summary>
''' Base of the PDF classes: the shared objects, the margins, the HTML engine, error handling with the
''' Abort/Retry/Ignore prompt, and printing of the current document.
''' </summary>
Public Class PDF_Doc
    Inherits WebSupergoo.ABCpdf8.Doc
    Protected DiagMode As Boolean
    Protected Message As MessagePoster = MessagePoster.Instance
    Protected tfc As tempfilecollection = tempfilecollection.Instance
    Protected FT As File_Typer = File_Typer.Instance
    Protected CurrentPrintersettings As UnifiedPrinterSettings = UnifiedPrinterSettings.Instance
    Protected Errorlst As ErrorFileList = ErrorFileList.Instance
    ''' <summary>
    ''' Resolution for rendering; RotatePage raises it while it works and puts 72 back.
    ''' </summary>
    Protected DPI As Integer = 72
    ''' <summary>
    ''' Margins, in points, that text and HTML pages are inset by: half an inch.
    ''' </summary>
    Protected inset_Side As Double = 36
    Protected Inset_Top As Double = 36
    Protected DefaultHTMLEngine As EngineType = EngineType.MSHtml
    ''' <summary>
    ''' Errors on the current attempt; callers reset it after each attempt. Retry stops at MaxRetries.
    ''' </summary>
    Protected ExceptionsThrown As Integer = 0
    Private Const MaxRetries As Integer = 3
    Private printedpage As Integer

    Sub New(DiagnosticsMode As Boolean)
        DiagMode = DiagnosticsMode
        If System.IO.File.Exists(System.IO.Path.Combine(My.Application.Info.DirectoryPath, "ABCGecko.dll")) Then
            DefaultHTMLEngine = EngineType.Gecko
        End If
        Current_HTMLEngine = DefaultHTMLEngine
    End Sub

    Public Property DiagnosticsMode() As Boolean
        Get
            Return DiagMode
        End Get
        Set(ByVal value As Boolean)
            DiagMode = value
        End Set
    End Property

    Protected Property Current_HTMLEngine() As EngineType
        Get
            Return HtmlOptions.Engine
        End Get
        Set(ByVal value As EngineType)
            HtmlOptions.Engine = value
        End Set
    End Property

    ''' <summary>
    ''' One empty 8.5 x 11 page.
    ''' </summary>
    Protected ReadOnly Property blank_page() As BlankDoc
        Get
            Return New BlankDoc
        End Get
    End Property

    Protected Sub ThrowException(ByVal ex As Exception, ByVal FileName As String, ByVal Header As String)
        ThrowException(ex.GetType.Name, ex.Message, FileName, Header)
    End Sub

    ''' <summary>
    ''' With ignoreall set the error is only recorded in the error list. Otherwise Abort ends the
    ''' program, Retry redoes the work until MaxRetries errors, and Ignore records the error and can
    ''' set ignoreall.
    ''' </summary>
    Protected Sub ThrowException(ByVal exceptiontype As String, ByVal exception_Message As String, ByVal FileName As String, ByVal Header As String)
        ExceptionsThrown += 1
        Message.postmessage(exceptiontype & ": " & exception_Message & " " & FileName)
        If Errorlst.ignoreall Then
            RecordError(FileName, exception_Message)
            Exit Sub
        End If
        Select Case Message.Messagebox(exceptiontype & ": " & exception_Message & vbCrLf & FileName, "ERROR", MessageBoxButtons.AbortRetryIgnore, MessageBoxIcon.Error)
            Case DialogResult.Abort
                End
            Case DialogResult.Retry
                If ExceptionsThrown < MaxRetries Then
                    RetryException(FileName, Header)
                Else
                    RecordError(FileName, exception_Message)
                End If
            Case Else
                RecordError(FileName, exception_Message)
                If Message.Messagebox("Ignore Future errors of this type?", "Ignore?", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                    Errorlst.ignoreall = True
                End If
        End Select
    End Sub

    Private Sub RecordError(ByVal FileName As String, ByVal exception_Message As String)
        Errorlst.AppendLine(FileName & ": " & exception_Message)
    End Sub

    ''' <summary>
    ''' Redoes the work that failed. The base class has nothing to redo, so it records the file.
    ''' </summary>
    Protected Overridable Sub RetryException(ByVal filename As String, ByVal header As String)
        RecordError(filename, "not retried")
    End Sub

    Public Function TestEncrypted(ByVal FileName As String) As Boolean
        Return System.IO.File.ReadAllText(FileName, System.Text.Encoding.GetEncoding("ISO-8859-1")).Contains("/Encrypt")
    End Function

    ''' <summary>
    ''' A one-page PDF in the temp collection that stands in for an encrypted file.
    ''' </summary>
    Public Function EncryptedPlaceHolder(ByVal FileName As String) As String
        Dim placeholder As String = tfc.AddExtension("PDF", False)
        Dim notice As New PDF_Doc(DiagMode)
        notice.Rect.Inset(inset_Side, Inset_Top)
        notice.FontSize = 14
        notice.AddText("This file is encrypted and was left out of the binder:" & vbLf & FileName)
        notice.Save(placeholder)
        Return placeholder
    End Function

    ''' <summary>
    ''' Writes MediaBox to the current page, and with SetCropBox its CropBox as well.
    ''' </summary>
    Public Sub resizecurrentpage(ByVal SetCropBox As Boolean)
        SetInfo(Page, "/MediaBox:Rect", MediaBox.String)
        If SetCropBox Then
            SetInfo(Page, "/CropBox:Rect", MediaBox.String)
        End If
    End Sub

    ''' <summary>
    ''' Puts Header at the top of every page, then prints one copy of every page as an image on
    ''' the chosen printer.
    ''' </summary>
    Public Sub PrintCurrDoc(ByVal DocumentName As String, ByVal Header As String)
        If Header <> "" Then
            For i As Integer = 1 To PageCount
                PageNumber = i
                Rect.String = MediaBox.String
                Rect.Inset(inset_Side, 10)
                HPos = 1
                VPos = 0
                FontSize = 12
                AddText(Header)
            Next
        End If
        Dim printdoc As New System.Drawing.Printing.PrintDocument
        printdoc.DocumentName = DocumentName
        If CurrentPrintersettings.PrinterName <> "" Then printdoc.PrinterSettings.PrinterName = CurrentPrintersettings.PrinterName
        printdoc.PrinterSettings.Duplex = CurrentPrintersettings.Duplex
        printedpage = 0
        AddHandler printdoc.PrintPage, AddressOf PrintPage
        printdoc.Print()
    End Sub

    Private Sub PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        printedpage += 1
        PageNumber = printedpage
        Rect.String = MediaBox.String
        Rendering.DotsPerInch = DPI
        Using pagebitmap As Bitmap = Rendering.GetBitmap
            e.Graphics.DrawImage(pagebitmap, e.PageBounds)
        End Using
        e.HasMorePages = printedpage < PageCount
    End Sub

    ''' <summary>
    ''' Reads the file and visits every page's boxes and rotation; False when the file or a page
    ''' can't be read. With ShowPages each page's figures are posted, else only in diagnostics.
    ''' </summary>
    Public Function scannpages(ByVal FileName As String, ByVal ShowPages As Boolean) As Boolean
        Try
            Read(FileName)
            For i As Integer = 1 To PageCount
                PageNumber = i
                Dim figures As String = "Page " & i & ": MediaBox " & MediaBox.String & " CropBox " & CropBox.String & " Rotate " & GetInfo(Page, "/Rotate")
                If ShowPages Then Message.postmessage(figures) Else Message.postdiagmessage(figures)
            Next
            Return True
        Catch ex As Exception
            Message.postdiagmessage(ex.Message)
            Return False
        End Try
    End Function
End Class
