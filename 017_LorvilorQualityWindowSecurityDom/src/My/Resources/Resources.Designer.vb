Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>
    ''' The project's resources (My/Resources/Resources.resx).
    ''' </summary>
    Friend Module Resources

        Private ReadOnly resourceMan As New Global.System.Resources.ResourceManager("Lorvilor.QualityWindow.SecurityDomain.Resources", GetType(Resources).Assembly)

        ''' <summary>
        ''' The empty security database that DbSecurityDataProvider.CreateDataStore writes.
        ''' </summary>
        Friend ReadOnly Property EmptySecurityDatabase() As Byte()
            Get
                Return CType(resourceMan.GetObject("EmptySecurityDatabase"), Byte())
            End Get
        End Property
    End Module
End Namespace
