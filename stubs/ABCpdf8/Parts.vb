' Stand-in for the ABCpdf 8 library's helper types (WebSupergoo.ABCpdf8): XRect, XColor and the
' option objects that Doc hands out. Only the members that AlvaVio calls, written from those callers.

Namespace WebSupergoo.ABCpdf8

    ''' <summary>
    ''' A rectangle, kept in points and shown in its document's units.
    ''' </summary>
    Public Class XRect
        Public Enum Corner
            BottomLeft
            TopLeft
        End Enum

        Friend L, B, R, T As Double
        Private ReadOnly owner As Doc
        ''' <summary>
        ''' The corner that stays where it is when Height changes.
        ''' </summary>
        Public Pin As Corner = Corner.BottomLeft

        Friend Sub New(doc As Doc)
            owner = doc
        End Sub

        Friend Sub SetPoints(left As Double, bottom As Double, right As Double, top As Double)
            L = left : B = bottom : R = right : T = top
        End Sub

        ''' <summary>
        ''' Moves only the left edge.
        ''' </summary>
        Public Property Left As Double
            Get
                Return L / owner.Scale
            End Get
            Set(value As Double)
                L = value * owner.Scale
            End Set
        End Property

        Public ReadOnly Property Bottom As Double
            Get
                Return B / owner.Scale
            End Get
        End Property

        Public Property Width As Double
            Get
                Return (R - L) / owner.Scale
            End Get
            Set(value As Double)
                R = L + value * owner.Scale
            End Set
        End Property

        Public Property Height As Double
            Get
                Return (T - B) / owner.Scale
            End Get
            Set(value As Double)
                If Pin = Corner.TopLeft Then B = T - value * owner.Scale Else T = B + value * owner.Scale
            End Set
        End Property

        ''' <summary>
        ''' "left bottom right top" in the document's units.
        ''' </summary>
        Public Property [String] As String
            Get
                Dim s As Double = owner.Scale
                Return String.Format(Globalization.CultureInfo.InvariantCulture, "{0} {1} {2} {3}", L / s, B / s, R / s, T / s)
            End Get
            Set(value As String)
                Dim n() As String = value.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                Dim s As Double = owner.Scale
                SetPoints(Val(n(0)) * s, Val(n(1)) * s, Val(n(2)) * s, Val(n(3)) * s)
            End Set
        End Property

        Public ReadOnly Property Rectangle As Rectangle
            Get
                Return New Rectangle(CInt(Left), CInt(Bottom), CInt(Width), CInt(Height))
            End Get
        End Property

        ''' <summary>
        ''' Shrinks the rectangle by x on the left and right and by y at the bottom and top.
        ''' </summary>
        Public Sub Inset(x As Double, y As Double)
            Dim s As Double = owner.Scale
            SetPoints(L + x * s, B + y * s, R - x * s, T - y * s)
        End Sub

        ''' <summary>
        ''' With TopDown set, y is measured down from the top of the page to the top of the rectangle.
        ''' </summary>
        Public Sub SetRect(x As Double, y As Double, w As Double, h As Double)
            Dim s As Double = owner.Scale
            If owner.TopDown Then
                Dim top As Double = owner.MediaBox.T - y * s
                SetPoints(x * s, top - h * s, (x + w) * s, top)
            Else
                SetPoints(x * s, y * s, (x + w) * s, (y + h) * s)
            End If
        End Sub
    End Class

    ''' <summary>
    ''' A colour as "r g b", each 0 to 255.
    ''' </summary>
    Public Class XColor
        Friend Value As PD.XColor = PD.XColors.Black

        Public Property [String] As String
            Get
                Return Value.R & " " & Value.G & " " & Value.B
            End Get
            Set(value As String)
                Dim n() As String = value.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                Me.Value = PD.XColor.FromArgb(CInt(n(0)), CInt(n(1)), CInt(n(2)))
            End Set
        End Property
    End Class

    Public Class XTextStyle
        Public Bold As Boolean = False
    End Class

    ''' <summary>
    ''' Applies to what is drawn after it; angles turn anticlockwise.
    ''' </summary>
    Public Class XTransform
        Friend Matrix As New PD.XMatrix()

        Public Sub Rotate(angle As Double, x As Double, y As Double)
            Matrix.RotateAtAppend(angle, x, y)
        End Sub

        Public Sub Translate(x As Double, y As Double)
            Matrix.TranslateAppend(x, y)
        End Sub
    End Class

    Public Class XRendering
        Private ReadOnly owner As Doc
        Public DotsPerInch As Double = 72

        Friend Sub New(doc As Doc)
            owner = doc
        End Sub

        ''' <summary>
        ''' Rect of the current page as a bitmap at DotsPerInch.
        ''' </summary>
        Public Function GetBitmap() As Bitmap
            Return owner.RenderRect(DotsPerInch)
        End Function
    End Class

    Public Class XHtmlOptions
        Public Engine As EngineType = EngineType.MSHtml
        Public BrowserWidth As Integer = 0
    End Class

    ''' <summary>
    ''' Kept as set; PDFsharp writes the file its own way.
    ''' </summary>
    Public Class XSaveOptions
        Public Linearize As Boolean = False
        Public Remap As Boolean = True
    End Class

    Public Class XForm
        Private ReadOnly owner As Doc

        Friend Sub New(doc As Doc)
            owner = doc
        End Sub

        ''' <summary>
        ''' Renames form fields whose names repeat, by adding "_2", "_3" and so on.
        ''' </summary>
        Public Sub MakeFieldsUnique()
            If Not owner.pdf.Internals.Catalog.Elements.ContainsKey("/AcroForm") Then Return
            Dim seen As New HashSet(Of String)
            Dim fields As PdfSharp.Pdf.AcroForms.PdfAcroField.PdfAcroFieldCollection = owner.pdf.AcroForm.Fields
            For i As Integer = 0 To fields.Count - 1
                Dim field As PdfSharp.Pdf.AcroForms.PdfAcroField = fields(i)
                Dim name As String = field.Name
                Dim n As Integer = 1
                While seen.Contains(name)
                    n += 1
                    name = field.Name & "_" & n
                End While
                seen.Add(name)
                If name <> field.Name Then field.Elements.SetString("/T", name)
            Next
        End Sub

        ''' <summary>
        ''' Puts the fields of a page's widgets into the document's form, so that a page that Append
        ''' brings in keeps its fields.
        ''' </summary>
        Friend Sub AddFieldsOf(page As PdfPage)
            Dim annots As PdfArray = page.Elements.GetArray("/Annots")
            If annots Is Nothing Then Return
            Dim catalog As PdfDictionary = owner.pdf.Internals.Catalog
            For Each item As PdfItem In annots.Elements
                Dim field As PdfDictionary = TryCast(If(TypeOf item Is PdfReference, DirectCast(item, PdfReference).Value, item), PdfDictionary)
                If field Is Nothing OrElse field.Elements.GetName("/Subtype") <> "/Widget" Then Continue For
                While field.Elements.GetDictionary("/Parent") IsNot Nothing
                    field = field.Elements.GetDictionary("/Parent")
                End While
                If Not catalog.Elements.ContainsKey("/AcroForm") Then
                    Dim form As New PdfDictionary(owner.pdf)
                    form.Elements("/Fields") = New PdfArray(owner.pdf)
                    owner.pdf.Internals.AddObject(form)
                    catalog.Elements("/AcroForm") = form.Reference
                End If
                Dim fields As PdfArray = catalog.Elements.GetDictionary("/AcroForm").Elements.GetArray("/Fields")
                If Not fields.Elements.Contains(field.Reference) Then fields.Elements.Add(field.Reference)
            Next
        End Sub
    End Class

End Namespace
