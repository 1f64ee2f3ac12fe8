' Prints PDF, HTML and text files and plain strings. PrintFile checks that the file exists and
' dispatches on its detected type. HTML and text are first converted by HTML2PDF or Text2PDF into
' a new temporary PDF, and every file path ends in PrintPDF, which reads the PDF and hands it to
' PrintCurrDoc with a title built from the file name. Document_Type records which path the current
' job took, so RetryException reruns the matching method. origonalFilename holds the name passed
' to PrintFile, so errors report that file rather than a temporary one.
Imports WebSupergoo.ABCpdf8
Imports WebSupergoo.ABCpdf8.Internal
Imports System.Drawing

Public Class PDF_Printer
    Inherits PDF_Doc

    Protected origonalFilename As String
    Private Document_Type As File_Typer.DocType
    Dim PrintFont As Font


    Sub New(DiagnosticsMode As Boolean)
        MyBase.New(DiagnosticsMode)

    End Sub
    Public Sub PrintFile(FileName As String, Header As String)
        origonalFilename = FileName
        ' An empty name does nothing; a missing file with a name only posts a message.
        If IO.File.Exists(FileName) Then
            Select Case FT.GetFileType(FileName)
                Case File_Typer.DocType.PDF
                    PrintPDF(FileName, Header)
                Case File_Typer.DocType.HTML
                    PrintHTML(FileName, Header)
                Case File_Typer.DocType.Text
                    PrintText(FileName, Header)
                Case Else
                    MessageBox.Show("Unsuppoerted File Type Only HTML, PDF and Text supported", "ERROR", MessageBoxButtons.OK)
            End Select

            Clear()
        Else
            If FileName = "" Then

            Else

                Message.postmessage("The source file does not exist. " + FileName)
            End If
        End If
        ' Cleared so that a later direct call does not report this file.
        origonalFilename = ""
    End Sub
    Public Sub PrintPDF(FileName As String, Header As String)
        ' The file returned by EncryptedPlaceHolder is printed in place of an encrypted one.
        If TestEncrypted(FileName) Then
            FileName = EncryptedPlaceHolder(FileName)
        End If
        Document_Type = File_Typer.DocType.PDF
        Try
            Rendering.DotsPerInch = DPI
            Read(FileName)

            PrintCurrDoc("TorneRa Binder - " + System.IO.Path.GetFileName(FileName), Header)

            Clear()
        Catch ex As PDFException

            ThrowException(ex, origonalFilename, Header)


        Catch ex As Exception
            ThrowException(ex, origonalFilename, Header)

        End Try
        ' The counter is reset whether or not an exception was handled.
        ExceptionsThrown = 0

    End Sub

    Public Sub PrintHTML(FileName As String, Header As String)
        Dim TempFileName As String = tfc.AddExtension("PDF", False)
        Document_Type = File_Typer.DocType.HTML
        Dim conversion As New HTML2PDF(DiagMode)
        conversion.convert(FileName, TempFileName)
        PrintPDF(TempFileName, Header)
    End Sub
    Public Sub PrintText(Filename As String, Header As String)
        Document_Type = File_Typer.DocType.Text
        Dim TempFileName As String = tfc.AddExtension("PDF", False)
        Dim conversion As New Text2PDF(DiagMode)
        conversion.convert(Filename, TempFileName)
        PrintPDF(TempFileName, Header)
    End Sub
    ''' <summary>
    ''' PrintPDF, PrintHTML and PrintText each set Document_Type, so a retry follows the path of the
    ''' last job started.
    ''' </summary>
    Protected Overrides Sub RetryException(filename As String, header As String)
        Select Case Document_Type
            Case File_Typer.DocType.HTML
                PrintHTML(filename, header)
            Case File_Typer.DocType.PDF
                PrintPDF(filename, header)
            Case File_Typer.DocType.Text
                PrintText(filename, header)
        End Select
    End Sub
    ''' <summary>
    ''' The text is encoded and wrapped in pre so its characters, line breaks and spacing are kept.
    ''' It is chained onto new pages until all of it is placed, then each page is flattened before
    ''' printing.
    ''' </summary>
    Public Sub PrintString(Text As String)

        Document_Type = File_Typer.DocType.Text
        PrintFont = New Font("Arial", 10)
        Rect.Inset(inset_Side, Inset_Top)

        Rendering.DotsPerInch = DPI

        Dim html As String = "<pre>" + Net.WebUtility.HtmlEncode(Text) + "</pre>"
        Dim theID As Integer = AddHtml(html)
        While Chainable(theID)
            Page = AddPage()
            theID = AddImageToChain(theID)
        End While

        ' Flattening runs after the chaining, so it covers every page that was added.
        For i As Integer = 1 To PageCount
            PageNumber = i
            Flatten()
        Next
        PrintCurrDoc("Error Log", "")


        Clear()
        PrintFont.Dispose()
    End Sub
End Class
