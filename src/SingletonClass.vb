''' <summary>
''' Creates one shared instance on first Instance access; the private constructor prevents any other
''' construction.
''' </summary>
Public Class SingletonClass
	Private Shared singleInstance As SingletonClass
	Private Sub New()
	End Sub
	Public Shared ReadOnly Property Instance() As SingletonClass
		Get
			If singleInstance Is Nothing Then
				singleInstance = New SingletonClass
			End If
			Return singleInstance
		End Get
	End Property
End Class
