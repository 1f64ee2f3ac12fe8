' Turns an HTML file into a PDF. convert stores the output path, LoadHTML renders the file into
' this document page by page, and convert then saves and clears it. LoadHTML sets up the page
' area, adds the HTML and chains it onto new pages until all of it is placed, optionally stamps
' page numbers, then flattens every page. If rendering fails and Gecko is the default engine, it
' is retried once with MSHtml. Outputfile is kept so RetryException can rerun convert to the same
' destination.
Imports WebSupergoo.ABCpdf8
Imports WebSupergoo.ABCpdf8.Internal

Public Class HTML2PDF
    Inherits PDF_Doc
    Protected success As Boolean
    Private Outputfile As String

    Sub New(DiagnosticsMode As Boolean)
        MyBase.New(DiagnosticsMode)
    End Sub
    Protected Sub LoadHTML(ByVal FileName As String)

        Dim pagesid As Integer


        ' For landscape, the drawing space is turned a quarter turn about the media box's
        ' lower-left corner and Rect gets the swapped sides. For a 612 by 792 media box, Rect
        ' becomes 792 wide and 612 tall, and the pages tree gets /Rotate 90.
        If CurrentPrintersettings.DefaultPageSettings.Landscape Then
            Dim H As Double = MediaBox.Width
            Dim W As Double = MediaBox.Height
            Dim L As Double = MediaBox.Left
            Dim B As Double = MediaBox.Bottom


            Transform.Rotate(90, L, B)
            Transform.Translate(H, 0)

            Rendering.DotsPerInch = DPI
            Rect.Width = W
            Rect.Height = H
            pagesid = GetInfoInt(Root, "Pages")
            SetInfo(pagesid, "/Rotate", "90")
        End If


        Rect.Inset(inset_Side, Inset_Top)
        Rendering.DotsPerInch = DPI
        Try
            Current_HTMLEngine = DefaultHTMLEngine
            AddImageURLLoop(pagesid, FileName)
            Current_HTMLEngine = DefaultHTMLEngine
        Catch ex As Exception
            ' Only a failure under the Gecko default falls back to MSHtml, and the engine is set
            ' back to the default afterwards.
            If DefaultHTMLEngine = EngineType.Gecko Then
                Try
                    Current_HTMLEngine = EngineType.MSHtml
                    AddImageURLLoop(pagesid, FileName)
                    Current_HTMLEngine = DefaultHTMLEngine
                Catch ex1 As PDFException
                    ThrowException(ex1, FileName, "")
                Catch ex1 As Exception
                    ThrowException("General Exception", ex1.Message, FileName, "")

                End Try
            Else
                ThrowException("General Exception", ex.Message, FileName, "")
            End If


        End Try

        Try

            If CurrentPrintersettings.AddPageNumber = True Then
                Rect.String = "500 10 700 28"
                Me.HPos = 0.1
                Me.VPos = 0.5
                Me.Color.String = "0 0 255"
                Me.FontSize = 12

                ' PageCount is read after the HTML has been chained, so with five pages the second
                ' one reads "Page 2 of 5".
                For i As Integer = 1 To PageCount
                    PageNumber = i
                    AddText("Page " & i.ToString & " of " & PageCount.ToString)
                Next
            End If

            For i As Integer = 1 To PageCount
                PageNumber = i
                Flatten()
            Next


        Catch ex As PDFException
            ThrowException(ex, FileName, "")

        Catch ex As Exception
            ThrowException("General Exception", ex.Message, FileName, "")
        End Try


        ExceptionsThrown = 0
        success = True
    End Sub
    Private Function AddImageURLLoop(theID As Integer, FileName As String) As Integer
        theID = AddImageUrl("file://" & FileName)
        Application.DoEvents()
        While Chainable(theID)
            Page = AddPage()
            theID = AddImageToChain(theID)
        End While
        Return theID
    End Function
    Public Overridable Function convert(FileIn As String, FileOut As String) As Boolean
        success = False
        Outputfile = FileOut
        LoadHTML(FileIn)
        Save(FileOut)
        Clear()
        Return success
    End Function
    Protected Overrides Sub RetryException(filename As String, header As String)
        convert(filename, Outputfile)
    End Sub
End Class
