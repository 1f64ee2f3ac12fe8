''' <summary>
''' Extends the .NET PrinterSettings with four yes/no print options, each held in its own private
''' field and false by default, and derives a class that hands out one shared settings object. That
''' object is built on the first read of Instance, and the private constructor means Instance is the
''' only way to get one.
''' </summary>
Public Class EllaLix_Printersettings

    Inherits System.Drawing.Printing.PrinterSettings
    Private toPDf As Boolean = False
    Public Sub New()

        toPDf = False

    End Sub
    Public Property PrinttoPDF As Boolean
        Get
            Return toPDf
        End Get
        Set(ByVal value As Boolean)
            toPDf = value
        End Set
    End Property

    Private threehole As Boolean = False
    Public Property ThreeHolePunch() As Boolean
        Get
            Return threehole
        End Get
        Set(ByVal value As Boolean)
            threehole = value
        End Set
    End Property

    Private newpage As Boolean = False
    Public Property ForceNewPage() As Boolean
        Get
            Return newpage
        End Get
        Set(ByVal value As Boolean)
            newpage = value
        End Set
    End Property

    Private PageNumbers As Boolean = False
    Public Property AddPageNumber() As Boolean
        Get
            Return PageNumbers
        End Get
        Set(ByVal value As Boolean)
            PageNumbers = value
        End Set
    End Property
End Class

' Unified PrinterSettings instance class
Public Class UnifiedPrinterSettings
    Inherits EllaLix_Printersettings
    ''' <summary>
    ''' Stays Nothing until Instance is first read; from then on every read returns this same
    ''' object.
    ''' </summary>
    Private Shared singleInstance As UnifiedPrinterSettings

    Public Shared ReadOnly Property Instance As UnifiedPrinterSettings
        Get
            If singleInstance Is Nothing Then
                singleInstance = New UnifiedPrinterSettings()
            End If
            Return singleInstance
        End Get
    End Property

    ''' <summary>
    ''' The base constructor runs first and sets PrinttoPDF to false, so the shared object starts
    ''' with all four options off.
    ''' </summary>
    Private Sub New()
    End Sub
End Class
