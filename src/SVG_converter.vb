' Places SVG files onto pages of a PDF using the Gecko HTML engine, then saves the PDF. Callers
' give positions and sizes in hundredths of an inch to ConvertSVG100, which turns them into twips.
' LoadSVG then makes sure the target page exists at the requested size, and LoadSVGint draws the
' SVG into the given rectangle. With rotate set, the SVG is first rendered in a separate document,
' bitmapped at 300 DPI and turned a quarter turn before it is placed. SaveSVG writes the file and
' marks the pages tree rotated 270 when rotate is set.
Imports WebSupergoo.ABCpdf8
Imports WebSupergoo.ABCpdf8.Internal
Imports System.Drawing

Public Class SVG_converter
    Inherits PDF_Doc
    Private diagcnt As Int64 = 0
    Sub New(DiagnosticsMode As Boolean)
        MyBase.New(DiagnosticsMode)
        Units = UnitType.Pixel
        ' The Gecko library is looked for beside the executable; without it, the diagnostics pause
        ' and End stops the whole application.
        If System.IO.File.Exists(My.Application.Info.DirectoryPath + "\ABCGecko.dll") Then
            HtmlOptions.Engine = EngineType.Gecko
            Message.PostOnce("Gecko", "Gecko engine found.")
        Else
            Message.postmessage("Gecko Engine Not installed contact EllaLix support.")
            Message.pauseDiag()
            End
        End If
    End Sub
    Public Sub ConvertSVG100(Filename As String, offsetl As Int64, offsett As Int64, svgwidth As Int64, svgheight As Int64, rotate As Boolean, PageWidth As Int64, PageHeight As Int64, pagenum As Int64, ImageW As Int64, ImageH As Int64)
        ' Each length goes from hundredths to inches to twips, so 850 becomes 8.5 inches and 12240
        ' twips.
        ConvertSVG(Filename, HundredthsInchtoTwip(offsetl), HundredthsInchtoTwip(offsett), HundredthsInchtoTwip(svgwidth), HundredthsInchtoTwip(svgheight), rotate, HundredthsInchtoTwip(PageWidth), HundredthsInchtoTwip(PageHeight), pagenum, HundredthsInchtoTwip(ImageW), HundredthsInchtoTwip(ImageH))
    End Sub
    Private Sub ConvertSVG(Filename As String, offsetl As Int64, offsett As Int64, svgwidth As Int64, svgheight As Int64, rotate As Boolean, PageWidth As Int64, PageHeight As Int64, pagenum As Int64, ImageW As Int64, ImageH As Int64)
        Try
            Message.postdiagmessage("Load SVG: " + Filename)
            LoadSVG(Filename, offsetl, offsett, svgwidth, svgheight, rotate, PageWidth, PageHeight, pagenum, ImageW, ImageH)
            Message.postdiagmessage("Loaded SVG: " + Filename)
        Catch ex As PDFException
            ThrowException("ABCPDF Exception", ex.Message, Filename)

        Catch ex As Exception
            ThrowException("General Exception", ex.Message, Filename)

        End Try
        ExceptionsThrown = 0

    End Sub
    Private Sub LoadSVGint(FileName As String, offsetl As Int64, offsett As Int64, svgwidth As Int64, svgheight As Int64, rotate As Boolean, PageWidth As Int64, PageHeight As Int64, pagenum As Int64, ImageW As Int64, ImageH As Int64)

        PageNumber = pagenum
        ' TopDown and the top-left pins make offsetl and offsett count from the page's top-left
        ' corner.
        TopDown = True
        MediaBox.Pin = XRect.Corner.TopLeft
        Me.Rect.Pin = XRect.Corner.TopLeft
        Rect.SetRect(offsetl, offsett, svgwidth, svgheight)
        Dim theID As Integer
        If rotate Then
            Dim imagedoc As New PDF_Doc(diagnosticsmode)
            imagedoc.HtmlOptions.Engine = EngineType.Gecko
            imagedoc.PageNumber = 1
            imagedoc.Units = Units

            imagedoc.MediaBox.Height = ImageH
            imagedoc.MediaBox.Width = ImageW
            imagedoc.Rect.String = imagedoc.MediaBox.String
            imagedoc.Units = UnitType.Point
            imagedoc.resizecurrentpage(True)
            imagedoc.Units = Units
            ' The browser width comes from the image width: 12240 twips is 8.5 inches, which gives
            ' 612.
            imagedoc.HtmlOptions.BrowserWidth = TwipstoPixels(ImageW)
            theID = imagedoc.AddImageUrl("file://" & FileName)
            If DiagMode Then
                ' In diagnostics mode, the unrotated render is saved beside the SVG with
                ' prerotate.pdf appended to its name.
                imagedoc.Save(FileName + "prerotate.pdf")
            End If

            imagedoc.Rendering.DotsPerInch = 300
            Dim bm As Bitmap = imagedoc.Rendering.GetBitmap
            bm.RotateFlip(RotateFlipType.Rotate90FlipNone)
            ' The turned bitmap is placed into the Rect set above from offsetl, offsett, svgwidth
            ' and svgheight.
            theID = AddImageBitmap(bm, True)
            bm.Dispose()
            imagedoc.Clear()
        Else
            HtmlOptions.BrowserWidth = TwipstoPixels(ImageW)
            theID = AddImageUrl("file://" & FileName)
        End If
        If DiagMode Then
            diagcnt += 1
            Dim savedColor As String = Me.Color.String
            Me.Color.String = "255 0 0"
            FrameRect(True)
            Me.Color.String = savedColor
        End If

    End Sub
    Private Sub AddCurrentPage(PageWidth As Int64, PageHeight As Int64, pagenum As Int64)

        ' Missing pages up to pagenum are added first, and the page is resized only when its size
        ' differs from the one asked for.
        While PageCount < pagenum
            AddPage()
        End While
        PageNumber = pagenum

        If MediaBox.Width <> PageWidth Or MediaBox.Height <> PageHeight Then
            MediaBox.Width = PageWidth
            MediaBox.Height = PageHeight
            resizecurrentpage(False)
        End If
    End Sub
    Private Sub LoadSVG(FileName As String, offsetl As Int64, offsett As Int64, svgwidth As Int64, svgheight As Int64, rotate As Boolean, PageWidth As Int64, PageHeight As Int64, pagenum As Int64, ImageW As Int64, ImageH As Int64)

        AddCurrentPage(PageWidth, PageHeight, pagenum)
        LoadSVGint(FileName, offsetl, offsett, svgwidth, svgheight, rotate, PageWidth, PageHeight, pagenum, ImageW, ImageH)

    End Sub
    Private Function HundredthsInchtoTwip(hundredths As Double) As Int64
        Return InchestoTwips(hundredths / 100)
    End Function
    Private Function InchestoTwips(inches As Double) As Int64
        Return inches * 1440
    End Function
    Protected Overloads Sub ThrowException(exceptiontype As String, exception_Message As String, FileName As String)
        ThrowException(exceptiontype, exception_Message, FileName, "")
    End Sub
    Public Sub SaveSVG(FileName As String, rotate As Boolean)

        If rotate Then
            ' A /Rotate on the pages tree root is inherited by every page that has no /Rotate of
            ' its own.
            Dim rootpage As Integer = GetInfoInt(Root, "Pages")
            SetInfo(rootpage, "/Rotate", "270")
        End If

        ' Any existing file is deleted before the save.
        If System.IO.File.Exists(FileName) Then
            System.IO.File.Delete(FileName)
        End If
        Save(FileName)
    End Sub
    Private Function TwipstoPixels(Twips As Int64) As Int64

        ' Rounding is away from zero, so 30 twips, which is 1.5, becomes 2.
        Return Math.Round(((Twips / 1440) * 72), MidpointRounding.AwayFromZero) '20 twips is one point

    End Function
End Class
