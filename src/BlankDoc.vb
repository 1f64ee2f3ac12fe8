Imports WebSupergoo.ABCpdf8
Imports System.ComponentModel
Imports System.Drawing

''' <summary>
''' Class to emulate a 8.5X11 blank doc used to set the standard width of the report
''' </summary>
''' <remarks></remarks>
Public Class BlankDoc
	Inherits WebSupergoo.ABCpdf8.Doc
    ''' <summary>
    ''' Any license is installed here, before the page-setup calls below use the library.
    ''' </summary>
    Public Sub New()
        ' must be called before any ABCpdf library methods are used in an unlicensed application
        WebSupergoo.ABCpdf8.XSettings.InstallLicense("YOUR-ABCPDF-LICENSE-KEY")

        ' add blank page 8.5 X 11
        Me.PageNumber = 1
        ' First set original page size in whichever units we like
        Me.Units = WebSupergoo.ABCpdf8.UnitType.Inches
        Me.MediaBox.Height = 11
        Me.MediaBox.Width = 8.5

        ' The 8.5 x 11 size is set in inches; units then return to points for any later
        ' positioning on this doc.
        Me.Units = WebSupergoo.ABCpdf8.UnitType.Points

        ' setting the MediaBox only updates the Rect array item,
        ' so we set it directly
        Me.SetInfo(Me.Page, "/MediaBox:Rect", Me.MediaBox.Rectangle.ToString())
        Me.SetInfo(Me.Page, "/CropBox:Rect", Me.MediaBox.Rectangle.ToString())
        ' The ID of the added page is kept so the loop can tell it apart from any other page.
        Dim p As Long = Me.AddPage()

        Dim pc As Long = Me.PageCount

        For i As Long = pc To 1 Step -1
            ' is this the page we added?
            Me.PageNumber = CInt(i)
            ' Every page whose ID differs from the one AddPage returned is deleted.
            If Me.Page <> p Then
                Me.Delete(Me.Page)
            End If
        Next
    End Sub
End Class
