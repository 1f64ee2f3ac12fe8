' Collects error-log text for the whole process in one shared StringBuilder. Callers append text
' or lines, ToString returns everything gathered so far, clear empties it, and Close appends an
' end marker with a timestamp.
Imports System.Text

Public Class ErrorFileList
	Private Shared singleInstance As ErrorFileList
	Private arrerrorfiles As StringBuilder
	Public ignoreall As Boolean = False
	Private Sub New()
		arrerrorfiles = New StringBuilder
	End Sub
	Public Shared ReadOnly Property Instance() As ErrorFileList
		Get
			If singleInstance Is Nothing Then
				singleInstance = New ErrorFileList
			End If
			Return singleInstance
		End Get
	End Property

    Public Overrides Function ToString() As String
        Return arrerrorfiles.ToString
    End Function

    Public Sub append(ByVal Text As String)
        arrerrorfiles.Append(Text)
    End Sub
    Public Sub AppendLine(ByVal Line As String)
        arrerrorfiles.AppendLine(Line)
    End Sub
    Public Sub clear()
        ' Removing the full length empties the buffer but keeps the same StringBuilder instance.
        arrerrorfiles.Remove(0, arrerrorfiles.Length)
    End Sub

    Public Sub AppendLine()
        arrerrorfiles.AppendLine()
	End Sub
	Public Sub Close()
        arrerrorfiles.AppendLine("End of Log")
        arrerrorfiles.Append("Error log End: ")
        ' Uses local time on a 24-hour clock, with the year first.
        arrerrorfiles.AppendLine(DateTime.Now.ToString("yyyy/MM/dd HH:mm:ss"))
    End Sub
End Class
