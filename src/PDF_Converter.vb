' Routes one source file to an output PDF by its extension. Text and HTML files go to the Text2PDF
' and HTML2PDF converters built in the constructor. PDF files are copied over any existing output.
' Any other type shows an error dialog.
Imports System.IO
Imports System.Windows.Forms

Public Class PDF_Converter
	Private HTMLConverter As HTML2PDF
	Private TextConverter As Text2PDF
	Private FileType As File_Typer = File_Typer.Instance
	Private origonalFilename As String
	Protected Message As MessagePoster = MessagePoster.Instance
	Public Sub New(ByVal DiagnosticsMode As Boolean)
		HTMLConverter = New HTML2PDF(DiagnosticsMode)
		TextConverter = New Text2PDF(DiagnosticsMode)
	End Sub
	Public Sub Convert(ByVal Filename As String, ByVal OutputFile As String)
		origonalFilename = Filename  'save off the orignal filename so that we can error reporting
		Dim Doctype As File_Typer.DocType
		If System.IO.File.Exists(Filename) Then
			Doctype = FileType.GetFileType(Filename)
			Select Case Doctype
				Case File_Typer.DocType.Text
					TextConverter.convert(Filename, OutputFile)
				Case File_Typer.DocType.PDF
					System.IO.File.Copy(Filename, OutputFile, True) 'since the doc is already pdf then just copy it over.
				Case File_Typer.DocType.HTML
					HTMLConverter.convert(Filename, OutputFile)
				Case Else
                    MessageBox.Show("Unsuppoerted File Type Only HTML, PDF and Text supported", "ERROR", MessageBoxButtons.OK)
			End Select
		Else
			' A missing file with an empty name is ignored silently. A missing file with a name is
			' only reported, and no exception is raised.
			If Not Filename = "" Then
				Message.postmessage("The source file does not exist. " & Filename)
			End If
		End If
		origonalFilename = ""
	End Sub
End Class
