' Wraps one shared TempFileCollection that hands out unique temporary paths and deletes tracked
' files. SetPath chooses and creates the directory. AddFile and AddExtension fall back to the
' system temp directory if SetPath was never called.
Imports System.IO
Imports System.CodeDom.Compiler

Public Class tempfilecollection
	Private Shared singleInstance As tempfilecollection
	Private tfc As System.CodeDom.Compiler.TempFileCollection
	Public Iniatalized As Boolean = False
	Private Sub New()
	End Sub
	Public Shared ReadOnly Property Instance() As tempfilecollection
		Get
			If singleInstance Is Nothing Then
				singleInstance = New tempfilecollection
			End If
			Return singleInstance
		End Get
	End Property
	Public Sub SetPath(ByVal Path As String)
		If Not Directory.Exists(Path) Then
			Directory.CreateDirectory(Path)
		End If
		' A later SetPath replaces the collection, so files added before it are not removed by
		' Delete.
		tfc = New System.CodeDom.Compiler.TempFileCollection(Path)
        Iniatalized = True
	End Sub
	Public ReadOnly Property TempDir() As String
        Get
            Return tfc.TempDir
        End Get
    End Property
	Public Sub AddFile(ByVal path As String, ByVal Keep As Boolean)
        If Not Iniatalized Then
            SetPath(System.IO.Path.GetTempPath)
        End If
        tfc.AddFile(path, Keep)
    End Sub
	Public Function AddExtension(ByVal extension As String, ByVal Keep As Boolean) As String
		If Not Iniatalized Then
            SetPath(Path.GetTempPath)
        End If
        Dim tfilename As String = GetTempName(extension)
        AddFile(tfilename, Keep)
        Return tfilename
	End Function

	Public Function GetTempName(ByVal extension As String)
        Dim fname As String
        ' The GUID "N" format gives 32 hex digits without dashes, so extension "pdf" gives that
        ' name plus ".pdf" under TempDir.
        Dim tfilename As String = Guid.NewGuid.ToString("N") & "." & extension
        fname = Path.Combine(tfc.TempDir, tfilename)
        Return fname
	End Function
	''' <summary>
	''' Removes only the files added with Keep set to False.
	''' </summary>
	Public Sub Delete()
		tfc.Delete()
	End Sub
End Class
