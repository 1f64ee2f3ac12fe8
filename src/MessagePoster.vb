' Sends messages to the console and, while Log is on, to a log file, all through one shared
' instance. postmessage always prints. The postdiag variants print only in diagnosticsmode, and
' the numeric diagnostic overload writes to the log only if LogVerbose is also set. After Filename
' is assigned, the first log write overwrites the file and later writes append. PostOnce
' suppresses repeats by message name. The wait methods block until a key is pressed.
Imports System.IO
Imports System.Windows.Forms
Imports System.Collections.Generic
Imports System.Windows.Forms.DialogResult

Public Class MessagePoster
	Public diagnosticsmode As Boolean
	Private Shared singleInstance As MessagePoster
	Private ListMsgname As List(Of String) = New List(Of String)
	Public Log As Boolean = False
	Public LogVerbose As Boolean = False
	Public logfilename As String
	Private append As Boolean = False
	Public WriteOnly Property Filename() As String
		Set(ByVal value As String)
			' Only the directory is checked, and the file is created by the first log write.
			' Resetting append makes each newly assigned name start as a fresh file.
			If My.Computer.FileSystem.DirectoryExists(Path.GetDirectoryName(value)) Then
				logfilename = value
				append = False
			Else
				Throw New System.IO.DirectoryNotFoundException()
			End If
		End Set
	End Property
	Private Sub New()
	End Sub
	Public Shared ReadOnly Property Instance() As MessagePoster
		Get
			If singleInstance Is Nothing Then
				singleInstance = New MessagePoster
			End If
			Return singleInstance
		End Get
	End Property
	Public Sub waitmsg(ByVal text As String)
		postmessage(text)
		Console.ReadKey()
	End Sub
	Public Sub postmessage(ByVal text As String)
		Console.WriteLine(text)
		LogWrite(text)
	End Sub
	Public Sub postmessage(ByVal text As String, ByVal val As Double)
		' The console shows the value with group separators and no decimals, so 1234567.8 prints
		' as 1,234,568 under en-US. The log gets the unformatted val.ToString.
		Console.WriteLine(text + "{0:N0}", val)
		LogWrite(text & val.ToString)
	End Sub
	Public Sub postmessage(ByVal text As String, ByVal val As Boolean)
		Console.WriteLine(text + "{0}", val)
		LogWrite(text & val.ToString)
	End Sub
	Public Sub postmessage(ByVal text As String, ByRef Currentnum As Int64, ByVal max As Int64)
		Console.WriteLine(text + "{0:N0} of {1:N0}", Currentnum, max)
		LogWrite(text & Currentnum.ToString & " of " & max.ToString)
	End Sub
	Public Sub postdiagmessage(ByVal text As String)
		If diagnosticsmode Then
			postmessage(text)
		ElseIf Log Then
			LogWrite(text)
		End If
	End Sub
	Public Sub postdiagmessage(ByVal text As String, ByVal val As Double)
		If diagnosticsmode Then
			Console.WriteLine(text + "{0:N0}", val)
		End If
		' This is written whatever diagnosticsmode is, but only when both LogVerbose and Log are
		' true.
		LogWriteDiag(text & val.ToString)
	End Sub
	Public Sub waitdiagmsg(ByVal text As String)
		If diagnosticsmode Then
			waitmsg(text)
		ElseIf Log Then
			LogWrite(text)
		End If
	End Sub
	Public Sub clear()
		Console.Clear()
	End Sub
	Public Sub PostOnce(ByVal MessageName As String, ByVal MessageText As String)
		' Names match case-sensitively. Only the first text posted under a name is ever shown, and
		' later texts under that name are dropped.
		If ListMsgname.Contains(MessageName) Then
		Else
			ListMsgname.Add(MessageName)
			postmessage(MessageText)
		End If
	End Sub
	Public Sub PostOnceDiag(ByVal MessageName As String, ByVal MessageText As String)
		If ListMsgname.Contains(MessageName) Then
			postdiagmessage(MessageText)
		Else
			ListMsgname.Add(MessageName)
			postdiagmessage(MessageText)
		End If
	End Sub
	Public Sub pauseDiag()
		waitdiagmsg("Press Any Key To Continue.")
	End Sub
	Public Function Messagebox(ByVal Text As String, ByVal Caption As String, ByVal buttons As MessageBoxButtons) As System.Windows.Forms.DialogResult
		Return System.Windows.Forms.MessageBox.Show(Text, Caption, buttons)
	End Function
	Public Function Messagebox(ByVal Text As String, ByVal Caption As String, ByVal buttons As MessageBoxButtons, ByVal icon As MessageBoxIcon) As System.Windows.Forms.DialogResult
		Return System.Windows.Forms.MessageBox.Show(Text, Caption, buttons, icon)
	End Function
	Private Sub LogWrite(ByVal Text As String)
		If Log Then
			' An empty or unset logfilename skips file output silently.
			If logfilename <> "" Then
				If append Then
					File.AppendAllText(logfilename, Text & Environment.NewLine)
				Else
					File.WriteAllText(logfilename, Text & Environment.NewLine)
					append = True
				End If
			End If
		End If
	End Sub
	Private Sub LogWriteDiag(ByVal Text As String)
		If LogVerbose Then
            LogWrite(Text)
        End If
	End Sub
End Class
