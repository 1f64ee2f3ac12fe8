' Stand-in for the ABCpdf 8 library's Doc class (WebSupergoo.ABCpdf8), a commercial Windows library
' that can't be had here. It holds only the members that AlvaVio calls, written from those callers:
' PDF reading, writing, page import and drawing are handed to PDFsharp, SVG drawing to the Svg package
' and page rendering to poppler's pdftoppm. HTML is not rendered: see HtmlStandIn.vb.
Imports PdfSharp.Fonts

Namespace WebSupergoo.ABCpdf8

    Public Enum UnitType
        Points
        Point = Points
        Inches
        Pixel
    End Enum

    Public Enum EngineType
        MSHtml
        Gecko
    End Enum

    Public Class PDFException
        Inherits Exception
        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    ''' <summary>
    ''' The licence check of the library. Here it always refuses: no key is accepted.
    ''' </summary>
    Public Class XSettings
        Public Shared ReadOnly Property LicenseType As Integer
            Get
                Return 0
            End Get
        End Property
        Public Shared ReadOnly Property LicenseValid As Boolean
            Get
                Return False
            End Get
        End Property
        Public Shared Sub InstallLicense(key As String)
        End Sub
    End Class

    Public Class Doc
        Friend pdf As PdfDocument
        Private cur As PdfDictionary
        Public Units As UnitType = UnitType.Points
        Public TopDown As Boolean = False
        Public ReadOnly MediaBox As XRect
        Public ReadOnly CropBox As XRect
        Public ReadOnly Rect As XRect
        Public HPos As Double = 0
        Public VPos As Double = 0
        Public FontSize As Double = 10
        Public ReadOnly Color As New XColor
        Public ReadOnly TextStyle As New XTextStyle
        Public ReadOnly Transform As New XTransform
        Public ReadOnly Rendering As XRendering
        Public ReadOnly HtmlOptions As New XHtmlOptions
        Public ReadOnly SaveOptions As New XSaveOptions
        Public ReadOnly Form As XForm
        ' Text still to be placed, by the id that AddHtml or AddImageToChain returned.
        Private chains As New Dictionary(Of Integer, List(Of String))
        Private lastId As Integer = 0

        Shared Sub New()
            If GlobalFontSettings.FontResolver Is Nothing Then
                GlobalFontSettings.FontResolver = New PdfSharp.Snippets.Font.FailsafeFontResolver()
            End If
        End Sub

        Public Sub New()
            MediaBox = New XRect(Me)
            CropBox = New XRect(Me)
            Rect = New XRect(Me)
            Rendering = New XRendering(Me)
            Form = New XForm(Me)
            Clear()
        End Sub

        ''' <summary>
        ''' Empties the document to one blank Letter page, with Rect equal to it and no transform.
        ''' </summary>
        Public Sub Clear()
            pdf = New PdfDocument()
            chains.Clear()
            Transform.Matrix = New PD.XMatrix()
            MediaBox.SetPoints(0, 0, 612, 792)
            AddPage()
            Rect.SetPoints(0, 0, 612, 792)
        End Sub

        Friend ReadOnly Property Scale As Double
            Get
                Select Case Units
                    Case UnitType.Inches
                        Return 72
                    Case UnitType.Pixel
                        Return 0.05
                    Case Else
                        Return 1
                End Select
            End Get
        End Property

        Private Function IdOf(obj As PdfObject) As Integer
            If obj Is Nothing Then Return 0
            Return PdfInternals.GetObjectNumber(obj)
        End Function

        Private Function ObjectOf(id As Integer) As PdfDictionary
            If id = 0 Then Return Nothing
            Return TryCast(pdf.Internals.GetObject(New PdfObjectID(id)), PdfDictionary)
        End Function

        Private ReadOnly Property CurrentPage As PdfPage
            Get
                Return TryCast(cur, PdfPage)
            End Get
        End Property

        Public Property Page As Integer
            Get
                Return IdOf(cur)
            End Get
            Set(value As Integer)
                cur = ObjectOf(value)
                ReadBoxes()
            End Set
        End Property

        Public Property PageNumber As Integer
            Get
                Return PageNumberOf(cur)
            End Get
            Set(value As Integer)
                If value < 1 OrElse value > pdf.PageCount Then
                    Throw New PDFException("Page number " & value & " is outside 1 to " & pdf.PageCount & ".")
                End If
                cur = pdf.Pages(value - 1)
                ReadBoxes()
            End Set
        End Property

        Public ReadOnly Property PageCount As Integer
            Get
                Return pdf.PageCount
            End Get
        End Property

        Public ReadOnly Property Root As Integer
            Get
                Return IdOf(pdf.Internals.Catalog)
            End Get
        End Property

        ''' <summary>
        ''' MediaBox and CropBox show the current page's boxes; a page without a CropBox shows its
        ''' MediaBox.
        ''' </summary>
        Private Sub ReadBoxes()
            Dim p As PdfPage = CurrentPage
            If p Is Nothing Then Return
            Dim mb As PdfRectangle = p.MediaBox
            MediaBox.SetPoints(mb.X1, mb.Y1, mb.X2, mb.Y2)
            If p.Elements.ContainsKey("/CropBox") Then mb = p.Elements.GetRectangle("/CropBox")
            CropBox.SetPoints(mb.X1, mb.Y1, mb.X2, mb.Y2)
        End Sub

        ''' <summary>
        ''' A page of MediaBox's size at the end, or at the 1-based position; it becomes current.
        ''' </summary>
        Public Function AddPage() As Integer
            Return AddPage(pdf.PageCount + 1)
        End Function

        Public Function AddPage(position As Integer) As Integer
            Dim p As PdfPage = pdf.Pages.Insert(Math.Max(0, Math.Min(position - 1, pdf.PageCount)))
            p.MediaBox = New PdfRectangle(New PD.XPoint(MediaBox.L, MediaBox.B), New PD.XPoint(MediaBox.R, MediaBox.T))
            cur = p
            ReadBoxes()
            Return IdOf(p)
        End Function

        Public Sub Delete(id As Integer)
            Dim p As PdfPage = TryCast(ObjectOf(id), PdfPage)
            If p Is Nothing Then Return
            Dim index As Integer = PageNumberOf(p)
            pdf.Pages.Remove(p)
            If p Is cur Then
                cur = If(pdf.PageCount = 0, Nothing, pdf.Pages(Math.Min(index, pdf.PageCount) - 1))
                ReadBoxes()
            End If
        End Sub

        Private Function PageNumberOf(p As PdfDictionary) As Integer
            For i As Integer = 0 To pdf.PageCount - 1
                If pdf.Pages(i) Is p Then Return i + 1
            Next
            Return 0
        End Function

        ''' <summary>
        ''' Reads one entry of an object: "/Key:Num" gives the number as text, "/Key:Ref" and a bare
        ''' "Key" holding a reference give the id referred to; "" where the object has no such entry.
        ''' </summary>
        Public Function GetInfo(id As Integer, path As String) As String
            Dim obj As PdfDictionary = ObjectOf(id)
            If obj Is Nothing Then Return ""
            Dim key As String = "/" & path.Split(":"c)(0).Replace("*", "").TrimStart("/"c)
            Dim item As PdfItem = obj.Elements(key)
            If item Is Nothing Then Return ""
            If TypeOf item Is PdfReference Then Return CType(item, PdfReference).ObjectNumber.ToString
            If TypeOf item Is PdfObject AndAlso CType(item, PdfObject).IsIndirect Then Return IdOf(CType(item, PdfObject)).ToString
            Return item.ToString
        End Function

        Public Function GetInfoInt(id As Integer, path As String) As Integer
            Return CInt(Val(GetInfo(id, path)))
        End Function

        ''' <summary>
        ''' "/Key:Rect" takes "left bottom right top" or a Rectangle's text, in the current units;
        ''' any other key takes a number.
        ''' </summary>
        Public Sub SetInfo(id As Integer, path As String, value As String)
            Dim obj As PdfDictionary = ObjectOf(id)
            If obj Is Nothing Then Throw New PDFException("No object " & id & ".")
            Dim parts() As String = path.Split(":"c)
            Dim key As String = "/" & parts(0).TrimStart("/"c)
            If parts.Length > 1 AndAlso parts(1) = "Rect" Then
                Dim n As New List(Of Double)
                For Each m As Text.RegularExpressions.Match In Text.RegularExpressions.Regex.Matches(value, "-?[0-9.]+")
                    n.Add(Val(m.Value) * Scale)
                Next
                If value.Contains("Width") Then n(2) += n(0) : n(3) += n(1)
                obj.Elements(key) = New PdfRectangle(New PD.XPoint(n(0), n(1)), New PD.XPoint(n(2), n(3)))
            Else
                obj.Elements(key) = New PdfInteger(CInt(Val(value)))
            End If
            If obj Is cur Then ReadBoxes()
        End Sub

        Public Sub SetInfo(id As Integer, path As String, value As Long)
            SetInfo(id, path, value.ToString)
        End Sub

        ''' <summary>
        ''' Draws on the current page in PDF space: points, y up, the Transform applied.
        ''' </summary>
        Private Function PageGraphics() As PD.XGraphics
            If CurrentPage Is Nothing Then Throw New PDFException("No current page.")
            Dim gfx As PD.XGraphics = PD.XGraphics.FromPdfPage(CurrentPage, PD.XGraphicsPdfPageOptions.Append)
            gfx.TranslateTransform(0, CurrentPage.Height.Point)
            gfx.ScaleTransform(1, -1)
            gfx.MultiplyTransform(Transform.Matrix, PD.XMatrixOrder.Prepend)
            Return gfx
        End Function

        Private Function NewId() As Integer
            lastId += 1
            Return lastId
        End Function

        ''' <summary>
        ''' Draws the text in Rect at FontSize, Color and TextStyle, placed by HPos and VPos.
        ''' </summary>
        Public Function AddText(text As String) As Integer
            Dim lines As New List(Of String)(text.Replace(vbCrLf, vbLf).Split(ChrW(10)))
            PlaceLines(lines, VPos)
            Return NewId()
        End Function

        Public Function AddHtml(html As String) As Integer
            Return StartChain(HtmlStandIn.ToLines(html))
        End Function

        ''' <summary>
        ''' An .svg file is drawn into Rect; any other page goes to the HTML stand-in.
        ''' </summary>
        Public Function AddImageUrl(url As String) As Integer
            Dim file As String = url
            If file.StartsWith("file://", StringComparison.OrdinalIgnoreCase) Then file = file.Substring(7)
            If Not IO.File.Exists(file) Then Throw New PDFException("Unable to load " & url)
            If Path.GetExtension(file).ToUpper = ".SVG" Then
                DrawSvg(file)
                Return NewId()
            End If
            Return AddHtml(IO.File.ReadAllText(file))
        End Function

        Private Function StartChain(lines As List(Of String)) As Integer
            PlaceLines(lines, 0)
            Dim id As Integer = NewId()
            If lines.Count > 0 Then chains(id) = lines
            Return id
        End Function

        Public Function Chainable(id As Integer) As Boolean
            Return chains.ContainsKey(id)
        End Function

        Public Function AddImageToChain(id As Integer) As Integer
            Dim lines As List(Of String) = chains(id)
            chains.Remove(id)
            Return StartChain(lines)
        End Function

        ''' <summary>
        ''' Places as many lines as fit in Rect, wrapping long ones, and removes them from the list. A line
        ''' needs FontSize of height, and each further line FontSize * 1.2.
        ''' </summary>
        Private Sub PlaceLines(lines As List(Of String), vertical As Double)
            Dim font As New PD.XFont("Arial", FontSize, If(TextStyle.Bold, PD.XFontStyleEx.Bold, PD.XFontStyleEx.Regular))
            Dim lineHeight As Double = FontSize * 1.2
            Using gfx As PD.XGraphics = PageGraphics()
                Dim placed As New List(Of String)
                Dim width As Double = Rect.R - Rect.L
                While lines.Count > 0 AndAlso placed.Count * lineHeight + FontSize <= Rect.T - Rect.B + 0.01
                    Dim line As String = lines(0).Replace(vbTab, "    ")
                    Dim fit As Integer = line.Length
                    While fit > 1 AndAlso gfx.MeasureString(line.Substring(0, fit), font).Width > width
                        Dim space As Integer = line.LastIndexOf(" "c, fit - 1, fit - 1)
                        fit = If(space > 0, space, fit - 1)
                    End While
                    placed.Add(line.Substring(0, fit))
                    If fit < line.Length Then lines(0) = line.Substring(fit).TrimStart() Else lines.RemoveAt(0)
                End While
                Dim top As Double = Rect.T - (Rect.T - Rect.B - (placed.Count - 1) * lineHeight - FontSize) * vertical
                Dim brush As New PD.XSolidBrush(Color.Value)
                For i As Integer = 0 To placed.Count - 1
                    Dim x As Double = Rect.L + (width - gfx.MeasureString(placed(i), font).Width) * HPos
                    Dim baseline As Double = top - i * lineHeight - FontSize
                    Dim state As PD.XGraphicsState = gfx.Save()
                    gfx.TranslateTransform(x, baseline)
                    gfx.ScaleTransform(1, -1)
                    gfx.DrawString(placed(i), font, brush, 0, 0)
                    gfx.Restore(state)
                Next
            End Using
        End Sub

        Public Sub FrameRect()
            Using gfx As PD.XGraphics = PageGraphics()
                gfx.DrawRectangle(New PD.XPen(Color.Value, 1), New PD.XRect(Rect.L, Rect.B, Rect.R - Rect.L, Rect.T - Rect.B))
            End Using
        End Sub

        Public Sub FrameRect(rounded As Boolean)
            FrameRect()
        End Sub

        ''' <summary>
        ''' Draws an image with its top-left corner at (left, top), in PDF space.
        ''' </summary>
        Private Sub DrawImage(image As PD.XImage, left As Double, top As Double, width As Double, height As Double)
            Using gfx As PD.XGraphics = PageGraphics()
                gfx.IntersectClip(New PD.XRect(Rect.L, Rect.B, Rect.R - Rect.L, Rect.T - Rect.B))
                gfx.TranslateTransform(left, top)
                gfx.ScaleTransform(1, -1)
                gfx.DrawImage(image, 0, 0, width, height)
            End Using
        End Sub

        Private Sub DrawImage(bitmap As Bitmap, left As Double, top As Double, width As Double, height As Double)
            Using stream As New MemoryStream
                bitmap.Save(stream, Imaging.ImageFormat.Png)
                stream.Position = 0
                DrawImage(PD.XImage.FromStream(stream), left, top, width, height)
            End Using
        End Sub

        Public Function AddImageBitmap(bitmap As Bitmap, transparent As Boolean) As Integer
            DrawImage(bitmap, Rect.L, Rect.T, Rect.R - Rect.L, Rect.T - Rect.B)
            Return NewId()
        End Function

        ''' <summary>
        ''' Draws the part of the other document's page inside area into Rect, as vectors.
        ''' </summary>
        Public Function AddImageDoc(source As Doc, pageNumber As Integer, area As XRect) As Integer
            Using stream As New MemoryStream(source.Snapshot())
                Dim form As PD.XPdfForm = PD.XPdfForm.FromStream(stream)
                form.PageNumber = pageNumber
                Dim box As PdfRectangle = source.pdf.Pages(pageNumber - 1).MediaBox
                Dim sx As Double = (Rect.R - Rect.L) / (area.R - area.L)
                Dim sy As Double = (Rect.T - Rect.B) / (area.T - area.B)
                DrawImage(form, Rect.L + (box.X1 - area.L) * sx, Rect.B + (box.Y2 - area.B) * sy, box.Width * sx, box.Height * sy)
            End Using
            Return NewId()
        End Function

        ''' <summary>
        ''' The SVG is laid out HtmlOptions.BrowserWidth pixels across Rect's width, from Rect's top.
        ''' </summary>
        Private Sub DrawSvg(file As String)
            Dim drawing As Svg.SvgDocument = Svg.SvgDocument.Open(file)
            Dim size As SizeF = drawing.GetDimensions()
            Dim browser As Double = If(HtmlOptions.BrowserWidth > 0, HtmlOptions.BrowserWidth, size.Width)
            Dim k As Double = (Rect.R - Rect.L) / browser
            Dim oversample As Integer = 4
            Using bitmap As Bitmap = drawing.Draw(CInt(size.Width * oversample), CInt(size.Height * oversample))
                DrawImage(bitmap, Rect.L, Rect.T, size.Width * k, size.Height * k)
            End Using
        End Sub

        ''' <summary>
        ''' Drawing goes straight into page content, so there is nothing left to merge.
        ''' </summary>
        Public Sub Flatten()
        End Sub

        Public Sub Read(path As String)
            Try
                pdf = PdfReader.Open(path, PdfDocumentOpenMode.Modify)
            Catch ex As Exception
                Throw New PDFException("Unable to read " & path & ": " & ex.Message)
            End Try
            chains.Clear()
            cur = If(pdf.PageCount > 0, pdf.Pages(0), Nothing)
            ReadBoxes()
        End Sub

        ''' <summary>
        ''' The document's bytes. PDFsharp closes a document that it saves, so the work goes on in a
        ''' copy read back from them; page ids may change.
        ''' </summary>
        Friend Function Snapshot() As Byte()
            Dim number As Integer = PageNumberOf(cur)
            Using stream As New MemoryStream
                pdf.Save(stream, False)
                Dim bytes() As Byte = stream.ToArray()
                pdf = PdfReader.Open(New MemoryStream(bytes), PdfDocumentOpenMode.Modify)
                cur = If(number > 0, pdf.Pages(number - 1), Nothing)
                Return bytes
            End Using
        End Function

        Public Sub Save(path As String)
            IO.File.WriteAllBytes(path, Snapshot())
        End Sub

        ''' <summary>
        ''' Adds the other document's pages at the end, with their form fields.
        ''' </summary>
        Public Sub Append(source As Doc)
            Dim other As PdfDocument = PdfReader.Open(New MemoryStream(source.Snapshot()), PdfDocumentOpenMode.Import)
            For Each p As PdfPage In other.Pages
                cur = pdf.AddPage(p)
                Form.AddFieldsOf(CurrentPage)
            Next
            ReadBoxes()
        End Sub

        ''' <summary>
        ''' The current page's Rect, rendered by pdftoppm at DotsPerInch.
        ''' </summary>
        Friend Function RenderRect(dpi As Double) As Bitmap
            Dim k As Double = dpi / 72
            Dim number As Integer = PageNumber
            Dim input As String = IO.Path.GetTempFileName()
            Dim output As String = input & "-page"
            IO.File.WriteAllBytes(input, Snapshot())
            Dim args As String = String.Format(Globalization.CultureInfo.InvariantCulture,
                "-f {0} -l {0} -r {1} -x {2} -y {3} -W {4} -H {5} -png -singlefile ""{6}"" ""{7}""",
                number, dpi, CInt((Rect.L - MediaBox.L) * k), CInt((MediaBox.T - Rect.T) * k),
                CInt((Rect.R - Rect.L) * k), CInt((Rect.T - Rect.B) * k), input, output)
            Dim start As New ProcessStartInfo("pdftoppm", args) With {.UseShellExecute = False}
            Using run As Process = Process.Start(start)
                run.WaitForExit()
                If run.ExitCode <> 0 Then Throw New PDFException("pdftoppm could not render page " & number & ".")
            End Using
            Dim result As Bitmap
            Using image As Image = Image.FromFile(output & ".png")
                result = New Bitmap(image)
            End Using
            IO.File.Delete(input)
            IO.File.Delete(output & ".png")
            Return result
        End Function
    End Class

End Namespace

Namespace WebSupergoo.ABCpdf8.Drawing

    ''' <summary>
    ''' A document that starts with no page.
    ''' </summary>
    Public Class PDFDocument
        Public ReadOnly Doc As New Doc

        Public Sub New()
            Doc.Delete(Doc.Page)
        End Sub

        Public Sub Save(path As String)
            Doc.Save(path)
        End Sub
    End Class

End Namespace
