''' <summary>
''' Creates one shared instance on first use; its constructor installs the ABCpdf license when the
''' reported license type is not 3 or the license is invalid, and reports failure through
''' MessagePoster.
''' </summary>
Public Class ABCPDFLicenser
	Private Shared singleInstance As ABCPDFLicenser
	Protected Message As MessagePoster = MessagePoster.Instance
	Private Sub New()
        If WebSupergoo.ABCpdf8.XSettings.LicenseType <> 3 Then
            register()
        End If
        If Not WebSupergoo.ABCpdf8.XSettings.LicenseValid Then
            register()
            ' A second install is tried before giving up; after a failure the run waits for a key
            ' only in MessagePoster's diagnostics mode.
            If Not WebSupergoo.ABCpdf8.XSettings.LicenseValid Then
                Message.postmessage("Unable to register contact EllaLix Support.")
                Message.pauseDiag()
            End If
        End If
	End Sub
	Private Sub register()
        WebSupergoo.ABCpdf8.XSettings.InstallLicense("YOUR-ABCPDF-LICENSE-KEY")
	End Sub

	Public Shared ReadOnly Property Instance() As ABCPDFLicenser
		Get	
			If singleInstance Is Nothing Then
				singleInstance = New ABCPDFLicenser
			End If
			Return singleInstance
		End Get
	End Property
End Class
