' Converts a plain-text file to PDF. convert stores the output path, and loadText reads the whole
' file, HTML-encodes it inside pre tags, chains it over new pages and flattens each one; convert
' then saves and clears. Outputfile lets RetryException rerun convert to the same destination.
' PrintFont and FiletoPrint are Shared, so all Text2PDF instances use the same two fields.
Imports WebSupergoo.ABCpdf8
Imports WebSupergoo.ABCpdf8.Internal
Imports System.Drawing
Imports System.IO

Public Class Text2PDF
    Inherits PDF_Doc
    Protected success As Boolean = False
    Private Shared PrintFont As Font
    Private Shared FiletoPrint As StreamReader
    Private Outputfile As String

    Sub New(DiagnosticsMode As Boolean)
        MyBase.New(DiagnosticsMode)

    End Sub
    Public Function convert(FileIn As String, FileOut As String) As Boolean
        success = False
        Outputfile = FileOut
        loadText(FileIn)
        Save(FileOut)
        Clear()
        Return success
    End Function
    Private Sub loadText(ByVal FIlename As String)
        PrintFont = New Font("Arial", 10)
        FiletoPrint = New StreamReader(FIlename)
        Try
            Rect.Inset(inset_Side, Inset_Top)
            Rendering.DotsPerInch = DPI
            ' The whole file is read into memory at once, and encoded so its characters are kept.
            Dim html As String = "<pre>" + Net.WebUtility.HtmlEncode(FiletoPrint.ReadToEnd) + "</pre>"
            Dim theID As Integer = AddHtml(html)
            ' The reader is closed as soon as the text has been taken, and each catch closes it
            ' too.
            FiletoPrint.Close()
            While Chainable(theID)
                Page = AddPage()
                theID = AddImageToChain(theID)
            End While

            For i As Integer = 1 To PageCount
                PageNumber = i
                Flatten()
            Next
        Catch ex As PDFException
            FiletoPrint.Close()
            ThrowException(ex, FIlename, "")

        Catch ex As Exception
            FiletoPrint.Close()
            ThrowException(ex, FIlename, "")

        End Try
        PrintFont.Dispose()
        ' This is also reached after a catch whose ThrowException call returns.
        success = True


    End Sub
    Protected Overrides Sub RetryException(filename As String, header As String)
        convert(filename, Outputfile)
    End Sub
End Class
