' Maps a file name to a DocType from its extension, compared after uppercasing so case does not
' matter. A single shared instance does the lookup and keeps the last name it was asked about in
' vfilename.
Imports System.IO

Public Class File_Typer
    Public Enum DocType As Long
        NOT_SUPPORTED = 0
        Text = 1
        ''' <summary>
        ''' PDF file
        ''' </summary>
        ''' <remarks></remarks>
        PDF = 4
        HTML = 5
        SVG = 6
    End Enum
    Private vtype As DocType
    Private vfilename As String
    Private Shared singleInstance As File_Typer
    Private Sub New()
    End Sub
    Public Shared ReadOnly Property Instance() As File_Typer
        Get
            If singleInstance Is Nothing Then
                singleInstance = New File_Typer
            End If
            Return singleInstance
        End Get
    End Property
    Public Function GetFileType(ByVal Filename As String) As DocType
        vfilename = Filename
        ' Anything left unmatched stays NOT_SUPPORTED, including a name with no extension.
        Dim retval As DocType = DocType.NOT_SUPPORTED
        Dim ext As String = Path.GetExtension(Filename).ToUpper()
        ' Any extension that starts with .HTM matches, so .htm and .html both give HTML. The
        ' length check keeps Substring from throwing on shorter extensions such as .js or an empty
        ' one.
        If ext.Length >= 4 AndAlso ext.Substring(0, 4) = ".HTM" Then
            retval = DocType.HTML
        End If
        If ext = ".PDF" Then
            retval = DocType.PDF
        End If
        If ext = ".TXT" Then
            retval = DocType.Text
        End If
        If ext = ".SVG" Then
            retval = DocType.SVG
        End If
        Return retval
    End Function
End Class
