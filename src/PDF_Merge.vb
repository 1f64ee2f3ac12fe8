' Merges HTML, text and PDF files into one output PDF held in outDoc, so Createmergedoc must run
' before Adddoc and savemergedpdf. Each Adddoc call converts HTML and text to a temporary PDF and
' swaps an encrypted PDF for a placeholder. It then reads the result into this document, adjusts
' its pages, appends them to outDoc and clears this document for the next file. The page
' adjustment bakes any rotation into the page, turns wide pages upright, and can add a side margin
' when ThreeHolePunch is set and a header band when a header is given. The helpers pass state
' through the current PageNumber and Page, so most of them set PageNumber before working.
Imports System
Imports System.Drawing
Imports WebSupergoo.ABCpdf8

Public Class PDF_Merge
    Inherits PDF_Doc
    Protected outDoc As WebSupergoo.ABCpdf8.Drawing.PDFDocument
    Dim FileType As File_Typer = File_Typer.Instance
    ''' <summary>
    ''' Once the user sets this to True, later read failures in this object only post a message and
    ''' skip the file.
    ''' </summary>
    Dim IgnoreAdddocError As Boolean = False

    Sub New(DiagnosticsMode As Boolean)
        MyBase.New(DiagnosticsMode)
        SaveOptions.Linearize = False
        SaveOptions.Remap = False
    End Sub
    Public Sub Createmergedoc()
        outDoc = New WebSupergoo.ABCpdf8.Drawing.PDFDocument()
        outDoc.Doc.HtmlOptions.Engine = DefaultHTMLEngine
        outDoc.Doc.SaveOptions.Linearize = False
        outDoc.Doc.SaveOptions.Remap = False
    End Sub
    Public Sub savemergedpdf(filename As String)
        outDoc.Save(filename)
    End Sub
    Public Enum modpagereturn
        Good
        CropBox
        Rotate
        Size
    End Enum
    Public Enum offset
        None
        Auto
        Left
        Right
        Top
    End Enum
    Public Sub Adddoc(filename As String, Header As String)
        ' An unsupported type only shows a message; the loop below still tries to read the file
        ' under its own name.
        Select Case FileType.GetFileType(filename)
            Case File_Typer.DocType.HTML
                filename = docconvert(filename)
            Case File_Typer.DocType.PDF
                If TestEncrypted(filename) Then
                    filename = EncryptedPlaceHolder(filename)
                End If
            Case File_Typer.DocType.Text
                filename = docconvert(filename)
            Case Else
                MessageBox.Show("Unsuppoerted File Type Only HTML, PDF and Text supported", "ERROR", MessageBoxButtons.OK)
        End Select
        ' Retry reads the file again. Abort ends the whole application. Ignore returns without
        ' appending anything. Once the user agrees to ignore future errors, a failed read only
        ' posts a message and returns the same way.
        While True
            Try
                Read(filename)
            Catch ex As Exception
                If IgnoreAdddocError = False Then
                    Dim Response As DialogResult = MessageBox.Show("Error Loading " + filename, "ERROR", MessageBoxButtons.AbortRetryIgnore, MessageBoxIcon.Error)

                    Message.postmessage("Error Loading " + filename)
                    Select Case Response
                        Case DialogResult.Abort
                            End
                        Case DialogResult.Ignore
                            Response = MessageBox.Show("Ignore Future errors of this type?", "Ignore?", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                            If Response = DialogResult.Yes Then
                                IgnoreAdddocError = True
                            End If
                            Return
                        Case DialogResult.Retry
                            Continue While
                    End Select
                Else
                    Message.postmessage("Error Loading " + filename)
                    Return
                End If
            End Try
            Exit While
        End While
        ' A CropBox result can come after earlier pages were changed, so the file is read again
        ' first. It is then redrawn through PDF2PDF into a temporary PDF, read again and processed
        ' with the tests turned off, so this repair happens at most once per file.
        Select Case modpages(CurrentPrintersettings.Duplex, CurrentPrintersettings.ThreeHolePunch, Header)
            Case modpagereturn.Good
            Case modpagereturn.CropBox
                Message.postmessage("Error in Source Document Repairing. This may take a few Minutes.")
                Message.pauseDiag()
                Me.Read(filename)
                filename = tfc.AddExtension("PDF", False)
                PDF2PDF(filename)
                Me.Clear()
                Me.Read(filename)
                modpages(CurrentPrintersettings.Duplex, CurrentPrintersettings.ThreeHolePunch, Header, False)
        End Select
        outDoc.Doc.Append(Me)
        ' Called on the merged document after every append, so form fields with the same name in
        ' different source documents are not joined.
        outDoc.Doc.Form.MakeFieldsUnique()
        ' Keeps each source at an even number of pages in the merge: a 3-page file gets a blank
        ' fourth page, and a 4-page file gets none.
        If CurrentPrintersettings.ForceNewPage = True Then
            If Me.PageCount Mod 2 <> 0 Then
                outDoc.Doc.Append(Me.blank_page)
            End If
        End If
        ' Clearing here leaves this document empty for the next Adddoc, which reads into it again.
        Me.Clear()
    End Sub
    ''' <summary>
    ''' Converts an HTML or text file to a temporary PDF and returns its path.
    ''' </summary>
    Private Function docconvert(filename As String) As String
        Dim TempFileName As String = tfc.AddExtension("PDF", False)
        Dim converter As New PDF_Converter(DiagMode)
        converter.Convert(filename, TempFileName)
        Return TempFileName
    End Function
    Private Function modpages(Duplexopt As System.Drawing.Printing.Duplex, Threehole As Boolean, Text As String) As modpagereturn
        Return modpages(Duplexopt, Threehole, Text, True)
    End Function

    Private Function modpages(Duplexopt As System.Drawing.Printing.Duplex, Threehole As Boolean, Text As String, RunTests As Boolean) As modpagereturn
        ' Horizontal duplex puts the margin on alternating sides, Vertical puts it at the top and
        ' Simplex on the left. Any other value leaves None, so no margin is added.
        Dim side As offset = offset.None
        Select Case Duplexopt
            Case System.Drawing.Printing.Duplex.Horizontal
                side = offset.Auto
            Case System.Drawing.Printing.Duplex.Vertical
                side = offset.Top
            Case System.Drawing.Printing.Duplex.Simplex
                side = offset.Left
        End Select

        ' With no header and no margin, nothing is changed, not even the rotation.
        If Text = "" And Threehole = False Then
            Return modpagereturn.Good
        End If
        Dim rotate As Int64
        ' Page 1's rotation, including one inherited from the pages tree, is written onto every
        ' page whose own /Rotate reads 0 or is missing. Pages with another explicit value keep it.
        rotate = get_Rotation(1)

        For i As Int64 = 1 To PageCount
            Call FixRotate(rotate, i)

        Next
        For i As Int64 = 1 To PageCount
            ' The first non-Good result stops the loop and leaves the later pages untouched for
            ' the caller to handle.
            Dim result As modpagereturn = modpage(i, Text, side, Threehole, RunTests)
            Select Case result
                Case modpagereturn.CropBox, modpagereturn.Rotate, modpagereturn.Size
                    Return result
                Case modpagereturn.Good
            End Select
        Next
        Return modpagereturn.Good
    End Function

    Private Function modpage(PageNum As Int64, header As String, borderSide As offset, addBorder As Boolean, RunTests As Boolean) As modpagereturn
        Dim holearea As Int64 = 54
        Dim bordersize As Int64 = 40 'pixels
        ' The header font size is 40 - 10 - 2 = 28, which fits inside the 30-unit-tall text box
        ' that bordersize - 10 gives.
        Dim size As Int64 = bordersize - 10 - 2
        modpage = modpagereturn.Good
        Dim rotate As Int64 = Me.get_Rotation(PageNum)

        Me.PageNumber = PageNum
        If RunTests Then
            ' The boxes are compared by their string forms, and any difference returns CropBox
            ' before this page is changed.
            If MediaBox.Rectangle.ToString = CropBox.Rectangle.ToString Then
            Else
                Message.postdiagmessage("cropbox error")
                Return modpagereturn.CropBox
            End If
        End If

        ' A rotated page is redrawn already turned, and /Rotate is then cleared so viewers do not
        ' turn it a second time.
        If rotate > 0 Then
            Call Me.RotatePage(rotate)
        End If
        Me.SetInfo(Me.Page, "/Rotate", 0)

        ' A page wider than it is tall is turned 270 degrees, so no page leaves this step wider
        ' than tall.
        If Me.MediaBox.Width > Me.MediaBox.Height Then
            Call Me.RotatePage(270)
            rotate = 90
        End If

        If DiagMode Then
            Me.Rect.String = Me.MediaBox.String
            FrameRect(True)
        End If

        ' With Auto the margin alternates: page 2 gets it on the right, page 3 on the left.
        If borderSide = offset.Auto Then
            If PageNum Mod 2 = 0 Then
                borderSide = offset.Right
            Else
                borderSide = offset.Left
            End If
        End If
        ' A left margin moves the left edge out by holearea instead of growing the width, and a
        ' header adds bordersize on top. A 612 by 792 page with a top margin and a header becomes
        ' 612 by 886.
        If addBorder = True Then
            Select Case borderSide
                Case offset.Left
                    Me.MediaBox.Left = Me.MediaBox.Left - holearea
                Case offset.Right
                    Me.MediaBox.Width = Me.MediaBox.Width + holearea
                Case offset.Top
                    Me.MediaBox.Height = Me.MediaBox.Height + holearea
            End Select
        End If

        If header <> "" Then
            Me.MediaBox.Height = Me.MediaBox.Height + bordersize
        End If

        Me.resizecurrentpage(True)

        If header <> "" Or (addBorder And borderSide = offset.Top) Then
            If addBorder = True Then

                ' With a margin, the text box is narrowed by a further holearea, so on a 666-wide
                ' page it is 666 - 10 - 54 = 602 wide. Its bottom sits bordersize + 5 below the
                ' top edge.
                Me.Rect.SetRect(5, Me.MediaBox.Height - bordersize - 5, Me.MediaBox.Width - 10 - holearea, bordersize - 10)
            Else
                Me.Rect.SetRect(5, Me.MediaBox.Height - bordersize - 5, Me.MediaBox.Width - 10, bordersize - 10)
            End If
            If header <> "" Then

                ' Pages with the margin on the right get left-aligned headers; all other pages are
                ' right-aligned.
                Select Case borderSide
                    Case offset.Right
                        Me.HPos = 0
                    Case Else
                        Me.HPos = 1
                End Select
                Dim savedColor As String
                If DiagMode Then
                    savedColor = Me.Color.String
                    Me.Color.String = "255 0 0"
                    Me.FrameRect()
                    Me.Color.String = savedColor
                End If

                Me.TextStyle.Bold = True
                Me.FontSize = size
                Me.AddText(header)
            End If
        End If

    End Function
    ''' <summary>
    ''' Renders the page at 300 DPI and turns the bitmap. It then puts the bitmap on a new page
    ''' inserted at the same position before the old page is deleted, so page order holds and the
    ''' content becomes one raster image. DPI is left at 72 afterwards, whatever it was before.
    ''' </summary>
    Private Sub RotatePage(rotation As Int64)
        Message.postmessage("Rotating Page ", PageNumber, PageCount)
        Dim PageNumold As Int64 = PageNumber
        SetInfo(Page, "/Rotate", 0)
        DPI = 300
        Rendering.DotsPerInch = DPI
        Rect.String = MediaBox.String
        Dim pageBitmap As Bitmap = Rendering.GetBitmap
        Dim t As Int64
        Dim r As Int64
        ' A quarter turn swaps the page's width and height, as it does the bitmap's.
        If rotation = 90 Or rotation = 270 Then

            t = MediaBox.Width
            r = MediaBox.Height
            MediaBox.Width = r
            MediaBox.Height = t

        End If

        Select Case rotation
            Case 90
                pageBitmap.RotateFlip(RotateFlipType.Rotate90FlipNone)
            Case 180
                pageBitmap.RotateFlip(RotateFlipType.Rotate180FlipNone)
            Case 270
                pageBitmap.RotateFlip(RotateFlipType.Rotate270FlipNone)
        End Select
        Dim currectpage As Int64 = Page
        Page = AddPage(PageNumold)
        Delete(currectpage)
        resizecurrentpage(True)
        SetInfo(Page, "/Rotate", 0)
        Rect.String = MediaBox.String
        AddImageBitmap(pageBitmap, True)
        pageBitmap.Dispose()
        DPI = 72
        Rendering.DotsPerInch = DPI

    End Sub
    Public Sub FixRotate(rotate As Int64, pagenum As Int64)
        PageNumber = pagenum
        Dim check As Int64 = Val(GetInfo(Page, "/Rotate*:Num"))
        If rotate <> check Then
            If check = 0 Then
                Me.SetInfo(Page, "/Rotate", rotate)
            End If

        End If
    End Sub
    ''' <summary>
    ''' Copies every page into a new document and saves the copy to Filename. Where the crop and
    ''' media boxes differ, only the crop box area is drawn, placed over the new page's whole media
    ''' box.
    ''' </summary>
    Private Sub PDF2PDF(Filename As String)
        Dim PDFDestdoc As PDF_Doc = New PDF_Doc(DiagMode)

        While PDFDestdoc.PageCount < PageCount
            PDFDestdoc.AddPage()
        End While

        For pagenum As Int64 = 1 To PageCount
            Me.PageNumber = pagenum
            PDFDestdoc.PageNumber = pagenum
            Dim MB As Rectangle = MediaBox.Rectangle
            Dim CB As Rectangle = CropBox.Rectangle

            If MB.ToString = CB.ToString Then
                PDFDestdoc.resizecurrentpage(True)
                PDFDestdoc.AddImageDoc(Me, pagenum, MediaBox)
            Else
                PDFDestdoc.resizecurrentpage(True)
                PDFDestdoc.Rect.String = PDFDestdoc.MediaBox.String
                Rect.String = CropBox.String
                PDFDestdoc.AddImageDoc(Me, pagenum, CropBox)

            End If

        Next
        PDFDestdoc.Save(Filename)
        PDFDestdoc.Clear()

    End Sub
    Private Function get_Rotation(pagenum As Int64) As Int64
        Dim rotation As Int64 = 0

        Me.PageNumber = pagenum
        Dim temp As String = Me.GetRotate(Me, pagenum)
        If temp = "" Then
            rotation = 0
        Else
            rotation = Convert.ToInt64(temp)
        End If
        ' The empty string reads as 0, and an inherited value of 450 comes out as 90.
        If rotation > 359 Then
            rotation = rotation - 360
        End If
        Me.PageNumber = pagenum
        Return rotation
    End Function

    Private Function GetRotate(ByRef docrot As Doc, pagenum As Integer) As String
        Dim rotate As String = GetInheritedValue(docrot, pagenum, "/Rotate*:Num")
        Me.PageNumber = pagenum
        Return rotate
    End Function

    ''' <summary>
    ''' Walks from the current page up its /Parent references until the key is found, for at most
    ''' twice the page count steps, stopping at a 0 reference. Page is used as the cursor, so
    ''' PageNumber is set again at the end to point it back at pagenum.
    ''' </summary>
    Private Function GetInheritedValue(ByRef docrot As Doc, pagenum As Integer, search As String) As String
        Dim s As String = ""
        For i As Int64 = 1 To docrot.PageCount * 2
            s = docrot.GetInfo(Page, search)
            If s.Length > 0 Then Exit For
            Page = docrot.GetInfoInt(Page, "/Parent:Ref")
            If Page = 0 Then Exit For
        Next
        Me.PageNumber = pagenum
        Return s
    End Function
End Class
