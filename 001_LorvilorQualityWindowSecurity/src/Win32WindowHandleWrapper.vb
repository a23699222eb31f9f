''' <summary>
''' Presents a raw native window handle as an IWin32Window, so a caller holding only an IntPtr can
''' pass it to Windows Forms members that take an IWin32Window. The handle is returned unchanged.
''' </summary>
Friend Class Win32WindowHandleWrapper
    Implements System.Windows.Forms.IWin32Window


#Region " Properties "

    Private _handle As IntPtr

#End Region


#Region " Internal Constructors "

    Friend Sub New(ByVal value As IntPtr)

        MyBase.New()
        Me._handle = value
    End Sub

#End Region


#Region " Public Methods "

    Public ReadOnly Property Handle() As IntPtr Implements System.Windows.Forms.IWin32Window.Handle
        Get
            Return _handle
        End Get
    End Property

#End Region


#Region " Private Methods "


#End Region


#Region " Friend Methods "


#End Region


End Class
